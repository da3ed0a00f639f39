' Adds a curve-editing sheet to the Spread control passed in as an untyped object and sets it up.
' Option Strict Off lets the late-bound SprObj members resolve at run time. The new sheet becomes
' the active sheet, and every setting that follows applies to that sheet. The function returns an
' empty string on success or an error message on failure.
Option Strict Off
Option Explicit On

Imports BELVOZA.MdCase
Imports BELVOZA.MdFNC
Imports FarPoint.Win.Spread.CellType

Partial Module MdSprInit

#Region "カーブ編集初期処理"
    ''' <summary>
    ''' カーブ編集初期処理
    ''' </summary>
    Public Function SprInitEditCurve(ByVal SprObj As Object) As String
        ' Exceptions are not rethrown but returned as text, so callers must treat any non-empty
        ' result as a failure.
        Try
            ' The caption order fixes the column indexes used below: 6 to 10 are length and
            ' coordinate columns, 11 is trim, and the last three are the Y-axis components.
            Dim Caption() As String = {"TYPE",
                                        "ID",
                                        "PID",
                                        "カーブ1",
                                        "カーブ2",
                                        "ポイント",
                                        "長さ1/半径",
                                        "長さ2",
                                        "X座標",
                                        "Y座標",
                                        "Z座標",
                                        "トリム",
                                        "分割数",
                                        "Y軸X",
                                        "Y軸Y",
                                        "Y軸Z"
                                        }
            Dim TextCell As New TextCellType
            Dim NumberCell As New NumberCellType
            Dim GeneralCell As New GeneralCellType
            Dim ii As Integer

            NumberCell.DecimalPlaces = 0
            ' This format shows at least one and at most six decimals, so 12 displays as 12.0 and
            ' 1.2345678 as 1.234568.
            GeneralCell.FormatString = "0.0#####"

            With SprObj
                'シート数を設定
                .Sheets.Count += 1
                ' The added sheet is always the last one; with three existing sheets the count
                ' becomes 4 and the index 3.
                .ActiveSheetIndex = .Sheets.Count - 1
                .TabStrip.Sheets(.ActiveSheetIndex).BackColor = Color.LightYellow
                Dim objModel As FarPoint.Win.Spread.Model.DefaultSheetDataModel = CType(.ActiveSheet.Models.Data, FarPoint.Win.Spread.Model.DefaultSheetDataModel)

                With .ActiveSheet
                    .SheetName = "カーブ編集"                   'シート名称
                    .RowHeaderColumnCount = 1                  'RowHeader部の列数を設定
                    .ColumnHeaderRowCount = 1                  'Column Header部の行数を設定
                    .RowCount = 99999                          'シートの行数を設定
                    .ColumnCount = Caption.Length              '列数を設定
                    .RowHeader.Columns(0).Width = 40           'RowHeaderの列幅を設定
                    .RowHeader.Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center  'RowHeaderの文字セル位置
                    .ColumnHeader.Rows(-1).Height = 25
                    .Rows(-1).Height = 20
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                    .Columns(0).Visible = True               'ＴＹＰＥ列は非表示(Ｖ.１８．１０から表示)
                    .Columns(-1).Width = 70                     'すべてのセルの幅を設定
                    ' These per-column widths come after the Columns(-1) setting, so they override
                    ' the default width of 70.
                    .Columns(0).Width = 53                     'ＴＹＰＥ列の幅は可変にする
                    .Columns(1).Width = 60               'ＩＤ列の幅は可変にする
                    .Columns(11).Width = 80
                    .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                    .Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left    'TYPE列文字列位置を設定
                    .Columns(11).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left    'トリム列文字列位置を設定
                    ' パターンセルの設定
                    .Columns(-1).CellType = NumberCell

                    ' Columns 6 to 10 replace the integer-only NumberCell with GeneralCell so that
                    ' decimals are kept.
                    For ii = 6 To 10
                        .Columns(ii).CellType = GeneralCell
                    Next

                    ' With 16 captions these indexes are 13, 14 and 15, the Y-axis X, Y and Z
                    ' columns.
                    .Columns(.ColumnCount - 3).CellType = GeneralCell
                    .Columns(.ColumnCount - 2).CellType = GeneralCell
                    .Columns(.ColumnCount - 1).CellType = GeneralCell

                    For ii = 0 To Caption.Length - 1
                        .ColumnHeader.Cells(0, ii).Text = Caption(ii)
                    Next

                    Dim where_Things_Are As New ComboBoxCellType()
                    Dim ListOfThings() As String = {"PTR", "PEX", "PJO", "PFI", "PCH", "PBR",
                                                     "NTR", "NEX", "NJO", "NFI", "NCH", "NBR"}

                    With where_Things_Are
                        .Items = ListOfThings
                        ' Each code pairs with the item at the same position, from PTR→140 through
                        ' NBR→155. EditorValue.ItemData makes the cell store this code instead of
                        ' the displayed text.
                        .ItemData = New String() {140, 141, 142, 143, 144, 145,
                                                  150, 151, 152, 153, 154, 155}
                        .EditorValue = EditorValue.ItemData
                        .MaxDrop = ListOfThings.Length
                    End With

                    ' This combo box replaces the NumberCell that Columns(-1) gave column 0.
                    .Columns(0).CellType = where_Things_Are

                    ' Keeps TYPE, ID and PID visible during horizontal scrolling.
                    .FrozenColumnCount = 3

                End With

                'ALTERNATING ROW作成
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' Only the second of the two alternating styles takes the tab colour, so every
                ' other row is shaded light yellow.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip.Sheets(.ActiveSheetIndex).BackColor

            End With

            Return ""

        Catch ex As Exception
            ' The heading, exception message and stack trace are joined with line feeds.
            Return "｢カーブ編集｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
#End Region


End Module
