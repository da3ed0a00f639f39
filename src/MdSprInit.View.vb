' Adds a new sheet named ビュー to the spread control passed in, without removing existing sheets,
' and lays it out as a 99-row view table. Column 3 is a view-direction dropdown and columns 4 to 6
' hold rotation angles. The caller gets "" on success, or an error message with the exception text
' and stack trace.
Partial Module MdSprInit
    ''' <summary>
    ''' スプレッド初期化（ビューシート）
    ''' </summary>
    ''' <param name="SprObj">スプレッドコントロール</param>
    ''' <returns>エラーメッセージ，エラー無い場合は""</returns>
    Public Function SprInitView(ByVal SprObj As Object) As String
        ' SprObj is typed Object, so every member call on it is resolved at run time. Any failure
        ' is caught below and returned as text, not thrown.
        Try
            ' The length of this array (7) sets ColumnCount, so adding a header here also adds a
            ' column.
            Dim ColHead() As String =
                {
                   "TYPE",
                   "ID",
                   "タイトル",
                   "TYPE",
                   "X軸回転角度",
                   "Y軸回転角度",
                   "Z軸回転角度"
                }
            Dim TextType As New FarPoint.Win.Spread.CellType.TextCellType
            Dim numbertype As New FarPoint.Win.Spread.CellType.NumberCellType()
            Dim generaltype As New FarPoint.Win.Spread.CellType.GeneralCellType()
            numbertype.DecimalPlaces = 0
            ' Shows one to six decimals, e.g. 45 displays as 45.0 and 12.3456789 as 12.345679.
            generaltype.FormatString = "0.0#####"

            With SprObj
                ' The new sheet's index equals the old sheet count, which is what ActiveSheetIndex
                ' is set to next.
                .Sheets.Count = .Sheets.Count + 1
                .ActiveSheetIndex = .Sheets.Count - 1 '２つ以上シートがある場合に必要
                ' This tab colour is reused for the alternating row colour below.
                .TabStrip(.ActiveSheetIndex).BackColor = Color.LightSkyBlue
                Dim DataModel As FarPoint.Win.Spread.Model.DefaultSheetDataModel = .ActiveSheet.Models.Data
                With .ActiveSheet
                    .SheetName = "ビュー"
                    .RowHeaderColumnCount = 1
                    .ColumnHeaderRowCount = 1
                    .RowCount = 99
                    .ColumnCount = ColHead.Length

                    '行列ヘッダー設定
                    .RowHeader.Columns(0).Width = 40 '行ヘッダー幅
                    .RowHeader.Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center '行ヘッダー中央寄せ
                    .ColumnHeader.Rows(-1).Height = 25 '列ヘッダー高さ
                    .Rows(-1).Height = 20 'デフォルトの行高さを設定する。
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center '垂直方向中央寄せ
                    .Columns(0).Visible = False '非表示
                    ' This sets the default for all columns, so the per-column widths must come
                    ' after it to take effect.
                    .Columns(-1).Width = 80 'デフォルトの列幅を設定する。
                    .Columns(0).Width = 40 '行ヘッダー列（１列目）幅
                    .Columns(1).Width = 60         'ID列幅
                    .Columns(2).Width = 150        'タイトル列幅
                    .Columns(3).Width = 60         '列幅
                    .Columns(4).CellType = generaltype
                    .Columns(5).CellType = generaltype
                    .Columns(6).CellType = generaltype

                    '水平方向の設定
                    .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right '右寄せ

                    ' This must follow the all-column right alignment above, or it would be
                    ' overwritten.
                    .Columns(2).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left

                    Dim CmpListVw As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim ListVwData() As String = {"", "XY上", "XY下", "YZ右", "YZ左", "ZX前", "ZX後", "等角", "二等角", "不等角"}
                    ' With EditorValue set to ItemData, the cell stores the code rather than the
                    ' label, e.g. picking 等角 stores "7" and the blank entry stores "0".
                    CmpListVw.ItemData = {CStr(0), CStr(1), CStr(2), CStr(3), CStr(4), CStr(5), CStr(6), CStr(7), CStr(8), CStr(9)}
                    CmpListVw.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    CmpListVw.Items = ListVwData
                    ' Equal to the item count (10), so the whole list drops down without
                    ' scrolling.
                    CmpListVw.MaxDrop = ListVwData.Length
                    .Columns(3).CellType = CmpListVw

                    'セル内容
                    For ii As Integer = 0 To ColHead.Length - 1
                        .ColumnHeader.Cells(0, ii).Text = ColHead(ii)
                    Next
                End With
                '隔行複数色設定
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' Every second row takes the tab colour, so the striping matches the sheet's tab.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor
            End With

            Return ""

        Catch ex As Exception
            '呼出し元に戻る
            Return "｢ビュー｣シートの作成で予期しないエラーが発生しました。" & vbLf _
                        & ex.Message & vbLf _
                        & ex.StackTrace
        End Try
    End Function

End Module
