' Builds and appends an "ID設定" spreadsheet sheet with seventeen titled columns, per-column cell
' types and two drop-down lists, then returns an empty string on success or an error text on
' failure. Each setting is first applied to every column through index -1, and later per-column
' calls override it, so the order of these calls decides each column's final format. The sheet
' object is passed in late-bound, and Option Strict Off is what allows both that and the Integer
' literals placed into String arrays below.
Option Strict Off
Option Explicit On
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread
Partial Module MdSprInit

    '=========================================================================================
    ' 機能：「ID設定」シートのスプレッド初期設定を行う
    ' 引数：
    '　　　　 ARG1 - 対象のスプレッド
    ' 戻値：エラーメッセージ（正常時は空文字）
    ' 備考：
    '=========================================================================================
    Public Function SprInitIdSet(ByVal SprObj As Object) As String

        ' Any exception is turned into a returned message rather than thrown, so callers must
        ' check for a non-empty result.
        Try

            'シートのタイトル
            Dim strTitle() As String = {"TYPE", "ID", "PID", "ID1", "ID2", "ID3", "X座標1", "Y座標1", "Z座標1", "X座標2", "Y座標2", "Z座標2", "リバース", "分割数", "Y軸X", "Y軸Y", "Y軸Z"}
            ' Declared but never assigned to a column, so text columns get no special type.
            Dim objTextType As New FarPoint.Win.Spread.CellType.TextCellType       'テキストタイプ

            Dim NumberCellType As New FarPoint.Win.Spread.CellType.NumberCellType
            Dim GeneralCellType As New FarPoint.Win.Spread.CellType.GeneralCellType
            Dim CellType1 As FarPoint.Win.Spread.CellType.ComboBoxCellType

            ' Zero decimals makes this the whole-number default that every column gets before
            ' overrides.
            NumberCellType.DecimalPlaces = 0
            ' Coordinate and axis columns show at least one and up to six decimals, e.g. 1 shows
            ' as 1.0 and 1.25 as 1.25.
            GeneralCellType.FormatString = "0.0#####"


            'シート追加
            With SprObj
                ' The new sheet is appended after any existing ones, and making it active lets the
                ' rest of the method reach it through ActiveSheet.
                .Sheets.Count = .Sheets.Count + 1
                .ActiveSheetIndex = .Sheets.Count - 1           'シートのインデックス
                .TabStrip(.ActiveSheetIndex).BackColor = System.Drawing.Color.LightPink

                Dim model As FarPoint.Win.Spread.Model.DefaultSheetDataModel = .ActiveSheet.Models.Data

                With .ActiveSheet

                    .SheetName = "ID設定"

                    .RowHeaderColumnCount = 1
                    .ColumnHeaderRowCount = 1

                    ' A fixed row count of 99999 gives room for data entry without adding rows
                    ' later.
                    .RowCount = 99999
                    .ColumnCount = strTitle.Length

                    '各スプレッドの設定値を初期化
                    .RowHeader.Columns(0).Width = 45
                    .RowHeader.Columns(0).HorizontalAlignment = CellHorizontalAlignment.Center
                    .ColumnHeader.Rows(-1).Height = 25                                       'ヘッダー行の高さ
                    .Rows(-1).Height = 20                                                    '行の高さ
                    .Rows(-1).VerticalAlignment = CellVerticalAlignment.Center

                    .Columns(0).Visible = True
                    ' Index -1 targets all columns, so the widths for columns 0 and 1 must come
                    ' after it to take effect.
                    .Columns(-1).Width = 70
                    .Columns(0).Width = 65                                                  'Typeカラムのみ幅を変更
                    .Columns(1).Width = 60                                                  'IDカラムのみ幅を変更

                    .Columns(-1).HorizontalAlignment = CellHorizontalAlignment.Right        '右揃え
                    .Columns(0).HorizontalAlignment = CellHorizontalAlignment.Left          '左揃え
                    .Columns(-1).CellType = NumberCellType

                    ' Columns 6 to 11 are the X/Y/Z pairs for points 1 and 2.
                    For i = 6 To 11
                        .Columns(i).CellType = GeneralCellType
                    Next

                    '「リバース」セルのコンボボックス定義

                    CellType1 = New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    With CellType1
                        Dim strItem(1) As String
                        strItem(0) = "なし"
                        strItem(1) = "あり"

                        .Items = strItem
                        ' With ItemData as the editor value, the cell stores "0" for なし and "1"
                        ' for あり instead of the shown text.
                        .ItemData = New String() {0, 1}
                        .EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    End With

                    ' With 17 columns, these indexes resolve to 12 (リバース), 14, 15 and 16 (Y軸X to
                    ' Y軸Z), which leaves 13 (分割数) as a whole number.
                    .Columns(.ColumnCount - 5).CellType = CellType1
                    .Columns(.ColumnCount - 3).CellType = GeneralCellType
                    .Columns(.ColumnCount - 2).CellType = GeneralCellType
                    .Columns(.ColumnCount - 1).CellType = GeneralCellType

                    '各カラムのタイトルを設定
                    For intCol As Integer = 0 To strTitle.Length - 1
                        .ColumnHeader.Cells(0, intCol).Text = strTitle(intCol)
                    Next intCol

                    '種類セルのコンボボックス定義

                    Dim typCelTyp As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    With typCelTyp

                        Dim typString() As String

                        typString = {"POCU", "POCUNE", "POCUCE", "POCUX1", "POCUX2", "POCUY1", "POCUY2", "POCUZ1", "POCUZ2", "POSU", "POSO", "CUN", "CUP", "CUCN", "CUCP", "CUNE", "CUSUN", "CUSUP", "CUSON", "CUSOP", "SUN", "SUP", "SUNE", "SUCU", "SUSUN", "SUSUP", "SUSUC", "SUSON", "SUSOP", "SUSOC", "SON", "SOP", "SONE", "SOCU", "SOSU", "SAPO", "SACU", "SASU", "SASO"}

                        .Items = typString

                        ' Each code pairs by position with the name above it, 39 each, so adding
                        ' or reordering a name requires the same change here.
                        .ItemData = New String() {600, 1600, 2600, 11600, 12600, 21600, 22600, 31600, 32600,
                                                  601, 602, 610, 611, 612, 613, 614, 615, 616, 617, 618, 620, 621, 622, 623, 624, 625, 626, 627, 628, 629, 630, 631, 632, 633, 634, 640, 641, 642, 643}

                        .EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                        ' Setting the drop height to the item count shows all 39 types without
                        ' scrolling.
                        .MaxDrop = typString.Length

                    End With
                    ' Set last, this replaces the number type that index -1 gave column 0.
                    .Columns(0).CellType = typCelTyp

                End With

                ' With two alternating styles, every second row takes the tab's pink as its
                ' background.
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor

            End With

            Return ""

        Catch ex As Exception
            Return "｢ID設定｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
