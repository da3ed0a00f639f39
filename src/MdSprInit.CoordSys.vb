' Adds one more sheet to the spreadsheet object passed in and sets it up as a ten-column entry
' grid for coordinate systems: an ID, a title, a combo-box type and six origin and rotation
' values. SprObj is typed Object, so every call on it is resolved at run time, which needs Option
' Strict Off. The function returns an empty string on success or an error text, so callers must
' check the result.
Option Strict Off
Option Explicit On

Partial Module MdSprInit

    '''=========================================================================
    '''<summary>スプレッドシート初期処理(座標系)</summary>
    '''<param name="SprObj">(I/O) スプレッドオブジェクト</param>
    '''<retuns>エラーメッセージ</retuns>
    '''=========================================================================
    Public Function SprInitCoordSys(ByVal SprObj As Object) As String

        ' Any exception is returned as a message instead of being thrown.
        Try

            'ヘッダー
            Dim HeaderData() As String =
                {"TYPE", "CID", "タイトル", "座標系", "原点X", "原点Y", "原点Z",
                "X軸回転角度", "Y軸回転角度", "Z軸回転角度"}
            '列タイプ・設定
            Dim CT1 As New FarPoint.Win.Spread.CellType.TextCellType
            ' With zero decimal places, this type shows whole numbers only; it is used for the CID
            ' column.
            Dim CT2 As New FarPoint.Win.Spread.CellType.NumberCellType
            Dim CT3 As New FarPoint.Win.Spread.CellType.GeneralCellType
            Dim CT4 As New FarPoint.Win.Spread.CellType.GeneralCellType

            CT2.DecimalPlaces = 0

            '列書式設定
            CT4.FormatString = "0.0#####"

            CT3.FormatString = "0.0#####E+00"

            ' The new sheet is the last index, and making it active first is what lets
            ' .ActiveSheet and .TabStrip(.ActiveSheetIndex) below target it.
            With SprObj

                'シートセットの追加
                .Sheets.Count = .Sheets.Count + 1
                .ActiveSheetIndex = .Sheets.Count - 1

                'タブの色設定
                .TabStrip(.ActiveSheetIndex).BackColor = Color.LightBlue

                With .ActiveSheet

                    .SheetName = "座標系"

                    'ヘッダーの表示
                    .RowHeaderColumnCount = 1
                    .ColumnHeaderRowCount = 1

                    '行･列数設定
                    .RowCount = 999
                    ' Ten columns come from the header array, and the column indexes 0 to 9 below
                    ' depend on that count.
                    .ColumnCount = HeaderData.Length

                    'ヘッダー幅の設定
                    .RowHeader.Columns(0).Width = 40

                    'ヘッダー文字配置
                    .ColumnHeader.Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                    'ヘッダー高さの設定
                    .ColumnHeader.Rows(-1).Height = 25

                    '行高さ
                    .Rows(-1).Height = 20
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center

                    '列数設定
                    .Columns(0).Visible = False          'シートインデックス列非表示
                    ' All columns are right-aligned first, then columns 2 and 3 are set to left;
                    ' swapping the order would undo the left alignment.
                    .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right '全体の文字配置
                    .Columns(2).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left  '左詰め
                    .Columns(3).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left  '左詰め

                    'タイプの設定
                    .Columns(1).CellType = CT2
                    .Columns(2).CellType = CT1

                    '座標系の区別用コンボボックス
                    Dim cmb As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    cmb.Items = New String() {"直交", "円筒", "球"}
                    cmb.ItemData = New String() {CStr(0), CStr(1), CStr(2)}
                    ' The cell keeps the ItemData value, not the shown text: choosing 円筒 stores
                    ' "1".
                    cmb.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    .Columns(3).CellType = cmb

                    '数値列のタイプ設定
                    For I = 4 To 9
                        ' Format "0.0#####" always shows one decimal and rounds at six: 2 shows as
                        ' 2.0, and 1.23456789 shows as 1.234568.
                        .Columns(I).CellType = CT4
                    Next I

                    ' The default width of 60 is set before the wider title column and the
                    ' narrower type column override it.
                    .Columns(-1).Width = 60
                    .Columns(2).Width = 190
                    .Columns(3).Width = 50

                    .Rows(-1).Height = 20
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center

                    '列項目のコピー
                    For I = 0 To HeaderData.Length - 1
                        .ColumnHeader.Cells(0, I).Text = HeaderData(I)
                    Next I

                End With

                'セル色付け
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' Of each pair of rows, the second one takes the tab's light blue.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor

            End With

            Return ""

        Catch ex As Exception
            ' Lines are joined with vbLf so the caller gets the message and the stack trace on
            ' separate lines.
            Return "｢座標系｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
