Imports System.Collections

''' <summary>
''' 設定チェック（mdlErrorCheck）の規則。
''' </summary>
Public Class ErrorCheckTests

    Private Shared Function NewDir() As String
        ' A new uniquely named folder is used on every call, so tests never share files. The
        ' folder is not removed afterwards.
        Dim d As String = Path.Combine(Path.GetTempPath(), "b2i_test_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    <Fact>
    Public Sub Tab3_MissingIDFile_IsRefusedUnlessTab1MakesItInTheBatch()
        Dim d As String = NewDir()
        Dim info As String = Path.Combine(d, "info.txt")
        File.WriteAllText(info, "x")
        Dim para As New IndexDialogPara
        para.P1_IDFileList = New ArrayList From {Path.Combine(d, "a_ID.txt")}
        para.P3_IDFileList = New ArrayList From {Path.Combine(d, "a_ID.txt")}
        para.P3_BackFileList = New ArrayList From {Path.Combine(d, "a_ID_書戻.txt")}
        para.P3_infoFileNameText = info
        Dim msg As String = ""

        ' With False, a_ID.txt is missing on disk and nothing counts it as being made earlier in
        ' the batch, so the check fails.
        Assert.False(F_TabErrorCheck3(para, msg, False))
        Assert.Contains("存在しません", msg)

        msg = ""
        ' With True, the same missing ID file is accepted because tab 1 lists it. The check
        ' creates no write-back file.
        Assert.True(F_TabErrorCheck3(para, msg, True))
        Assert.False(File.Exists(Path.Combine(d, "a_ID_書戻.txt")))
    End Sub

End Class
