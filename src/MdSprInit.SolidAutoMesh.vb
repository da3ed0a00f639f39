' Appends a new last sheet to a spread control and lays it out as a twelve-column entry grid:
' sizes, alignments and number formats, a two-row column header with merged cells, drop-down lists
' for several columns, and alternating row colouring. The control is passed as Object and reached
' by late binding, which Option Strict Off permits. The function returns an empty string on
' success, or an error text with the exception message and stack trace, so the caller must check
' the result.
Option Strict Off
Option Explicit On

Partial Module MdSprInit

    ''' <summary>
    ''' SprObj must expose Sheets, ActiveSheetIndex and TabStrip as a spread control does, since
    ''' these members are called on it without a type check.
    ''' </summary>
    Public Function SprInitSolidAutoMesh(ByVal SprObj As Object) As String
        Try

            '○シート作成
            Dim MyHeaderStr As String() = New String() {"TYPE", "ID", "最初のID", "最後のID", "IDの増分",
                                                        "要素タイプ", "表面メッシュ", "4面体" & ControlChars.Lf & "生成比", "平面要素" & ControlChars.Lf & "チェック",
                                                        "平面要素" & ControlChars.Lf & "削除", "中間ノード", ""}
            '2行目
            Dim MyHeaderStr2 As String() = New String() {"", "", "", "", "",
                                                         "", "", "", "", "",
                                                         "ジオメトリ" & ControlChars.Lf & "上に移動", "ねじれ角"}
            ' One instance of each cell type is shared by every column it is assigned to.
            Dim MyText As New FarPoint.Win.Spread.CellType.TextCellType
            Dim MyNumber As New FarPoint.Win.Spread.CellType.NumberCellType
            Dim MyGeneral As New FarPoint.Win.Spread.CellType.GeneralCellType

            MyNumber.DecimalPlaces = 0
            MyGeneral.FormatString = "0.0#####"
            With SprObj
                '最後にシートを追加
                .Sheets.Count = .Sheets.Count + 1
                '最後のシートにする
                .ActiveSheetIndex = .Sheets.Count - 1
                ' This tab colour is read back later as the colour of alternate rows, so changing
                ' it here changes both.
                .TabStrip(.ActiveSheetIndex).BackColor = System.Drawing.Color.LightPink
                '各色を設定
                Dim MyData As FarPoint.Win.Spread.Model.DefaultSheetDataModel = .ActiveSheet.Models.Data
                With .ActiveSheet
                    .SheetName = "ソリッドオートメッシュ"
                    .RowHeaderColumnCount = 1
                    .ColumnHeaderRowCount = 2
                    .RowCount = 99999
                    ' The column count comes from the first header array, and the second-row loop
                    ' indexes the same columns, so both arrays must stay the same length (12).
                    .ColumnCount = MyHeaderStr.Length
                    .RowHeader.Columns(0).Width = 40
                    .RowHeader.Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                    .ColumnHeader.Rows(-1).Height = 25
                    .Rows(-1).Height = 20
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                    .Columns(0).Visible = False
                    ' Index -1 applies to all columns, so the all-column width comes first and the
                    ' per-column widths after it override it; alignment and cell type follow the
                    ' same order.
                    .Columns(-1).Width = 70
                    .Columns(0).Width = 53
                    .Columns(1).Width = 60
                    .Columns(5).Width = 85
                    .Columns(6).Width = 100
                    .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                    .Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                    .Columns(-1).CellType = MyNumber
                    '右詰め指定
                    For ii As Integer = 5 To 11
                        ' Columns 7 and 11 get the general format with one to six decimals; the
                        ' other columns in 5 to 10 are left-aligned, and 5, 6, 8, 9 and 10 later
                        ' receive combo cell types that replace the integer type.
                        If ii = 7 OrElse ii = 11 Then
                            .Columns(ii).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                            .Columns(ii).CellType = MyGeneral
                        Else
                            .Columns(ii).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                        End If
                    Next ii
                    '1行目にヘッダー文字列設定とセル結合
                    For ii As Integer = 0 To MyHeaderStr.Length - 1
                        ' Under Option Strict Off the length converts to Boolean, so any non-empty
                        ' text counts as true.
                        If MyHeaderStr(ii).Length Then
                            .ColumnHeader.Cells(0, ii).Text = MyHeaderStr(ii)
                            Dim mySpanColCount As Integer = 1
                            ' Counts the empty entries right after column ii; stopping at Length -
                            ' 2 keeps ij + 1 inside the array. Example: at ii = 10 the entry at 11
                            ' is empty, so the span becomes 2.
                            For ij As Integer = ii To MyHeaderStr.Length - 2
                                If MyHeaderStr(ij + 1).Length Then
                                    Exit For
                                End If
                                mySpanColCount += 1
                            Next ij
                            '結合対象がある場合
                            If mySpanColCount <> 1 Then
                                ' Merges header row 0 from column ii across mySpanColCount
                                ' columns.
                                .Models.ColumnHeaderSpan.Add(0, ii, 1, mySpanColCount)
                            End If
                        End If
                    Next ii
                    '2行目にヘッダー文字列設定とセル結合
                    For ii As Integer = 0 To MyHeaderStr2.Length - 1
                        ' A column with no second-row text has its first-row cell merged down both
                        ' header rows. Columns 10 and 11 keep their own second-row text under the
                        ' shared first-row cell.
                        If MyHeaderStr2(ii).Length = 0 Then
                            .Models.ColumnHeaderSpan.Add(0, ii, 2, 1)
                        Else
                            .ColumnHeader.Cells(1, ii).Text = MyHeaderStr2(ii)
                        End If
                    Next ii

                    ' The first two columns stay fixed when scrolling horizontally; column 0 is
                    ' hidden, so only the ID column shows.
                    .FrozenColumnCount = 2
                    Dim MyCombo As New FarPoint.Win.Spread.CellType.ComboBoxCellType

                    Dim StrList9() As String = New String() {"4面体(線形)", "4面体(二次)",
                                                             "6面体(線形)", "6面体(二次)"}
                    ' The integer literals become strings because implicit conversion is allowed.
                    Dim StrList9Data() As String = New String() {4, 5,
                                                                 6, 7}
                    MyCombo.Items = StrList9
                    MyCombo.ItemData = StrList9Data
                    ' With ItemData as the editor value, the cell stores the matching ItemData
                    ' entry rather than the displayed text.
                    MyCombo.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    ' The drop-down height equals the item count, so every item is visible without
                    ' scrolling.
                    MyCombo.MaxDrop = StrList9.Length
                    .Columns(5).CellType = MyCombo
                    ' A fresh combo instance is needed because each column keeps a reference to
                    ' its cell type; refilling the same object would change the list in column 5.
                    MyCombo = New FarPoint.Win.Spread.CellType.ComboBoxCellType

                    Dim StrList10() As String = New String() {"4面体生成", "表面メッシュのみ"}
                    Dim StrList10Data() As String = New String() {0, 1}
                    MyCombo.Items = StrList10
                    MyCombo.ItemData = StrList10Data
                    MyCombo.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    MyCombo.MaxDrop = StrList10.Length
                    .Columns(6).CellType = MyCombo
                    MyCombo = New FarPoint.Win.Spread.CellType.ComboBoxCellType

                    Dim StrList12() As String = New String() {"なし", "あり"}
                    Dim StrList12Data() As String = New String() {0, 1}
                    MyCombo.Items = StrList12
                    MyCombo.ItemData = StrList12Data
                    MyCombo.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    MyCombo.MaxDrop = StrList12.Length
                    .Columns(8).CellType = MyCombo
                    MyCombo = New FarPoint.Win.Spread.CellType.ComboBoxCellType

                    Dim StrList13() As String = New String() {"なし", "削除"}
                    Dim StrList13Data() As String = New String() {0, 1}
                    MyCombo.Items = StrList13
                    MyCombo.ItemData = StrList13Data
                    MyCombo.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    MyCombo.MaxDrop = StrList13.Length
                    .Columns(9).CellType = MyCombo
                    MyCombo = New FarPoint.Win.Spread.CellType.ComboBoxCellType

                    Dim StrList11() As String = New String() {"オフ", "オン"}
                    Dim StrList11Data() As String = New String() {0, 1}
                    MyCombo.Items = StrList11
                    MyCombo.ItemData = StrList11Data
                    MyCombo.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    MyCombo.MaxDrop = StrList11.Length
                    .Columns(10).CellType = MyCombo
                End With

                ' With two alternating row styles, style 1 colours every second row.
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor
            End With
            Return ""
        Catch ex As Exception
            ' Any sheet already appended before the exception stays in the control.
            Return "｢ソリッドオートメッシュ｣シートの作成で予期しないエラーが発生しました。" & ControlChars.Lf & ex.Message & ControlChars.Lf & ex.StackTrace
        End Try
    End Function
End Module
