' When the active sheet changes, the handler refreshes the status label and the content display.
' On the "動解析" sheet it then rebuilds dropdown cell types from Main.FileTable. A .TBL or .DAT file
' feeds the sorted ids of Ta into a combo in column 4. An Excel file feeds its sheet names into a
' combo in column 6. A load error is shown in a message box and stops the handler before any combo
' is assigned.
Option Strict On

Imports System.IO
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Sub SprInput_ActiveSheetChanged(sender As Object, e As EventArgs) Handles SprInput.ActiveSheetChanged
        Dim outList() As String
        Try
            Dim ErrChk As String
            ErrChk = ""
            If SprInput.ActiveSheetIndex <> -1 Then
                ' The label shows the total rows and then the 1-based active row, e.g. 20 rows
                ' with row index 4 active gives "20 / 5".
                StaLabel.Text = SprInput.ActiveSheet.Rows.Count.ToString & " / " & (SprInput.ActiveSheet.ActiveRowIndex + 1).ToString
                Contents(SprInput, Content, SprInput.ActiveSheet.SheetName, SprInput.ActiveSheet.ActiveRowIndex, SprInput.ActiveSheet.ActiveColumnIndex)
            End If

            ' Only the "動解析" sheet gets list-driven cell types, and only when a table file is set.
            ' Any other extension leaves the columns unchanged.
            If SprInput.ActiveSheetIndex <> -1 Then
                With SprInput.ActiveSheet
                    If .SheetName = "動解析" Then
                        If Main.FileTable <> "" Then
                            ' The extension is upper-cased, so ".tbl" or ".Xlsx" match as well.
                            If Path.GetExtension(Main.FileTable).ToUpper = ".TBL" Or Path.GetExtension(Main.FileTable).ToUpper = ".DAT" Then
                                Dim celtype As New FarPoint.Win.Spread.CellType.TextCellType
                                .Columns(6).CellType = celtype
                                .Columns(7).CellType = celtype
                                ' An empty return means success. Any other text is the error shown
                                ' before leaving. It runs before num.Table and Ta are read.
                                ErrChk = GetFileTableText(Main.FileTable)
                                If ErrChk.Length <> 0 Then
                                    MessageBox.Show(ErrChk, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Exit Sub
                                Else
                                    ' Ta is read from index 1 to num.Table into a zero-based
                                    ' array. With num.Table of 0 the array is empty and the combo
                                    ' gets no items.
                                    Dim errlist(num.Table - 1) As String
                                    For i As Integer = 1 To num.Table
                                        errlist(i - 1) = Ta(i).id.ToString
                                    Next
                                    ' Sorting is by text, so ids 2 and 10 come out as "10", "2".
                                    Array.Sort(errlist)

                                    Dim combo2 As New ComboBoxCellType
                                    combo2.Items = errlist
                                    .Columns(4).CellType = combo2
                                End If
                            ElseIf Path.GetExtension(Main.FileTable).ToUpper = ".XLS" Or Path.GetExtension(Main.FileTable).ToUpper = ".XLSX" Then
                                Dim celtype As New FarPoint.Win.Spread.CellType.TextCellType
                                .Columns(4).CellType = celtype

                                ' There are 100 fixed slots. GetSheetName fills them, and the
                                ' first empty entry marks the end.
                                Dim errlist(99) As String

                                '' Excelファイル内のシート名を取得してコンボボックスに設定する
                                ErrChk = GetSheetName(Main.FileTable, errlist)

                                If ErrChk.Length <> 0 Then
                                    MessageBox.Show(ErrChk, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Exit Sub
                                Else
                                    ' An empty first slot means no sheet names, so columns 6 and 7
                                    ' fall back to plain text.
                                    If errlist(0).Length = 0 Then
                                        Dim celtype2 As New FarPoint.Win.Spread.CellType.TextCellType
                                        .Columns(6).CellType = celtype2
                                        .Columns(7).CellType = celtype2
                                    Else
                                        ' Names are copied up to the first empty slot. For
                                        ' example, slots "B", "A", "" give a two-item outList,
                                        ' sorted to "A", "B".
                                        For i As Integer = 0 To errlist.Length() - 1
                                            ' シート名が無い位置で終了する
                                            If errlist(i).Length = 0 Then
                                                Exit For
                                            End If
                                            ' 配列の長さを1つ増やして、シート名を格納する
                                            ReDim Preserve outList(i)
                                            outList(i) = errlist(i)
                                        Next

                                        Array.Sort(outList)
                                        Dim combo2 As New ComboBoxCellType
                                        combo2.Items = outList
                                        ' Only column 6 gets the list in this branch. Column 7
                                        ' keeps whatever cell type it had.
                                        .Columns(6).CellType = combo2
                                    End If
                                End If
                            End If
                        End If
                    End If
                End With
            End If
        Catch ex As Exception
            ' Any unexpected exception is reported with its message and stack trace rather than
            ' leaving the event handler.
            MessageBox.Show("予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub


End Class
