' Adds a "ワークプレーン" sheet to a FarPoint Spread control and formats it for work-plane rows: a type,
' a whole-number WID, a coordinate system, and the origin, X-direction and Y-direction points as
' nine numeric columns. The two header arrays set the column count, the text in the two header
' rows, and which header cells are merged. The new sheet becomes the active sheet, and its first
' two columns stay frozen while scrolling sideways. The function returns an empty string on
' success and an error text otherwise, so callers test the result instead of catching exceptions.
Imports System.Linq
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Excel

Partial Module MdSprInit

    ''' <summary>
    ''' 初期処理 座標系スプレッドの表示
    ''' </summary>
    ''' <param name="SprObj">スプレッドオブジェクト</param>
    Public Function SprInitWorkSys(ByVal SprObj As Object) As String
        ' Every failure lands in the Catch and becomes the returned message, including a
        ' late-bound call on an object that is not a spread.
        Try

#Region "変数定義"
            Dim columnsHead() As String = {
                "TYPE", "WID", "座標系",
                "原点ポイント", "X方向ポイント", "Y方向ポイント"}

            ' Its twelve entries set ColumnCount. Empty entries and entries containing "方向" mark
            ' header cells that are merged across both header rows.
            Dim columnsHead2() As String = {
                "", "", "", "原点X", "原点Y", "原点Z",
                "X方向X", "X方向Y", "X方向Z", "Y方向X", "Y方向Y", "Y方向Z"
                 }
            Dim SprPtn As New FarPoint.Win.Spread.CellType.TextCellType
            Dim SprNmeric As New FarPoint.Win.Spread.CellType.NumberCellType
            Dim SprGen As New FarPoint.Win.Spread.CellType.GeneralCellType
            Dim SprGen2 As New FarPoint.Win.Spread.CellType.GeneralCellType

            SprNmeric.DecimalPlaces = 0         '小数点以下の桁数
            ' Point values show at least one and at most six decimals, e.g. 2 shows as "2.0" and
            ' 1.2345678 as "1.234568".
            SprGen2.FormatString = "0.0#####"
            SprGen.FormatString = "0.0#####E+00"
#End Region

            ' SprObj is typed Object, so these members are resolved at run time.
            With SprObj
                'シートの作成
                .Sheets.Count = .Sheets.Count + 1
                '追加したシートを表示
                .ActiveSheetIndex = .Sheets.Count - 1
                'タブの色
                .TabStrip(.ActiveSheetIndex).BackColor = Color.LightBlue
                'シートの参照
                With .ActiveSheet
                    'シート名
                    .SheetName = "ワークプレーン"
                    '行ヘッダーの列数
                    .RowHeaderColumnCount = 1
                    '列ヘッダーの行数
                    .ColumnHeaderRowCount = 2

                    .RowCount = 999                     '行数
                    .ColumnCount = columnsHead2.Length  '列数

                    .RowHeader.Columns(0).Width = 40    '行ヘッダー幅
                    .ColumnHeader.Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                    .ColumnHeader.Rows(-1).Height = 25      '列ヘッダー高さ

                    .Rows(-1).Height = 20                     '行全体の高さ
                    .Rows(-1).VerticalAlignment = CellVerticalAlignment.Center
                    .Columns(0).Visible = True
                    .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                    .Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                    .Columns(2).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                    .Columns(1).CellType = SprNmeric
                    'TYPE
                    Dim cbox As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim cmbStrLine() As String = New String() {"X", "Y", "Z", "N", "P"}
                    ' ItemData runs parallel to Items, so "X" maps to "-1", "N" to "1" and "P" to
                    ' "2".
                    Dim cmbDataLine() As String = New String() {CStr(-1), CStr(-2), CStr(-3), CStr(1), CStr(2)}
                    cbox.Items = cmbStrLine    '表示内容　
                    cbox.ItemData = cmbDataLine     '内部値
                    ' With ItemData as the editor value, the cell holds the internal string, e.g.
                    ' choosing "Z" stores "-3", not "Z".
                    cbox.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    ' MaxDrop equals the item count, so all five choices show without scrolling.
                    cbox.MaxDrop = cmbStrLine.Length
                    .Columns(0).CellType = cbox
                    '座標系
                    Dim cbox2 As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim cmbStrLine2() As String = New String() {"直交", "円筒", "球"}
                    ' The coordinate systems map to "0", "1" and "2" in the same order as their
                    ' labels.
                    Dim cmbDataLine2() As String = New String() {CStr(0), CStr(1), CStr(2)}
                    cbox2.Items = cmbStrLine2    '表示内容　
                    cbox2.ItemData = cmbDataLine2     '内部値
                    cbox2.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    .Columns(2).CellType = cbox2
                    'ポイント
                    For col As Integer = 3 To columnsHead2.Length - 1
                        .Columns(col).CellType = SprGen2
                    Next
                    ' 列幅　手動自動
                    .Columns(-1).Width = 77              '列幅
                    .Columns(0).Width = 40
                    .Columns(1).Width = 60
                    .Columns(2).Width = 50
                    .Rows(-1).Height = 20                     '行全体の高さ
                    .Rows(-1).VerticalAlignment = CellVerticalAlignment.Center
                    'ヘッダー表示
                    For col As Integer = 0 To columnsHead.Length - 1
                        .ColumnHeader.Cells(0, col).Text = columnsHead(col)
                    Next
                    For col As Integer = 0 To columnsHead2.Length - 1
                        '必要項目以外はセルを結合する　
                        ' 1行目の結合
                        If (columnsHead2(col).Length = 0) Or (columnsHead2(col).IndexOf("方向") <> -1) Then
                            ' Add(row, column, rowCount, columnCount) merges the two header rows
                            ' within one column.
                            .Models.ColumnHeaderSpan.Add(0, col, 2, 1)
                            If columnsHead2(col).Length <> 0 Then
                                .ColumnHeader.Cells(0, col).Text = columnsHead2(col)
                            End If
                        Else
                            .ColumnHeader.Cells(1, col).Text = columnsHead2(col)
                        End If
                    Next


                    '操作可能区間　左右固定
                    .FrozenColumnCount = 2  '固定列数
                End With
                ' 隔行色
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' Every second row takes the tab's light blue, so the row banding matches the tab
                ' colour.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor
            End With
            Return ""
        Catch ex As Exception
            ' The sheet is added before any other step, so a later failure leaves the partly
            ' formatted sheet in place. The message joins a fixed text, the exception message and
            ' the stack trace with line feeds.
            Return "｢ワークプレーン｣シートの作成で予期しないエラーが発生しました。" + vbLf + ex.Message + vbLf + ex.StackTrace
        End Try
    End Function

End Module
