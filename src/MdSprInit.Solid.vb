' Appends a sheet named ソリッド to a Spread control passed late-bound, makes it the active sheet, and
' sets its two-row column header, widths, alignments, cell types, combo lists, frozen columns and
' alternating row colour. Header text comes from two parallel 20-element arrays in which the same
' index means the same column. Empty titles in the first row are merged into the nearest preceding
' title, and empty titles in the second row make the first-row cell span both rows. Ninety-nine DV
' columns follow the titled ones. Option Strict Off is required because every call on SprObj is
' late-bound on Object.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread

Partial Module MdSprInit

    '''=========================================================================
    ''' <summary>ソリッドデータスプレッドを初期化</summary>
    ''' <param name="SprObj">スプレッドオブジェクト</param>
    ''' <returns>終了コード（"":正常終了 それ以外:異常終了）</returns>
    '''=========================================================================
    Public Function SprInitSolid(ByVal SprObj As Object) As String

        ' Any exception, including a late-bound member missing on SprObj, becomes the returned
        ' message instead of propagating. A sheet that was added before the failure stays in the
        ' control.
        Try
            ' スプレッドに設定する配列を宣言
            Dim ColTitleStr() As String
            ' Second header row, indexed in step with ColTitleStr.
            Dim ColTitle2Str() As String
            Dim CellType As FarPoint.Win.Spread.CellType.TextCellType
            Dim CellType2 As FarPoint.Win.Spread.CellType.NumberCellType
            Dim CellType3 As FarPoint.Win.Spread.CellType.GeneralCellType

            ' 列タイトルを定義
            ReDim ColTitleStr(19) ' 要素数を指定

            ColTitleStr(0) = "TYPE"
            ColTitleStr(1) = "ID"
            ColTitleStr(2) = "PID"
            ColTitleStr(3) = "操作"
            ColTitleStr(4) = "長さ/角度"
            ColTitleStr(5) = "方向"
            ColTitleStr(6) = "プリミティブ"
            ColTitleStr(7) = "座標系"
            ColTitleStr(8) = "深さ/角度/位置"
            ' An empty first-row title means the column is merged under the preceding non-empty
            ' title, so 8 to 10 sit under 深さ/角度/位置.
            ColTitleStr(9) = ""
            ColTitleStr(10) = ""
            ColTitleStr(11) = "基点"
            ColTitleStr(12) = ""
            ColTitleStr(13) = ""
            ColTitleStr(14) = "先端"
            ColTitleStr(15) = ""
            ColTitleStr(16) = ""
            ColTitleStr(17) = "サーフェイス" & vbLf & "ID"
            ColTitleStr(18) = "アクティブ" & vbLf & "ソリッドID"
            ColTitleStr(19) = "タイトル"

            ReDim ColTitle2Str(19) ' 要素数を指定

            ColTitle2Str(0) = ""
            ColTitle2Str(1) = ""
            ColTitle2Str(2) = ""
            ColTitle2Str(3) = ""
            ColTitle2Str(4) = ""
            ColTitle2Str(5) = ""
            ColTitle2Str(6) = ""
            ColTitle2Str(7) = ""
            ' Only columns 8 to 16 have second-row text, so only these keep two separate header
            ' rows.
            ColTitle2Str(8) = "深さ/角度" & vbLf & "P1/X"
            ColTitle2Str(9) = "Y"
            ColTitle2Str(10) = "Z"
            ColTitle2Str(11) = "P2/X"
            ColTitle2Str(12) = "Y"
            ColTitle2Str(13) = "Z"
            ColTitle2Str(14) = "P3/X"
            ColTitle2Str(15) = "Y"
            ColTitle2Str(16) = "Z"
            ColTitle2Str(17) = ""
            ColTitle2Str(18) = ""
            ColTitle2Str(19) = ""

            ' テキスト入力
            CellType = New FarPoint.Win.Spread.CellType.TextCellType

            ' 数値入力
            CellType2 = New FarPoint.Win.Spread.CellType.NumberCellType
            ' Integer display, used as the default type for every column and again for columns 17
            ' and 18.
            CellType2.DecimalPlaces = 0

            ' 一般入力
            CellType3 = New FarPoint.Win.Spread.CellType.GeneralCellType
            ' Shows at least one and at most six decimals: 5 is shown as 5.0, and 1.2345678 as
            ' 1.234568.
            CellType3.FormatString = "0.0#####"

            With SprObj

                ' シートを1つ追加
                .Sheets.Count = .Sheets.Count + 1

                ' 表示するシートを設定
                .ActiveSheetIndex = .Sheets.Count - 1

                ' This tab colour is reused for every second data row at the end of the method.
                With .TabStrip(.ActiveSheetIndex)
                    .BackColor = Color.LightSeaGreen
                End With

                Dim sheetModel As FarPoint.Win.Spread.Model.DefaultSheetDataModel
                sheetModel = .ActiveSheet.Models.Data

                With .ActiveSheet
                    ' 編集するシートを設定
                    .SheetName = "ソリッド"
                    .RowHeaderColumnCount = 1
                    ' Two header rows, one for each title array.
                    .ColumnHeaderRowCount = 2
                    ' 行数列数設定
                    .RowCount = 99999
                    ' 20 titled columns (0 to 19) plus 99 DV columns (20 to 118), 119 in all.
                    .ColumnCount = ColTitleStr.Length + 99

                    ' 行／列ヘッダーの整列
                    .RowHeader.Columns(0).Width = 40
                    .RowHeader.Columns(0).HorizontalAlignment = CellHorizontalAlignment.Center

                    ' 行／列の設定
                    .ColumnHeader.Rows(-1).Height = 25
                    ' Index -1 addresses every row or column, so it sets a default.
                    .Rows(-1).Height = 20
                    .Rows(-1).VerticalAlignment = CellVerticalAlignment.Center

                    ' Defaults come first and the specific indexes override them; reversing the
                    ' order would overwrite the specific widths.
                    .Columns(-1).Width = 70
                    .Columns(0).Width = 45
                    .Columns(1).Width = 60
                    .Columns(3).Width = 80
                    .Columns(4).Width = 50
                    .Columns(5).Width = 105
                    .Columns(6).Width = 95
                    .Columns(7).Width = 50

                    .Columns(-1).HorizontalAlignment = CellHorizontalAlignment.Right
                    .Columns(0).HorizontalAlignment = CellHorizontalAlignment.Left
                    .Columns(3).HorizontalAlignment = CellHorizontalAlignment.Left
                    .Columns(4).HorizontalAlignment = CellHorizontalAlignment.Left
                    .Columns(5).HorizontalAlignment = CellHorizontalAlignment.Left
                    .Columns(6).HorizontalAlignment = CellHorizontalAlignment.Left
                    .Columns(7).HorizontalAlignment = CellHorizontalAlignment.Left
                    .Columns(19).HorizontalAlignment = CellHorizontalAlignment.Left

                    ' Columns 1 to 6 and the DV columns keep this integer type. Columns 0 and 7
                    ' are replaced later by combo boxes.
                    .Columns(-1).CellType = CellType2
                    For ii As Integer = 8 To 16
                        .Columns(ii).CellType = CellType3
                    Next
                    .Columns(17).CellType = CellType2
                    .Columns(18).CellType = CellType2
                    .Columns(19).CellType = CellType

                    ' タイトル項目を初期表示
                    For ii As Integer = 0 To ColTitleStr.Length - 1
                        .ColumnHeader.Cells(0, ii).Text = ColTitleStr(ii)
                        .ColumnHeader.Cells(1, ii).Text = ColTitle2Str(ii)
                        ' An empty second-row title makes row 0 span 2 rows and 1 column, so
                        ' "TYPE" fills both header rows.
                        If ColTitle2Str(ii).Length = 0 Then
                            .Models.ColumnHeaderSpan.Add(0, ii, 2, 1)
                        End If

                        ' 結合
                        Dim count As Integer = 1
                        ' Counts the consecutive empty titles after ii, stopping at the first
                        ' non-empty one. The bound Length-2 keeps jj+1 inside the array. For ii=8,
                        ' columns 9 and 10 are empty and 11 is not, so count is 3.
                        For jj As Integer = ii To ColTitleStr.Length - 2
                            If ColTitleStr(jj + 1).Length = 0 Then
                                count += 1
                            Else
                                Exit For
                            End If
                        Next

                        ' A count of 1 means no empty title follows, so no horizontal merge is
                        ' made. For ii=8 the span covers row 0 across columns 8 to 10.
                        If count <> 1 Then
                            .Models.ColumnHeaderSpan.Add(0, ii, 1, count)
                        End If
                    Next

                    Dim nn As Integer
                    For ii As Integer = 1 To 99
                        nn = ColTitleStr.Length - 1 + ii
                        ' With Length 20 and ii from 1 to 99, the headers DV1 to DV99 land in
                        ' columns 20 to 118. Each one spans both header rows.
                        .ColumnHeader.Cells(0, ColTitleStr.Length - 1 + ii).Text = "DV" & ii.ToString
                        .Models.ColumnHeaderSpan.Add(0, ColTitleStr.Length - 1 + ii, 2, 1)
                    Next

                    Dim cellType4 As FarPoint.Win.Spread.CellType.ComboBoxCellType
                    cellType4 = New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    ' Labels shown in the TYPE column. The codes stored for them are set in
                    ' ItemData below.
                    Dim typeList1() As String = New String() {"PEX",    ' パーセント 梁外側 0mm以上
                                                              "PRE",    ' パーセント 梁内側 0mm以上
                                                              "PR",     ' パーセント 中立面 0mm以上
                                                              "NEX",    ' 正数で外側
                                                              "NRE"}    ' 正数で内側
                    cellType4.Items = typeList1
                    ' Codes match the labels by position: PEX is 130, PRE is 131, PR is 132, NEX
                    ' is 135 and NRE is 136.
                    cellType4.ItemData = New String() {CStr(130),
                                                       CStr(131),
                                                       CStr(132),
                                                       CStr(135),
                                                       CStr(136)}
                    ' The cell value becomes the ItemData code rather than the label, so choosing
                    ' "PR" stores "132".
                    cellType4.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    ' Five visible entries, so the whole list drops down without scrolling.
                    cellType4.MaxDrop = typeList1.Length
                    .Columns(0).CellType = cellType4

                    Dim cellType5 As FarPoint.Win.Spread.CellType.ComboBoxCellType
                    cellType5 = New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim typeList2() As String = New String() {"直交",
                                                              "円筒",
                                                              "球"
                                                              }
                    cellType5.Items = typeList2
                    ' 直交, 円筒 and 球 store 0, 1 and 2 in the coordinate-system column.
                    cellType5.ItemData = New String() {CStr(0),
                                                       CStr(1),
                                                       CStr(2)}
                    cellType5.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData

                    .Columns(7).CellType = cellType5

                    ' Columns 0 to 6 stay visible while scrolling, and 座標系 scrolls with the rest.
                    .FrozenColumnCount = 7
                End With

                ' With two alternating styles, index 1 styles every second row with the tab
                ' colour.
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor
            End With

            ' An empty string signals success to the caller.
            Return ""

        Catch ex As Exception
            ' Any non-empty result is a failure. It holds the message and the stack trace,
            ' separated by line feeds.
            Return "｢ソリッド｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
