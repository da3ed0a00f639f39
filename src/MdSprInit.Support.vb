' Appends a new sheet to the late-bound Spread control, makes it the active sheet and lays it out
' as a 999-row grid with three headed columns. The first column is hidden, and every cell defaults
' to whole-number input. Success returns an empty string and failure returns a message, so callers
' must test the result instead of catching exceptions.
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread.Model

Partial Module MdSprInit
    Public Function SprInitSupport(ByVal SprObj As Object) As String

        Try
            Dim ColHed() As String

            ColHed = {"TYPE", "仮想支持節点", "自由度"}

            Dim txtCellType As TextCellType = New TextCellType()
            Dim numCellType As NumberCellType = New NumberCellType()
            numCellType.DecimalPlaces = 0

            With SprObj
                ' The new sheet is always last, so Count−1 selects it. For example, three sheets
                ' become four and index 3 becomes active, which the later .ActiveSheet calls
                ' depend on.
                .Sheets.Count = .Sheets.Count + 1
                .ActiveSheetIndex = .Sheets.Count - 1
                With .TabStrip(.ActiveSheetIndex)
                    .BackColor = Color.Yellow
                End With

                Dim dm = CType(.ActiveSheet.Models.Data, DefaultSheetDataModel)

                With .ActiveSheet
                    .SheetName = "サポート"
                    .RowHeaderColumnCount = 1
                    .ColumnHeaderRowCount = 1
                    .RowCount = 999
                    ' The column count follows the header array, so adding a header widens the
                    ' sheet and the loop labels it.
                    .ColumnCount = ColHed.Length
                    .ColumnHeader.Rows(-1).Height = 25
                    .RowHeader.Columns(0).Width = 40
                    .RowHeader.Columns(0).HorizontalAlignment = CellHorizontalAlignment.Center

                    .ColumnHeader.Rows(-1).Height = 25
                    .Rows(-1).Height = 20
                    .Rows(-1).VerticalAlignment = CellVerticalAlignment.Center

                    .Columns(0).Visible = False         'シリアル番号を隠し
                    .Columns(-1).Width = 70
                    ' This follows the all-columns width of 70, so column 0 ends up 40 wide.
                    .Columns(0).Width = 40              'シリアル番号の幅設定
                    .Columns(1).Width = 85

                    .Columns(-1).CellType = numCellType                      'すべてのセルのデフォルトセルタイプを切替
                    .Columns(-1).HorizontalAlignment = CellHorizontalAlignment.Right                 'デフォルトの水平方向を右詰め

                    For r = 0 To ColHed.Length - 1
                        .ColumnHeader.Cells(0, r).Text = ColHed(r)
                    Next
                End With

                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' Entry 1 of the two-row pattern tints every second row with the yellow tab
                ' colour.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor
            End With

            SprInitSupport = ""

        Catch ex As Exception
            SprInitSupport = "｢サポート｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
