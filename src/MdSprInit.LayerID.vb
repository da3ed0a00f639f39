' Adds a new sheet named "レイヤ設定" to the Spread control passed in as an Object and sets its size,
' headers, cell types and colours. The first column gets a P/C/S drop-down. The other columns
' default to whole-number cells, headed by the three fixed titles followed by ID1 through ID99.
' Errors are returned as a message string rather than thrown, so callers must treat any non-empty
' result as failure. Option Strict Off lets the member calls on SprObj resolve at run time.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model

Partial Module MdSprInit
    '----------------------------------------------------------------------------------
    'UI/ｺｰﾄﾞ:ｺｰﾄﾞ
    '機能  :「レイヤ設定」シートを作成する
    '返り値:成功 = "", 失敗 = エラーメッセージ
    '備考  :
    '----------------------------------------------------------------------------------
    Public Function SprInitLayerID(ByVal SprObj As Object) As String

        Try
            '見出し項目
            Dim buf() As String = New String() {"TYPE", "ID", "LAYER"}

            'セルタイプ
            Dim sprtxt As FarPoint.Win.Spread.CellType.TextCellType = New FarPoint.Win.Spread.CellType.TextCellType
            ' DecimalPlaces 0 makes the shared number type accept whole numbers only.
            Dim sprnum As FarPoint.Win.Spread.CellType.NumberCellType = New FarPoint.Win.Spread.CellType.NumberCellType
            sprnum.DecimalPlaces = 0

            With SprObj
                'シート数をセット
                .Sheets.Count += 1
                ' The sheet just added is the last one, so it becomes active and every later
                ' ActiveSheet setting applies to it.
                .ActiveSheetIndex = .Sheets.Count - 1
                .TabStrip(.ActiveSheetIndex).BackColor = System.Drawing.Color.LightBlue

                Dim dm As FarPoint.Win.Spread.Model.DefaultSheetDataModel = .ActiveSheet.Models.Data

                With .ActiveSheet
                    'シート名
                    .SheetName = "レイヤ設定"
                    'サイズ
                    .RowHeaderColumnCount = 1
                    .ColumnHeaderRowCount = 1
                    .RowCount = 999
                    ' 3 headings plus 99 ID columns gives 102 columns.
                    .ColumnCount = buf.Length + 99

                    .RowHeader.Columns(0).Width = 40
                    .RowHeader.Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                    .ColumnHeader.Rows(-1).Height = 25
                    .Rows(-1).Height = 20
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                    .Columns(-1).Width = 70
                    .Columns(0).Width = 40
                    .Columns(1).Width = 60
                    ' Index -1 applies to every column; column 0 is overridden with the combo type
                    ' below.
                    .Columns(-1).CellType = sprnum
                    .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                    .Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left

                    '見出し設定
                    For intCnt = 0 To buf.Length - 1

                        .ColumnHeader.Cells(0, intCnt).Text = buf(intCnt)
                        .AddColumnHeaderSpanCell(0, intCnt, 2, 1)

                    Next

                    'タイプのリストボックス
                    Dim cbtType As FarPoint.Win.Spread.CellType.ComboBoxCellType = New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim TmpItems() As String = New String() {"P", "C", "S"}
                    cbtType.Items = TmpItems
                    ' With EditorValue set to ItemData, choosing "C" stores 3 in the cell rather
                    ' than the text.
                    cbtType.ItemData = New String() {2, 3, 4}
                    cbtType.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    cbtType.MaxDrop = TmpItems.Length
                    .Columns(0).CellType = cbtType

                    'ID列の見出し
                    Dim intCol As Integer = buf.Length - 1
                    ' intCol starts at 2, so ID1 lands in column 3 and ID99 in column 101, the
                    ' last column.
                    For intID As Integer = 1 To 99

                        intCol += 1
                        .ColumnHeader.Cells(0, intCol).Text = "ID" & intID.ToString.Trim

                    Next

                    ' Five frozen columns keep TYPE, ID, LAYER, ID1 and ID2 in view while
                    ' scrolling.
                    .FrozenColumnCount = 5
                End With

                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' Every second row takes the tab's light blue.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor
            End With

            SprInitLayerID = ""
            Exit Function

        Catch ex As Exception

            ' The message carries the exception text and stack trace for the caller to show.
            SprInitLayerID = "｢レイヤ設定｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace

        End Try

    End Function


End Module
