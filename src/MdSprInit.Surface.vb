' Appends a new sheet to the late-bound spread control and lays it out as 99999 rows by 216
' columns. The header row holds 18 fixed labelled columns, then 99 "ID" columns and 99 "分割数"
' columns. Cell types are applied broadly first and then overridden column by column, so the order
' of those assignments decides each column's final type. Returns an empty string on success and an
' error text otherwise, so callers must test the result rather than catch exceptions.
Imports GrapeCity.Spreadsheet
Imports FarPoint.Win.Spread

Partial Module MdSprInit
    Function SprInitSurface(ByVal SprObj As Object) As String
        Try
            Dim i As Integer
            ' Labels containing vbLf stack as several lines in one header cell, and the 40-unit
            ' header height set below makes room for them.
            Dim strCols = New String() _
            {"TYPE", "ID", "PID", "角度" & vbLf & "幅" & vbLf & "半径",
             "－" & vbLf & "高さ" & vbLf & "上面半径",
             "座標系", "X座標1", "Y座標1", "Z座標1", "X座標2", "Y座標2", "Z座標2", "X座標3", "Y座標3", "Z座標3", "X座標4", "Y座標4", "Z座標4"}
            Dim TextCol2 As New FarPoint.Win.Spread.CellType.TextCellType
            Dim NumCol As New FarPoint.Win.Spread.CellType.NumberCellType
            Dim GenCol As New FarPoint.Win.Spread.CellType.GeneralCellType
            Dim EndCol As Integer

            NumCol.DecimalPlaces = 0
            GenCol.FormatString = "0.0#####"
            With SprObj
                'スプレッドシートを追加
                .Sheets.Count += 1
                ' The new sheet must be made active before the ActiveSheet block below; otherwise
                ' the settings would land on whichever sheet was active before.
                .ActiveSheetIndex = .Sheets.Count - 1
                .TabStrip(.ActiveSheetIndex).BackColor = Color.LightCyan

                Dim DataModel As FarPoint.Win.Spread.Model.DefaultSheetDataModel

                DataModel = .ActiveSheet.Models.Data
                With .ActiveSheet
                    .SheetName = "サーフェイス"
                    '行・列の設定
                    .RowHeaderColumnCount = 1                        '行ヘッダー領域の列の数
                    .ColumnHeaderRowCount = 1                        '列ヘッダー領域の行の数
                    .RowCount = 99999
                    ' 18 labelled columns plus 198 gives 216, which exactly covers indices 0 to
                    ' 215 used by the two 99-column header loops below.
                    .ColumnCount = strCols.Length + 198
                    .Columns(-1).Width = 70
                    .Columns(0).Width = 53
                    .Columns(1).Width = 60
                    .Columns(5).Width = 50
                    .RowHeader.Columns(0).Width = 40
                    .RowHeader.Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                    .ColumnHeader.Rows(-1).Height = 40
                    .Rows(-1).Height = 20
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                    .Columns(-1).Width = 70
                    .Columns(0).Width = 40
                    .Columns(1).Width = 60
                    .Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                    ' Every column starts as a whole-number cell. Columns 3 to 17 are then
                    ' switched to the general type, and columns 5 and 0 later become combos.
                    .Columns(-1).CellType = NumCol
                    For col As Integer = 3 To 17
                        .Columns(col).CellType = GenCol
                    Next col
                    .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                    '見出しの設定
                    For i = 0 To strCols.Length - 1
                        .ColumnHeader.Cells(0, i).Text = strCols(i)
                    Next i
                    For index As Integer = 1 To 99 Step 1
                        EndCol = strCols.Length - 1 + index
                        ' With 18 labels, ID1 lands on column 18 and ID99 on column 116.
                        .ColumnHeader.Cells(0, strCols.Length - 1 + index).Text = "ID" + index.ToString()
                    Next
                    For index As Integer = 1 To 99 Step 1
                        ' 分割数1 lands on column 117 and 分割数99 on column 215, the last column.
                        EndCol = strCols.Length - 1 + index + 99
                        .ColumnHeader.Cells(0, EndCol).Text = "分割数" + index.ToString()
                    Next
                    'セルタイプ(コンボ)の挿入
                    '座標系
                    Dim cmb As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim Items() As String = {"直交", "円筒", "球"}
                    cmb.Items = Items
                    cmb.ItemData = {0, 1, 2}
                    ' The cell then holds the ItemData number rather than the text, e.g. choosing
                    ' 円筒 stores 1.
                    cmb.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    .Columns(5).CellType = cmb
                    'TYPE
                    Dim cmb1 As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim Items1() As String = {"BC", "BP", "BN", "BS", "C4", "AC", "RU", "EX", "ER", "SW", "PP", "CY", "NP"}
                    cmb1.Items = Items1
                    cmb1.ItemData = {80, 81, 91, 82, 100, 101, 102, 103, 104, 105, 106, 107, 126}
                    cmb1.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    cmb1.MaxDrop = Items1.Length
                    .Columns(0).CellType = cmb1
                    ' Freezing 18 columns keeps the labelled block visible while scrolling through
                    ' the 198 numbered columns.
                    .FrozenColumnCount = strCols.Length
                End With

                'FPUサポート関数の不具合で「オルタネート行」の設定に失敗する
                '----------------------------------------------------------------------------------
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' Every second row takes the tab's LightCyan, which gives two-colour row banding.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor
            End With

            SprInitSurface = ""

        Catch ex As Exception
            ' The message joins a fixed text, the exception message and the stack trace with line
            ' feeds.
            SprInitSurface = "｢サーフェイス｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
