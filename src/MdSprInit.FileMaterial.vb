' Adds two sheets to a FarPoint Spread control, one per function, and lays out each sheet's
' headers, sizes and cell types. The control comes in as Object, so every member call on it is
' late-bound and is only checked when it runs. Each function adds a sheet at the end, makes it
' active and then configures it through .ActiveSheet. The order in which callers run the functions
' therefore sets the order of the tabs. Both return an empty string on success or an error text,
' so callers test for a non-empty result.
Partial Module MdSprInit

    ''' <summary>
    ''' Builds a form-style sheet: each label sits in the row header, one row per label, and the
    ''' single value column beside it takes the rest of the width.
    ''' </summary>
    Public Function SprInitFile(ByVal SprObj As Object) As String
        '==========================================================================================
        '   機能　：　スプレッドの初期化(ファイル名シート)
        ' 　戻り値：　エラーメッセージ(エラー時)
        '==========================================================================================
        Try
            'ヘッダー部
            Dim SheetHead() As String = {"フォルダ", "アウトプットファイル",
                                         "Femapモデルファイル", "床応答ファイル",
                                         "JIS梁部材ファイル", "ユーザー梁部材ファイル",
                                         "チェックリストファイル"}

            Dim TxtType As New FarPoint.Win.Spread.CellType.TextCellType

            With SprObj
                'シート追加
                .Sheets.Count = .Sheets.Count + 1
                ' The new sheet is always at the last index, and every later .ActiveSheet call
                ' depends on this assignment coming first.
                .ActiveSheetIndex = .Sheets.Count - 1
                .TabStrip(.ActiveSheetIndex).BackColor = Color.LightPink

                Dim Model As FarPoint.Win.Spread.Model.DefaultSheetDataModel

                Model = .ActiveSheet.Models.Data
                With .ActiveSheet
                    '１．シート名を設定する
                    .SheetName = "ファイル名"

                    ' There is no column header, so the labels in the row header are the only
                    ' field names shown.
                    .RowHeaderColumnCount = 1               'ヘッダー列の列数
                    .ColumnHeaderRowCount = 0               'ヘッダー行の行数
                    ' The row count comes from SheetHead, so adding a label adds its row
                    ' automatically.
                    .RowCount = SheetHead.Length            'シートの行数
                    .ColumnCount = 1

                    'ヘッダー列の幅
                    .RowHeader.Columns(0).Width = 120
                    .RowHeader.Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                    '列幅
                    .Columns(0).Width = SprObj.Width - .RowHeader.Columns(0).Width
                    '行の高さ
                    .Rows(-1).Height = 25
                    ' Index -1 applies the setting to every row at once.
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center

                    'ヘッダー行設定
                    For RowWk As Integer = 0 To SheetHead.Length - 1
                        .RowHeader.Cells(RowWk, 0).Text = SheetHead(RowWk)
                    Next

                End With

            End With

            ' An empty string is the success signal callers test for.
            Return ""

        Catch ex As Exception

            ' The text joins the exception message and stack trace with line feeds so they can be
            ' shown together.
            Return "｢ファイル名｣シートの作成で予期しないエラーが発生しました。" & vbLf &
                   ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    ''' <summary>
    ''' Builds a table sheet with one material per row under a seven-column header, in a fixed block
    ''' of 999 rows.
    ''' </summary>
    Public Function SprInitMaterial(ByVal SprObj As Object) As String
        '==========================================================================================
        '   機能　：　スプレッドの初期化(マテリアルシート)
        ' 　戻り値：　エラーメッセージ(エラー時)
        '==========================================================================================
        Try
            'ヘッダー部
            Dim SheetHead() As String = {"TYPE", "MID", "タイトル",
                                         "縦弾性係数", "横弾性係数",
                                         "ポアソン比", "質量密度"}
            Dim CellTypeText As New FarPoint.Win.Spread.CellType.TextCellType
            Dim CellTypeNumber As New FarPoint.Win.Spread.CellType.NumberCellType
            Dim CellTypeGeneral As New FarPoint.Win.Spread.CellType.GeneralCellType
            Dim CellTypeFixDp6 As New FarPoint.Win.Spread.CellType.GeneralCellType

            CellTypeNumber.DecimalPlaces = 0
            ' Shows at least one and at most six decimals; for example, 0.25 shows as 0.25 and 0.3
            ' as 0.3.
            CellTypeFixDp6.FormatString = "0.0#####"
            ' Scientific notation; for example, 205000 shows as 2.05E+05.
            CellTypeGeneral.FormatString = "0.0#####E+00"
            With SprObj
                'シート追加
                .Sheets.Count = .Sheets.Count + 1
                .ActiveSheetIndex = .Sheets.Count - 1
                .TabStrip(.ActiveSheetIndex).BackColor = Color.LightGray

                With .ActiveSheet
                    '１．シート名を設定する
                    .SheetName = "マテリアル"

                    .RowHeaderColumnCount = 1               'ヘッダー列の列数
                    .ColumnHeaderRowCount = 1               'ヘッダー行の行数
                    ' Capacity is fixed, so no more than 999 materials fit without changing this
                    ' value.
                    .RowCount = 999                         '最大シートの行数
                    .ColumnCount = SheetHead.Length      'シートの列数


                    'ヘッダー列の幅
                    .RowHeader.Columns(0).Width = 40
                    'ヘッダー行の設定
                    .ColumnHeader.Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                    .ColumnHeader.Rows(-1).Height = 25

                    'カラム設定
                    .Columns(0).Visible = False
                    .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right

                    ' This overrides the right alignment set on all columns just before it, so the
                    ' order of the two lines matters.
                    .Columns(2).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left

                    ' DecimalPlaces 0 makes the second column take whole numbers only.
                    .Columns(1).CellType = CellTypeNumber

                    .Columns(2).CellType = CellTypeText
                    .Columns(3).CellType = CellTypeGeneral
                    .Columns(4).CellType = CellTypeGeneral
                    .Columns(5).CellType = CellTypeFixDp6
                    .Columns(6).CellType = CellTypeGeneral

                    ' This sets a default width for all columns, which the next two lines then
                    ' override; column 2 ends up 190 wide.
                    .Columns(-1).Width = 70

                    .Columns(1).Width = 60
                    .Columns(2).Width = 80 + 70 + 40
                    '行の高さ
                    .Rows(-1).Height = 25
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center

                    'ヘッダー行設定
                    For ColWk As Integer = 0 To SheetHead.Length - 1
                        .ColumnHeader.Cells(0, ColWk).Text = SheetHead(ColWk)
                    Next

                End With

                '行背景色
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' With two alternating styles, style 1 applies to every second row and reuses the
                ' tab colour, giving striped rows.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor

            End With

            Return ""

        Catch ex As Exception

            ' This matches the shape of the first function's error text, so callers can handle
            ' both results the same way.
            Return "｢マテリアル｣シートの作成で予期しないエラーが発生しました。" & vbLf &
                   ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
