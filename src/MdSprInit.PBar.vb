' Adds a beam property sheet to a Spread control passed late-bound as Object, which Option Strict
' Off allows. It lays out five title columns followed by one column per section item, then loads
' user and JIS bar data and fills a type dropdown from the built-in types plus both lists. Any
' error becomes the returned message text, and an empty string means success.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType

Partial Module MdSprInit

    '-------------------------------------------------------------------------------
    ' 機能：梁プロパティシートの作成
    '
    ' 返値：エラーメッセージ
    '
    ' 備考：
    '-------------------------------------------------------------------------------
    Public Function SprInitPBar(SprObj As Object) As String

        Try

            Dim wMsg As String = ""

            Dim wTitles() As String = {"TYPE", "PID", "タイトル", "MID", "TYPE"}

            Dim wKoumoku() As String = {
                                        "断面積", "断面二次Iz", "断面二次Iy", "ねじり定数", "NSM",
                                        "C1", "C2", "D1", "D2", "E1", "E2", "F1", "F2", "K1", "K2",
                                        "I12"
                                        }

            Dim wCellNumber As NumberCellType
            Dim wCellText As TextCellType
            Dim wComboCell As ComboBoxCellType
            Dim wSingleR As GeneralCellType
            Dim wSingleF As GeneralCellType

            Dim wSource() As String

            Dim WW As Integer

            Dim wNum As Integer = 0

            wCellText = New TextCellType()

            wCellNumber = New NumberCellType()

            wSingleF = New GeneralCellType()

            wSingleR = New GeneralCellType()

            wCellNumber.DecimalPlaces = 0

            wSingleR.FormatString = "0.0#####"

            wSingleF.FormatString = "0.0#####E+00" '数値が範囲を超える時科学表示にする


            '==================================================================================================
            '---------------------------------------------------------------------
            '   シート追加
            '---------------------------------------------------------------------
            With SprObj

                ' The new sheet is appended and made active, so every later ActiveSheet and
                ' ActiveSheetIndex reference in this function targets it.
                .Sheets.Count = .Sheets.Count + 1
                .ActiveSheetIndex = .Sheets.Count - 1

                With .TabStrip(.ActiveSheetIndex)
                    .BackColor = Color.LightGray
                End With

                With .ActiveSheet
                    .SheetName = "梁プロパティ"

                    .RowHeaderColumnCount = 1 ' Loas/InactiveNumOf

                    .ColumnHeaderRowCount = 2

                    .RowCount = 999
                    ' Five title columns plus sixteen item columns give 21 columns, indices 0 to
                    ' 20.
                    .ColumnCount = wTitles.Length + wKoumoku.Length

                    .RowHeader.Columns(0).Width = 40

                    .ColumnHeader.Columns(-1).HorizontalAlignment = CellHorizontalAlignment.Center

                    .ColumnHeader.Rows(-1).Height = 25

                    .Columns(0).Visible = False

                    ' Index -1 applies a setting to every column, so these all-column settings
                    ' must come before the per-column overrides on columns 2 and 4 below.
                    .Columns(-1).HorizontalAlignment = CellHorizontalAlignment.Right

                    .Columns(2).HorizontalAlignment = CellHorizontalAlignment.Left
                    .Columns(1).CellType = wCellNumber
                    .Columns(-1).Width = 60

                    .Columns(2).CellType = wCellText
                    .Columns(2).Width = 190

                    .Columns(3).CellType = wCellNumber
                    .Columns(4).CellType = wCellText
                    .Columns(4).Width = 130
                    .Columns(4).HorizontalAlignment = CellHorizontalAlignment.Left

                    ' Columns 4 to 20 all become text cells, so item values are entered as text;
                    ' column 4 is replaced by the dropdown further down.
                    For ii As Integer = 4 To .ColumnCount - 1
                        .Columns(ii).CellType = wCellText
                    Next

                    .Rows(-1).Height = 25
                    .Rows(-1).VerticalAlignment = CellVerticalAlignment.Center

                    For ii As Integer = 0 To wTitles.Length - 1

                        .ColumnHeader.Cells(0, ii).Text = wTitles(ii)
                        .ColumnHeader.Cells(1, ii).Text = ""

                        ' Each title header spans both header rows, so the blank second-row text
                        ' stays hidden.
                        .Models.ColumnHeaderSpan.Add(0, ii, 2, 1)
                    Next


                    ' Starting at 4 puts the first item in column 5: item 0 goes to column 5 with
                    ' the sub-label DIM1, and item 15 goes to column 20 with DIM16.
                    wNum = wTitles.Length - 1

                    For ii As Integer = 0 To wKoumoku.Length - 1

                        wNum = wNum + 1

                        '   項目名
                        .ColumnHeader.Cells(0, wNum).Text = wKoumoku(ii)

                        .ColumnHeader.Cells(1, wNum).Text = "DIM" & (ii + 1).ToString.Trim
                    Next

                    ' If either loader fails, its message is returned at once, and the new sheet
                    ' stays added but without its dropdown or frozen columns.
                    wMsg = GetFileBarUserData(FileBarPropUser)
                    If wMsg.Length <> 0 Then
                        Return wMsg
                    End If

                    wMsg = GetFileBarJisData(FileBarPropJis)
                    If wMsg.Length <> 0 Then
                        Return wMsg
                    End If

                    wComboCell = New ComboBoxCellType()

                    ' The user and JIS arrays are read from index 1. With 3 built-in types, 2 user
                    ' entries and 4 JIS entries, the list holds 9 items at indices 0 to 8, in that
                    ' order.
                    ReDim wSource(PbarType.Length + numBarJisData + numBarUserData - 1)

                    WW = -1
                    For ii As Integer = 0 To PbarType.Length - 1
                        WW = WW + 1
                        wSource(WW) = PbarType(ii)
                    Next

                    For ii As Integer = 1 To numBarUserData
                        WW = WW + 1
                        ' The U and J prefixes keep user and JIS entries apart within the one
                        ' list.
                        wSource(WW) = "U" & BarUserData(ii).Type
                    Next

                    For ii As Integer = 1 To numBarJisData
                        WW = WW + 1
                        wSource(WW) = "J" & BarJisData(ii).type
                    Next

                    wComboCell.Items = wSource
                    wComboCell.MaxDrop = 30

                    .Columns(4).CellType = wComboCell

                    ' Freezing five columns keeps title columns 0 to 4 in view while scrolling
                    ' across the item columns.
                    .FrozenColumnCount = 5

                End With

                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2

                ' Every second row takes the tab's light gray, which gives striped rows.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor

            End With

            Return ""

        Catch ex As Exception
            ' The message and stack trace are joined with line feeds into the returned text
            ' instead of being rethrown.
            Return "｢梁プロパティ｣シートの作成で予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try


    End Function


End Module
