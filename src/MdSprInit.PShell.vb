' Adds a new sheet to a Spread control and lays it out as a 999-row, seven-column table for plate
' properties. The control is passed as a late-bound Object, and the new sheet is made active
' before it is set up. ID columns take whole numbers only, thickness takes free numeric input, and
' element type and map are combo boxes that store codes. Any exception becomes the returned
' message, and an empty string means success.
Partial Module MdSprInit
    ''' <summary>
    ''' 板プロパティSpread初期化
    ''' </summary>
    ''' <param name="SprObj"> 表示先のSpreadオブジェクト</param>
    ''' <returns>エラーメッセージ(正常時は空文字)</returns>
    Public Function SprInitPShell(ByVal SprObj As Object) As String
        ' Any exception, including a late-bound call on an object without the expected members,
        ' ends up in the Catch below and becomes the returned text.
        Try
            ' The header length sets ColumnCount, and the fixed column indices 0 to 6 used below
            ' assume this exact order.
            Dim Header() As String = {"TYPE", "PID", "タイトル", "MID", "板厚", "要素タイプ", "マップ"}
            Dim txtType As New FarPoint.Win.Spread.CellType.TextCellType
            Dim numType As New FarPoint.Win.Spread.CellType.NumberCellType   '計算値のタイプ　(フォーマット文字列対応 | 読み取り専用)
            Dim genType As New FarPoint.Win.Spread.CellType.GeneralCellType
            Dim genType2 As New FarPoint.Win.Spread.CellType.GeneralCellType  '値の自由入力

            numType.DecimalPlaces = 0
            ' Shows one to six decimals: 2 displays as 2.0, and 1.2345678 displays as 1.234568.
            genType2.FormatString = "0.0#####"

            With SprObj
                'シート追加
                .Sheets.Count = .Sheets.Count + 1
                ' The new sheet is the last index, and every ActiveSheet and ActiveSheetIndex use
                ' below depends on this line running first.
                .ActiveSheetIndex = .Sheets.Count - 1

                '見出し行設定
                With .TabStrip(.ActiveSheetIndex)
                    .BackColor = Color.LightGray
                End With
                '表示シート設定
                With .ActiveSheet
                    .SheetName = "板プロパティ"
                    .RowHeaderColumnCount = 1
                    .ColumnHeaderRowCount = 1

                    .RowCount = 999
                    .ColumnCount = Header.Length

                    '列ヘッダー
                    .RowHeader.Columns(0).Width = 40
                    ' Index -1 applies the setting to every column header at once.
                    .ColumnHeader.Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                    .ColumnHeader.Rows(-1).Height = 25
                    ' The TYPE column stays in the sheet's data but is hidden from the user.
                    .Columns(0).Visible = False '隠し行は１列目だがUser設定１からで対応がデキナイ?

                    '列設定
                    .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                    ' This runs after the all-column right alignment, so it overrides it for the
                    ' title column.
                    .Columns(2).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left   'タイトル
                    .Columns(5).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left   '要素タイプ
                    .Columns(6).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left   'マップ

                    .Columns(1).CellType = numType
                    ' Sets width 60 on all columns, so the later widths for columns 2 and 5 must
                    ' come after this line to take effect.
                    .Columns(-1).Width = 60
                    .Columns(2).CellType = txtType

                    .Columns(2).Width = 190
                    '要素タイプ
                    .Columns(5).Width = 85
                    .Columns(3).CellType = numType     'MAT番号 番号なので整数のみ
                    .Columns(4).CellType = genType2     'ｼｪﾙ厚さは通常の入力


                    '行設定
                    .Rows(-1).Height = 25 '標準行高
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center   '縦位置

                    '列ヘッダー
                    For Cnt As Integer = 0 To Header.Length - 1
                        .ColumnHeader.Cells(0, Cnt).Text = Header(Cnt)
                    Next

                    '要素タイプはコンボボックス
                    Dim cTypeCmb1 As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim TextItems1() As String = {"三角形(1次)", "三角形(2次)", "四角形(1次)", "四角形(2次)"}
                    Dim DataItems1() As String = {CStr(2), CStr(3), CStr(4), CStr(5)}
                    cTypeCmb1.Items = TextItems1
                    cTypeCmb1.ItemData = DataItems1
                    ' With ItemData as the editor value, the cell holds the code, not the label:
                    ' choosing 四角形(1次) stores "4".
                    cTypeCmb1.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    .Columns(5).CellType = cTypeCmb1

                    'オンオフスイッチ
                    Dim cTypeCmb2 As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim TextItems2() As String = {"オン", "オフ"}
                    Dim DataItems2() As String = {CStr(1), CStr(0)}
                    cTypeCmb2.Items = TextItems2
                    cTypeCmb2.ItemData = DataItems2
                    ' With this setting, オン stores "1" and オフ stores "0".
                    cTypeCmb2.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    .Columns(6).CellType = cTypeCmb2

                End With
            End With

            With SprObj
                '色設定
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' With a count of 2, every second row takes the tab's light gray colour.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor
            End With

            Return ""
        Catch ex As Exception
            Return "｢板プロパティ｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
