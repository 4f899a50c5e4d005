' Creates Excel workbooks and fills a worksheet with tab-separated text, driving a hidden Excel
' instance through late-bound COM automation. F_MakeExcelFile builds a new workbook whose sheets
' take the given names in order, then saves it to the target path. F_ImportTabTextToExcelSheet
' opens an existing workbook, finds or adds the named sheet, and rewrites a temporary copy of the
' text file for reading as UTF-16. It then pastes the whole text into cell A1 through the
' clipboard and saves. Both functions quit Excel and release the COM objects with F_MRComObject or
' F_QuitExcel, then force a garbage collection.
Imports System.Windows.Forms
Imports System.IO
Imports System.Text


Partial Module mdlAddCom

#Region "Excel"
    ''' <summary>
    ''' 新建一个Excel文件中只包含指定表数的空表
    ''' </summary>
    ''' <param name="ExcelFile">新生成的Excel文件</param>
    ''' <param name="SheetName">Excel文件中的表名列表</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function F_MakeExcelFile(ByRef ExcelFile As String, ByVal SheetName As ArrayList) As Boolean
        Dim xlApp, xlBook As Object
        Dim sFileName As String
        Dim i As Integer

        F_MakeExcelFile = False
        ' Any existing file at the target path is removed before a new workbook is created.
        F_DeleteFile(ExcelFile, True)

        Try
            xlApp = CreateObject("Excel.Application")
            xlApp.Visible = False
            xlApp.DisplayAlerts = False
            xlBook = xlApp.Application.Workbooks.Add
            ' The generated workbook name is kept so the same workbook can be looked up in
            ' Workbooks for SaveAs.
            sFileName = xlBook.name

            ' Sheets are added only when the list is longer than the default sheet count. With 3
            ' default sheets and 5 names, i runs 4 to 5 and two sheets are added. A shorter list
            ' adds none, and the extra default sheets keep their names.
            For i = xlBook.Worksheets.count + 1 To SheetName.Count
                xlBook.Worksheets.add
            Next

            For i = 1 To SheetName.Count
                ' Worksheets is 1-based and the ArrayList is 0-based, hence i - 1.
                xlBook.Worksheets(i).Name = SheetName.Item(i - 1)
            Next
            xlApp.Application.Workbooks(sFileName).SaveAs(FileName:=ExcelFile)
            xlApp.Quit()
            Call F_MRComObject(xlBook)
            Call F_MRComObject(xlApp)
            Return (True)
        Catch ex As Exception
            ' On any failure, Excel is shut down and both objects are released before returning
            ' False.
            Call F_QuitExcel(xlApp, xlBook)
            Return (False)
        Finally
            GC.Collect()
        End Try
    End Function

    ''' <summary>
    ''' 将转换成utf-16编码的制表符格式文本数据替换Excel表数据
    ''' </summary>
    ''' <param name="ExcelFile">Excel文件</param>
    ''' <param name="SheetName">表名称</param>
    ''' <param name="ImportText">要替换的文本文件，必须是utf-16编码的制表符格式</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function F_ImportTabTextToExcelSheet(ByVal ExcelFile As String, ByVal SheetName As String, ByVal ImportText As String) As Boolean
        Dim xlApp, xlSheet As Object
        Dim i As Integer
        Dim sFileName, tmpStr, FileLine, RowValue As String
        Dim TempTextFile As String

        F_ImportTabTextToExcelSheet = False

        ' A missing source file returns False before Excel is started.
        If Not F_ExistFile(ImportText, True) Then Exit Function
        Dim blnFind As Boolean = False

        Dim lstLines As New List(Of String)
        Try
            xlApp = CreateObject("Excel.Application")
            xlApp.Visible = False
            xlApp.DisplayAlerts = False
            ' The opened workbook is held in xlSheet and used as a workbook from here on.
            xlSheet = xlApp.Application.Workbooks.Open(ExcelFile)
            For i = 1 To xlSheet.Worksheets.count
                If xlSheet.Worksheets(i).Name = SheetName Then
                    blnFind = True
                    Exit For
                End If
            Next
            If Not blnFind Then
                xlSheet.Worksheets.Add
                ' The new sheet becomes the active one, so its generated name is read from
                ' ActiveSheet and then replaced by SheetName.
                sFileName = xlSheet.ActiveSheet.Name
                xlSheet.Worksheets(sFileName).Name = SheetName
            End If

            xlSheet.WorkSheets(SheetName).Activate

            tmpStr = ""
            TempTextFile = ""
            FileLine = ""
            RowValue = ""
            Dim stmread As StreamReader
            '将原始数据转换成UTF-16格式
            Try
                F_GetTempFile(g_DefaultTempPath & "TempFile.text", TempTextFile)
                ' If the conversion fails, the source is copied unchanged, and the copy is still
                ' read as UTF-16.
                If Not F_CodeConvert(ImportText, TempTextFile, 3, True, tmpStr) Then
                    If Not F_CopyFile(ImportText, TempTextFile, True) Then
                        Return (False)
                    End If
                End If
                stmread = New StreamReader(TempTextFile, Encoding.Unicode)
                FileLine = stmread.ReadLine
                While (FileLine IsNot Nothing)
                    lstLines.Add(FileLine)

                    ' All lines are joined with line breaks into one string so a single paste
                    ' fills the sheet.
                    RowValue &= FileLine & vbNewLine
                    FileLine = stmread.ReadLine
                End While
                stmread.Close()
            Catch ex As Exception
                ' Returning here still passes through the outer Finally, which quits Excel.
                Return (False)
            Finally
            End Try

            ' 强制性将单元格文本形式化
            Try
                ' Formatting every cell as text ("@") keeps pasted values from being converted to
                ' numbers or dates.
                xlSheet.WorkSheets(SheetName).Cells.NumberFormatLocal = "@"
                Clipboard.SetText(RowValue)
                xlSheet.WorkSheets(SheetName).Cells(1, 1).Select()
                ' Pasting at A1 places each line in its own row, and Excel splits each line on
                ' tabs into columns.
                xlSheet.WorkSheets(SheetName).Paste()
                Clipboard.Clear()
                xlApp.Application.Workbooks(F_GetFileName(ExcelFile)).Save()
            Catch ex As Exception
                Return (False)
            End Try
            xlApp.Quit()
            Call F_MRComObject(xlSheet)
            Call F_MRComObject(xlApp)
            xlSheet = Nothing
            xlApp = Nothing
            Return (True)
        Catch ex As Exception
            Return (False)
        Finally
            ' Runs on every exit path, including the early returns above.
            Call F_QuitExcel(xlApp, xlSheet)
            GC.Collect()
        End Try

    End Function

#End Region

End Module
