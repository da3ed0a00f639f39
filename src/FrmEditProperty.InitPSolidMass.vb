' Builds and fills sheets on FarPoint Spread controls for a property-editing form. Two routines
' each add a sheet to the end of a Spread control, make it active and set its row count, column
' widths, cell types and header text: one for solid properties and one, working on the form's
' SprPropaty control, for mass properties. The third routine clears the sheet at index 0 and
' refills it with materials read from a running FEMAP model through COM. The init routines add
' sheets in the order they are called, so the tab order comes from the caller. Each routine
' returns an empty string on success, or a message that carries the exception text and stack
' trace.
Partial Public Class FrmEditProperty
    Inherits System.Windows.Forms.Form

    ' ソリッドプロパティシート（SHEET1）
    Const EDITSHEET_NAME_PSOLID As String = "ソリッドプロパティ"

    ' 質量プロパティシート（SHEET4）

    ''' ================================================================================
    ''' <summary>
    ''' 　SPREADデータグリッド「ソリッドプロパティシート」初期設定
    ''' </summary>
    ''' <returns>エラーメッセージ（正常終了時はString.Empty）</returns>
    ''' ================================================================================
    Public Function SprInitEditPSolid(ByVal SprObj As Object) As String
        ' The length of this array also sets the column count, so this sheet has four columns and
        ' column 3 holds the element type.
        Dim EDITSHEET_HEADER = New String() {"PID", "タイトル", "MID", "要素タイプ"}

        Dim EDITSHEET_Column_Type_PObj As New FarPoint.Win.Spread.CellType.TextCellType
        Dim EDITSHEET_Column_Type_PNo As New FarPoint.Win.Spread.CellType.NumberCellType
        Dim EDITSHEET_Type_Value As New FarPoint.Win.Spread.CellType.GeneralCellType
        Dim EDITSHEET_Column_Type_Value As New FarPoint.Win.Spread.CellType.GeneralCellType

        ' Zero decimal places make the MID column show whole numbers only.
        EDITSHEET_Column_Type_PNo.DecimalPlaces = 0
        EDITSHEET_Column_Type_Value.FormatString = "0.0#####"

        Try

            With SprObj
                ' The new sheet goes at the end and becomes active, so every ActiveSheet setting
                ' below applies to it. For example, two existing sheets become three, and index 2
                ' becomes active.
                .Sheets.Count = .Sheets.Count + 1
                .ActiveSheetIndex = .Sheets.Count - 1
                .TabStrip(.ActiveSheetIndex).BackColor = Color.LightGray
                With .ActiveSheet

                    '//シート名
                    .SheetName = EDITSHEET_NAME_PSOLID

                    '//列ヘッダ数
                    .RowHeaderColumnCount = 1
                    .ColumnHeaderRowCount = 1

                    '//行数
                    .RowCount = 999
                    '//列数
                    .ColumnCount = EDITSHEET_HEADER.Length

                    '//ヘッダエリア
                    '//初期化
                    .RowHeader.Columns(0).Width = 40

                    '//行ヘッダータイプ設定
                    .ColumnHeader.Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                    '//行ヘッダーの高さ
                    .ColumnHeader.Rows(-1).Height = 25

                    '//全列共通タイプ
                    .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                    ' Title and element type are left-aligned, overriding the right alignment set
                    ' for all columns on the line above.
                    .Columns(1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                    .Columns(3).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                    '//行番号
                    .Columns(0).CellType = EDITSHEET_Column_Type_PNo
                    ' Every column starts 60 wide; columns 1 and 3 are widened just below.
                    .Columns(-1).Width = 60

                    '//PIDは書式
                    .Columns(0).CellType = EDITSHEET_Column_Type_PObj
                    '//タイトルは幅広
                    .Columns(1).Width = 190
                    .Columns(3).Width = 85
                    .Columns(2).CellType = EDITSHEET_Column_Type_PNo

                    .Rows(-1).Height = 25                 '//全行の高さ25pxl
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center       '//全セル中央揃え

                    For i = 0 To EDITSHEET_HEADER.Length - 1
                        .ColumnHeader.Cells(0, i).Text() = EDITSHEET_HEADER(i)

                    Next

                    ' The combo shows "1次"/"2次", but with EditorValue set to ItemData the cell
                    ' stores "-1"/"-2". Choosing "2次" puts "-2" in the cell.
                    Dim typ0 As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim itemArray() As String = {"1次", "2次"}
                    typ0.Items = itemArray
                    typ0.ItemData = New String() {"-1", "-2"}
                    typ0.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    .Columns(3).CellType = typ0
                End With

                ' In a two-row pattern, the second row takes the tab's light gray, so every other
                ' data row is shaded.
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor
            End With

            Return String.Empty

        Catch ex As Exception
            ' The message, exception text and stack trace are joined with line feeds for the
            ' caller to display.
            Return "｢ソリッドプロパティ｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' ================================================================================
    ''' <summary>
    ''' 　SPREADデータグリッド「質量プロパティシート」初期設定
    ''' </summary>
    ''' <returns>エラーメッセージ（正常終了時はString.Empty）</returns>
    ''' ================================================================================
    Public Function SprInitEditPropatyMass(ByVal SprObj As Object) As String
        ' Row 0 of the column header holds the main labels and row 1 the sub-labels, matched by
        ' index. The five entries give five columns.
        Dim EDITSHEET_HEADER = New String() {"PID", "質量", "オフセット", "", ""}
        Dim EDITSHEET_HEADER2 = New String() {"D", "", "X", "Y", "Z"}
        Dim EDITSHEET_Column_Type_PObj As New FarPoint.Win.Spread.CellType.TextCellType
        ' The zero-decimal number type is used for the PID column (column 0); columns 1 to 4 get
        ' the text type.
        Dim EDITSHEET_Type_Value As New FarPoint.Win.Spread.CellType.NumberCellType

        EDITSHEET_Type_Value.DecimalPlaces = 0

        Try

            With SprPropaty

                .Sheets.Count = .Sheets.Count + 1
                .ActiveSheetIndex = .Sheets.Count - 1
                .TabStrip(3).BackColor = Color.LightYellow

                With .ActiveSheet

                    '//シート名
                    .SheetName = EDITSHEET_NAME_PMASS


                    '//列ヘッダ数
                    .RowHeaderColumnCount = 1
                    ' Two header rows are needed so the spans below can merge cells across them.
                    .ColumnHeaderRowCount = 2

                    '//行数
                    .RowCount = 99999
                    '//列数
                    .ColumnCount = EDITSHEET_HEADER.Length

                    .RowHeader.Columns(0).Width = 60
                    '//行ヘッダータイプ設定
                    .ColumnHeader.Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                    .ColumnHeader.Rows(-1).Height = 25
                    .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                    .Columns(0).CellType = EDITSHEET_Type_Value
                    .Columns(-1).Width = 60

                    For ColIdx As Integer = 1 To 4
                        .Columns(ColIdx).CellType = EDITSHEET_Column_Type_PObj
                    Next

                    .Rows(-1).Height = 25                 '//全行の高さ25pxl
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center       '//全セル中央揃え

                    ' Both header rows are filled column by column, so the two arrays must be the
                    ' same length.
                    For i = 0 To EDITSHEET_HEADER.Length - 1
                        .ColumnHeader.Cells(0, i).Text() = EDITSHEET_HEADER(i)
                        .ColumnHeader.Cells(1, i).Text() = EDITSHEET_HEADER2(i)
                    Next

                    ' The arguments are start row, start column, row count and column count. PID
                    ' and 質量 each cover both header rows, which hides their row-1 text, including
                    ' "D".
                    .Models.ColumnHeaderSpan.Add(0, 0, 2, 1)
                    .Models.ColumnHeaderSpan.Add(0, 1, 2, 1)
                    ' "オフセット" spans columns 2 to 4 in row 0, over the X, Y and Z labels in row 1.
                    .Models.ColumnHeaderSpan.Add(0, 2, 1, 3)
                End With
            End With

            Return String.Empty

        Catch ex As Exception
            Return "｢質量プロパティ｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' ================================================================================
    ''' <summary>
    ''' 　SPREADデータグリッド「マテリアルシート」初期表示設定
    ''' </summary>
    ''' <returns>エラーメッセージ（正常終了時はString.Empty）</returns>
    ''' ================================================================================

    Public Function SprSetPropatyMaterial(ByVal SprObj As Object) As String

        Try
            With SprObj
                '//マテリアルシートをアクティブ化
                .ActiveSheetIndex = 0
                With .ActiveSheet

                    ''//データクリア
                    Dim sheetDataModel As FarPoint.Win.Spread.Model.DefaultSheetDataModel
                    sheetDataModel = .Models.Data
                    ' The whole used range is cleared first, so rows left from a longer earlier
                    ' list do not remain after a refill with fewer materials.
                    sheetDataModel.ClearData(0, 0, .RowCount, .ColumnCount)

                    '' データ登録
                    MdFemap.femap = GetObject(, "femap.model")                  '//フェマップとリンク

                    Dim fem_matl As Object = MdFemap.femap.feMatl                     '//feMatlオブジェクト生成
                    ' Starting at -1 means the first increment in the loop writes to row 0.
                    Dim row As Integer = -1

                    ' If the model has no materials, first() fails and the sheet stays empty after
                    ' the clear.
                    If fem_matl.first() Then

                    Do
                        row = row + 1
                        ' Each material fills one row: id, title, ex, gx, nuxy and density in
                        ' columns 0 to 5. The loop ends when Next() returns false.
                        sheetDataModel.SetValue(row, 0, fem_matl.id)
                        sheetDataModel.SetValue(row, 1, fem_matl.title)
                        sheetDataModel.SetValue(row, 2, fem_matl.ex)
                        sheetDataModel.SetValue(row, 3, fem_matl.gx)
                        sheetDataModel.SetValue(row, 4, fem_matl.nuxy)
                        sheetDataModel.SetValue(row, 5, fem_matl.density)
                    Loop While fem_matl.[Next]()
                    End If

                End With
            End With

            Return String.Empty

        Catch ex As Exception
            Return "｢マテリアル｣シートの表示設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Class
