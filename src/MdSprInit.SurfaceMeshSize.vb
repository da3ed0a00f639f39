' Builds and appends a "surface mesh size" data-entry sheet to a Spread control that is passed in
' as a late-bound Object. It adds a sheet, titles it, sizes rows and columns, and labels the
' column headers from a title array. It gives integer, decimal or drop-down cell types by column
' position, then shades alternate rows in the tab's color. The caller learns the outcome only from
' the returned string: empty on success, otherwise an error message.
Option Strict Off
Option Explicit On

Imports FarPoint.Win
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports Spread

Partial Module MdSprInit
    ''' <summary>
    ''' The drop-down in column 0 stores this numeric value (0), not its label.
    ''' </summary>
    Private Enum Type
        MS = 0
    End Enum
    ''' <summary>
    ''' The drop-down in column 11 stores these numbers: On is 1 and Off is 0.
    ''' </summary>
    Enum MapMeshType
        [Off] = 0
        [On] = 1
    End Enum

    '==========================================================================================
    '　機能　：「サーフェイスメッシュサイズ」シートの内容を設定する
    '　引数　：SprObj　シートを追加するスプレッド
    '　戻値　：エラーの場合エラーメッセージを返す。それ以外の場合は""
    '　備考　：
    '==========================================================================================
    Public Function SprInitSurfaceMeshSize(ByVal SprObj As Object) As String

        ' Any exception, including a late-bound member lookup failing at run time, becomes the
        ' returned message instead of propagating.
        Try

            'タイトル
            Dim acTtl() As String = {"TYPE", "ID", "最初のID", "最後のID", "IDの増分", "エレメント" & ControlChars.Lf & "サイズ" _
                                   , "最小" & ControlChars.Lf & "エレメント", "最大角度", "フィーチャの" & ControlChars.Lf & "最大エレメント", "フィーチャの" & ControlChars.Lf & "基準大きさ" _
                                   , "頂点" & ControlChars.Lf & "アスペクト比", "マップド" & ControlChars.Lf & "メッシュ", "成長ファクタ", "曲率改善比"}
            Dim typStr As New CellType.TextCellType
            Dim typNum As New CellType.NumberCellType
            Dim typNum02 As New CellType.GeneralCellType
            ' With zero decimal places, numeric columns show whole numbers. Under "0.0#####", 3
            ' shows as "3.0" and 2.1234567 as "2.123457".
            typNum.DecimalPlaces = 0
            typNum02.FormatString = "0.0#####"


            With SprObj
                'シート数を１枚増やす
                .Sheets.Count += 1
                'アクティブシートを追加したシートにする
                .ActiveSheetIndex = .Sheets.Count - 1

                ' This tab color is read again later for the alternate-row shading, so it must be
                ' set first.
                With .TabStrip(.ActiveSheetIndex)
                    '背景色
                    .BackColor = Color.LightPink
                End With

                Dim data As FarPoint.Win.Spread.Model.DefaultSheetDataModel

                data = .ActiveSheet.Models.Data

                With .ActiveSheet
                    'シート名
                    .SheetName = "サーフェイスメッシュサイズ"
                    ' One header row and one header column; headers wrap at the Lf breaks in the
                    ' titles.
                    .RowHeaderColumnCount = 1
                    .ColumnHeaderRowCount = 1

                    '行数
                    .RowCount = 99999

                    '列数
                    .ColumnCount = acTtl.Length

                    '行見出し
                    .RowHeader.Columns(0).Width = 40
                    .RowHeader.Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center

                    '列見出し
                    .ColumnHeader.Rows(-1).Height = 25

                    'セル
                    .Rows(-1).Height = 20
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center

                    '列
                    .Columns(0).Visible = False     'TYPE　非表示
                    ' Index -1 applies to every column. The all-column settings therefore come
                    ' before the per-column overrides, and reversing them would wipe the
                    ' overrides.
                    .Columns(-1).Width = 70
                    .Columns(0).Width = 53
                    .Columns(1).Width = 60
                    .Columns(8).Width = 80
                    .Columns(11).Width = 45
                    .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                    .Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                    .Columns(11).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                    .Columns(-1).CellType = typNum
                    ' These indices follow the title array, so columns 5, 7, 9, 10, 12 and 13 take
                    ' decimals. Columns 1–4, 6 and 8 keep the integer type.
                    .Columns(5).CellType = typNum02
                    .Columns(7).CellType = typNum02
                    .Columns(9).CellType = typNum02
                    .Columns(10).CellType = typNum02
                    .Columns(12).CellType = typNum02
                    .Columns(13).CellType = typNum02

                    '列見出し
                    For ii As Integer = 0 To acTtl.Length - 1

                        'タイトル文字
                        .ColumnHeader.Cells(0, ii).Text = acTtl(ii)

                    Next

                    'TYPE
                    Dim typ1 = New ComboBoxCellType
                    Dim test1 As String() = {"MS"}
                    typ1.Items = test1
                    typ1.ItemData = {Type.MS}
                    ' Using ItemData as the editor value means the cell holds the enum number
                    ' rather than the displayed text.
                    typ1.EditorValue = EditorValue.ItemData
                    typ1.MaxDrop = test1.Length
                    ' This replaces the integer type that the all-column setting gave column 0.
                    .Columns(0).CellType = typ1
                    .Columns(0).visible = False

                    'マップドメッシュ
                    Dim typ2 = New ComboBoxCellType
                    typ2.Items = {"オン", "オフ"}
                    ' Items and ItemData pair by position, so "オン" stores 1 and "オフ" stores 0;
                    ' reordering one list without the other would swap them.
                    typ2.ItemData = {MapMeshType.ON, MapMeshType.OFF}
                    typ2.EditorValue = EditorValue.ItemData
                    typ2.MaxDrop = 2
                    ' This replaces the integer type for column 11.
                    .Columns(11).CellType = typ2

                End With

                'シートの行交互の背景色
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2        '行の背景色交互有効
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor

            End With

            Return ""

        Catch ex As Exception
            ' The message includes the stack trace so the caller can show where the setup failed.
            Return "｢サーフェイスメッシュサイズ｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
