' Builds the beam-property editing sheet on a Spread control. SprInitEditPBar appends a sheet and
' lays out four identifying columns followed by sixteen section-property columns. It fills the
' TYPE column's drop-down from base types plus user and JIS bar data loaded through MdExcelTable.
' Errors come back as a message string instead of an exception, and an empty string means success.
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread

Partial Public Class FrmEditProperty
    Inherits System.Windows.Forms.Form

    '==========================================================================================================
    '梁プロパティについて
    '==========================================================================================================
    Private Const EDITSHEET_NAME_PBAR As String = "梁プロパティ"

    ' 【説明】
    '   ｢梁プロパティ｣設定用のシートをセットする
    ' 【引数】
    '   SprObj : スプレッドオブジェクト
    ' 【戻り値】
    '   エラーメッセージ
    Public Function SprInitEditPBar(ByVal SprObj As Object) As String
        Try
            Dim errmsg As String = ""

            Dim ColHeaderText() As String = {"PID", "タイトル", "MID", "TYPE"}
            Dim buf() As String = {"断面積", "断面二次Iz", "断面二次Iy", "ねじり定数", "NSM", "C1", "C2", "D1", "D2", "E1", "E2", "F1", "F2", "K1", "K2", "I12"}
            Dim curColIdx As Integer = 0
            Dim TextType As TextCellType = New TextCellType
            Dim NumType As NumberCellType = New NumberCellType
            Dim ExponentType As GeneralCellType = New GeneralCellType
            Dim ToleranceType As GeneralCellType = New GeneralCellType
            NumType.DecimalPlaces = 0
            ToleranceType.FormatString = "0.0#####"
            ExponentType.FormatString = "0.0#####E+00"

            With SprObj
                ' Appending a sheet and then making the last index active means every later
                ' .ActiveSheet and .ActiveSheetIndex reference targets the new sheet, not
                ' whichever sheet was active before.
                .Sheets.Count += 1
                .ActiveSheetIndex = .Sheets.Count - 1
                .TabStrip(.ActiveSheetIndex).BackColor = Color.LightGray

                With .ActiveSheet
                    .SheetName = EDITSHEET_NAME_PBAR
                    .RowHeaderColumnCount = 1        '..項目数(ColHeaderText.Length)+1 列目の幅は無視されます
                    .ColumnHeaderRowCount = 2        '..値とテーブル
                    .RowCount = 999 '..データエリアの最大
                    ' Four fixed columns plus sixteen property columns gives 20 columns, indices 0
                    ' to 19.
                    .ColumnCount = ColHeaderText.Length + buf.Length
                    .RowHeader.Columns(0).Width = 40  '..列のため列数分指定が必要
                    '..ヘッダー                               列数
                    .ColumnHeader.Columns(-1).HorizontalAlignment = CellHorizontalAlignment.Center
                    .ColumnHeader.Rows(-1).Height = 25
                    .Columns(-1).HorizontalAlignment = CellHorizontalAlignment.Right   '..SPREADV10～

                    .Columns(1).HorizontalAlignment = CellHorizontalAlignment.Left
                    .Columns(0).CellType = NumType
                    ' Index -1 applies to every column, so this 60 width must come before the
                    ' column 1 and column 3 widths, or it would overwrite them.
                    .Columns(-1).Width = 60
                    .Columns(1).CellType = TextType
                    .Columns(1).Width = 190

                    .Columns(2).CellType = NumType
                    .Columns(3).CellType = TextType
                    .Columns(3).Width = 130
                    .Columns(3).HorizontalAlignment = CellHorizontalAlignment.Left

                    ' Columns 3 onward get plain text cells, but column 3 is replaced later by the
                    ' combo box.
                    For idx As Integer = 3 To .ColumnCount - 1
                        .Columns(idx).CellType = TextType
                    Next idx
                    '..行の高さ等
                    .Rows(-1).Height = 25
                    .Rows(-1).VerticalAlignment = CellVerticalAlignment.Center
                    '..ヘッダーの縦位置等
                    For idx As Integer = 0 To ColHeaderText.Length - 1
                        .ColumnHeader.Cells(0, idx).Text = ColHeaderText(idx)
                        .ColumnHeader.Cells(1, idx).Text = ""
                        ' Each of the four identifying headers spans both header rows, so the
                        ' blank second-row text sits under the span.
                        .Models.ColumnHeaderSpan.Add(0, idx, 2, 1)
                    Next

                    ' Starting at 3 and incrementing before use places the first property at
                    ' column 4; e.g. idx 15 lands on column 19 with the labels I12 and DIM16.
                    curColIdx = ColHeaderText.Length - 1

                    '断面プロパティ
                    For idx As Integer = 0 To buf.Length - 1
                        curColIdx = curColIdx + 1
                        .ColumnHeader.Cells(0, curColIdx).Text = buf(idx)
                        .ColumnHeader.Cells(1, curColIdx).Text = "DIM" & (idx + 1).ToString.Trim
                    Next

                    '<データ無し時の処理追加>
                    'U/Jデータの取込はここで行っている
                    'データ無しであればそれぞれのデータタイプが入る
                    'つまり、初期値 = データタイプ
                    errmsg = MdExcelTable.GetFileBarUserData(FileBarPropUser)
                    ' A load failure is returned unchanged, and the combo box setup below is
                    ' skipped.
                    If errmsg.Length <> 0 Then
                        Return errmsg
                    End If
                    errmsg = MdExcelTable.GetFileBarJisData(FileBarPropJis)
                    If errmsg.Length <> 0 Then
                        Return errmsg
                    End If

                    '【コンボボックス】(ComboBoxCellTypeより引用)
                    Dim c As ComboBoxCellType = New ComboBoxCellType
                    ' Sized for the base types plus both loaded lists, whose arrays are read from
                    ' index 1. With 2 base types, 3 user entries and 1 JIS entry, strs holds 6
                    ' items at indices 0 to 5, and the U and J prefixes tell the sources apart.
                    Dim strs(PbarType.Length + numBarJisData + numBarUserData - 1) As String
                    Dim i As Integer = -1
                    For idx As Integer = 0 To PbarType.Length - 1
                        i = i + 1
                        strs(i) = PbarType(idx)
                    Next
                    For idx As Integer = 1 To numBarUserData
                        i = i + 1
                        strs(i) = "U" & BarUserData(idx).Type
                    Next
                    For idx As Integer = 1 To numBarJisData
                        i = i + 1
                        strs(i) = "J" & BarJisData(idx).type
                    Next
                    c.Items = strs
                    c.MaxDrop = 30
                    .Columns(3).CellType = c

                    ' Freezing five columns keeps PID, タイトル, MID, TYPE and the 断面積 column in view
                    ' while scrolling sideways.
                    .FrozenColumnCount = 5
                End With

                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' Every second row takes the tab's light gray colour.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor
            End With

            Return ""
        Catch ex As Exception
            ' Exceptions are not rethrown; they are reported as text, with the message and stack
            ' trace on separate lines.
            Return "｢梁プロパティ｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Class
