' Appends one new sheet to the given spread control, makes it active, and lays it out as a grid
' with one column per header label, each with set widths, cell types and alternating row colors.
' Every setting goes through ActiveSheet or ActiveSheetIndex, so it depends on the new sheet being
' made active first. It returns an empty string on success or an error text instead of throwing.
Partial Module MdSprInit

    ''' <summary>
    '''   スプレッドシート初期化：「解析モード」シート作成
    ''' </summary>
    Public Function SprInitMode(SprObj) As String

        ' Any exception is turned into the returned message, so callers must check for a non-empty
        ' string.
        Try
            ' セルの型定義
            Dim SNrm() As String = {"TYPE", "METHOD", "最高周波数"}

            Dim TxtType As New FarPoint.Win.Spread.CellType.TextCellType

            Dim NumType As New FarPoint.Win.Spread.CellType.NumberCellType
            ' Column 1 shows whole numbers only.
            NumType.DecimalPlaces = 0

            Dim GnlType As New FarPoint.Win.Spread.CellType.GeneralCellType
            ' Shows at least one and at most six decimals, so 12 displays as 12.0 and 3.1415926 as
            ' 3.141593.
            GnlType.FormatString = "0.0#####"

            '-----------------------------------------------------------------------------------------------
            ' スプレッド初期化
            With SprObj
                ' 新しいシートを追加
                .Sheets.Count = .Sheets.Count + 1
                ' The last index is Count - 1, so this selects the sheet just added.
                .ActiveSheetIndex = .Sheets.Count - 1

                ' タブカラー
                .TabStrip(.ActiveSheetIndex).BackColor = Color.LightCoral

                ' シートモデル
                Dim objSheetModel = CType(.ActiveSheet.Models.Data, FarPoint.Win.Spread.Model.DefaultSheetDataModel)   ' シートモデル

                With .ActiveSheet
                    ' シート名称
                    .SheetName = "固有値解析"

                    ' ヘッダー行数、列数の設定
                    .RowHeaderColumnCount = 1           ' 行ヘッダー列数：
                    .ColumnHeaderRowCount = 1           ' 列ヘッダー行数：

                    ' 全体の行列数を設定(データ行)
                    .RowCount = 999                     ' データ行数：
                    ' The header loop below labels every column, so adding a label to SNrm also
                    ' adds a column.
                    .ColumnCount = SNrm.Length          ' データ列数：入出力データのセル数

                    ' 行ヘッダーの設定
                    .RowHeader.Columns(0).Width = 40                        ' 列幅：
                    .RowHeader.Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center           ' 位置：中央

                    ' 列ヘッダーの設定
                    .ColumnHeader.Rows(-1).Height = 25                      ' 行高さ：

                    ' データ行の設定
                    .Rows(-1).Height = 20  ' 行高さ：デフォルト20
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center  '位置：垂直方向中央

                    ' データ列の設定
                    .Columns(0).Visible = False  '非表示項目
                    ' Index -1 sets all columns, so this width of 70 must come before the
                    ' overrides for columns 0 and 1.
                    .Columns(-1).Width = 70                 ' 列幅：
                    .Columns(0).Width = 40  '項目の幅
                    .Columns(1).Width = 60                 ' 列幅：
                    .Columns(1).CellType = NumType
                    .Columns(2).CellType = GnlType
                    .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right         ' 位置：右

                    ' ヘッダーセル位置
                    For i = 0 To SNrm.Length - 1
                        .ColumnHeader.Cells(0, i).Text = SNrm(i)
                    Next
                End With

                ' データ行の色設定
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' Row pattern index 1 takes the tab color, so every second data row matches the
                ' tab.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor

            End With

            '-----------------------------------------------------------------------------------------------

            Return ""
        Catch ex As Exception
            Return "｢固有値解析｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
