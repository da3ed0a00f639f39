' Appends a new sheet to the late-bound spread object passed in, makes it active, and configures
' it as a five-column plate property editor covering PID, title, MID, thickness and element type.
' Each column gets its width, alignment and cell type, and the element type column gets a combo
' box. Failure is reported only through the returned string, and an empty string means success.
Option Strict Off
Option Explicit On

Partial Public Class FrmEditProperty
    Inherits System.Windows.Forms.Form
#Region " コマンド定義 "
    ' 板プロパティシート名
    Private Const EDITSHEET_NAME_PSHELL As String = "板プロパティ"

#End Region

    ''' <summary>
    ''' シートの作成(板プロパティ)
    ''' </summary>
    ''' <param name="SprObj">強調シートオブジェクト</param>
    ''' <returns>エラーMSG</returns>
    ''' <remarks>エラーMSGが空白なら正常終了</remarks>
    Public Function SprInitEditPShell(ByVal SprObj As Object) As String

        ' Any exception during setup is turned into a returned message rather than rethrown, so
        ' the caller must test for an empty string.
        Try

            ' 列ヘッダー名/幅(各文字の半角全角を考慮して設定すること！)
            Dim HeaderColumnName() As String = {"PID", "タイトル", "MID", "板厚", "要素タイプ"}     ' *14
            ' セルタイプ
            Dim TextCellType As New FarPoint.Win.Spread.CellType.TextCellType          ' 文字列
            ' With DecimalPlaces set to 0, the MID column shows whole numbers only.
            Dim NumberCellType As New FarPoint.Win.Spread.CellType.NumberCellType      ' 数値
            ' Format "0.0#####" shows at least one decimal and up to six, for example 2 becomes
            ' "2.0" and 1.25 stays "1.25".
            Dim GeneralCellType As New FarPoint.Win.Spread.CellType.GeneralCellType    ' 全般

            ' セルの書式設定
            NumberCellType.DecimalPlaces = 0   ' 数値設定の小数点以下桁数

            ' セルの書式設定
            GeneralCellType.FormatString = "0.0#####"         ' 全般設定の表示形式

            ' SprObj is an Object, so every member used below is resolved at run time; a spread
            ' object lacking them fails into the Catch.
            With SprObj
                ' スプレッドシートの追加(表示するシートが無い状態でシート追加するとエラーとなるらしい)
                .Sheets.Count = .Sheets.Count + 1
                ' シートを選択
                .ActiveSheetIndex = .Sheets.Count - 1
                ' タブを灰色にする
                .TabStrip(.ActiveSheetIndex).BackColor = Color.LightGray

                ' Because the new sheet was just made active, all settings in this block apply to
                ' it, not to sheets added earlier.
                With .ActiveSheet
                    ' シートのプロパティ
                    .SheetName = EDITSHEET_NAME_PSHELL

                    ' ヘッダーは1
                    .RowHeaderColumnCount = 1
                    ' There is a single header row, so the header loop below writes to row 0.
                    .ColumnHeaderRowCount = 1

                    ' 行数も取りあえず
                    ' 更新系ツールにおいて、既存レコード件数が999を超える場合があるため、
                    ' 大きめの値としている。
                    ' 暫定的に、パフォーマンスが大きく劣化しない値として、999としている。
                    .RowCount = 999

                    ' 列数を項目数で設定
                    .ColumnCount = HeaderColumnName.Length
                    ' 行ヘッダーの幅(左右10ドット)
                    .RowHeader.Columns(0).Width = 40
                    ' 列ヘッダーの内容を全てセンタリング
                    .ColumnHeader.Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                    ' 列高さ
                    .ColumnHeader.Rows(-1).Height = 25

                    ' データ入力は基本右寄せ
                    .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right

                    ' 以下、指定列のみ
                    .Columns(1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left   ' 左詰め(タイトル)
                    ' Column indexes 0 to 4 follow the order of HeaderColumnName, so reordering
                    ' headers means updating every index here.
                    .Columns(4).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left   ' 左詰め(要素タイプ)

                    ' セルタイプ設定
                    .Columns(0).CellType = NumberCellType   ' [PID]
                    .Columns(-1).Width = 60                 ' [すべて]
                    ' The later assignment replaces the NumberCellType set two lines above, so PID
                    ' ends up as text.
                    .Columns(0).CellType = TextCellType     ' [PID]
                    ' These widths override the 60 set for all columns just above.
                    .Columns(1).Width = 190                 ' [タイトル]
                    .Columns(4).Width = 85                  ' [要素タイプ]

                    .Columns(2).CellType = NumberCellType   ' [MID]
                    .Columns(3).CellType = GeneralCellType  ' [板厚]

                    ' Index -1 applies the setting to every row of the sheet.
                    .Rows(-1).Height = 25  ' 行幅

                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center  ' 行内中央

                    ' 列ヘッダーの項目名設定
                    For i As Integer = 0 To HeaderColumnName.Length - 1
                        ' 項目名
                        .ColumnHeader.Cells(0, i).Text = HeaderColumnName(i)
                    Next

                    '要素タイプコンボボックスの設定
                    Dim CmbElementType As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim Str1() As String = New String() {"1次", "2次"}
                    CmbElementType.Items = Str1
                    CmbElementType.ItemData = New String() {CStr(-1), CStr(-2)}
                    ' With ItemData as the editor value, choosing "2次" stores "-2" in the cell,
                    ' not the visible text.
                    CmbElementType.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    .Columns(4).CellType = CmbElementType
                End With

                ' 背景色系統
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' With a two-row pattern, pattern entry 1 takes the tab's light gray, so every
                ' second row is shaded.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor
            End With

            ' 正常終了
            Return ""

        Catch ex As Exception
            ' The message joins fixed text, the exception message and the stack trace with line
            ' feeds.
            Return "｢板プロパティ｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function
End Class
