' Appends a sheet to a FarPoint Spread control and sets it up for entering solid property rows.
' The control arrives as a late-bound Object, so every member call on it is resolved at run time.
' The sheet gets six titled columns, up to 999 rows, number and text cell types, and two drop-down
' columns whose stored values are code strings rather than the text shown. Any exception is caught
' and returned as message text, and success returns an empty string, so callers must check the
' result.
Partial Module MdSprInit
    ''' <summary>
    ''' Spread初期設定 ｢ソリッドプロパティ｣シート
    ''' </summary>
    ''' <returns>異常終了時:エラーメッセージ</returns>
    Public Function SprInitPSolid(ByVal SprObj As Object) As String

        ' Every failure below is turned into the returned message instead of propagating to the
        ' caller.
        Try
            'タイトル定義
            Dim strTitle() As String = New String() {"TYPE", "PID", "タイトル", "MID", "要素タイプ", "マップ"}

            'フォーマット定義
            Dim celclsTxt As New FarPoint.Win.Spread.CellType.TextCellType
            Dim cellclsNum As New FarPoint.Win.Spread.CellType.NumberCellType
            Dim cellclsGen As New FarPoint.Win.Spread.CellType.GeneralCellType
            Dim cellclsWtPress As New FarPoint.Win.Spread.CellType.GeneralCellType

            cellclsNum.DecimalPlaces = 0
            cellclsWtPress.FormatString = "0.0#####"

            'シート追加
            SprObj.Sheets.Count += 1
            ' The new sheet is the last index, and making it active lets the With block below
            ' address it through ActiveSheet.
            SprObj.ActiveSheetIndex = SprObj.Sheets.Count - 1
            SprObj.TabStrip(SprObj.ActiveSheetIndex).BackColor = System.Drawing.Color.LightGray

            'シート
            With SprObj.ActiveSheet
                .SheetName = "ソリッドプロパティ"

                'シート固定部
                .RowHeaderColumnCount = 1
                .ColumnHeaderRowCount = 1

                '行数、列数
                .RowCount = 999
                ' The column count follows the title array, so adding a title adds a column.
                .ColumnCount = strTitle.Length

                '見出し
                .RowHeader.Columns(0).Width = 40
                .ColumnHeader.Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center

                .ColumnHeader.Rows(-1).Height = 25        '20011005

                '列固定
                .Columns(0).Visible = False

                '行表示位置
                .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right 'デフォルト
                .Columns(2).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                .Columns(4).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                .Columns(5).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left

                .Columns(1).CellType = cellclsNum
                ' All columns get width 60 first, and then columns 2 and 4 are widened to 190 and
                ' 85.
                .Columns(-1).Width = 60
                .Columns(2).CellType = celclsTxt
                .Columns(2).Width = 190
                .Columns(4).Width = 85

                .Columns(3).CellType = cellclsNum 'ｻﾌｧｯｸｽ
                .Columns(4).CellType = cellclsWtPress '要素タイプ

                '行表示位置
                .Rows(-1).Height = 25
                .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center

                '見出し
                For cntCol As Integer = 0 To strTitle.Length - 1
                    .ColumnHeader.Cells(0, cntCol).Text = strTitle(cntCol)
                Next cntCol

                Dim cmb1 As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                Dim ItemText1() As String = {"４面体(1次)", "４面体(2次)", "６面体(1次)", "６面体(2次)"}

                cmb1.Items = ItemText1
                ' The n-th ItemData entry pairs with the n-th item text, so picking the fourth
                ' entry stores "7".
                cmb1.ItemData = New String() {CStr(4), CStr(5), CStr(6), CStr(7)}

                ' With ItemData as the editor value, the cell keeps the code string, not the shown
                ' text.
                cmb1.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                .Columns(4).CellType = cmb1

                'Combobox
                Dim cmb2 As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                Dim ItemText2() As String = {"オン", "オフ"}

                cmb2.Items = ItemText2
                ' "オン" stores "1" and "オフ" stores "0".
                cmb2.ItemData = New String() {CStr(1), CStr(0)}

                cmb2.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                .Columns(5).CellType = cmb2
            End With

            'シートタブ色
            SprObj.Sheets(SprObj.ActiveSheetIndex).AlternatingRows.Count = 2
            ' With two alternating row styles, row index 1, 3, 5 and so on take the tab's
            ' LightGray.
            SprObj.Sheets(SprObj.ActiveSheetIndex).AlternatingRows(1).BackColor = SprObj.TabStrip(SprObj.ActiveSheetIndex).BackColor

        Catch ex As Exception
            ' The message joins the sheet name, the exception text and the stack trace with line
            ' feeds.
            Return "｢ソリッドプロパティ｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

        Return ""

    End Function

End Module
