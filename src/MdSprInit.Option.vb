' Builds the option sheet of a FarPoint Spread control: it appends a sheet, labels sixteen rows
' with a two-level row header taken from two parallel label arrays, merges header and filler
' cells, and assigns general and combo-box cell types to the input cells. All work runs on the
' newly activated sheet, and the span and cell-type calls rely on RowCount and ColumnCount being
' set first. Errors are not thrown but returned as message text.
Partial Module MdSprInit
    ''' <summary>
    ''' SprObj is late-bound, so its members are resolved only at run time; the function returns an
    ''' empty string on success, otherwise a message carrying the exception text and stack trace.
    ''' </summary>
    Public Function SprInitOption(ByVal SprObj As Object) As String
        Try
            ' Used only for its ButtonColor, which paints the non-focusable filler cells so they
            ' stand apart from input cells.
            Dim Btn As New FarPoint.Win.Spread.CellType.ButtonCellType
            ' Group labels for row-header column 0; an empty entry means the row belongs to the
            ' group above, and the loop below merges it into that label.
            Dim Row1() As String = New String() {
"解析実行オプション",
"",
"節点の同一最大距離",
"",
"",
"",
"JIS断面特性",
"JIS断面特性数値丸め",
"",
"",
"",
"テキスト出力の書式",
"",
"",
"",
""}
            ' Item labels for row-header column 1; must be as long as Row1, since the loop indexes
            ' both with Row1's range, and an empty entry makes the group label span both header
            ' columns.
            Dim Row2() As String = New String() {
"DOSコマンド",
"パラメータ",
"二重節点",
"二重節点(角度)",
"剛体要素節点",
"多点拘束節点",
"",
"断面積",
"断面二次",
"出力位置",
"せん断面積係数",
"整数値の出力桁数",
"実数値の出力桁数",
"実数値小数部の出力桁数",
"指数付実数値の出力桁数",
"指数付実数値小数部の出力桁数"}


            Dim TextCell As New FarPoint.Win.Spread.CellType.TextCellType
            Dim NumCell As New FarPoint.Win.Spread.CellType.NumberCellType
            Dim GenCell As New FarPoint.Win.Spread.CellType.GeneralCellType
            NumCell.DecimalPlaces = 0
            ' Shows at least one and up to six decimals, e.g. 1 displays as "1.0".
            GenCell.FormatString = "0.0#####"

            With SprObj
                ' The sheet is appended and made active before anything else, because every later
                ' call goes through ActiveSheet.
                .Sheets.Count += 1
                .ActiveSheetIndex = .Sheets.Count - 1

            .TabStrip(.ActiveSheetIndex).BackColor = Color.LightSkyBlue
            Dim DataDefs As FarPoint.Win.Spread.Model.DefaultSheetDataModel = .ActiveSheet.Models.Data
            With .ActiveSheet
                .SheetName = "オプション"
                .RowHeaderColumnCount = 2
                .ColumnHeaderRowCount = 0

                ' Sixteen rows; the fixed row indices below, up to 15, depend on this count.
                .RowCount = Row1.Length
                .ColumnCount = 3
                .RowHeader.Columns(0).Width = 120
                .RowHeader.Columns(1).Width = 180
                .RowHeader.Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                .RowHeader.Columns(1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                .ColumnHeader.Rows(-1).Height = 25
                ' Index -1 addresses every row; the same holds for Columns(-1) below.
                .Rows(-1).Height = 25
                .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                .Columns(-1).Width = 90
                ' Must follow the all-column width, which would otherwise overwrite the 400.
                .Columns(2).Width = 400
                .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                ' Rows 0 and 1 hold free text, so they override the right alignment just set for
                ' all columns.
                .Cells(0, 0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                .Cells(1, 0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left

                ' Counts consecutive empty Row1 entries since the last non-empty label.
                Dim NoneSpanCount As Integer
                For i As Integer = 0 To Row1.Length - 1
                    .RowHeader.Cells(i, 0).Text = Row1(i)
                    .RowHeader.Cells(i, 1).Text = Row2(i)
                    If Row1(i).Length = 0 Then
                        NoneSpanCount = NoneSpanCount + 1
                    End If
                    If NoneSpanCount <> 0 Then
                        If i <> 0 Then
                            If Row1(i).Length <> 0 Then
                                ' A new label closes the previous group by merging its cell over
                                ' the empty rows; at i = 6 with rows 3-5 empty the span starts at
                                ' 6 - 3 - 1 = 2 and covers 4 rows.
                                .AddRowHeaderSpanCell(i - NoneSpanCount - 1, 0, NoneSpanCount + 1, 1)
                                NoneSpanCount = 0
                            End If
                        End If
                        If i = Row1.Length - 1 Then
                            ' The last group has no following label, so it is closed here; at i =
                            ' 15 with rows 12-15 counted the span starts at 15 - 4 = 11 and covers
                            ' 5 rows.
                            .AddRowHeaderSpanCell(i - NoneSpanCount, 0, NoneSpanCount + 1, 1)
                        End If
                    End If
                    If Row2(i).Length = 0 Then
                        ' Row 6 has no item label, so its group label fills both header columns.
                        .AddRowHeaderSpanCell(i, 0, 1, 2)
                    End If
                Next

                ' Rows 0 and 1 each become one input cell across all three columns.
                .AddSpanCell(0, 0, 1, 3)
                .AddSpanCell(1, 0, 1, 3)

                ' Column 1 of rows 2-6 is merged into a single non-focusable filler, leaving
                ' column 0 as the input for those rows.
                .AddSpanCell(2, 1, 5, 1)
                .Cells(2, 1).CanFocus = False
                .Cells(2, 1).BackColor = Btn.ButtonColor

                ' Rows 2-5 take numbers shown with the general format above.
                For i As Integer = 2 To 5
                    .Cells(i, 0).CellType = GenCell
                Next

                ' Column 2 is filler from row 2 to row 15, so only rows 0 and 1 use it.
                .AddSpanCell(2, 2, 14, 1)
                .Cells(2, 2).CanFocus = False
                .Cells(2, 2).BackColor = Btn.ButtonColor

                .AddSpanCell(11, 1, 5, 1)
                ' Properties are set on every cell in the range, including those hidden under the
                ' span.
                For i As Integer = 11 To 15
                    .Cells(i, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                    .Cells(i, 1).CanFocus = False
                    .Cells(i, 1).BackColor = Btn.ButtonColor
                Next

                Dim CmbNoneAngle As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                Dim CmbNoneAngItems() As String = New String() {"四捨五入", "切り捨て", "丸め無し"}
                ' With EditorValue set to ItemData, the cell value is the ItemData entry of the
                ' chosen item, not its text; the integers become strings in this String array, so
                ' choosing "切り捨て" stores "-1".
                CmbNoneAngle.ItemData = New String() {0, -1, 9}
                CmbNoneAngle.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                CmbNoneAngle.Items = CmbNoneAngItems
                ' A drop height equal to the item count shows the whole list without scrolling.
                CmbNoneAngle.MaxDrop = CmbNoneAngItems.Length
                ' Rows 7-10 of column 0 share one combo instance.
                For i As Integer = 7 To 10
                    .cells(i, 0).CellType = CmbNoneAngle
                Next

                Dim CmbTwoEleIdes As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                Dim CmbTwoEleIdeItems() As String = New String() {"データベース値", "計算値"}
                ' "データベース値" stores "-1" and "計算値" stores "0".
                CmbTwoEleIdes.ItemData = New String() {-1, 0}
                CmbTwoEleIdes.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                CmbTwoEleIdes.Items = CmbTwoEleIdeItems
                CmbTwoEleIdes.MaxDrop = CmbTwoEleIdeItems.Length
                .cells(6, 0).CellType = CmbTwoEleIdes

                Dim CmbNumCell1 As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                Dim CmbNumCell1Items() As String = New String() {"2桁", "3桁", "4桁", "5桁"}
                ' Rows 7-10 of column 1 get digit-count combos ranging 2-5, 2-5, 2-6 and 2-7; each
                ' stored value equals the digit count shown.
                CmbNumCell1.ItemData = New String() {2, 3, 4, 5}
                CmbNumCell1.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                CmbNumCell1.Items = CmbNumCell1Items
                CmbNumCell1.MaxDrop = CmbNumCell1Items.Length
                .cells(7, 1).CellType = CmbNumCell1

                Dim CmbNumCell2 As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                Dim CmbNumCell2Items() As String = New String() {"2桁", "3桁", "4桁", "5桁"}
                CmbNumCell2.ItemData = New String() {2, 3, 4, 5}
                CmbNumCell2.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                CmbNumCell2.Items = CmbNumCell2Items
                CmbNumCell2.MaxDrop = CmbNumCell2Items.Length
                .cells(8, 1).CellType = CmbNumCell2

                Dim CmbNumCell3 As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                Dim CmbNumCell3Items() As String = New String() {"2桁", "3桁", "4桁", "5桁", "6桁"}
                CmbNumCell3.ItemData = New String() {2, 3, 4, 5, 6}
                CmbNumCell3.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                CmbNumCell3.Items = CmbNumCell3Items
                CmbNumCell3.MaxDrop = CmbNumCell3Items.Length
                .cells(9, 1).CellType = CmbNumCell3

                Dim CmbNumCell4 As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                Dim CmbNumCell4Items() As String = New String() {"2桁", "3桁", "4桁", "5桁", "6桁", "7桁"}
                CmbNumCell4.ItemData = New String() {2, 3, 4, 5, 6, 7}
                CmbNumCell4.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                CmbNumCell4.Items = CmbNumCell4Items
                CmbNumCell4.MaxDrop = CmbNumCell4Items.Length
                .cells(10, 1).CellType = CmbNumCell4


                '整数値の出力桁数
                Dim CmbNumCell4_1 As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                ' Row 11 offers 3 to 10 digits, stored as the number itself.
                Dim CmbNumCell4_1Items() As String = New String() {"3桁", "4桁", "5桁", "6桁", "7桁", "8桁", "9桁", "10桁"}
                CmbNumCell4_1.ItemData = New String() {3, 4, 5, 6, 7, 8, 9, 10}
                CmbNumCell4_1.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                CmbNumCell4_1.Items = CmbNumCell4_1Items
                CmbNumCell4_1.MaxDrop = CmbNumCell4_1Items.Length
                .cells(11, 0).CellType = CmbNumCell4_1


                '実数の出力桁数
                Dim CmbNumCell5 As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                ' Row 12 offers 6 to 20 digits.
                Dim CmbNumCell5Items() As String = New String() {"6桁", "7桁", "8桁", "9桁", "10桁", "11桁", "12桁", "13桁", "14桁", "15桁", "16桁", "17桁", "18桁", "19桁", "20桁"}
                CmbNumCell5.ItemData = New String() {6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20}
                CmbNumCell5.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                CmbNumCell5.Items = CmbNumCell5Items
                CmbNumCell5.MaxDrop = CmbNumCell5Items.Length
                .cells(12, 0).CellType = CmbNumCell5

                '実数値小数部の出力桁数
                Dim CmbNumCell6 As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                ' Row 13 offers 1 to 8 digits.
                Dim CmbNumCell6Items() As String = New String() {"1桁", "2桁", "3桁", "4桁", "5桁", "6桁", "7桁", "8桁"}
                CmbNumCell6.ItemData = New String() {1, 2, 3, 4, 5, 6, 7, 8}
                CmbNumCell6.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                CmbNumCell6.Items = CmbNumCell6Items
                CmbNumCell6.MaxDrop = CmbNumCell6Items.Length
                .cells(13, 0).CellType = CmbNumCell6

                Dim CmbNumCell7 As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                ' Row 14 offers 8 to 20 digits.
                Dim CmbNumCell7Items() As String = New String() {"8桁", "9桁", "10桁", "11桁", "12桁", "13桁", "14桁", "15桁", "16桁", "17桁", "18桁", "19桁", "20桁"}
                CmbNumCell7.ItemData = New String() {8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20}
                CmbNumCell7.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                CmbNumCell7.Items = CmbNumCell7Items
                CmbNumCell7.MaxDrop = CmbNumCell7Items.Length
                .cells(14, 0).CellType = CmbNumCell7

                Dim CmbNumCell8 As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                ' Row 15 offers 1 to 8 digits.
                Dim CmbNumCell8Items() As String = New String() {"1桁", "2桁", "3桁", "4桁", "5桁", "6桁", "7桁", "8桁"}
                CmbNumCell8.ItemData = New String() {1, 2, 3, 4, 5, 6, 7, 8}
                CmbNumCell8.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                CmbNumCell8.Items = CmbNumCell8Items
                CmbNumCell8.MaxDrop = CmbNumCell8Items.Length
                .cells(15, 0).CellType = CmbNumCell8
            End With
            DataDefs = Nothing
        End With
            ' An empty string signals that the sheet was built without error.
            Return ""
        Catch ex As Exception
            ' Any failure during construction ends here, possibly leaving a partly configured
            ' sheet already added to SprObj.
            Return "｢オプション｣シートの作成で予期しないエラーが発生しました。" + vbLf + ex.Message + vbLf + ex.StackTrace
        End Try

    End Function


End Module
