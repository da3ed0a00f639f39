' Adds and configures a surface auto-mesh input sheet on a Spread control that is passed as a
' late-bound Object, which Option Strict Off allows because SprObj's members are resolved at run
' time. SprInitSurfaceAutoMesh appends a sheet and makes it active. It then sets the sheet's size,
' a two-row grouped column header, a cell type and drop-down list for each column, and alternating
' row colours. It returns an empty string on success or an error text built from the exception, so
' callers learn of failure from the return value rather than from a thrown exception.
Option Strict Off
Option Explicit On
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType

Partial Module MdSprInit

    Public Function SprInitSurfaceAutoMesh(ByVal SprObj As Object) As String

        Try
            Dim C, ColWidth As Integer

            ' Row-0 titles, one per column. An empty entry puts that column under the nearest
            ' non-empty title to its left. The array's length (29) also sets the sheet's column
            ' count.
            Dim Spr_Header1() As String = {"TYPE", "ID", "最初のID",
                                 "最後のID", "IDの増分", "要素タイプ", "メッシャー", "中間ノード", "", "",
                                 "スムージング", "", "", "オフセット", "", "マップドメッシュオプション", "", "", "", "",
                                 "", "", "", "その他のメッシングオプション", "", "", "", "", ""
                                }
            Const SprTitleColumn As Integer = 0

            ' Row-1 subtitles, indexed like Spr_Header1. An empty entry makes the row-0 title
            ' cover both header rows for that column. Both arrays must stay as long as the column
            ' count.
            Dim Spr_Header2() As String = {"", "", "", "", "", "", "", "ジオメトリ" & vbLf & "上に移動", "ねじれ角", "エッジノード" & vbLf & "接続許容値",
                                 "スムージング", "最大" & vbLf & "繰り返し数", "許容値誤差", "位置", "距離", "オプション", "最大" & vbLf & "角度ズレ",
                                 "最小" & vbLf & "コーナー角", "対辺" & vbLf & "メッシュサイズ", "マップ再分割", "四角形マップ" & vbLf & "スプリット", "メッシュパターン" & vbLf & "切替-交互", "メッシュパターン" & vbLf & "切替-直行", "メッシュ" & vbLf & "クリーンアップ", "メッシュ層",
                                 "角度ズレ", "最小分割数", "アスペクト比", "最低" & vbLf & "ノード数"
                                }
            Const SprRow As Integer = 2
            Dim CellType_Text As New TextCellType
            Dim CellType_Num1 As New NumberCellType
            Dim CellType_Num2 As New GeneralCellType
            Dim i As Integer

            CellType_Num1.DecimalPlaces = 0

            CellType_Num2.FormatString = "0.0#####"

            ' The new sheet is appended last and made active, and every later ActiveSheet and
            ' ActiveSheetIndex reference depends on this. If a later step fails, the added sheet
            ' stays in place.
            SprObj.Sheets.Count = SprObj.Sheets.Count + 1
            SprObj.ActiveSheetIndex = SprObj.Sheets.Count - 1
            SprObj.TabStrip(SprObj.ActiveSheetIndex).BackColor = Color.LightPink

            Dim SprData As FarPoint.Win.Spread.Model.DefaultSheetDataModel
            SprData = SprObj.ActiveSheet.Models.Data

            With SprObj.ActiveSheet
                .SheetName = "サーフェイスオートメッシュ"
                .RowHeaderColumnCount = 1
                .ColumnHeaderRowCount = SprRow
                .RowCount = 99999
                .ColumnCount = Spr_Header1.Length

                .RowHeader.Columns(SprTitleColumn).Width = 40
                .RowHeader.Columns(SprTitleColumn).HorizontalAlignment = CellHorizontalAlignment.Center
                .ColumnHeader.Rows(-1).Height = 25
                .Rows(-1).Height = 20
                .Rows(-1).VerticalAlignment = CellVerticalAlignment.Center
                ' Column 0 (TYPE) is hidden, but it still receives a width, a cell type and a
                ' place among the frozen columns.
                .Columns(SprTitleColumn).Visible = False
                ' Columns(-1) addresses every column, so these defaults must come before the
                ' per-column settings that override them; the alignment and cell-type blocks
                ' follow the same order.
                .Columns(-1).Width = 70
                .Columns(0).Width = 53
                .Columns(1).Width = 60
                .Columns(5).Width = 90
                .Columns(6).Width = 105
                .Columns(10).Width = 90
                .Columns(21).Width = 80
                .Columns(22).Width = 80
                .Columns(-1).HorizontalAlignment = CellHorizontalAlignment.Right
                .Columns(SprTitleColumn).HorizontalAlignment = CellHorizontalAlignment.Left
                .Columns(5).HorizontalAlignment = CellHorizontalAlignment.Left
                .Columns(6).HorizontalAlignment = CellHorizontalAlignment.Left
                .Columns(7).HorizontalAlignment = CellHorizontalAlignment.Left
                .Columns(10).HorizontalAlignment = CellHorizontalAlignment.Left
                .Columns(13).HorizontalAlignment = CellHorizontalAlignment.Left
                .Columns(15).HorizontalAlignment = CellHorizontalAlignment.Left
                For i = 18 To 23
                    .Columns(i).HorizontalAlignment = CellHorizontalAlignment.Left
                Next

                ' Every column starts as an integer cell with no decimals. Columns 8, 9, 12, 14,
                ' 16, 17, 25 and 27 instead use a general cell with format "0.0#####", so 2 shows
                ' as "2.0" and 0.5 as "0.5".
                .Columns(-1).CellType = CellType_Num1
                .Columns(8).CellType = CellType_Num2
                .Columns(9).CellType = CellType_Num2
                .Columns(12).CellType = CellType_Num2
                .Columns(14).CellType = CellType_Num2
                .Columns(16).CellType = CellType_Num2
                .Columns(17).CellType = CellType_Num2
                .Columns(25).CellType = CellType_Num2
                .Columns(27).CellType = CellType_Num2

                '--------------------------------
                ' タイトル行
                '--------------------------------
                Dim Str_Cnt As Integer
                ' For each non-empty title, this counts the empty entries after it and spans row 0
                ' across them. For example, "中間ノード" at column 7 is followed by empties at 8 and 9,
                ' giving Str_Cnt 3; "マップドメッシュオプション" at 15 spans 8 columns (15–22).
                For ColWidth = 0 To Spr_Header1.Length - 1
                    If Spr_Header1(ColWidth).Length = 0 Then Continue For

                    .ColumnHeader.Cells(0, ColWidth).Text = Spr_Header1(ColWidth)

                    Str_Cnt = 1
                    ' The loop stops at Length-2 so that C+1 never passes the last index, which
                    ' keeps a span inside the sheet.
                    For C = ColWidth To Spr_Header1.Length - 2
                        If Spr_Header1(C + 1).Length = 0 Then
                            Str_Cnt = Str_Cnt + 1
                        Else
                            Exit For
                        End If
                    Next

                    ' A single-column title needs no span.
                    If Str_Cnt = 1 Then Continue For

                    .Models.ColumnHeaderSpan.Add(0, ColWidth, 1, Str_Cnt)

                Next


                For ColWidth = 0 To Spr_Header2.Length - 1
                    If Spr_Header2(ColWidth).Length = 0 Then
                        ' For columns 0–6 the row-0 cell spans 2 rows by 1 column, so titles such
                        ' as "ID" fill the whole header height.
                        .Models.ColumnHeaderSpan.Add(0, ColWidth, 2, 1)
                    Else
                        .ColumnHeader.Cells(1, ColWidth).Text = Spr_Header2(ColWidth)
                    End If
                Next

                'スプレッドに凍結行を追加（フェムは最初のみ）
                .FrozenColumnCount = 2

                'コンボボックス設定
                Dim CellType = New ComboBoxCellType
                ' Under Option Strict Off, the integer literals in TypeValue are converted to
                ' strings.
                Dim TypeList() As String = {"三角形(線形)", "三角形(二次)", "四角形(線形)", "四角形(二次)"}
                Dim TypeValue() As String = {2, 3, 4, 5}
                CellType.Items = TypeList
                CellType.ItemData = TypeValue
                ' With EditorValue.ItemData, the cell value becomes the ItemData entry paired with
                ' the chosen item, so picking "四角形(線形)" stores 4 while the text is shown. MaxDrop
                ' equal to the list length shows every item without scrolling.
                CellType.EditorValue = EditorValue.ItemData
                CellType.MaxDrop = TypeList.Length
                .Columns(5).CellType = CellType

                Dim CellType_Comb1 = New ComboBoxCellType
                Dim TypeList_Comb1() As String = {"自動", "三角形オリジナル", "三角形拘束", "3-D三角形"}
                Dim TypeValue_Comb1() As String = {0, 1, 2, 3}
                CellType_Comb1.Items = TypeList_Comb1
                CellType_Comb1.ItemData = TypeValue_Comb1
                CellType_Comb1.EditorValue = EditorValue.ItemData
                CellType_Comb1.MaxDrop = TypeList_Comb1.Length
                .Columns(6).CellType = CellType_Comb1

                Dim CellType_Comb2 = New ComboBoxCellType
                Dim TypeList_Comb2() As String = {"ラブラシアン", "セントロイダル"}
                Dim TypeValue_Comb2() As String = {0, 1}
                CellType_Comb2.Items = TypeList_Comb2
                CellType_Comb2.ItemData = TypeValue_Comb2
                CellType_Comb2.EditorValue = EditorValue.ItemData
                CellType_Comb2.MaxDrop = TypeList_Comb2.Length
                .Columns(10).CellType = CellType_Comb2

                Dim CellType_Comb3 = New ComboBoxCellType
                Dim TypeList_Comb3() As String = {"中心", "上面", "下面"}
                Dim TypeValue_Comb3() As String = {0, 1, 2}
                CellType_Comb3.Items = TypeList_Comb3
                CellType_Comb3.ItemData = TypeValue_Comb3
                CellType_Comb3.EditorValue = EditorValue.ItemData
                CellType_Comb3.MaxDrop = TypeList_Comb3.Length
                .Columns(13).CellType = CellType_Comb3

                Dim CellType_Comb4 = New ComboBoxCellType
                Dim TypeList_Comb4() As String = {"オフ", "オン"}
                Dim TypeValue_Comb4() As String = {0, 1}
                CellType_Comb4.Items = TypeList_Comb4
                CellType_Comb4.ItemData = TypeValue_Comb4
                CellType_Comb4.EditorValue = EditorValue.ItemData
                CellType_Comb4.MaxDrop = TypeList_Comb4.Length
                ' One on/off combo instance is shared by columns 7, 15 and 18–23, storing 0 for オフ
                ' and 1 for オン; changing its settings affects all of those columns.
                .Columns(7).CellType = CellType_Comb4
                .Columns(15).CellType = CellType_Comb4
                For i = 18 To 23
                    .Columns(i).CellType = CellType_Comb4
                Next

                Dim CellType_Comb5 = New ComboBoxCellType
                ' Column 24 shows the same digits it stores.
                Dim TypeList_Comb5() As String = {"0", "1", "2", "3"}
                Dim TypeValue_Comb5() As String = {0, 1, 2, 3}
                CellType_Comb5.Items = TypeList_Comb5
                CellType_Comb5.ItemData = TypeValue_Comb5
                CellType_Comb5.EditorValue = EditorValue.ItemData
                CellType_Comb5.MaxDrop = TypeList_Comb5.Length
                .Columns(24).CellType = CellType_Comb5

            End With

            ' A count of 2 makes a two-row pattern. Pattern row 1 takes the tab's light pink, so
            ' every second row is tinted; this relies on the tab colour having been set when the
            ' sheet was added.
            SprObj.Sheets(SprObj.ActiveSheetIndex).AlternatingRows.Count = 2
            SprObj.Sheets(SprObj.ActiveSheetIndex).AlternatingRows(1).BackColor = SprObj.TabStrip(SprObj.ActiveSheetIndex).BackColor

            ' An empty string signals success.
            SprInitSurfaceAutoMesh = ""

        Catch ex As Exception
            ' The message joins the sheet title, the exception message and the stack trace with
            ' vbLf.
            SprInitSurfaceAutoMesh = "｢サーフェイスオートメッシュ｣シートの作成で予期しないエラーが発生しました。" &
                    vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
