' Adds a new sheet to the Spread control passed in and lays it out as a 118-column spline input
' grid under a three-row column header: six fixed fields, 36 nodes of X/Y/Z coordinates and four
' trailing fields. SprInitSpline makes the new sheet active first, so every later ActiveSheet
' reference lands on it. It then sets defaults for all rows and columns before overriding single
' columns, so that order must be kept. SprObj is typed Object and reached by late binding, which
' Option Strict Off allows, and errors come back as message text rather than being thrown.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model

Partial Module MdSprInit

    Function SprInitSpline(ByVal SprObj As Object) As String


        Try
            Dim MaxNode As Object, i As Integer
            Dim DefHdr As String() = {"TYPE", "ID", "PID", "楕円半径1",
                                        "楕円半径2", "作図位置"}
            Dim DefHdr1 As String() = {"", "", "", "双曲線角度", "双曲線高さ",
                                        "－"}
            Dim DefHdr2 As String() = {"", "", "", "カーブ1", "カーブ2",
                                        "ファクタ"}
            Dim DefHdr3 As String() = {"分割数", "Y軸X", "Y軸Y", "Y軸Z"}
            Dim Stw As Object
            Dim CmboT As FarPoint.Win.Spread.CellType.ComboBoxCellType
            Dim TextT As FarPoint.Win.Spread.CellType.TextCellType
            Dim NumerT As FarPoint.Win.Spread.CellType.NumberCellType
            Dim GenerT As FarPoint.Win.Spread.CellType.GeneralCellType
            Dim CmbItem(), CmbData() As String


            ' Each node takes three columns, so 36 nodes fill columns 6 to 113.
            MaxNode = 36

            i = 0
            TextT = New FarPoint.Win.Spread.CellType.TextCellType
            NumerT = New FarPoint.Win.Spread.CellType.NumberCellType
            GenerT = New FarPoint.Win.Spread.CellType.GeneralCellType
            NumerT.DecimalPlaces = 0
            GenerT.FormatString = "0.0#####"

            'スプレットにシートを追加 15-03-03
            SprObj.Sheets.Count += 1
            ' Count was just raised by one, so Count - 1 is the added sheet's index.
            SprObj.ActiveSheetIndex = SprObj.Sheets.Count - 1

            SprObj.TabStrip(SprObj.ActiveSheetIndex).BackColor = Color.LightYellow


            Dim DataModel As DefaultSheetDataModel = SprObj.ActiveSheet.Models.Data

            Stw = SprObj.ActiveSheet
            With Stw
                .SheetName = "スプライン"
                .RowHeaderColumnCount = 1
                .ColumnHeaderRowCount = 3
                .RowCount = 99999
                ' 6 + 36*3 + 4 = 118 columns.
                .ColumnCount = DefHdr.Length + (MaxNode * 3) + DefHdr3.Length

                '行見出し
                .RowHeader.Columns(0).Width = 40
                .RowHeader.Columns(0).HorizontalAlignment = CellHorizontalAlignment.Center

                '行高さ
                .ColumnHeader.Rows(-1).Height = 25
                .Rows(-1).Height = 20
                .Rows(-1).VerticalAlignment = CellVerticalAlignment.Center

                .Columns(0).Visible = True '非表示にしてた列戻す

                ' Index -1 addresses every column; the per-column settings after it override this
                ' default only because they come later.
                .Columns(-1).Width = 70
                .Columns(0).Width = 53

                .Columns(1).Width = 60
                .Columns(-1).HorizontalAlignment = CellHorizontalAlignment.Right

                .Columns(0).HorizontalAlignment = CellHorizontalAlignment.Left
                ' Every column starts as an integer cell; columns 1, 2 and 114 (the division
                ' count) keep this, and the others are reassigned below.
                .Columns(-1).CellType = NumerT
                ' ColumnCount - 5 is 113, so this covers columns 3 to 113: the three decimal fixed
                ' fields plus all node coordinates.
                For i = 3 To .ColumnCount - 5
                    .Columns(i).CellType = GenerT
                Next

                ' Of the trailing columns, only the last three (Y axis X/Y/Z) take decimals; the
                ' division-count column before them stays an integer.
                .Columns(.ColumnCount - 3).CellType = GenerT
                .Columns(.ColumnCount - 2).CellType = GenerT
                .Columns(.ColumnCount - 1).CellType = GenerT

                For i = 0 To DefHdr.Length - 1
                    .ColumnHeader.Cells(0, i).Text = DefHdr(i)
                    .ColumnHeader.Cells(1, i).Text = DefHdr1(i)
                    .ColumnHeader.Cells(2, i).Text = DefHdr2(i)

                    'ヘッダー結合
                    If DefHdr1(i).Length = 0 Then
                        .Models.ColumnHeaderSpan.Add(0, i, 3, 1)
                    End If
                Next

                ' Starts one before the first node column because the loop increments before
                ' writing, giving columns 6 to 113 and leaving i at 113 for the trailing-field
                ' loop.
                i = DefHdr.Length - 1
                For j As Integer = 1 To MaxNode * 3 '1To 36 * 3
                    i = i + 1
                    ' j counts columns, not nodes, so captions run ID1 to ID108.
                    .ColumnHeader.Cells(0, i).Text = "ID" + j.ToString
                    .ColumnHeader.Cells(2, i).Text = "－"
                Next

                For j As Integer = 0 To DefHdr3.Length - 1
                    i = i + 1
                    .ColumnHeader.Cells(0, i).Text = DefHdr3(j)
                    .Models.ColumnHeaderSpan.Add(0, i, 3, 1)
                Next
                i = DefHdr.Length
                For j As Integer = 1 To MaxNode
                    .ColumnHeader.Cells(1, i).Text = "X座標" + j.ToString
                    .ColumnHeader.Cells(1, i + 1).Text = "Y座標" + j.ToString
                    .ColumnHeader.Cells(1, i + 2).Text = "Z座標" + j.ToString
                    i = i + 3
                Next
                i = DefHdr.Length
                ' Row 2 relabels only the first twelve node columns (6 to 17) as two
                ' point-plus-vector groups, overwriting the dash placeholder there.
                For j As Integer = 1 To 2
                    .ColumnHeader.Cells(2, i).Text = "X座標" + j.ToString
                    .ColumnHeader.Cells(2, i + 1).Text = "Y座標" + j.ToString
                    .ColumnHeader.Cells(2, i + 2).Text = "Z座標" + j.ToString
                    .ColumnHeader.Cells(2, i + 3).Text = "ベクトルX" + j.ToString
                    .ColumnHeader.Cells(2, i + 4).Text = "ベクトルY" + j.ToString
                    .ColumnHeader.Cells(2, i + 5).Text = "ベクトルZ" + j.ToString
                    i = i + 6
                Next


                CmboT = New FarPoint.Win.Spread.CellType.ComboBoxCellType
                CmbItem = New String() {"PF", "PC", "PE", "PP", "PH", "PT", "PB", "NF", "NC", "NE", "NP", "NH", "NT", "NB"}
                ' Under Option Strict Off these integers become strings such as "60"; with
                ' EditorValue set to ItemData, picking "PF" stores "60" in the cell, not the
                ' caption.
                CmbData = New String() {60, 61, 62, 63, 64, 65, 66, 70, 71, 72, 73, 74, 75, 76}

                CmboT.Items = CmbItem
                CmboT.ItemData = CmbData
                CmboT.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                CmboT.MaxDrop = CmbItem.Length
                .Columns(0).CellType = CmboT

                ' 18 = the 6 fixed columns + the 12 relabeled in header row 2, so these stay in
                ' view while scrolling.
                .FrozenColumnCount = 18
            End With

            SprObj.Sheets(SprObj.ActiveSheetIndex).AlternatingRows.Count = 2
            ' Every second row takes the tab's light yellow.
            SprObj.Sheets(SprObj.ActiveSheetIndex).AlternatingRows(1).BackColor = SprObj.TabStrip(SprObj.ActiveSheetIndex).BackColor

            SprInitSpline = ""

        Catch ex As Exception
            SprInitSpline = "｢スプライン｣シートの作成で予期しないエラーが発生しました。" & vbLf &
                            ex.Message & vbLf & ex.StackTrace
        End Try

    End Function
End Module
