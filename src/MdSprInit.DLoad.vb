' Appends a new dynamic-analysis sheet to the Spread control passed in and makes it the active
' sheet. It then lays out eight columns with titles, cell types, widths, alignment and striped
' rows. Success returns an empty string. Any exception is caught and returned as a message, so
' callers must check the string rather than catch errors.
Partial Module MdSprInit
    ''' <summary>
    ''' ｢動解析｣シートの作成
    ''' </summary>
    Public Function SprInitDLoad(ByVal SprObj As Object) As String
        Try
            Dim Titles() As String = {"TYPE", "DLOAD", "係数1", "係数2", "テーブルID", "減衰比", "シート名", "荷重名"}
            Dim CT As New FarPoint.Win.Spread.CellType.TextCellType
            Dim CN As New FarPoint.Win.Spread.CellType.NumberCellType
            Dim CG As New FarPoint.Win.Spread.CellType.GeneralCellType
            CN.DecimalPlaces = 0
            ' Shows at least one and up to six decimals: 2 displays as 2.0, and 0.05 as 0.05.
            CG.FormatString = "0.0#####"

            With SprObj
                .Sheets.Count += 1
                ' The new sheet is last, so Count - 1 selects it; every ActiveSheet reference
                ' below depends on this order.
                .ActiveSheetIndex = .Sheets.Count - 1
                .TabStrip(.ActiveSheetIndex).BackColor = Color.LightCoral
                Dim SDM As FarPoint.Win.Spread.Model.DefaultSheetDataModel = .ActiveSheet.Models.Data

                With .ActiveSheet
                    ' 基本設定
                    .SheetName = "動解析"           ' シート名
                    .RowHeaderColumnCount = 1       '行ヘッダー列数 (初期値0) 2増やしたい場合、4を指定
                    .ColumnHeaderRowCount = 1       '列ヘッダー行数 (初期値1)
                    '
                    .RowCount = 999                 '行数
                    ' Eight titles give eight columns, and the fixed indices 0 to 7 below assume
                    ' this length.
                    .ColumnCount = Titles.Length    '列数

                    ' シートのデフォルト設定
                    .RowHeader.Columns(0).Width = 40 ' 行ヘッダー幅
                    .RowHeader.Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center

                    .ColumnHeader.Rows(-1).Height = 25

                    ' 行の高さを揃える
                    .Rows(-1).Height = 20
                    ' 行の中央揃え(縦方向)
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center

                    ' 1列目を非表示にする
                    .Columns(0).Visible = False
                    '
                    ' 列幅調整
                    .Columns(-1).Width = 70
                    ' The all-columns width of 70 is set first, so these per-column widths
                    ' override it.
                    .Columns(0).Width = 40
                    .Columns(1).Width = 60
                    .Columns(6).Width = 150
                    .Columns(7).Width = 150
                    .Columns(1).CellType = CN
                    .Columns(2).CellType = CG
                    .Columns(3).CellType = CG
                    .Columns(4).CellType = CN
                    .Columns(5).CellType = CG

                    ' セルのデフォルト設定
                    '  文字寄せ
                    .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                    .Columns(6).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                    .Columns(7).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left

                    ' 列見出し
                    For i As Integer = 0 To Titles.Length - 1
                        .ColumnHeader.Cells(0, i).Text = Titles(i)
                    Next

                End With

                ' スプレッドシートを縞模様に表示する
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' Striped rows reuse the tab's LightCoral, so the tab and the alternate rows keep
                ' the same color.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor

            End With
            Return ""

        Catch ex As Exception
            ' The message and stack trace are joined with line feeds, and a non-empty return
            ' signals failure.
            Return "｢動解析｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
