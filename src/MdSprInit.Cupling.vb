' Builds a multi-point-constraint input sheet on the given spread control. It appends a new sheet,
' makes it the active sheet and gives it a yellow tab. It then sets up two header rows, 99999 rows
' and 13 columns, with cell formats, header spans and a combo box in the first column. Failures
' are not thrown to the caller: an empty string means success, and anything else is an error
' message.
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Partial Module MdSprInit
    ' ------------------------------------------------------------------------------------
    ' [機能説明]
    ' 多点拘束シートのスプレッドの初期化
    '
    ' [引数]
    '   Object型 SprObj：シート設定対象のスプレッド
    ' [戻り値] 空文字:正常終了   それ以外:エラーメッセージ
    ' ------------------------------------------------------------------------------------
    Public Function SprInitCupling(ByVal SprObj As Object) As String
        ' Any exception raised while building the sheet ends up in the returned message, so
        ' callers must check for an empty string.
        Try
            '一部のヘッダーカラム名
            Dim Coutitle As String() = {"TYPE", "ID", "MID", "スカラーID", "自由度", "ポイント/ライン/サーフェイス", "", "メイン節点", "", "", "追従節点", "", ""}
            ' This array must be as long as Coutitle because the title loop indexes both arrays up
            ' to Coutitle.Length - 1.
            Dim Coutitle2 As String() = {"", "", "", "", "", "メインID", "追従ID", "X座標値", "Y座標値", "Z座標値", "X座標値", "Y座標値", "Z座標値"}
            Dim vCellTypeText As New TextCellType
            Dim vCellTypeNum As New NumberCellType
            Dim vCellTypeCommon As New GeneralCellType

            ''セル型定数
            vCellTypeNum.DecimalPlaces = 0   '少数点以下桁数
            ' This format shows at least one and at most six decimals, for example 2 shows as
            ' "2.0" and 1.23456789 as "1.234568".
            vCellTypeCommon.FormatString = "0.0#####"

            With SprObj
                ' A new sheet is always appended and never reused. Making the last index active
                ' lets the following ActiveSheet and TabStrip calls target it.
                .Sheets.Count += 1
                .ActiveSheetIndex = .Sheets.Count - 1

                'タブストリップの色
                With .TabStrip(.ActiveSheetIndex)
                    .BackColor = Color.Yellow                  'タブストリップの背景色
                End With
                Dim SBook As Model.DefaultSheetDataModel
                SBook = SprObj.ActiveSheet.Models.Data

                'スプレッドのシートの設定
                With .ActiveSheet

                    .SheetName = "多点拘束"
                    .RowHeaderColumnCount = 1
                    .ColumnHeaderRowCount = 2
                    .RowCount = 99999
                    ' The title array sets the column count, so it is 13 here.
                    .ColumnCount = Coutitle.Length

                    '行ヘッダー設定
                    .RowHeader.Columns(0).Width = 40    '幅
                    .RowHeader.Columns(0).HorizontalAlignment = CellHorizontalAlignment.Center 'セルの位置

                    '列ヘッダー設定
                    .ColumnHeader.Rows(-1).Height = 25  '列ヘッダーの高さの設定
                    .Rows(-1).Height = 20               '行の高さの設定
                    .Rows(-1).VerticalAlignment = CellVerticalAlignment.Center

                    ''セル型定数
                    .Columns(-1).Width = 70
                    .Columns(0).Width = 40
                    .Columns(1).Width = 60
                    ' Every column is made numeric first, and later steps override this for column
                    ' 0 and the last six columns.
                    .Columns(-1).CellType = vCellTypeNum           '数値
                    .Columns(-1).HorizontalAlignment = CellHorizontalAlignment.Right    '水平方向（右寄せ）
                    .Columns(0).HorizontalAlignment = CellHorizontalAlignment.Left

                    '共通部
                    For i As Integer = Coutitle.Length - 6 To Coutitle.Length - 1
                        With .Columns(i)
                            .CellType = vCellTypeCommon
                        End With
                    Next i

                    'タイトル行表示
                    For i As Integer = 0 To Coutitle.Length - 1
                        With .ColumnHeader.Cells(0, i)
                            .Text = Coutitle(i)
                        End With
                        With .ColumnHeader.Cells(1, i)
                            .Text = Coutitle2(i)
                        End With
                        ' An empty second-row title merges the first-row cell down over both rows,
                        ' as for TYPE in column 0.
                        If Coutitle2(i).Length = 0 Then
                            .Models.ColumnHeaderSpan.Add(0, i, 2, 1)
                        End If
                        ' These merges are one row high: two columns for the IDs (5–6) and three
                        ' for each coordinate group (7–9 and 10–12).
                        If Coutitle(i) = "ポイント/ライン/サーフェイス" Then
                            .Models.ColumnHeaderSpan.Add(0, i, 1, 2)
                        ElseIf Coutitle(i) = "メイン節点" Or Coutitle(i) = "追従節点" Then
                            .Models.ColumnHeaderSpan.Add(0, i, 1, 3)
                        End If
                    Next i

                    'コンボボックス
                    Dim vCbl As New ComboBoxCellType
                    Dim List As String() = {"N", "P", "C", "S", "NP", "PN"}
                    vCbl.Items = List
                    ' ItemData pairs with Items by position, so N→1 and PN→12. With
                    ' EditorValue.ItemData, the cell value is this data, not the text that is
                    ' shown.
                    vCbl.ItemData = New String() {1, 2, 3, 4, 11, 12}
                    vCbl.EditorValue = EditorValue.ItemData
                    vCbl.MaxDrop = List.Length
                    ' This replaces the numeric cell type that column 0 received earlier.
                    .Columns(0).CellType = vCbl

                    'スプレッドのシートの設定
                End With

                '奇数行の色を変更します。
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' With two alternating-row styles, index 1 colours every second row with the tab's
                ' yellow.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor
            End With

            SprInitCupling = ""

        Catch ex As Exception
            ' The message includes the stack trace, so it can span several lines.
            SprInitCupling = "｢多点拘束｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
End Module
