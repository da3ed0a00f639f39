' Appends a new sheet to the Spread control passed in, makes it the active sheet, and sets it up
' as the "ライン" grid: 19 header columns, cell types per column, a type combo box in the first
' column, three frozen columns and alternating row colours. Every later step depends on that sheet
' staying active. The function returns an empty string on success, or an error message with the
' stack trace if any step throws.
Option Explicit On
Imports FarPoint.Win

Partial Module MdSprInit

    ''' <summary>
    ''' SPR初期化(ライン)
    ''' </summary>
    ''' <param name="SprObj">シート</param>
    ''' <returns>エラーメッセージ</returns>
    Public Function SprInitLine(ByVal SprObj As Object) As String

        Try
            '定数宣言
            Dim PropStr(18) As String
            PropStr(0) = "TYPE"
            PropStr(1) = "ID"
            PropStr(2) = "PID"
            PropStr(3) = "カーブ1"
            PropStr(4) = "カーブ2"
            PropStr(5) = "ポイント1"
            PropStr(6) = "ポイント2"
            PropStr(7) = "長さ/距離"
            PropStr(8) = "角度"
            PropStr(9) = "X座標1"
            PropStr(10) = "Y座標1"
            PropStr(11) = "Z座標1"
            PropStr(12) = "X座標2"
            PropStr(13) = "Y座標2"
            PropStr(14) = "Z座標2"
            PropStr(15) = "分割数"
            PropStr(16) = "Y軸X"
            PropStr(17) = "Y軸Y"
            PropStr(18) = "Y軸Z"

            Dim TextCellType As New FarPoint.Win.Spread.CellType.TextCellType
            Dim NumCellType As New FarPoint.Win.Spread.CellType.NumberCellType
            Dim GenCellType As New FarPoint.Win.Spread.CellType.GeneralCellType

            NumCellType.DecimalPlaces = 0
            GenCellType.FormatString = "0.0#####"

            'シートを作成
            With SprObj
                ' The new sheet goes at the end, so its index is Count - 1, which is why the next
                ' line makes that index active before the With .ActiveSheet block.
                .Sheets.Count = .Sheets.Count + 1
                .ActiveSheetIndex = .Sheets.Count - 1
                .TabStrip(.ActiveSheetIndex).BackColor = Color.LightYellow

                Dim DataModel As FarPoint.Win.Spread.Model.DefaultSheetDataModel = .ActiveSheet.Models.Data

                With .ActiveSheet
                    'プロパティ
                    .SheetName = "ライン"
                    .RowHeaderColumnCount = 1
                    .ColumnHeaderRowCount = 1
                    .RowCount = 99999
                    .ColumnCount = PropStr.Length

                    'column
                    .RowHeader.Columns(0).Width = 40
                    .RowHeader.Columns(0).HorizontalAlignment = Spread.CellHorizontalAlignment.Center
                    .ColumnHeader.Rows(-1).Height = 25
                    .Rows(-1).Height = 20
                    .Rows(-1).VerticalAlignment = Spread.CellVerticalAlignment.Center
                    .Rows(-1).HorizontalAlignment = Spread.CellHorizontalAlignment.Right
                    .Columns(0).Visible = True
                    .Columns(-1).Width = 70
                    .Columns(0).Width = 40
                    .Columns(1).Width = 60

                    .Columns(-1).HorizontalAlignment = Spread.CellHorizontalAlignment.Right
                    .Columns(0).HorizontalAlignment = Spread.CellHorizontalAlignment.Left
                    ' Whole-sheet numeric type with zero decimals; the columns assigned below
                    ' replace it, so only column 2 to 6 and column 15 (分割数) keep whole-number
                    ' entry.
                    .Columns(-1).CellType = NumCellType

                    '個別設定
                    For RCol As Integer = 7 To 14
                        ' Columns 7 to 14 hold length, angle and both coordinate triples, so they
                        ' get the general type, which keeps decimals.
                        .Columns(RCol).CellType = GenCellType
                    Next

                    '座標
                    .Columns(.ColumnCount - 3).CellType = GenCellType
                    .Columns(.ColumnCount - 2).CellType = GenCellType
                    .Columns(.ColumnCount - 1).CellType = GenCellType

                    'DefName
                    For loopXCnt As Integer = 0 To PropStr.Length - 1
                        .ColumnHeader.Cells(0, loopXCnt).Text = PropStr(loopXCnt)
                    Next

                    'タイプ
                    Dim Cmb1 As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim TypeItems() As String = {"P", "PH", "PV", "PP", "PA", "PC", "PT", "PO",
                                                 "CC", "CM", "N", "NH", "NV", "NP", "NA", "NC", "NT", "NO", "CN"}
                    Cmb1.Items = TypeItems
                    Cmb1.ItemData = {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15", "16", "17", "18"}
                    ' The cell value is the ItemData string, not the shown code; picking "PA"
                    ' stores "4", so both arrays must stay the same length and order.
                    Cmb1.EditorValue = Spread.CellType.EditorValue.ItemData
                    ' Sized to the item count, so all 19 codes show without scrolling.
                    Cmb1.MaxDrop = TypeItems.Length
                    .Columns(0).CellType = Cmb1

                    .FrozenColumnCount = 3

                End With

                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' With two alternating styles, style 1 takes the tab's light yellow, so every
                ' second row is tinted.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor
            End With

        Catch ex As Exception
            Return "｢ライン｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

        ' An empty string means success; callers can tell it apart from the error text above.
        Return ""

    End Function

End Module
