Option Strict Off
Option Explicit On

Partial Module MdSprChange

    ''' <summary>
    ''' アクティブシートの選択範囲の入力内容を削除する（Deleteキー）
    ''' 選択範囲がない時はアクティブセルの入力内容を削除する
    ''' </summary>
    ''' <param name="SprObj">スプレッド（SprInput, SprPropaty）</param>
    Public Sub RangeClear(ByVal SprObj As Object)
        Try
            With SprObj.ActiveSheet
                Dim cr() As FarPoint.Win.Spread.Model.CellRange = .GetSelections()
                ' With no selection, only the active cell is cleared, as a 1 by 1 range.
                If cr Is Nothing OrElse cr.Length = 0 Then
                    .ClearRange(.ActiveRowIndex, .ActiveColumnIndex, 1, 1, True)
                    Exit Sub
                End If
                For Each r As FarPoint.Win.Spread.Model.CellRange In cr
                    '行または列の全体が選択された時は-1が返る
                    Dim iRow As Integer = r.Row
                    Dim iCol As Integer = r.Column
                    Dim nRow As Integer = r.RowCount
                    Dim nCol As Integer = r.ColumnCount
                    ' Example: selecting all of column 3 gives Row -1 and Column 3, so rows 0 to
                    ' RowCount-1 of that column are cleared. A whole-sheet selection has both set
                    ' to -1 and clears every cell.
                    If iRow = -1 Then
                        iRow = 0
                        nRow = .RowCount
                    End If
                    If iCol = -1 Then
                        iCol = 0
                        nCol = .ColumnCount
                    End If
                    .ClearRange(iRow, iCol, nRow, nCol, True)
                Next
            End With
        Catch ex As Exception
            ' Errors are shown to the user here and not rethrown, so the caller never sees a
            ' failure.
            MessageBox.Show("選択範囲の削除で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

End Module
