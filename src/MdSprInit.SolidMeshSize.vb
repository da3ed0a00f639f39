' Builds the solid mesh size input sheet on a FarPoint Spread control that the caller passes in
' untyped, so every member access is late-bound. The function appends a new sheet, makes it
' active, then sets headers, widths, alignment and cell types on that active sheet. Settings for
' all columns are applied first and specific columns override them afterwards, so the order of
' assignments decides each column's final setup. Any exception is turned into a returned message
' instead of being thrown.
Partial Module MdSprInit

	'================================================================================
	' 機能      :ソリッドメッシュサイズシートの設定を行う
	'
	' 返り値    :"" - 設定成功、エラーメッセージ - 設定失敗
	'
	'================================================================================
	Public Function SprInitSolidMeshSize(ByVal SprObj As Object) As String
		' Everything below runs under one handler, so a failure in any late-bound call stops the
		' setup and is reported through the return value.
		Try

			'=====================================================================
			' 定数宣言
			'=====================================================================
            Dim sTitle() As String = {"TYPE", "ID", "最初のID", "最後のID", "IDの増分", "要素" & ControlChars.Lf & "タイプ", "エレメント" & ControlChars.Lf & "サイズ", "設定方法", _
                                      "最小" & ControlChars.Lf & "エレメント", "最大角度", "フィーチャの" & ControlChars.Lf & "最大エレメント", "フィーチャの" & ControlChars.Lf & "基準大きさ", _
                                      "頂点" & ControlChars.Lf & "アスペクト比", "メッシュサイズ" & ControlChars.Lf & "リファイン", "成長ファクタ", "曲率改善比", "表面メッシュ" & ControlChars.Lf & "の改善", "隣接" & ControlChars.Lf & "サーフェス" & ControlChars.Lf & "間のリンク", "カラー調整"}

			'文字列型セル定義
			Dim txtCell As New FarPoint.Win.Spread.CellType.TextCellType
			'数値型セル定義(小数点表示 整数のみ)
			Dim typeTaisyo As New FarPoint.Win.Spread.CellType.NumberCellType
            Dim typeKukanHaba As New FarPoint.Win.Spread.CellType.GeneralCellType
            'セル詳細定義
			typeTaisyo.DecimalPlaces = 0

            ' The format shows at least one decimal digit and at most six, so 2 displays as 2.0
            ' and 0.1234567 as 0.123457.
            typeKukanHaba.FormatString = "0.0#####"

            '=====================================================================
            'スプレッドシート描画
            '=====================================================================
            'シートの初期化

            With SprObj
                ' Growing Count by one appends the new sheet at the end, and the next line relies
                ' on that by taking the last index as the active sheet.
                .sheets.Count = .sheets.Count + 1
                .ActiveSheetIndex = .sheets.Count - 1
                With .TabStrip(.ActiveSheetIndex)
                    .BackColor = Color.LightPink
                End With

                Dim ddd As FarPoint.Win.Spread.Model.DefaultSheetDataModel = .ActiveSheet.Models.Data

                With .ActiveSheet
                    .SheetName = "ソリッドメッシュサイズ"
                    .RowHeaderColumnCount = 1
                    .ColumnHeaderRowCount = 1
                    ' The row count is fixed rather than based on data, leaving room for 99999
                    ' input rows.
                    .RowCount = 99999
                    ' The column count follows the title array, so 19 titles give columns 0 to 18,
                    ' which every column index below assumes.
                    .ColumnCount = sTitle.Length

                    'スプレッドヘッダー設定
                    .RowHeader.Columns(0).Width = 40 '行ヘッダーのセル幅
                    .RowHeader.Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center '行ヘッダーのセル内文字位置
                    .ColumnHeader.Rows(-1).Height = 40              '列ヘッダーの行高さ設定

                    '行の設定
                    .Rows(-1).Height = 20 '行高さ
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center 'セル内の文字位置
                    .Columns(0).Visible = False
                    ' Index -1 addresses all columns and sets the default width of 70 before the
                    ' specific widths below override it, so swapping the order would reset those
                    ' widths.
                    .Columns(-1).Width = 70 '列幅

                    .Columns(0).Width = 53
                    .Columns(1).Width = 60
                    .Columns(7).Width = 80
                    .Columns(10).Width = 78

                    .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right 'セル内の文字位置
                    .Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left 'セル内の文字位置


                    For intLp As Integer = 0 To sTitle.Length - 1 'ヘッダーのタイトル
                        .ColumnHeader.Cells(0, intLp).Text = sTitle(intLp)
                    Next

                    ' Every column first becomes a whole-number cell; later assignments replace
                    ' this for the general-format and combo columns, and the rest keep integer
                    ' entry.
                    .Columns(-1).CellType = typeTaisyo
                    For intlp2 As Integer = 5 To 18
                        Select Case intlp2
                            ' These columns take the general type with the decimal format above;
                            ' column 16 is reassigned to a combo box further down, and that later
                            ' assignment wins.
                            Case 6, 9, 11, 12, 14, 15, 16
                                .Columns(intlp2).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right 'セル内の文字位置
                                .Columns(intlp2).CellType = typeKukanHaba
                            Case 8, 10
                                .Columns(intlp2).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right 'セル内の文字位置
                            ' Columns 5, 7, 13, 17 and 18 fall here, and each of them is given a
                            ' combo box below.
                            Case Else
                                .Columns(intlp2).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left 'セル内の文字位置
                        End Select
                    Next

                    Dim ctElement As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim stElement() As String = {"4面体", "6面体"}
                    Dim sdElement() As String = {CStr(4), CStr(6)}
                    ctElement.Items = stElement
                    ctElement.ItemData = sdElement
                    ' With ItemData as the editor value, the cell stores the code (4 or 6) rather
                    ' than the displayed label.
                    ctElement.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    ' Setting MaxDrop to the item count shows the whole list without scrolling.
                    ctElement.MaxDrop = stElement.Length
                    .Columns(5).CellType = ctElement


                    Dim ctSetting As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim stSetting() As String = {"全カーブ", "未設定のみ"}
                    Dim sdSetting() As String = {CStr(0), CStr(1)}
                    ctSetting.Items = stSetting
                    ctSetting.ItemData = sdSetting
                    ctSetting.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    ctSetting.MaxDrop = stSetting.Length
                    .Columns(7).CellType = ctSetting


                    ' One combo instance with codes 0 and 1 is shared by columns 13, 16, 17 and
                    ' 18.
                    Dim ctmenhi As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim stmenrink() As String = {"なし", "あり"}
                    Dim sdimenlink() As String = {CStr(0), CStr(1)}

                    ctmenhi.Items = stmenrink
                    ctmenhi.ItemData = sdimenlink
                    ctmenhi.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    ctmenhi.MaxDrop = stmenrink.Length
                    .Columns(13).CellType = ctmenhi 'ComboBox
                    .Columns(16).CellType = ctmenhi 'ComboBox
                    .Columns(17).CellType = ctmenhi 'ComboBox
                    .Columns(18).CellType = ctmenhi 'ComboBox



                End With


                ' With two alternating rows, every second row (index 1, 3, ...) is shaded, and the
                ' next line makes that shade the tab's light pink.
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor

            End With

            ' An empty string signals success to the caller.
            Return ""
        Catch ex As Exception
            ' The exception text and stack trace follow the fixed message, separated by line
            ' feeds, for the caller to display.
            Return "｢ソリッドメッシュサイズ｣シートの作成で予期しないエラーが発生しました。" & ControlChars.Lf &
                ex.Message & ControlChars.Lf &
                ex.StackTrace
        End Try

	End Function
End Module
