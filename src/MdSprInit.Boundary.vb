' Appends and configures a "拘束条件" sheet on a late-bound FarPoint Spread control. It sets up five
' fixed columns and 99 coordinate columns, with two-row headers and typed cells. SprInitBoundary
' returns an empty string on success or an error text, so callers test the result rather than
' catch exceptions. Option Strict Off is required because every member of SprObj is resolved at
' run time.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType

Partial Module MdSprInit


    ''' <summary>
    ''' 拘束条件シートの作成
    ''' </summary>
    ''' <param name="SprObj">格納先Sprオブジェクト</param>
    ''' <returns>エラーメッセージ</returns>
    ''' <remarks></remarks>
    Public Function SprInitBoundary(ByVal SprObj As Object) As String

        Try
            Dim Title As String() = {"TYPE", "ID", "SID", "自由度", "面座標値"}
            Dim txtCell As TextCellType = New TextCellType
            Dim intCell As NumberCellType = New NumberCellType
            Dim dblCell As GeneralCellType = New GeneralCellType

            ' Integer cells show no decimals; the general cell format always shows one decimal and
            ' up to six, e.g. 1.5 shows as 1.5 and 2 as 2.0.
            intCell.DecimalPlaces = 0
            dblCell.FormatString = "0.0#####"

            With SprObj

                'シートの追加
                .Sheets.Count = .Sheets.Count + 1
                ' The new sheet goes last and becomes active, so every later .ActiveSheet and
                ' ActiveSheetIndex reference targets it.
                .ActiveSheetIndex = .Sheets.Count - 1

                'シートの設定
                .TabStrip(.ActiveSheetIndex).BackColor = System.Drawing.Color.Yellow
                Dim dataModel As FarPoint.Win.Spread.Model.DefaultSheetDataModel = .ActiveSheet.Models.Data
                With .ActiveSheet
                    .SheetName = "拘束条件"
                    .RowHeaderColumnCount = 1       'メニュー列の数
                    .ColumnHeaderRowCount = 2       'メニュー行の数
                    .RowCount = 999                 '行数
                    ' Five titled columns plus 99 coordinate columns gives 104.
                    .ColumnCount = Title.Length + 99

                    .RowHeader.Columns(0).Width = 40
                    .RowHeader.Columns(0).HorizontalAlignment = CellHorizontalAlignment.Center
                    .ColumnHeader.Rows(-1).Height = 25
                    .Rows(-1).Height = 20
                    .Rows(-1).VerticalAlignment = CellVerticalAlignment.Center
                    .Columns(-1).Width = 70
                    .Columns(0).Width = 40
                    .Columns(1).Width = 60
                    ' Index -1 applies the setting to all columns, so this runs before the
                    ' per-column overrides: column 4 becomes decimal here and column 0 becomes a
                    ' combo later.
                    .Columns(-1).CellType = intCell
                    .Columns(4).CellType = dblCell
                    .Columns(-1).HorizontalAlignment = CellHorizontalAlignment.Right
                    .Columns(0).HorizontalAlignment = CellHorizontalAlignment.Left

                    'タイトル
                    For ii As Integer = 0 To Title.Length - 1
                        .ColumnHeader.Cells(0, ii).Text = Title(ii)
                    Next

                    'コンボボックス
                    Dim cellCombo As New ComboBoxCellType
                    Dim strComboItems() As String = {"X", "Y", "Z", "N", "P", "C", "S"}
                    cellCombo.Items = strComboItems
                    ' With EditorValue.ItemData the cell stores the paired ItemData string rather
                    ' than the label, e.g. choosing "Y" stores "-2" and "P" stores "2".
                    cellCombo.ItemData = New String() {CStr(-1),
                                                       CStr(-2),
                                                       CStr(-3),
                                                       CStr(1),
                                                       CStr(2),
                                                       CStr(3),
                                                       CStr(4)}
                    cellCombo.EditorValue = EditorValue.ItemData
                    cellCombo.MaxDrop = strComboItems.Length
                    .Columns(0).CellType = cellCombo

                    '2行設定 
                    For ii As Integer = 0 To Title.Length - 1
                        .ColumnHeader.Cells(0, ii).Text = Title(ii)
                        ' Each fixed column's title spans both header rows, leaving the second row
                        ' for the coordinate labels.
                        .AddColumnHeaderSpanCell(0, ii, 2, 1)
                    Next

                    ' aa starts at 4, so ii=1 lands in column 5. Every three ids share one point
                    ' number: ii 1,2,3 give X座標1,Y座標1,Z座標1, ii=4 gives X座標2, and 99 columns give
                    ' 33 points.
                    Dim aa As Integer = Title.Length - 1
                    Dim xyz As Integer = 0
                    For ii As Integer = 1 To 99
                        aa = aa + 1
                        .ColumnHeader.Cells(0, aa).Text = "ID" & ii.ToString.Trim()
                        Select Case (ii Mod 3)
                            Case 1
                                xyz = xyz + 1
                                .ColumnHeader.Cells(1, aa).Text = "X座標" & xyz.ToString.Trim()
                            Case 2
                                .ColumnHeader.Cells(1, aa).Text = "Y座標" & xyz.ToString.Trim()
                            Case 0
                                .ColumnHeader.Cells(1, aa).Text = "Z座標" & xyz.ToString.Trim()
                        End Select
                    Next

                    ' Keeps the five fixed columns visible while scrolling through the coordinate
                    ' columns.
                    .FrozenColumnCount = 5

                End With

                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' Every second row takes the tab's yellow.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor

            End With

            SprInitBoundary = ""

        Catch ex As Exception
            ' The message is the sheet name, the exception message and the stack trace, separated
            ' by LF.
            SprInitBoundary = "｢" & "拘束条件" & "｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
