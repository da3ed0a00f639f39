' Builds the static-analysis (静解析) sheet on a spreadsheet control that is passed in late-bound,
' adding it after any existing sheets. SprInitLoad adds a new sheet and makes it active, then sets
' its sizes, cell types and two-row column headers. It also puts a load-type dropdown in the first
' column and adds 99 coordinate columns after the eight fixed ones. Failure is reported through
' the return value rather than thrown, and an empty string means success.
Partial Module MdSprInit
    ''' <summary>
    ''' ｢静解析｣シート
    ''' </summary>
    Public Function SprInitLoad(ByVal SprObj As Object) As String

        Try
            'カラムヘッダ見出し行
            Dim MidasCols() As String = {"TYPE", "ID", "LID", "タイトル", "荷重", "ベクトルX", "ベクトルY", "ベクトルZ"}

            '入力規制
            Dim gct As New FarPoint.Win.Spread.CellType.TextCellType
            Dim gcs As New FarPoint.Win.Spread.CellType.NumberCellType
            Dim gcg As New FarPoint.Win.Spread.CellType.GeneralCellType
            ' The ID columns accept whole numbers only. The general format shows at least one and
            ' at most six decimals, so 2 shows as 2.0 and 1.2345678 as 1.234568.
            gcs.DecimalPlaces = 0
            gcg.FormatString = "0.0#####"

            'スプレッドシート
            With SprObj
                ' Adding the sheet and then activating the last index must stay in this order,
                ' because every ActiveSheet setting below applies to whichever sheet is active.
                .Sheets.Count = .Sheets.Count + 1

                .ActiveSheetIndex = .Sheets.Count - 1
                .TabStrip(.ActiveSheetIndex).BackColor = Color.LightCoral      'タブ色

                Dim BookModel As FarPoint.Win.Spread.Model.DefaultSheetDataModel = .ActiveSheet.Models.Data

                With .ActiveSheet
                    .SheetName = "静解析"

                    .RowHeaderColumnCount = 1
                    .ColumnHeaderRowCount = 2

                    .RowCount = 999
                    ' Eight fixed columns plus 99 coordinate columns make 107 in all, and the
                    ' header loop at the end fills exactly indices 8 to 106.
                    .ColumnCount = MidasCols.Length + 99

                    .RowHeader.Columns(0).Width = 40
                    .RowHeader.Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center

                    .ColumnHeader.Rows(-1).Height = 25 '一段目
                    .Rows(-1).Height = 20

                    '全てのセル
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                    ' The width for every column is set first so that the specific widths after it
                    ' override the default of 70.
                    .Columns(-1).Width = 70

                    .Columns(0).Width = 60
                    .Columns(1).Width = 60
                    .Columns(1).CellType = gcs
                    .Columns(2).CellType = gcs
                    .Columns(3).Width = 190
                    For r As Integer = 4 To 7
                        .Columns(r).CellType = gcg
                    Next

                    ' All columns are right-aligned first, then columns 0 and 3 (load type and
                    ' title) are switched back to left.
                    .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                    .Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                    .Columns(3).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left

                    'カラムヘッダー
                    For c As Integer = 0 To MidasCols.Length - 1
                        .ColumnHeader.Cells(0, c).Text = MidasCols(c)
                        ' Each of the first eight headers spans both header rows, so the second
                        ' row is used only by the coordinate columns.
                        .AddColumnHeaderSpanCell(0, c, 2, 1)
                    Next

                    '####ここから追加列
                    '荷重条件
                    Dim combo As New FarPoint.Win.Spread.CellType.ComboBoxCellType

                    Dim daaFORCE() As String = {"GRAV",
                                            "PRES", "PREB",
                                            "FORN", "FORP", "FORC", "FORS", "FORB",
                                            "MOMN", "MOMP", "MOMC", "MOMS", "MOMB",
                                            "DISN", "DISP", "DISC", "DISS", "DISB",
                                            "ROTN", "ROTP", "ROTC", "ROTS", "ROTB",
                                            "PCFX", "PCFY", "PCFZ", "PCXE", "PCYE", "PCZE",
                                            "PBFX", "PBFY", "PBFZ", "PBXE", "PBYE", "PBZE"
                                                }

                    ' The two arrays pair by position and have 35 entries each, so an item added
                    ' or moved in one must be matched in the other. The integers are stored as
                    ' strings.
                    Dim daaFORCE_ID() As String = {11,
                                                   24, 26,
                                                   31, 32, 33, 34, 36,
                                                   41, 42, 43, 44, 46,
                                                   51, 52, 53, 54, 56,
                                                   61, 62, 63, 64, 66,
                                                   71, 72, 73, 74, 75, 76,
                                                   81, 82, 83, 84, 85, 86
                                                  }

                    combo.ItemData = daaFORCE_ID
                    ' With ItemData as the editor value, the cell holds the numeric ID of the
                    ' chosen item, so picking FORC stores 33 rather than the text.
                    combo.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    combo.Items = daaFORCE
                    combo.MaxDrop = daaFORCE.Length
                    .Columns(0).CellType = combo

                    '最終列番号
                    Dim colidx_Last As Integer = MidasCols.Length - 1
                    ' id counts points. It rises at the first of every three columns, so three
                    ' columns share one point number.
                    Dim id As Integer = 0
                    'IDを99まで展開
                    For i As Integer = 1 To 99
                        colidx_Last += 1
                        .ColumnHeader.Cells(0, colidx_Last).Text = "ID" & i.ToString.Trim
                        ' For example, i = 1, 2, 3 give X1, Y1, Z1 and i = 4 gives X2. The last, i
                        ' = 99, gives Z33, so the 99 columns hold 33 points.
                        Select Case i Mod 3
                            Case 1
                                id += 1
                                .ColumnHeader.Cells(1, colidx_Last).Text = "X座標" & id.ToString.Trim
                            Case 2
                                .ColumnHeader.Cells(1, colidx_Last).Text = "Y座標" & id.ToString.Trim
                            Case 0
                                .ColumnHeader.Cells(1, colidx_Last).Text = "Z座標" & id.ToString.Trim
                        End Select
                    Next

                    ' Freezing the eight fixed columns keeps type, IDs, title, load and vector
                    ' visible while scrolling across the coordinate columns.
                    .FrozenColumnCount = 8 '特定の列を固定

                End With

                '交互 
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' Every second row takes the tab colour, so the row banding follows the tab colour
                ' set above.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor
            End With
            Return ""

        Catch ex As Exception
            ' Any exception becomes a message with the error text and stack trace, so callers must
            ' treat a non-empty return as failure.
            Return "｢静解析｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
