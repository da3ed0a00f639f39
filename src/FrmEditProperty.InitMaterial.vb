' Adds a material-editing sheet to a FarPoint Spread control and lays it out: six columns from the
' title array, with per-column cell types, number formats, widths and alternating row colours. The
' new sheet becomes the control's active sheet. Success returns an empty string, and the caller
' must test the return value to detect failure.
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports BELVOZA.Class_BelvoZa
Imports BELVOZA.Constants_Ex

Partial Public Class FrmEditProperty
    Inherits Form

    Private Const EDITSHEET_NAME_MATERIAL As String = "マテリアル"

    ''' <summary>
    ''' ｢マテリアル｣シートの作成
    ''' </summary>
    ''' <param name="SprObj"></param>
    ''' <returns></returns>
    ''' <remarks>戻り値で異常終了を判定</remarks>
    Public Function SprInitEditMaterial(ByVal SprObj As Object) As String
        ' SprObj is typed Object, so every member below is resolved at run time, and any failure
        ' lands in the Catch.
        Try
            Dim i As Integer
            ' The array length sets the column count and header text, but cell types below are
            ' assigned by fixed index 0–5 only.
            Dim title() As String = {"MID", "タイトル", "縦弾性係数", "横弾性係数", "ポアソン比", "質量密度"}
            Dim celltext As New TextCellType
            Dim cellno As New NumberCellType
            Dim cellgeneral As New GeneralCellType
            Dim cellgeneral7 As New GeneralCellType

            cellno.DecimalPlaces = 0
            cellgeneral7.FormatString = "0.0#####"
            ' Scientific format: 205000 displays as 2.05E+05, keeping at least one decimal.
            cellgeneral.FormatString = "0.0#####E+00"

            With SprObj
                ' The new sheet is appended and made active first, because everything after
                ' addresses it through ActiveSheetIndex or ActiveSheet.
                .Sheets.Count += 1
                .ActiveSheetIndex = .Sheets.Count - 1
                With .TabStrip(.ActiveSheetIndex)
                    .BackColor = Color.LightGray
                End With
                With .ActiveSheet
                    .SheetName = EDITSHEET_NAME_MATERIAL
                    .RowHeaderColumnCount = 1                    'ロウヘッダー数 
                    .ColumnHeaderRowCount = 1
                    .RowCount = 999                              'ロウ数
                    .ColumnCount = title.Length                  'カラム数

                    '行ヘッダー幅
                    .RowHeader.Columns(0).Width = 40

                    With .ColumnHeader.Columns(-1)
                        .HorizontalAlignment = CellHorizontalAlignment.Center
                    End With
                    With .ColumnHeader.Rows(-1)
                        .Height = 25
                    End With

                    With .Columns(-1)
                        .HorizontalAlignment = CellHorizontalAlignment.Right
                    End With
                    ' This overrides the right alignment that the line above set for all columns.
                    .Columns(1).HorizontalAlignment = CellHorizontalAlignment.Left
                    .Columns(0).CellType = cellno
                    .Columns(1).CellType = celltext
                    .Columns(2).CellType = cellgeneral
                    .Columns(3).CellType = cellgeneral
                    .Columns(4).CellType = cellgeneral7
                    .Columns(5).CellType = cellgeneral
                    ' This width applies to all columns first; the next lines then widen only MID
                    ' and the title column.
                    .Columns(-1).Width = 70
                    'MID
                    .Columns(0).Width = 60
                    .Columns(1).Width = 190
                    With .Rows(-1)
                        .Height = 25
                        .VerticalAlignment = CellVerticalAlignment.Center
                    End With
                    For i = 0 To title.Length - 1
                        .ColumnHeader.Cells(0, i).Text = title(i)
                    Next
                End With
                ' With two alternating rows, every second row takes the tab's LightGray
                ' background.
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor
            End With
            Return ""
        Catch ex As Exception
            ' The message, exception text and stack trace are joined with line feeds.
            Return ("｢マテリアル｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace)
        End Try
    End Function
End Class
