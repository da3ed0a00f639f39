' Appends a new sheet to a FarPoint Spread control passed in as a late-bound object, and lays it
' out for editing surface records: a two-row column header, 115 columns, 99999 rows, cell types,
' drop-down lists and row shading. SprInitEditSurface makes the new sheet active first, so every
' later ActiveSheet reference configures that sheet. It returns an empty string on success, or an
' error message that includes the stack trace.
Partial Module MdSprInit
    ''' <summary>初期設定(｢サーフェイス編集｣シート) </summary>
    ''' <param name="SprObj">対象スプレッドオブジェクト</param>
    ''' <returns>エラーメッセージ</returns>
    Public Function SprInitEditSurface(ByVal SprObj As Object) As String

        ' Any exception becomes the returned message instead of being thrown. A sheet that was
        ' already appended stays on the control, partly configured.
        Try
            Dim i As Integer
            Dim j As Integer = 0


            ' sTitle1 and sTitle2 are paired by index, so both must keep the same length (12). An
            ' empty sTitle2 entry makes the sTitle1 title span both header rows.
            Dim sTitle1() As String = {"TYPE", "ID", "PID", "分割", _
                                       "削除1", "削除2", _
                                       "X座標1", "Y座標1", "Z座標1", _
                                       "X座標2", "Y座標2", "Z座標2"}
            Dim sTitle2() As String = {"", "", "", "", "投影方法", "", "ベクトルX1", "ベクトルY1", "ベクトルZ1", "ベクトルX2", "ベクトルY2", "ベクトルZ2"}
            Dim sTitle3() As String = {"分割数", "Y軸X", "Y軸Y", "Y軸Z"}

            Dim textType As New FarPoint.Win.Spread.CellType.TextCellType
            Dim numberType As New FarPoint.Win.Spread.CellType.NumberCellType
            Dim generalType As New FarPoint.Win.Spread.CellType.GeneralCellType

            With numberType
                .DecimalPlaces = 0
            End With
            With generalType
                .FormatString = "0.0#####"
            End With

            ''--------------------
            '' ｢サーフェイス編集｣シート
            ''--------------------
            With SprObj
                ' Adding one sheet and then selecting the last index makes the sheet just added
                ' the active one.
                .Sheets.Count = .Sheets.Count + 1
                .ActiveSheetIndex = .Sheets.Count - 1
                .TabStrip(.ActiveSheetIndex).BackColor = Color.LightCyan


                Dim dataModel As FarPoint.Win.Spread.Model.DefaultSheetDataModel
                dataModel = .ActiveSheet.Models.Data
                With .ActiveSheet
                    .SheetName = "サーフェイス編集"
                    .RowHeaderColumnCount = 1               '行ヘッダ列数
                    .ColumnHeaderRowCount = 2               '列ヘッダ行数
                    .RowCount = 99999
                    ' 12 fixed columns, plus ID1 to ID99 (99 columns), plus 4 trailing columns
                    ' gives 115 columns.
                    .ColumnCount = sTitle1.Length + 99 + sTitle3.Length
                    .RowHeader.Columns(0).Width = 40        '左端列幅
                    .RowHeader.Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                    .ColumnHeader.Rows(-1).Height = 25      '列ヘッダ行高さ
                    .Rows(-1).Height = 20                   '行高さ
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                    .Columns(0).Visible = True
                    .Columns(-1).Width = 70                 '標準幅
                    .Columns(0).Width = 53                  '幅
                    .Columns(1).Width = 60
                    .Columns(3).Width = 50
                    .Columns(4).Width = 100
                    .Columns(5).Width = 100

                    .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                    .Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                    .Columns(3).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                    .Columns(4).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                    .Columns(5).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                    .Columns(-1).CellType = numberType
                    For i = 6 To 11                         '小数点書式
                        .Columns(i).CellType = generalType
                    Next
                    ' The last three columns (112 to 114, "Y軸X" to "Y軸Z") show decimals. Column
                    ' 111 ("分割数") keeps the integer number type.
                    .Columns(.ColumnCount - 3).CellType = generalType
                    .Columns(.ColumnCount - 2).CellType = generalType
                    .Columns(.ColumnCount - 1).CellType = generalType
                    'タイトル第1行
                    For i = 0 To sTitle1.Length - 1
                        .ColumnHeader.Cells(0, i).Text = sTitle1(i)
                        .ColumnHeader.Cells(1, i).Text = sTitle2(i)
                        If sTitle2(i).Length = 0 Then
                            ' Columns 0 to 3 and column 5 get a span across both header rows.
                            ' Column 4 and columns 6 to 11 show their second-row text instead.
                            .Models.ColumnHeaderSpan.Add(0, i, 2, 1)
                        End If
                    Next
                    'タイトル第2行
                    j = sTitle1.Length - 1
                    ' j starts at 11 and is incremented before each use, so ID1 to ID99 fill
                    ' columns 12 to 110. The next loop continues at 111 to 114.
                    For i = 1 To 99
                        j = j + 1
                        .ColumnHeader.Cells(0, j).Text = "ID" & i.ToString
                        .Models.ColumnHeaderSpan.Add(0, j, 2, 1)
                    Next
                    'タイトル第3行
                    For i = 0 To sTitle3.Length - 1
                        j = j + 1
                        .ColumnHeader.Cells(0, j).Text = sTitle3(i)
                        .Models.ColumnHeaderSpan.Add(0, j, 2, 1)
                    Next
                    'TYPE
                    Dim cmbBox1 As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim strItems1() As String = {"CI", "SU", "PA", "PS", "EP", "PN", "EN"}
                    Dim strItemData1() As String = {CStr(160), CStr(161), CStr(162), CStr(166), CStr(167), CStr(176), CStr(177)}
                    With cmbBox1
                        .Items = strItems1
                        .ItemData = strItemData1
                        ' With ItemData as the editor value, the cell stores the code paired with
                        ' the chosen item, not its text. For example, choosing "SU" stores "161".
                        .EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                        ' MaxDrop equals the item count, so the whole list drops down without
                        ' scrolling.
                        .MaxDrop = strItems1.Length
                    End With
                    .Columns(0).CellType = cmbBox1

                    '分割
                    Dim cmbBox2 As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim strItems2() As String = {"なし", "あり"}
                    Dim strItemData2() As String = {CStr(0), CStr(1)}
                    With cmbBox2
                        .Items = strItems2
                        .ItemData = strItemData2
                        .EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                        .MaxDrop = strItems2.Length
                    End With
                    .Columns(3).CellType = cmbBox2

                    '投影方法
                    Dim cmbBox3 As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim strItems3() As String = {"なし", "面積小", "面積大", "重心X小", "重心X大", "重心Y小", "重心Y大", "重心Z小", "重心Z大"}
                    Dim strItemData3() As String = {CStr(0), CStr(1), CStr(2), CStr(11), CStr(12), CStr(21), CStr(22), CStr(31), CStr(32)}
                    With cmbBox3
                        .Items = strItems3
                        .ItemData = strItemData3
                        .EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                        .MaxDrop = strItems3.Length
                    End With
                    .Columns(4).CellType = cmbBox3
                    ' Both projection columns share one combo cell type, so changing its items
                    ' affects both columns.
                    .Columns(5).CellType = cmbBox3


                    ' Columns 0 to 14 stay fixed while scrolling: the 12 attribute columns plus
                    ' ID1 to ID3.
                    .FrozenColumnCount = 15
                End With

                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' With two alternating row styles, every second row takes the tab colour (light
                ' cyan). The rows between keep the default background.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor
            End With

            ' An empty string signals success to the caller.
            SprInitEditSurface = ""
        Catch ex As Exception
            SprInitEditSurface = "｢サーフェイス編集｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
