' Scripting.FileSystemObject の代わり: OpenTextFile(パス, 8) の Line と Close（F_CheckSakuinFile, F_GetFileLines）、
' GetFile(パス).DateLastModified（F_GetFileDateLastModified）。
Imports System.IO
Imports System.Runtime.InteropServices

<ProgId("Scripting.FileSystemObject"), ComVisible(True)>
Public Class FileSystemObject

    '1 = ForReading, 8 = ForAppending（ファイルの最後に位置する）
    Public Function OpenTextFile(ByVal FileName As String, Optional ByVal IOMode As Integer = 1) As TextStream
        Return New TextStream(FileName, IOMode)
    End Function

    Public Function GetFile(ByVal FilePath As String) As FileItem
        If File.Exists(FilePath) = False Then Throw New FileNotFoundException(FilePath)
        Return New FileItem(FilePath)
    End Function

End Class

''' <summary>
''' Only Line and Close exist here. The real Scripting TextStream also offers methods such as
''' ReadLine, Write and WriteLine, which this stub does not provide.
''' </summary>
Public Class TextStream

    Private m_Stream As FileStream
    Private m_Line As Integer = 1

    Friend Sub New(ByVal FileName As String, ByVal IOMode As Integer)
        If IOMode = 8 Then
            m_Stream = New FileStream(FileName, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
            '最後まで進み、改行の数 + 1 が今の行
            Dim b As Integer = m_Stream.ReadByte()
            Do While b >= 0
                If b = 10 Then m_Line += 1
                b = m_Stream.ReadByte()
            Loop
        Else
            m_Stream = New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        End If
    End Sub

    '今の行番号（1 から）
    Public ReadOnly Property Line As Integer
        Get
            Return m_Line
        End Get
    End Property

    Public Sub Close()
        m_Stream.Close()
    End Sub

End Class

Public Class FileItem

    Private m_Path As String

    Friend Sub New(ByVal FilePath As String)
        m_Path = FilePath
    End Sub

    Public ReadOnly Property DateLastModified As Date
        Get
            Return File.GetLastWriteTime(m_Path)
        End Get
    End Property

End Class
