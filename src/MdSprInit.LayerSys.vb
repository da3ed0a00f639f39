' Adds a layer sheet to a Spread control passed as Object, with a hidden TYPE column, an integer
' LAYER column and a left-aligned title column, and reports failure as a message string instead of
' throwing; Option Strict Off is needed because every member call on SprObj is late-bound.
Option Strict Off
Option Explicit On

Partial Module MdSprInit

    ''' <summary>
    ''' SprInit:レイヤオブジェクトシート
    ''' </summary>
    Public Function SprInitLayerSys(ByVal SprObj As Object) As String

        Try

            Dim aryItem() As String = {"TYPE", "LAYER", "タイトル"}

            Dim stTypeTxt As New FarPoint.Win.Spread.CellType.TextCellType
            Dim stTypeNum As New FarPoint.Win.Spread.CellType.NumberCellType
            stTypeNum.DecimalPlaces = 0

            With SprObj
                ' The new sheet is appended and then made active, so every later ActiveSheet and
                ' ActiveSheetIndex call refers to this sheet, not to one added earlier.
                .Sheets.Count = .Sheets.Count + 1
                .ActiveSheetIndex = .Sheets.Count - 1
                With .TabStrip(.ActiveSheetIndex)
                    .BackColor = Color.LightBlue
                End With
                With .ActiveSheet
                    .SheetName = "レイヤ"                'シート名

                    .RowHeaderColumnCount = 1            '行ヘッダの列数
                    .ColumnHeaderRowCount = 1            '列ヘッダの行数
                    .RowCount = 999                      '行数
                    ' The column count follows aryItem, so adding a header name adds a column (3
                    ' here).
                    .ColumnCount = aryItem.Length        '列数

                    .RowHeader.Columns(0).Width = 40

                    ' Index -1 applies the setting to every column or row at once.
                    .ColumnHeader.Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                    .ColumnHeader.Rows(-1).Height = 25

                    .Rows(-1).Height = 20
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center

                    .Columns(0).Visible = False
                    .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                    ' This must come after the right alignment applied to all columns, or the
                    ' title column would be reset to right.
                    .Columns(2).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                    .Columns(1).CellType = stTypeNum
                    .Columns(2).CellType = stTypeTxt
                    .Columns(-1).Width = 60      '標準列幅
                    .Columns(0).Visible = False    '非表示

                    .Columns(2).Width = 190

                    .Rows(-1).Height = 20
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center

                    '列ヘッダーセル
                    For i As Integer = 0 To aryItem.Length - 1
                        .ColumnHeader.Cells(0, i).Text = aryItem(i)
                    Next i
                End With
                ' With two alternating row styles, style 1 paints every second row in the tab's
                ' light blue.
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor
            End With

            ' An empty string tells the caller the sheet was built without error.
            Return ""

        Catch ex As Exception
            Return "｢レイヤ｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
