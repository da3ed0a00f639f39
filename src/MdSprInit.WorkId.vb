' Adds a new sheet to a Spread control passed in late-bound and sets it up as the work-plane
' settings sheet. The sheet has three fixed columns (TYPE, ID, WID) followed by 99 columns headed
' ID1 to ID99. The function returns an empty string on success, or an error message if any step
' throws.
Imports FarPoint.Win.Spread

Partial Module MdSprInit

    Public Function SprInitWorkId(ByVal SprObj As Object) As String


        Try

            Dim WK_DAT(2) As String
            WK_DAT(0) = "TYPE"
            WK_DAT(1) = "ID"
            WK_DAT(2) = "WID"

            Dim p_Text As New FarPoint.Win.Spread.CellType.TextCellType
            Dim p_Num As New FarPoint.Win.Spread.CellType.NumberCellType
            Dim p_Gen As New FarPoint.Win.Spread.CellType.GeneralCellType


            p_Num.DecimalPlaces = 0


            With SprObj

                '***シート追加
                .Sheets.Count += 1
                ' The new last sheet is made active, so every later ActiveSheet and
                ' ActiveSheetIndex reference configures this sheet.
                .ActiveSheetIndex = .Sheets.Count - 1
                .TabStrip(.ActiveSheetIndex).BackColor = Color.LightBlue

                Dim WM As FarPoint.Win.Spread.Model.DefaultSheetDataModel = .ActiveSheet.Models.Data

                'シート
                With .ActiveSheet

                    .SheetName = "ワークプレーン設定"
                    .RowHeaderColumnCount = 1
                    .ColumnHeaderRowCount = 1

                    .RowCount = 999
                    ' 3 fixed columns plus 99 search columns gives 102 columns, indexes 0 to 101.
                    .ColumnCount = WK_DAT.Length + 99

                    '列の設定
                    .RowHeader.Columns(0).Width = 40
                    .RowHeader.Columns(0).HorizontalAlignment = CellHorizontalAlignment.Center
                    .ColumnHeader.Rows(-1).Height = 25


                    '行の設定
                    .Rows(-1).Height = 20
                    .Rows(-1).VerticalAlignment = CellVerticalAlignment.Center

                    .Columns(-1).Width = 70
                    .Columns(0).Width = 40
                    .Columns(1).Width = 60
                    ' Column-wide defaults come first so that the later per-column settings
                    ' override them; in the end only columns 1 and 2 keep this integer number
                    ' type.
                    .Columns(-1).CellType = p_Num
                    .Columns(-1).HorizontalAlignment = CellHorizontalAlignment.Right
                    .Columns(0).HorizontalAlignment = CellHorizontalAlignment.Left


                    For ii As Integer = 0 To WK_DAT.Length - 1
                        .ColumnHeader.Cells(0, ii).Text = WK_DAT(ii)
                        .AddColumnHeaderSpanCell(0, ii, 2, 1)
                    Next ii

                    'No．列をコンボボックスにする
                    Dim Gen As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim aAirList As String() = {"C", "S"}
                    Gen.Items = aAirList
                    ' Because EditorValue is ItemData, choosing "C" stores "3" in the cell and
                    ' choosing "S" stores "4".
                    Gen.ItemData = New String() {3, 4}
                    Gen.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    Gen.MaxDrop = aAirList.Length
                    .Columns(0).CellType = Gen

                    'タイトル部検索用番号入力
                    Dim ii_title As Integer = WK_DAT.Length - 1
                    For ii_t As Integer = 1 To 99
                        ii_title += 1
                        ' ii_title starts at 2 and is incremented before use, so ID1 lands in
                        ' column 3 and ID99 in column 101.
                        .ColumnHeader.Cells(0, ii_title).Text = "ID" & ii_t.ToString.Trim
                    Next ii_t


                    '間違い防止のため数値入力以外の部分は全てロック
                    For ll As Integer = 3 To .ColumnCount - 1
                        .Columns(ll).CellType = p_Gen
                    Next ll
                    ' Columns 0 to 2 (TYPE, ID, WID) stay in view while the ID columns scroll.
                    .FrozenColumnCount = 3

                End With


                ' With two row patterns, every second row takes the tab's light blue.
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                'シートの初期化
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor
            End With


            ' An empty string tells the caller the sheet was built without error.
            SprInitWorkId = ""

            Exit Function


        Catch ex As Exception

            SprInitWorkId = "｢ワークプレーン設定｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
            Exit Function

        End Try


    End Function


End Module
