' Adds a new sheet at the end of the Spread control passed in and sets it up as a node-mass input
' grid. The grid gets ten titled columns, number formats, a P/N type dropdown and alternating row
' colours. The function returns an empty string on success, or an error message with the stack
' trace on failure. Option Strict Off lets the members of the untyped SprObj be resolved at run
' time.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Partial Module MdSprInit

    '========================================================================================
    '   節点質量シートの初期化、臨時
    '   IN  :   SprObj  シートオブジェクト
    '   OUT :   エラーメッセージ
    '========================================================================================
    Public Function SprInitMass(ByVal SprObj As Object) As String

        ' Every exception is turned into the return value, so callers must check for a non-empty
        ' string rather than catch errors.
        Try
            'シートラベル設定 ID	質量	Y軸ベクトルX	Y軸ベクトルY	Y軸ベクトルZ	ポイントID	X座標	Y座標	Z座標
            Dim hedLabel() As String = {"TYPE", "ID", "質量", "Y軸ベクトルX", "Y軸ベクトルY", "Y軸ベクトルZ", "ポイントID", "X座標", "Y座標", "Z座標"}

            'テンプレート定義
            Dim txt As New FarPoint.Win.Spread.CellType.TextCellType
            Dim num As New FarPoint.Win.Spread.CellType.NumberCellType
            Dim tbox1 As New FarPoint.Win.Spread.CellType.GeneralCellType
            Dim tbox2 As New FarPoint.Win.Spread.CellType.GeneralCellType
            ' num shows whole numbers, tbox1 shows fixed-point values with up to six decimals, and
            ' tbox2 shows scientific notation.
            num.DecimalPlaces = 0
            tbox1.FormatString = "0.0#####"
            tbox2.FormatString = "0.0#####E+00"

            'シートオブジェクト取得
            With SprObj

                'シート確保 最終シートの次に確保
                .Sheets.Count += 1
                ' The new last sheet is made active, so every later .ActiveSheet reference in this
                ' function means this sheet.
                .ActiveSheetIndex = .Sheets.Count - 1
                .TabStrip(.ActiveSheetIndex).BackColor = Color.LightGreen

                '内容をクリアする場合 (SpreadのRemoveSheetメソッドを使うと問題ありなので、内容をクリア)
                Dim mdl As FarPoint.Win.Spread.Model.DefaultSheetDataModel = .ActiveSheet.Models.Data '不要（混乱を避ける）
                With .ActiveSheet

                    '基本設定
                    .SheetName = "節点質量"
                    .RowHeaderColumnCount = 1
                    .ColumnHeaderRowCount = 1
                    .RowCount = 99999
                    .ColumnCount = hedLabel.Length
                    .RowHeader.Columns(0).Width = 40
                    .RowHeader.Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center 'タイトルの中央寄せ
                    .ColumnHeader.Rows(-1).Height = 25
                    .Rows(-1).Height = 20 'デフォルト行再高
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                    .Columns(-1).Width = 70
                    .Columns(0).Width = 40
                    .Columns(1).Width = 60
                    ' Order matters here: Columns(-1) first gives every column the integer type,
                    ' and the lines after it override it. With ten columns, the loop covers
                    ' columns 7 to 9, the X, Y and Z coordinates.
                    .Columns(-1).CellType = num
                    .Columns(2).CellType = tbox2
                    For c As Integer = .ColumnCount - 3 To .ColumnCount - 1
                        .Columns(c).CellType = tbox1
                    Next
                    .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                    ' Column 0 is set back to left alignment after all columns were set to right
                    ' alignment.
                    .Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left

                    'TYPE 列コンボボックスの作成
                    Dim cbType As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim itemstr() As String = {"P", "N"}
                    cbType.Items = itemstr
                    ' Because EditorValue is ItemData, the cell stores "2" when P is chosen and
                    ' "1" when N is chosen, not the shown text.
                    cbType.ItemData = {CStr(2), CStr(1)}
                    cbType.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    cbType.MaxDrop = itemstr.Length
                    .Columns(0).CellType = cbType

                    '項目タイトル設定
                    For c As Integer = 0 To hedLabel.Length - 1
                        .ColumnHeader.Cells(0, c).Text = hedLabel(c)
                    Next
                End With

                '行切替の色
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' Every second row takes the tab's light green colour.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor

            End With

            SprInitMass = ""

        Catch ex As Exception
            SprInitMass = "｢節点質量｣シートの作成で予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try

    End Function

End Module
