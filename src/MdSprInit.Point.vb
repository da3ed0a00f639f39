' Appends a sheet named ポイント to a late-bound spread control, makes it active and sets it up for
' TYPE, ID, X, Y, Z data. The sheet is styled in the Try block: a hidden TYPE column, integer
' cells by default, and general-format coordinate columns. Success returns an empty string; any
' failure returns a message, so callers test for "".
Imports FarPoint.Win.Spread

Partial Module MdSprInit
#Region "スプレッドの初期化処理"

    ''' <summary>
    ''' ポイントのスプレッドシートの初期化処理
    ''' </summary>
    ''' <param name="SprObj">
    ''' スプレッドオブジェクト
    ''' </param>
    ''' <returns>
    ''' エラーメッセージ
    ''' </returns>
    Public Function SprInitPoint(ByVal SprObj As Object) As String

        ' SprObj is typed Object, so member calls are resolved at run time; a wrong member or
        ' control type throws here and ends up in the returned message.
        Try
            '初期ヘッダー定義
            Dim HdTxtPoint() As String = New String() {
                "TYPE", "ID", "X", "Y", "Z"}

            'セルタイプの定義
            Dim CtText As New FarPoint.Win.Spread.CellType.TextCellType     '文字列型
            Dim CtInt As New FarPoint.Win.Spread.CellType.NumberCellType    '整数型
            Dim CtGnrl As New FarPoint.Win.Spread.CellType.GeneralCellType  '一般型
            CtInt.DecimalPlaces = 0
            ' For example, 2 shows as "2.0", 1.5 as "1.5" and 1.23456789 as "1.234568".
            CtGnrl.FormatString = "0.0#####"

            With SprObj

                'シートのインスタンス生成
                .Sheets.Count = .Sheets.Count + 1
                ' The new sheet is always the last index, and every later .ActiveSheet reference
                ' depends on this assignment.
                .ActiveSheetIndex = .Sheets.Count - 1
                .TabStrip(.ActiveSheetIndex).BackColor = Color.LightYellow
                Dim ObjView As FarPoint.Win.Spread.Model.DefaultSheetDataModel =
                    .ActiveSheet.Models.Data

                With .ActiveSheet
                    .SheetName = "ポイント"

                    'ヘッダー数
                    .RowHeaderColumnCount = 1
                    .ColumnHeaderRowCount = 1

                    'シートの行列
                    .RowCount = 99999
                    ' The column count follows the header array, so a new header name adds a
                    ' column.
                    .ColumnCount = HdTxtPoint.Length

                    '行列ヘッダー
                    With .RowHeader
                        .Columns(0).Width = 40                                    '幅
                        .Columns(0).HorizontalAlignment = CellHorizontalAlignment.Center    'セル配置
                    End With
                    With .ColumnHeader
                        .Rows(-1).Height = 25                                     '高さ
                    End With

                    '行列
                    With .Rows(-1)
                        .Height = 20                                        '高さ
                        .VerticalAlignment = CellVerticalAlignment.Center        '中央寄せ
                    End With
                    .Columns(0).Visible = False                                  'TYPE列は非表示
                    ' The width for all columns is set first so the two following lines can
                    ' override columns 0 and 1; reversing the order would lose them.
                    .Columns(-1).Width = 70                                         '幅を仮定しておく
                    .Columns(0).Width = 40                                          '幅
                    .Columns(1).Width = 60                                          '幅
                    .Columns(-1).HorizontalAlignment = CellHorizontalAlignment.Right
                    .Columns(0).HorizontalAlignment = CellHorizontalAlignment.Left
                    ' Integer is the default for every column; X, Y and Z are then overridden,
                    ' leaving TYPE and ID as integers.
                    .Columns(-1).CellType = CtInt                               'セルタイプ（全体・整数）
                    .Columns(2).CellType = CtGnrl                               'セルタイプ（列ごと・X、Y、Z）
                    .Columns(3).CellType = CtGnrl
                    .Columns(4).CellType = CtGnrl

                    'シートのヘッダーにテキストを入れる
                    For ii As Integer = 0 To HdTxtPoint.Length - 1
                        .ColumnHeader.Cells(0, ii).Text = HdTxtPoint(ii)
                    Next

                End With

                'スプレッドシートの色変え定義
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' Row 1 of each two-row cycle (rows 1, 3, 5…) takes the tab's light yellow.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor


            End With

            Return ""
        Catch ex As Exception
            Return "｢ポイント｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

#End Region

End Module
