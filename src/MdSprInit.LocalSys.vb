' Adds a new sheet to a FarPoint Spread control and lays it out for coordinate-system entry: five
' fixed info columns, then 99 coordinate columns grouped as X/Y/Z triples. The control is passed
' as Object, so every member call is resolved late-bound (Option Strict Off), and errors come back
' as a message string instead of an exception.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports System.Drawing

Module MdSprInit

    ''' <summary>
    ''' SPR 初期設定
    ''' </summary>
    ''' <param name="SprObj">SPRシートオブジェクト</param>
    ''' <returns>空文字=正常, それ以外=エラーメッセージ</returns>
    ''' <remarks></remarks>
    Public Function SprInitLocalSys(ByVal SprObj As Object) As String
        Try
            Dim InfArray() As String = {"TYPE", "ID", "入力CID", "出力CID", "面座標値"}
            Dim TxtType As New FarPoint.Win.Spread.CellType.TextCellType
            Dim NumType As New FarPoint.Win.Spread.CellType.NumberCellType
            Dim GenType As New FarPoint.Win.Spread.CellType.GeneralCellType
            NumType.DecimalPlaces = 0
            GenType.FormatString = "0.0#####"

            With SprObj
                ' Making the appended sheet active is what points every later .ActiveSheet call at
                ' it; existing sheets are not changed.
                .Sheets.Count += 1
                .ActiveSheetIndex = .Sheets.Count - 1
                .TabStrip(.ActiveSheetIndex).BackColor = Color.LightBlue

                Dim dataModel As FarPoint.Win.Spread.Model.DefaultSheetDataModel = CType(.ActiveSheet.Models.Data, FarPoint.Win.Spread.Model.DefaultSheetDataModel)

                With .ActiveSheet
                    .SheetName = "座標系設定"
                    .RowHeaderColumnCount = 1
                    .ColumnHeaderRowCount = 2
                    .RowCount = 999
                    ' The 5 info columns plus 99 coordinate columns give 104 columns, which
                    ' matches CoodNum below.
                    .ColumnCount = InfArray.Length + 99

                    .RowHeader.Columns(0).Width = 40
                    .RowHeader.Columns(0).HorizontalAlignment = CellHorizontalAlignment.Center

                    .ColumnHeader.Rows(-1).Height = 25

                    .Rows(-1).Height = 20
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center

                    .Columns(-1).Width = 70
                    .Columns(0).Width = 40

                    .Columns(1).Width = 60
                    ' Index -1 addresses all columns, so this must come before the per-column
                    ' overrides. Column 4 then gets the general format, which shows 2 as 2.0, and
                    ' column 0 later gets the combo box.
                    .Columns(-1).CellType = NumType
                    .Columns(4).CellType = GenType

                    .Columns(-1).HorizontalAlignment = CellHorizontalAlignment.Right
                    .Columns(0).HorizontalAlignment = CellHorizontalAlignment.Left

                    Dim i As Integer
                    For i = 0 To InfArray.Length - 1
                        .ColumnHeader.Cells(0, i).Text = InfArray(i)
                        ' Each info header spans both header rows, leaving no second-row text for
                        ' those columns.
                        .AddColumnHeaderSpanCell(0, i, 2, 1)
                    Next i

                    Dim ComboBox1 As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim aryItems() As String = {"PX", "PY", "PZ", "NO", "PO", "CU", "SU", "SO", "ID", "MA", "RI", "MP", "BC", "ST"}
                    ComboBox1.Items = aryItems
                    ' ItemData pairs with Items by index. With EditorValue.ItemData the cell holds
                    ' the number, so choosing "NO" stores 1 and "PX" stores -1.
                    ComboBox1.ItemData = {-1, -2, -3, 1, 2, 3, 4, 5, 6, 11, 12, 13, 14, 15}

                    ComboBox1.EditorValue = EditorValue.ItemData
                    ComboBox1.MaxDrop = aryItems.Length
                    .Columns(0).CellType = ComboBox1

                    ' 座標系入力用セル
                    Const CoodNum As Integer = 99

                    Dim Xj As Integer = InfArray.Length - 1

                    Dim Cnt As Integer = 0
                    For i = 1 To CoodNum
                        Xj = Xj + 1
                        .ColumnHeader.Cells(0, Xj).Text = "ID" & i.ToString.Trim
                        ' i Mod 3 cycles 1, 2, 0, so Cnt only advances on X. ID1 to ID3 become
                        ' X座標1, Y座標1 and Z座標1, and ID99 ends at Z座標33.
                        Select Case (i Mod 3)
                            Case 1    'X座標
                                Cnt = Cnt + 1
                                .ColumnHeader.Cells(1, Xj).Text = "X座標" & Cnt.ToString.Trim
                            Case 2    'Y座標
                                .ColumnHeader.Cells(1, Xj).Text = "Y座標" & Cnt.ToString.Trim
                            Case 0    'Z座標
                                .ColumnHeader.Cells(1, Xj).Text = "Z座標" & Cnt.ToString.Trim
                        End Select
                    Next

                    ' Freezing the first five columns keeps the info columns in view while the
                    ' coordinate columns scroll.
                    .FrozenColumnCount = 5

                End With

                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' With two alternating rows, every second row takes the tab's light blue.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor
            End With

            Return ""
        Catch ex As Exception
            ' Setting the function name makes the message, message text and stack trace the return
            ' value.
            SprInitLocalSys = "｢座標系設定｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
End Module
