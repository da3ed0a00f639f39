' Adds a solid-editing sheet to the given Spread control and configures it. It is added as a new
' last sheet and made active, then every configuration step targets that active sheet. The sheet
' gets four fixed title columns followed by 99 numbered ID columns, with a type combo box in
' column 0. It returns an empty string on success or an error text on failure.
Partial Module MdSprInit
    ''' <summary>
    ''' Base column width; columns 0 to 2 derive theirs from it (53, 60 and 90) and all others use
    ''' 70.
    ''' </summary>
    Const CellColWidth As Integer = 70
    ''' <summary>
    ''' SpreadSheet(ソリッド編集)の初期設定処理
    ''' </summary>
    ''' <param name="SprObj"></param>
    ''' <returns></returns>
    Public Function SprInitEditSolid(ByVal SprObj As Object) As String
        Try
            Dim ColTitle() As String = {
                "TYPE", "ID", "ｷﾞｬｯﾌﾟ許容誤差" & vbLf & "半径/長さ/厚さ", "ソリッドID"
            }
            Dim cellT As New FarPoint.Win.Spread.CellType.TextCellType
            Dim cellN As New FarPoint.Win.Spread.CellType.NumberCellType
            Dim cellG As New FarPoint.Win.Spread.CellType.GeneralCellType
            cellN.DecimalPlaces = 0 ' 小数桁数
            cellG.FormatString = "0.0#####"

            With SprObj
                ' Appending a sheet and activating the last index means each call creates another
                ' sheet rather than reusing an existing one.
                .Sheets.Count = .Sheets.Count + 1
                .ActiveSheetIndex = .Sheets.Count - 1
                .TabStrip(.ActiveSheetIndex).BackColor = Color.LightSeaGreen
                Dim model As FarPoint.Win.Spread.Model.DefaultSheetDataModel = .ActiveSheet.Models.Data
                With .ActiveSheet
                    .SheetName = "ソリッド編集"
                    .RowHeaderColumnCount = 1                 '' 行見出しが1行
                    .ColumnHeaderRowCount = 1                 '' 列見出しが1行
                    .RowCount = 99999                         'レコード数（データ格納行数）
                    ' Four titles plus 99 gives 103 columns, matching the header loop below.
                    .ColumnCount = ColTitle.Length + 99       'カラム数（データ格納列数）

                    ' 行ヘッダの設定
                    .RowHeader.Columns(0).Width = 40          '' 行見出し列の幅
                    .RowHeader.Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center

                    ' 列ヘッダの設定
                    .ColumnHeader.Rows(-1).Height = 40        '' 列見出し行の高さ

                    '行の設定
                    .Rows(-1).Height = 20                     '' 行高さ
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center 'センタリング

                    '列の設定 : 誰一人、列を動かしたり増やしたり勝手にしちゃダメだよ！
                    ''1.全体
                    .Columns(-1).Width = CellColWidth          ' 列幅
                    .Columns(0).Width = CellColWidth - 17
                    .Columns(1).Width = CellColWidth - 10
                    .Columns(2).Width = CellColWidth + 20

                    'セルの書式設定
                    .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right '水平方向の配置
                    .Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left  '水平方向の配置
                    '''2.データ入力セル
                    .Columns(-1).CellType = cellN
                    .Columns(2).CellType = cellG

                    For i As Integer = 0 To ColTitle.Length - 1
                        .ColumnHeader.Cells(0, i).Text = ColTitle(i)
                    Next

                    ' For i = 1 the header goes to column 4 as "ID1", and i = 99 reaches column
                    ' 102, the last one.
                    For i As Integer = 1 To 99
                        Const topTitleStr As String = "ID"
                        Dim index As Integer = ColTitle.Length - 1 + i
                        .ColumnHeader.Cells(0, ColTitle.Length - 1 + i).Text = topTitleStr & i.ToString ' 見出し最上行の文字列
                    Next
                    ' Freezing four columns keeps the title columns visible while scrolling
                    ' through the ID columns.
                    .FrozenColumnCount = ColTitle.Length

                    'テイプコンボボックス
                    Dim cellc As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim st1() As String = {"ST", "EXPL", "FI", "CH", "SH", "REFA", "AD", "REMO", "CO", "EM", "IN"}
                    cellc.Items = st1
                    cellc.ItemData = {180, 181, 182, 183, 184, 185, 186, 187, 188, 189, 190}
                    ' With ItemData as the editor value, the cell holds the code paired with the
                    ' chosen item, such as 180 for "ST", not its text.
                    cellc.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    cellc.MaxDrop = st1.Length 'コンボ表示項目数
                    .Columns(0).CellType = cellc

                End With

                'AlternatingRows()の設定
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' Every second row takes the tab color.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor
            End With

            ' An empty string tells the caller the sheet was built.
            Return ""

        Catch ex As Exception
            Return "｢ソリッド編集｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function
End Module
