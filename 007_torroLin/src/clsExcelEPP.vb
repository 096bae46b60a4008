' Writes spreadsheet files through the EPPlus ExcelPackage library. The constructor fixes one
' target path and deletes any file already there, so each instance starts a new workbook. Every
' later method reopens the package from that path, adds a worksheet or writes cells, and then
' saves. FillExcelAirFile writes into the worksheet at index 1, so CreateWorksheet or
' FillExcelLSPCSetupData must run before it to create that sheet.
Imports System.Data
Imports System.Collections.Generic
Imports OfficeOpenXml
Imports System.IO

Public Class clsExcelEPP
    Private OutDir As String
    Private ExcelFile As String
    Private ExcelFileInfo As FileInfo
    Private ePackage As ExcelPackage
    Private SheetName As String
    Private ADataTable As DataTable
    Private worksheet As ExcelWorksheet
    'http://epplussoftware.com/en/Home
    Sub New(_OutputDir As String, _Filename As String)
        OutDir = _OutputDir
        ExcelFile = Path.Combine(OutDir, _Filename)
        Debug.WriteLine("ExcelFile in clsExcelEPP =" & ExcelFile)
        ExcelFileInfo = New FileInfo(ExcelFile)
        'make sure the file doesn't already exist
        If (ExcelFileInfo.Exists) Then
            ' FileInfo caches whether the file exists, so a fresh FileInfo is built after the
            ' delete to reflect the removed file.
            ExcelFileInfo.Delete()
            ExcelFileInfo = New FileInfo(ExcelFile)
        Else
            ExcelFileInfo = New FileInfo(ExcelFile)
        End If
    End Sub

    Sub CreateWorksheet(aSheets As String)
        ' The package is rebuilt from the file on each call, so only changes followed by Save
        ' reach disk.
        Using ePackage = New ExcelPackage(ExcelFileInfo)
            With ePackage
                worksheet = ePackage.Workbook.Worksheets.Add(aSheets)
                .Save()
            End With
        End Using
    End Sub

    Function FillExcelLSPCSetupData(ByRef aTable As DataTable, aSheet As String)
        'http://www.codeproject.com/Tips/517388/Export-DataTable-to-Excel
        Using ePackage = New ExcelPackage(ExcelFileInfo)
            SheetName = aSheet
            With ePackage
                Dim worksheet As ExcelWorksheet = ePackage.Workbook.Worksheets.Add(SheetName)

                For iCol = 0 To aTable.Columns.Count - 1
                    Dim cName As String = aTable.Columns(iCol).ColumnName.ToString
                    ' Row 1 holds the column names, and columns shift by one because worksheet
                    ' cells are 1-based.
                    worksheet.Cells(1, iCol + 1).Value = cName
                Next

                For ir = 0 To aTable.Rows.Count - 1
                    Dim dataRow As DataRow = aTable.Rows(ir)
                    For dc = 0 To aTable.Columns.Count - 1
                        ' Data starts on row 2 under the header: table row 0, column 0 lands in
                        ' cell (2,1) and table row 3, column 2 in cell (5,3).
                        worksheet.Cells(ir + 2, dc + 1).Value = dataRow(dc)
                    Next
                    dataRow = Nothing
                Next

                .Save()
            End With
        End Using
        Return True
    End Function
    Function FillExcelAirFile(lType As String, lColumn As Integer, ByRef lSeries As List(Of String), aSheet As String)
        'http://www.codeproject.com/Tips/517388/Export-DataTable-to-Excel
        Using ePackage = New ExcelPackage(ExcelFileInfo)
            SheetName = aSheet
            With ePackage
                ' Writes into an existing sheet at index 1, not the sheet named by aSheet.
                Dim worksheet As ExcelWorksheet = ePackage.Workbook.Worksheets(1)
                Select Case lType
                    Case "String"
                        For i = 0 To lSeries.Count - 1
                            Dim aRow = CInt(i) + 1
                            ' Series item i goes to row i+1 with no header row, so a 3-item list
                            ' fills rows 1 to 3 of lColumn.
                            worksheet.Cells(aRow, lColumn).Value = lSeries(i).ToString
                        Next
                    Case "Single"
                        For i = 0 To lSeries.Count - 1
                            Dim aRow = CInt(i) + 1
                            ' CSng raises an error on text that does not parse as a number.
                            worksheet.Cells(aRow, lColumn).Value = CSng(lSeries(i))
                        Next
                End Select
                ' Save runs even when lType is neither "String" nor "Single", in which case no
                ' cells are written.
                .Save()
            End With
        End Using
        Return True
    End Function
    Function SaveExcelAirFile()
        Using ePackage = New ExcelPackage(ExcelFileInfo)
            ePackage.Save()
        End Using
        Return True
    End Function

End Class
