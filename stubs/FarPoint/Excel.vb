' Stand-in for FarPoint Spread for Windows Forms: FpSpread.SaveExcel, which writes the sheets to
' an Excel 97-2003 (.xls) workbook through NPOI.

Imports System.IO
Imports FarPoint.Excel
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread.Model
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util

Namespace FarPoint.Win.Spread

    Partial Public Class FpSpread

        Public Function SaveExcel(fileName As String) As Boolean
            Return SaveExcel(fileName, ExcelSaveFlags.NoFlagsSet)
        End Function

        ''' <summary>
        ''' Writes every sheet to an .xls workbook, one worksheet per sheet. The custom header flags
        ''' put the column header rows above and the row header columns before the data; with
        ''' SaveAsViewed combo cells hold the item shown rather than the stored code.
        ''' </summary>
        Public Function SaveExcel(fileName As String, saveFlags As ExcelSaveFlags) As Boolean
            EndEdit(True)
            Dim book As New HSSFWorkbook()
            Dim names As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim headersWanted = (saveFlags And ExcelSaveFlags.DataOnly) = 0
            Dim colHeaders = headersWanted AndAlso (saveFlags And ExcelSaveFlags.SaveCustomColumnHeaders) <> 0
            Dim rowHeaders = headersWanted AndAlso (saveFlags And ExcelSaveFlags.SaveCustomRowHeaders) <> 0
            Dim asViewed = (saveFlags And ExcelSaveFlags.SaveAsViewed) = ExcelSaveFlags.SaveAsViewed
            For i = 0 To Sheets.Count - 1
                Dim sheet = Sheets(i)
                Dim name = WorkbookUtil.CreateSafeSheetName(sheet.SheetName)
                Dim unique = name
                Dim n = 1
                While Not names.Add(unique)
                    n += 1
                    unique = name.Substring(0, Math.Min(name.Length, 31 - 2 - n.ToString().Length)) & "(" & n & ")"
                End While
                Dim ws = book.CreateSheet(unique)
                Dim rowOffset = If(colHeaders, sheet.ColumnHeaderRowCount, 0)
                Dim colOffset = If(rowHeaders, sheet.RowHeaderColumnCount, 0)
                If colHeaders Then WriteArea(ws, sheet.ColHeaderArea, 0, colOffset, False)
                If rowHeaders Then WriteArea(ws, sheet.RowHeaderArea, rowOffset, 0, False)
                WriteArea(ws, sheet.DataArea, rowOffset, colOffset, asViewed)
                If Not sheet.Visible AndAlso i <> activeIndex Then book.SetSheetHidden(i, SheetState.Hidden)
            Next
            If activeIndex >= 0 Then
                book.SetActiveSheet(activeIndex)
                book.SetSelectedTab(activeIndex)
            End If
            Using fs As New FileStream(fileName, FileMode.Create, FileAccess.Write)
                book.Write(fs)
            End Using
            Return True
        End Function

        ''' <summary>Writes the stored cells of an area, shifted by the given offsets; numbers stay numbers.</summary>
        Private Shared Sub WriteArea(ws As ISheet, area As CellArea, rowOffset As Integer, colOffset As Integer, asViewed As Boolean)
            Dim keys As New List(Of Long)(area.Data.StoredKeys)
            keys.Sort()
            For Each k In keys
                Dim r = DefaultSheetDataModel.RowOf(k), c = DefaultSheetDataModel.ColumnOf(k)
                Dim value = area.Data.GetValue(r, c)
                Dim xr = If(ws.GetRow(r + rowOffset), ws.CreateRow(r + rowOffset))
                Dim cell = xr.CreateCell(c + colOffset)
                Dim type = area.CellTypeAt(r, c)
                If asViewed AndAlso TypeOf type Is ComboBoxCellType Then
                    cell.SetCellValue(type.Format(value))
                ElseIf TypeOf value Is Single Then
                    ' Through its text, so 1/3 keeps the digits a Single shows rather than its binary tail.
                    cell.SetCellValue(Double.Parse(DirectCast(value, Single).ToString("R", Globalization.CultureInfo.InvariantCulture), Globalization.CultureInfo.InvariantCulture))
                ElseIf BaseCellType.IsNumber(value) Then
                    cell.SetCellValue(Convert.ToDouble(value, Globalization.CultureInfo.InvariantCulture))
                ElseIf TypeOf value Is Boolean Then
                    cell.SetCellValue(DirectCast(value, Boolean))
                Else
                    cell.SetCellValue(BaseCellType.PlainText(value))
                End If
            Next
        End Sub

    End Class

End Namespace
