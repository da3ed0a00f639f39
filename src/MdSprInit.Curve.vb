' Adds a new sheet to the spreadsheet control passed in and lays it out as a grid of curve
' records: nineteen captioned columns, a type combo box in the first column, integer cells by
' default and six-decimal general cells for the coordinate and axis columns. SprObj is late-bound,
' so every member call resolves at run time. Returns an empty string on success, or an error
' message with the stack trace.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports FarPoint.Win.Spread.CellType

Partial Module MdSprInit
    Public Function SprInitCurve(ByVal SprObj As Object) As String


        Try
            ' Upper bound 18 gives 19 captions, and ary_item.Length sets ColumnCount, so adding a
            ' caption here widens the sheet.
            Dim ary_item(18) As String
            ary_item(0) = "TYPE"
            ary_item(1) = "ID"
            ary_item(2) = "PID"
            ary_item(3) = "ポイント1"
            ary_item(4) = "ポイント2"
            ary_item(5) = "P3/R/A/L"
            ary_item(6) = "X座標1"
            ary_item(7) = "Y座標1"
            ary_item(8) = "Z座標1"
            ary_item(9) = "X座標2"
            ary_item(10) = "Y座標2"
            ary_item(11) = "Z座標2"
            ary_item(12) = "X座標3"
            ary_item(13) = "Y座標3"
            ary_item(14) = "Z座標3"
            ary_item(15) = "分割数"
            ary_item(16) = "Y軸X"
            ary_item(17) = "Y軸Y"
            ary_item(18) = "Y軸Z"
            Dim txtCellTypeWk As New TextCellType
            Dim numCellTypeWk_Int As New NumberCellType
            Dim numCellTypeWk_GEN As New GeneralCellType
            numCellTypeWk_Int.DecimalPlaces = 0
            ' "0.0#####" shows one to six decimals: 12 displays as "12.0", 1.23456789 as
            ' "1.234568".
            numCellTypeWk_GEN.FormatString = "0.0#####"
            With SprObj
                '新規シートの追加
                .Sheets.Count = .Sheets.Count + 1
                ' The new last sheet becomes active, and every .ActiveSheet reference below
                ' depends on this.
                .ActiveSheetIndex = .Sheets.Count - 1
                .TabStrip(.ActiveSheetIndex).BackColor = System.Drawing.Color.LightYellow 'タブ背景色
                Dim sheetdataWk As DefaultSheetDataModel = .ActiveSheet.Models.Data
                With .ActiveSheet
                    .SheetName = "カーブ"
                    .RowHeaderColumnCount = 1
                    .ColumnHeaderRowCount = 1
                    .RowCount = 99999
                    .ColumnCount = ary_item.Length
                    '行列ヘッダーの書式
                    .RowHeader.Columns(0).Width = 40  '行ヘッダー列幅
                    .RowHeader.Columns(0).HorizontalAlignment = CellHorizontalAlignment.Center
                    .ColumnHeader.Rows(-1).Height = 25 '列ヘッダー行高さ
                    '行、列の書式
                    .Rows(-1).Height = 20
                    .Rows(-1).VerticalAlignment = CellVerticalAlignment.Center
                    .Columns(0).Visible = True
                    ' Index -1 applies to all columns; the widths set just after override it for
                    ' columns 0 and 1.
                    .Columns(-1).Width = 70
                    .Columns(0).Width = 53
                    .Columns(1).Width = 60
                    .Columns(-1).HorizontalAlignment = CellHorizontalAlignment.Right
                    .Columns(0).HorizontalAlignment = CellHorizontalAlignment.Left
                    ' The integer type is set on all columns first so that the per-column
                    ' assignments below can override it.
                    .Columns(-1).CellType = numCellTypeWk_Int
                    For i As Integer = 6 To 14
                        .Columns(i).CellType = numCellTypeWk_GEN
                    Next
                    ' With 19 columns these are columns 16 to 18, the Y-axis components; columns 3
                    ' to 5 and 15 keep the integer type.
                    .Columns(.ColumnCount - 3).CellType = numCellTypeWk_GEN
                    .Columns(.ColumnCount - 2).CellType = numCellTypeWk_GEN
                    .Columns(.ColumnCount - 1).CellType = numCellTypeWk_GEN
                    ''項目名
                    For COL As Integer = 0 To ary_item.Length - 1
                        .ColumnHeader.Cells(0, COL).Text = ary_item(COL)
                    Next COL
                    'タイプコンボ
                    Dim typeWk As New ComboBoxCellType
                    Dim typestrary() As String = {"P3P", "PCSE", "PSER", "PSEA", "PCSA", "PCSL", "N3P", "NCSE", "NSER", "NSEA", "NCSA", "NCSL"}
                    typeWk.Items = typestrary
                    typeWk.ItemData = {20, 21, 22, 23, 24, 25, 30, 31, 32, 33, 34, 35}
                    ' Cells store the ItemData code (20 to 35), which SprSetCurve writes and
                    ' SprGetCurve reads as iType.
                    typeWk.EditorValue = EditorValue.ItemData
                    ' A drop-down height equal to the item count lists all twelve codes without
                    ' scrolling.
                    typeWk.MaxDrop = typestrary.Length
                    .Columns(0).CellType = typeWk
                    ' Keeps TYPE, ID and PID visible during horizontal scrolling.
                    .FrozenColumnCount = 3
                End With
                '■代替行の色つけ
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' With two alternating styles, style 1 shades every second row in the tab colour.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor
            End With
            SprInitCurve = ""
        Catch ex As Exception
            ' Any failure above, including a member missing on the late-bound object, is reported
            ' through this returned text.
            SprInitCurve = "｢" & "カーブ" & "｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
