' Adds a new sheet named サークル to the spreadsheet control passed in and lays it out as a grid of
' element rows: 19 headed columns, cell types per column, and a type drop-down in the first
' column. It returns an empty string on success. Any exception is turned into a returned message,
' so callers must check the string rather than catch errors.
Partial Module MdSprInit
    ''' <summary>
    ''' SprObj is typed Object, so every member call on it is resolved at run time and must find the
    ''' FarPoint spread members used below.
    ''' </summary>
    Public Function SprInitCircle(ByVal SprObj As Object) As String
        Try
            Dim buf As String

            ' 列定義
            Dim colstsno() As String = {
                "TYPE", "ID", "PID", "P1/C1", "P2/C2", "P3/R/D",
                "X座標1", "Y座標1", "Z座標1", "X座標2", "Y座標2", "Z座標2",
                "X座標3", "Y座標3", "Z座標3", "分割数", "Y軸X", "Y軸Y", "Y軸Z"
                }

            ' 列タイプ設定
            Dim cell_txt As New FarPoint.Win.Spread.CellType.TextCellType
            Dim cell_num As New FarPoint.Win.Spread.CellType.NumberCellType
            Dim cell_gnl As New FarPoint.Win.Spread.CellType.GeneralCellType
            cell_num.DecimalPlaces = 0
            ' Shows one to six decimals, e.g. 12 shows as 12.0 and 1.2345678 as 1.234568.
            cell_gnl.FormatString = "0.0#####"

            With SprObj
                'スプレッドtoシート追加
                .Sheets.Count = .Sheets.Count + 1
                ' The new sheet is always the last one, e.g. two sheets become three and index 2
                ' becomes active, so ActiveSheet below refers to it.
                .ActiveSheetIndex = .Sheets.Count - 1
                ' This tab colour is read back later as the alternating row colour.
                .TabStrip(.ActiveSheetIndex).BackColor = Color.LightYellow

                '初期セルタイプ設定
                Dim data As FarPoint.Win.Spread.Model.DefaultSheetDataModel = CType(.ActiveSheet.Models.Data, FarPoint.Win.Spread.Model.DefaultSheetDataModel)
                ' SPR初期設定
                With .ActiveSheet
                    'シート初期設定
                    .SheetName = "サークル"
                    .RowHeaderColumnCount = 1       ' ﾍｯﾀﾞｰ行数
                    .ColumnHeaderRowCount = 1       ' ﾍｯﾀﾞｰ列数
                    .RowCount = 99999
                    .ColumnCount = colstsno.Length

                    '行列ヘッダ初期設定
                    .RowHeader.Columns(0).Width = 40                                                    ' 行ヘッダー列サイズ
                    .RowHeader.Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                    .ColumnHeader.Rows(-1).Height = 25                                                  ' 列ヘッダー行サイズ
                    .Rows(-1).Height = 20                                                               ' 行サイズ
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center      ' 行の位置(上下中央)

                    '横幅設定
                    .Columns(0).Visible = True                      ' 一列目表示
                    ' Index -1 sets every column, so it must come before the widths for columns 0
                    ' and 1 or it would overwrite them.
                    .Columns(-1).Width = 70                         ' 指定幅を設定:全体
                    .Columns(0).Width = 53                          ' 指定幅を設定
                    .Columns(1).Width = 60                          ' 指定幅を設定
                    .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                    .Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                    ' Every column starts as an integer type, and later assignments override it;
                    ' column 15 (分割数) keeps this type.
                    .Columns(-1).CellType = cell_num

                    ' 列初期設定実施
                    For c As Integer = 6 To 14
                        ' Columns 6 to 14 are the three X/Y/Z coordinate triples.
                        .Columns(c).CellType = cell_gnl
                    Next
                    ' Counting from ColumnCount, these are columns 16 to 18 (the Y軸 values) for 19
                    ' headings.
                    .Columns(.ColumnCount - 3).CellType = cell_gnl
                    .Columns(.ColumnCount - 2).CellType = cell_gnl
                    .Columns(.ColumnCount - 1).CellType = cell_gnl

                    '列名設定
                    For c As Integer = 0 To colstsno.Length - 1
                        .ColumnHeader.Cells(0, c).Text = colstsno(c)
                    Next

                    '要素配置タイプ設定
                    Dim typeCombo As New FarPoint.Win.Spread.CellType.ComboBoxCellType()
                    Dim str As String() = New String() {
                        "P3P", "P2P", "P2PD", "PCPD", "PCPR", "P2PR", "PC", "CCR", "CR",
                        "N3P", "N2P", "N2PD", "NCPD", "NCPR", "N2PR", "NC"}
                    typeCombo.Items = str
                    ' Matches Items by index, e.g. P3P gives 40 and N3P gives 50; both lists hold
                    ' 16 entries.
                    typeCombo.ItemData = New String() {
                        40, 41, 42, 43, 44, 45, 46, 47, 48,
                        50, 51, 52, 53, 54, 55, 56}
                    ' The cell stores the code, such as 40, rather than the shown text.
                    typeCombo.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    typeCombo.MaxDrop = str.Length
                    .Columns(0).CellType = typeCombo
                    ' 3列完全固定
                    .FrozenColumnCount = 3

                End With

                '行色設定
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' The second row of each pair gets the tab colour, so rows 1, 3, 5 and so on are
                ' light yellow.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor
            End With

            buf = ""
            Return buf

        Catch ex As Exception
            Return "｢サークル｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
