' Excel.Application の代わり（F_ExcelCheck: Version と Quit だけ）。Excel は本体とは別のプログラムなので作り直さない。
Imports System.Runtime.InteropServices

<ProgId("Excel.Application"), ComVisible(True)>
Public Class ExcelApplication

    'この代わりの版（Excel と同じ「主.副」の形）
    Public ReadOnly Property Version As String
        Get
            Return GetType(ExcelApplication).Assembly.GetName().Version.ToString(2)
        End Get
    End Property

    '終了させるプロセスは無い
    Public Sub Quit()
    End Sub

End Class
