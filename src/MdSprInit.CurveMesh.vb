' Adds one sheet to the Spread control passed in and sets it up as the input grid for curve mesh
' settings, returning an empty string on success or an error message otherwise. The new sheet is
' appended, made active and given a light pink tab, and every later setting targets it through
' ActiveSheet. Column layout, header text, number formats and drop-down lists are applied in that
' order, and the tab colour is reused for alternating rows. Option Strict Off is needed because
' SprObj is typed as Object and every call on it is late-bound.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win
Imports System.Drawing
Imports FarPoint.Win.Spread.Model
Imports FarPoint.Excel

Partial Module MdSprInit
    ''' <summary>
    ''' カーブメッシュシート設定
    ''' </summary>
    ''' <param name="SprObj">スプレッドオブジェクト</param>
    ''' <returns>エラーメッセージ(成功の場合、空文字)</returns>
    ''' <remarks></remarks>
    Public Function SprInitCurveMesh(ByVal SprObj As Object) As String


        ' Any exception during setup becomes the returned message, so callers check for an empty
        ' string rather than catching.
        Try

            Dim cn As Integer

            '******************************************
            ' 列定義
            '******************************************
            ' 列ヘッダー文字列
            Dim colTitle() As String = {"TYPE", "ID", "最初のID", "最後のID", "IDの増分", "エレメント数", "エレメント" & vbLf & "サイズ",
                                        "カーブ上の" & vbLf & "最小分割数", "閉曲線上の" & vbLf & "最小分割数", "その他の" & vbLf & "最小分割数",
                                        "分割方法", "間隔", "バイアス値", "バイアス位置"}

            Dim dummy As New FarPoint.Win.Spread.CellType.TextCellType
            ' Whole numbers only; this becomes the default type for every column.
            Dim cellNumber As New FarPoint.Win.Spread.CellType.NumberCellType
            Dim cellGeneral As New FarPoint.Win.Spread.CellType.GeneralCellType
            cellNumber.DecimalPlaces = 0
            ' Shows at least one and at most six decimals, e.g. 2 displays as 2.0 and 1.2345678 as
            ' 1.234568.
            cellGeneral.FormatString = "0.0#####"

            With SprObj

                '必要な分だけシートを増やす
                .Sheets.Count = .Sheets.Count + 1

                ' The added sheet is the last index, so it must be made active before the
                ' ActiveSheet block below configures it.
                .ActiveSheetIndex = .Sheets.Count - 1
                ' This colour is read back later to shade alternating rows.
                .TabStrip(.ActiveSheetIndex).BackColor = Color.LightPink

                Dim sheetData As DefaultSheetDataModel = DirectCast(.ActiveSheet.Models.Data, DefaultSheetDataModel)

                With .ActiveSheet

                    .SheetName = "カーブメッシュ"

                    '行・列数設定
                    .RowHeaderColumnCount = 1
                    .ColumnHeaderRowCount = 1
                    .RowCount = 99999
                    ' The column count comes from the 14 titles, so indices 10 to 13 below exist
                    ' only while colTitle keeps its length.
                    .ColumnCount = colTitle.Length

                    '行列ヘッダー表示設定
                    .RowHeader.Columns(0).Width = 40
                    .RowHeader.Columns(0).HorizontalAlignment = CellHorizontalAlignment.Center
                    .ColumnHeader.Rows(-1).Height = 25

                    '行・列デフォルト設定
                    .Rows(-1).Height = 20
                    .Rows(-1).VerticalAlignment = CellVerticalAlignment.Center
                    ' Column 0 holds TYPE, which has a single choice, and is hidden again after
                    ' its combo is assigned.
                    .Columns(0).Visible = False

                    ' Columns(-1) addresses all columns at once and is set before the per-column
                    ' widths that follow.
                    .Columns(-1).Width = 70

                    'ワークシート設定
                    '列ヘッダー
                    .Columns(0).Width = 53
                    .Columns(1).Width = 60

                    .Columns(10).Width = 85
                    .Columns(11).Width = 85
                    .Columns(13).Width = 95

                    .Columns(-1).HorizontalAlignment = CellHorizontalAlignment.Right
                    .Columns(0).HorizontalAlignment = CellHorizontalAlignment.Left
                    .Columns(10).HorizontalAlignment = CellHorizontalAlignment.Left
                    .Columns(11).HorizontalAlignment = CellHorizontalAlignment.Left
                    .Columns(13).HorizontalAlignment = CellHorizontalAlignment.Left

                    ' Columns 6 and 12 then get the decimal format, and columns 0, 5, 10, 11 and
                    ' 13 are given drop-down types further down.
                    .Columns(-1).CellType = cellNumber
                    .Columns(6).CellType = cellGeneral
                    .Columns(12).CellType = cellGeneral

                    For cn = 0 To colTitle.Length - 1
                        ' Titles containing vbLf show on two lines in the header.
                        .ColumnHeader.Cells(0, cn).Text = colTitle(cn)
                    Next

                    'コンボボックス設定
                    Dim cboKindTypeCellType As New ComboBoxCellType
                    'TYPE
                    Dim cboKindTypeList(0) As String
                    cboKindTypeList(0) = "DV"
                    cboKindTypeCellType.Items = cboKindTypeList
                    ' With EditorValue.ItemData the cell stores the item data, here "0", not the
                    ' shown text "DV". The integer literal becomes a string only because Option
                    ' Strict is off.
                    cboKindTypeCellType.ItemData = New String() {0}
                    cboKindTypeCellType.EditorValue = EditorValue.ItemData
                    cboKindTypeCellType.MaxDrop = cboKindTypeList.Length
                    .Columns(0).CellType = cboKindTypeCellType
                    .Columns(0).visible = False


                    '計算≦多い方
                    'エレメント数

                    Dim cboElementNumberCellType As New ComboBoxCellType
                    ' Both arrays hold 1000 entries, indices 0 to 999.
                    Dim cboElementNumberList(999) As String
                    Dim cboElementNumberitem(999) As String
                    cboElementNumberList(0) = "計算"
                    ' The first choice, "計算", is stored as "0"; every other choice stores its own
                    ' number, e.g. picking "12" stores "12".
                    cboElementNumberitem(0) = "0"
                    For i As Integer = 1 To 999
                        cboElementNumberList(i) = i.ToString
                        cboElementNumberitem(i) = cboElementNumberList(i)
                    Next
                    cboElementNumberCellType.Items = cboElementNumberList
                    cboElementNumberCellType.ItemData = cboElementNumberitem
                    cboElementNumberCellType.EditorValue = EditorValue.ItemData
                    ' MaxDrop equals the list length, so the drop-down can show up to 1000 rows.
                    cboElementNumberCellType.MaxDrop = cboElementNumberList.Length
                    .Columns(5).CellType = cboElementNumberCellType


                    '等間隔，等差バイアス，等比バイアス
                    '分割方法
                    Dim cboDivisionCellType As New ComboBoxCellType
                    Dim cboDivisionList() As String = {"等間隔", "等差バイアス", "等比バイアス"}
                    cboDivisionCellType.Items = cboDivisionList
                    ' Stored values follow list position: "等間隔" is 0, "等差バイアス" is 1 and "等比バイアス"
                    ' is 2.
                    cboDivisionCellType.ItemData = New String() {0, 1, 2}
                    cboDivisionCellType.EditorValue = EditorValue.ItemData
                    cboDivisionCellType.MaxDrop = cboDivisionList.Length
                    .Columns(10).CellType = cboDivisionCellType

                    'パラメトリック，長さ
                    '間隔
                    Dim cboGapCellType As New ComboBoxCellType
                    Dim cboGapList() As String = {"パラメトリック", "長さ"}
                    cboGapCellType.Items = cboGapList
                    ' "パラメトリック" is stored as 0 and "長さ" as 1.
                    cboGapCellType.ItemData = New String() {0, 1}
                    cboGapCellType.EditorValue = EditorValue.ItemData
                    cboGapCellType.MaxDrop = cboGapList.Length
                    .Columns(11).CellType = cboGapCellType

                    '始点側を小さく，終点側を小さく，中央を小さく，両端を小さく
                    'バイアス位置
                    Dim cboBiasPosCellType As New ComboBoxCellType
                    Dim cboBiasPoslist() As String = {"始点側を小さく", "終点側を小さく", "中央を小さく", "両端を小さく"}
                    cboBiasPosCellType.Items = cboBiasPoslist
                    ' The four bias positions are stored as 0 to 3 in list order.
                    cboBiasPosCellType.ItemData = New String() {0, 1, 2, 3}
                    cboBiasPosCellType.EditorValue = EditorValue.ItemData
                    cboBiasPosCellType.MaxDrop = cboBiasPoslist.Length
                    .Columns(13).CellType = cboBiasPosCellType
                End With

                ' Two alternating row styles are defined; only the second gets a colour, so every
                ' other row takes the tab's pink.
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                'シート背景色設定
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor

            End With


            ' An empty string tells the caller the sheet was built without error.
            Return ""

        Catch ex As Exception
            ' The message ends with the exception text and stack trace, each on its own line.
            Return "｢カーブメッシュ｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


End Module
