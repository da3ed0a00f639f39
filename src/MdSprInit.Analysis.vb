' Builds the 解析セット input sheet by appending a new sheet to the late-bound Spread control passed in
' as SprObj, which is why Option Strict is off. Two parallel label arrays fill a two-column row
' header, and merges group the labels. The first data column then gets combo boxes with default
' codes for the solver, dimension, analysis type and processing step, number cells for the five ID
' rows and checkboxes for the output items. The second column is greyed and made unfocusable. The
' function returns an empty string on success or an error message otherwise.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread.Model
Partial Module MdSprInit
	'----------------------------------------------------------------------------------------------
	' 解析セットシートの初期表示
	'----------------------------------------------------------------------------------------------
	Public Function SprInitAnalysis(ByVal SprObj As Object) As String

		Try

			' Both arrays hold 24 entries, one per row, and are read by the same index. The blank
			' labels in rowHTxt fall inside the vertical header merges made further down.
			Dim rowHTxt(), rowHTxt2() As String
			rowHTxt = {"バージョン", "タイトル", "サブタイトル", "ソルバー", "次元", "解析タイプ", "処理ステップ", "拘束(SID)", "多点拘束(MID)", "静荷重(LID)", "固有値解析(METHOD)", "動解析(DLOAD)", "節点出力", "", "", "", "", "", "", "要素出力", "", "", "", ""}
			rowHTxt2 = {"", "", "", "", "", "", "", "", "", "", "", "", "変位", "荷重", "拘束点反力", "拘束条件式反力", "力バランス", "速度", "加速度", "コーナー", "要素内力", "応力", "ひずみ", "ひずみエネルギー"}

			Dim ButtonCellType As New ButtonCellType
			Dim TextCellType As New FarPoint.Win.Spread.CellType.TextCellType
			Dim NumberCellType As New FarPoint.Win.Spread.CellType.NumberCellType
			Dim GeneralCellType As New FarPoint.Win.Spread.CellType.GeneralCellType
			Dim CheckBoxCellType As New FarPoint.Win.Spread.CellType.CheckBoxCellType
			Dim i As Integer

			NumberCellType.DecimalPlaces = 0
			GeneralCellType.FormatString = "0.00000E+00"														'書式

			With SprObj
				' The appended sheet is last, so its index is Count - 1. Making it active lets the
				' later .ActiveSheet calls configure it.
				.Sheets.Count = .Sheets.Count + 1
				.ActiveSheetIndex = .Sheets.Count - 1
				.TabStrip(.ActiveSheetIndex).BackColor = Color.Pink

				Dim model As DefaultSheetDataModel = .ActiveSheet.Models.Data

				With .ActiveSheet

					.SheetName = "解析セット"
					.RowHeaderColumnCount = 2
					.ColumnHeaderRowCount = 0
					.RowCount = rowHTxt.Length													'ヘッダーセット
					.ColumnCount = 2

					.RowHeader.Columns(0).Width = 65
					' Index -1 applies the alignment to every row-header column.
					.RowHeader.Columns(-1).HorizontalAlignment = CellHorizontalAlignment.Left
					.RowHeader.Columns(1).Width = 70
					.Columns(0).Width = 125
					.Columns(1).Width = 600
					.Rows(-1).Height = 25
					.Rows(-1).VerticalAlignment = CellVerticalAlignment.Center
					.Rows(0).HorizontalAlignment = CellHorizontalAlignment.Left

					For i = 0 To rowHTxt.Length - 1
						.RowHeader.Cells(i, 0).Text = rowHTxt(i)
						.RowHeader.Cells(i, 1).Text = rowHTxt2(i)
						' Rows 0 to 11 have a single label, so both header columns are merged into
						' one.
						If i <= 11 Then
							.AddRowHeaderSpanCell(i, 0, 1, 2)
						End If
					Next

					' Header column 0 is merged over rows 12 to 18 (7 rows, nodal output) and rows
					' 19 to 23 (5 rows, element output). Column 1 shows each output item's own
					' name.
					.AddRowHeaderSpanCell(12, 0, 7, 1)												'行ヘッダーのマージ
					.AddRowHeaderSpanCell(19, 0, 5, 1)

					.AddSpanCell(0, 0, 1, 2)															'セル結合
					.Cells(0, 1).CanFocus = False
					.Cells(0, 1).BackColor = ButtonCellType.ButtonColor								'ボタンセル

					.AddSpanCell(1, 0, 1, 2)
					.AddSpanCell(2, 0, 1, 2)
					' Column 1 is merged from row 3 through row 23 (3 + 21 - 1) into one greyed
					' block. Column 1 is therefore only separately visible in rows 0 to 2, which
					' are spanned across both columns.
					.AddSpanCell(3, 1, 21, 1)
					.Cells(3, 1).CanFocus = False
					.Cells(3, 1).BackColor = ButtonCellType.ButtonColor
					'コンボボックスの設定
					Dim ComboBoxCellType1 As New FarPoint.Win.Spread.CellType.ComboBoxCellType		'ソルバー

					ComboBoxCellType1.Items = MdMain.SolVerName
					' The seven codes 0 to 6 pair by position with MdMain.SolVerName. With
					' EditorValue.ItemData the cell value is the code, so the default 1 selects
					' the second solver name.
					ComboBoxCellType1.ItemData = New String() {CStr(0), CStr(1), CStr(2), CStr(3), CStr(4), CStr(5), CStr(6)}
					ComboBoxCellType1.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
					.Cells(3, 0).CellType = ComboBoxCellType1
					.Cells(3, 0).value = 1

					Dim ComboBoxCellType2 As New FarPoint.Win.Spread.CellType.ComboBoxCellType		'次元
					Dim str2() As String = {"3D", "2D"}

					ComboBoxCellType2.Items = str2
					' The codes equal the dimension count, so the default value 3 selects "3D".
					ComboBoxCellType2.ItemData = New String() {CStr(3), CStr(2)}
					ComboBoxCellType2.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
					.Cells(4, 0).CellType = ComboBoxCellType2
					.Cells(4, 0).value = 3

					Dim ComboBoxCellType3 As New FarPoint.Win.Spread.CellType.ComboBoxCellType		'解析タイプ

					Dim str3() As String = {"静解析", "固有値解析", "動解析"}
					ComboBoxCellType3.Items = str3
					ComboBoxCellType3.ItemData = New String() {CStr(0), CStr(1), CStr(2)}
					ComboBoxCellType3.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
					.Cells(5, 0).CellType = ComboBoxCellType3
					.Cells(5, 0).value = 0

					Dim ComboBoxCellType4 As New FarPoint.Win.Spread.CellType.ComboBoxCellType		'処理ステップ
					Dim str4() As String = {"解析", "エクスポート", "モデル作成", "ジオメトリ作成"}
					ComboBoxCellType4.Items = str4

					ComboBoxCellType4.ItemData = New String() {CStr(0), CStr(1), CStr(2), CStr(3)}
					ComboBoxCellType4.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
					.Cells(6, 0).CellType = ComboBoxCellType4
					' The default code 2 selects モデル作成.
					.Cells(6, 0).value = 2

					'ボックセル
					.Cells(0, 0).Text = My.Application.Info.Version.ToString()								'バージョン表示
					.Cells(0, 0).CanFocus = False															'セル選択不可
					.Cells(0, 0).BackColor = ButtonCellType.ButtonColor										'ボタンセル

					' Row 0 cannot take focus, so editing starts at the title.
					.SetActiveCell(1, 0)																	'アクティブセル変更

					'各セルタイプ
					For i = 7 To 23
						If i <= 11 Then
							.Cells(i, 0).CellType = NumberCellType											'数値のみ入力可能
							.Cells(i, 0).HorizontalAlignment = CellHorizontalAlignment.Right
						Else
							.Cells(i, 0).CellType = CheckBoxCellType
							.Cells(i, 0).HorizontalAlignment = CellHorizontalAlignment.Left
						End If
						.Cells(i, 1).CanFocus = False													'セル選択不可
						.Cells(i, 1).BackColor = ButtonCellType.ButtonColor								'ボタンセル
					Next

				End With
			End With
			Return ""
		Catch ex As Exception
			' The caller receives the message, the exception text and the stack trace, separated
			' by line feeds.
			SprInitAnalysis = "｢" & "解析セット｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
		End Try
	End Function

End Module
