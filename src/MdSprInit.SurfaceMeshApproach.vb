' Builds and appends one spreadsheet sheet to a FarPoint Spread control. The sheet takes surface
' mesh approach rows: a hidden type column fixed to one combo entry, numeric ID and parameter
' columns, and a mesh type drop-down whose stored codes differ from the list order. The single
' function adds the sheet, makes it active, and configures everything through the active sheet. It
' reports the result as a string: empty on success, otherwise an error text for the caller to
' show.
Partial Module MdSprInit

#Region "サーフェイスメッシュアプローチシート"

    ''' <summary>
    ''' サーフェイスメッシュアプローチシートの初期化
    ''' </summary>
    ''' <param name="SprObj"></param>
    ''' <returns>エラーメッセージ、成功なら""</returns>
    ''' <remarks></remarks>
    Public Function SprInitSurfaceMeshApproach(ByVal SprObj As Object) As String

        ' Any exception is turned into the returned message instead of being thrown, so callers
        ' must test the return value; steps that ran before the failure, such as the added sheet,
        ' are not undone.
        Try

            '定数定義
            Dim m_Title() As String = {"TYPE", "ID", "最初のID", "最後のID", "IDの増分", "メッシュ育成タイプ", "P1/S", "P2", "P3", "P4"}

            'セルタイプ設定用変数宣言
            Dim ctTEXT As FarPoint.Win.Spread.CellType.TextCellType
            Dim ctNUMBER As FarPoint.Win.Spread.CellType.NumberCellType
            Dim ctGENERAL As FarPoint.Win.Spread.CellType.GeneralCellType
            Dim ctCOMBO As FarPoint.Win.Spread.CellType.ComboBoxCellType
            Dim aryCTText As String()
            Dim aryCTItemData As String()

            ' 各種変数編成
            ctTEXT = New FarPoint.Win.Spread.CellType.TextCellType
            ctNUMBER = New FarPoint.Win.Spread.CellType.NumberCellType
            ctGENERAL = New FarPoint.Win.Spread.CellType.GeneralCellType
            ' Zero decimal places makes every numeric column show integers, which suits the ID
            ' columns and also applies to the P columns.
            ctNUMBER.DecimalPlaces = 0
            ctGENERAL.FormatString = "0.0#####"

            '**********************************************
            'サーフェイスメッシュアプローチシートその他の設定
            '**********************************************
            With SprObj
                ' The new sheet is always appended last, so Count - 1 on the next line is its
                ' index, and every later ActiveSheet call targets it.
                .Sheets.Count = .Sheets.Count + 1
                .ActiveSheetIndex = .Sheets.Count - 1
                .TabStrip(.ActiveSheetIndex).BackColor = Color.LightPink
                Dim m_Sheet As FarPoint.Win.Spread.Model.DefaultSheetDataModel = .ActiveSheet.Models.Data
                With .ActiveSheet
                    .SheetName = "サーフェイスメッシュアプローチ"                            'シート名
                    .RowHeaderColumnCount = 1                                               '行ヘッダ数(行番号)
                    .ColumnHeaderRowCount = 1                                               '列ヘッダ数(タイトル行)
                    .RowCount = 99999                                                       '行数
                    ' The ten titles give columns 0 to 9, so the fixed indices used below (0, 1
                    ' and 5) depend on this title order.
                    .ColumnCount = m_Title.Length                                           '列数

                    '行ヘッダー幅とその他行・列についての設定
                    .RowHeader.Columns(0).Width = 40                                        '行ヘッダー幅
                    .RowHeader.Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center '行ヘッダー文字列の表示位置:センタリング
                    .ColumnHeader.Rows(-1).Height = 25                                      '列ヘッダー高さ
                    .Rows(-1).Height = 20                                                   '行高
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center '始点/終点で文字をセンタリング
                    .Columns(0).Visible = False                                             '0列目(TYPE列)を非表示
                    .Columns(-1).Width = 70                                                 '全行の列幅
                    ' These per-column widths work only because they come after the all-columns
                    ' width of 70, which they override; the same holds for the alignments and cell
                    ' types set below.
                    .Columns(0).Width = 53                                                  '0列目は別の幅
                    .Columns(1).Width = 60                                                  '1列目は別の幅
                    .Columns(5).Width = 150                                                 '5列目は別の幅
                    .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right 'セルタイプ設定:右寄せ
                    .Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left '0列目(TYPE列)は左寄せ
                    .Columns(5).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left '5列目(メッシュ育成タイプ列)は左寄せ
                    ' Columns 0 and 5 receive combo cell types later, so only the other eight
                    ' columns keep this numeric type.
                    .Columns(-1).CellType = ctNUMBER                                        '全行のセルタイプをNUMBER(数値)にする

                    'タイトルをセット
                    For m_Cnt As Integer = 0 To m_Title.Length - 1
                        .ColumnHeader.Cells(0, m_Cnt).Text = m_Title(m_Cnt)
                    Next

                    '先頭列(TYPE列)のセットアップ
                    ctCOMBO = New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    aryCTText = New String() {"MA"}
                    ctCOMBO.Items = aryCTText
                    ctCOMBO.ItemData = New String() {CStr(0)}
                    ' With ItemData as the editor value, the cell stores "0" rather than the
                    ' displayed "MA".
                    ctCOMBO.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    ' Setting MaxDrop to the item count lets the whole list drop down without
                    ' scrolling.
                    ctCOMBO.MaxDrop = aryCTText.Length
                    .Columns(0).CellType = ctCOMBO
                    .Columns(0).visible = False                                             'TYPE列を非表示

                    '列のコンボボックスはあらかじめ用意
                    'ドロップダウンリスト
                    ctCOMBO = New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    aryCTText = New String() {"指定なし", "フリー-パラメトリック", "フリー-平面投影", "高速三角形-パラメトリック", "高速三角形-平面投影", "マップド-4コーナー", "マップド-3コーナー", "マップド-3コーナー扇形", "サーフェイスへのリンク"}
                    ' Codes follow the display list position by position, not in ascending order:
                    ' the fourth entry stores 7 and the sixth stores 3. Both arrays must stay the
                    ' same length and in the same order.
                    aryCTItemData = New String() {CStr(0), CStr(1), CStr(2), CStr(7), CStr(8), CStr(3), CStr(4), CStr(5), CStr(6)}
                    ctCOMBO.Items = aryCTText
                    ctCOMBO.ItemData = aryCTItemData
                    ctCOMBO.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    ctCOMBO.MaxDrop = aryCTText.Length
                    .Columns(5).CellType = ctCOMBO
                End With

                ' With two alternating row styles, style 1 applies to every second row, which
                ' takes the LightPink tab colour set when the sheet was added.
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor 'シートのバックカラーにあわせる
            End With

            Return ""

        Catch ex As Exception

            ' The message, the exception text and the stack trace are joined with line feeds into
            ' one string.
            Return "｢サーフェイスメッシュアプローチ｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace

        End Try

    End Function

#End Region

End Module
