' Automates Excel through late-bound COM, which Option Strict Off permits: one function writes a
' worksheet out as tab-separated text, the other collects a workbook's sheet names. Both start a
' hidden Excel with alerts off and open the workbook. On success they quit Excel and release the
' book, then the application, through F_MRComObject. On any exception they pass both objects to
' F_QuitExcel and return False.
Option Strict Off
Option Explicit On
Module mdlEdit
	

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '功能: EXCEL表存成文本文件,使用Tab键分隔
    '参数: 
    '  ExcelFile       输入EXCEL文件名
    '  SheetName    	 输入源EXCEL文件的SHEET名
    '  OutTextFile     输入OUT TEXT文件名
    '返回值: Boolean
    Public Function F_SaveExcelSheetToTabText(ByVal ExcelFile As String, ByVal SheetName As String, ByVal OutTextFile As String) As Boolean
        Dim oExcel As Object ''EXCEL軟體
        Dim oBook As Object ''EXCEL工作簿
        Dim iSheet As Integer
        Dim bOK As Boolean
        bOK = False
        Try
            oExcel = CreateObject("Excel.Application")
            oExcel.Visible = False
            oExcel.DisplayAlerts = False
            oBook = oExcel.Application.Workbooks.Open(ExcelFile)
            For iSheet = 1 To oBook.Worksheets.count
                If oBook.Worksheets(iSheet).Name = SheetName Then
                    bOK = True
                    Exit For
                End If
            Next iSheet
            ' If no sheet matches SheetName, the first worksheet is exported instead and the
            ' function can still return True.
            If bOK = False Then
                SheetName = oBook.Worksheets(1).Name
            End If
            oBook.WorkSheets(SheetName).Activate()
            Dim Rows, Columns As Long
            ' Counts and cell indices are relative to UsedRange, so for a used range of B2:D4,
            ' Rows = 3, Columns = 3, and Cells(1,1) is B2.
            Rows = oBook.WorkSheets(SheetName).UsedRange.Rows.Count
            Columns = oBook.WorkSheets(SheetName).UsedRange.Columns.Count
            Dim iRows, iColumns As Long
            ' Any existing output file is removed before it is reopened for writing.
            F_DeleteFile(OutTextFile, True)
            Try
                FileOpen(5, OutTextFile, OpenMode.Output)
            Catch ex As Exception
                ' Rethrowing sends an open failure to the outer Catch, so the function returns
                ' False.
                Throw
            End Try
            Dim sLine As String
            For iRows = 1 To Rows
                sLine = ""
                For iColumns = 1 To Columns
                    If iColumns > 1 Then
                        sLine = sLine & vbTab
                    End If
                    ' Text returns each cell's displayed, formatted value rather than its raw
                    ' value.
                    sLine = sLine & oBook.WorkSheets(SheetName).UsedRange.Cells(iRows, iColumns).Text
                Next iColumns
                PrintLine(5, sLine)
            Next iRows
            oExcel.Quit()
            F_MRComObject(oBook)
            F_MRComObject(oExcel)
            Return True
        Catch ex As Exception
            F_QuitExcel(oExcel, oBook)
            Return False
        Finally
            ' File number 5 is closed here on both the success and failure paths.
            FileClose(5)
            System.GC.Collect()
        End Try
    End Function


    
    
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '功能: 取EXCEL的SHEET名
    '参数: 
    '  ExcelFile       输入EXCEL文件名
    '  ExcelSheetNameList   输出SHEET名LIST
    '返回值: Boolean
    Public Function F_ExcelSelectSheet(ByVal ExcelFile As String, ByRef ExcelSheetNameList As List(Of String)) As Boolean
        Dim oExcel As Object ''EXCEL軟體
        Dim oBook As Object ''EXCEL工作簿
        Try
            oExcel = CreateObject("Excel.Application")
            oExcel.Visible = False
            oExcel.DisplayAlerts = False
            oBook = oExcel.Application.Workbooks.Open(ExcelFile)
            Dim i As Integer
            For i = 1 To oBook.Worksheets.count
                ' Names are appended in worksheet order without clearing the caller's list first.
                ExcelSheetNameList.Add(oBook.worksheets(i).name)
            Next i
            oExcel.Quit()
            F_MRComObject(oBook)
            F_MRComObject(oExcel)
            Return True
        Catch ex As Exception
            F_QuitExcel(oExcel, oBook)
            Return False
        Finally
            System.GC.Collect()
        End Try
    End Function

End Module
