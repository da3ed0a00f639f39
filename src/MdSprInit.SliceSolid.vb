' Builds a new "ソリッド分割" sheet on a spread control passed in late-bound, appending it after any
' existing sheets and making it the active one. A block of 17 fixed columns with a two-row grouped
' header is laid out first, followed by 99 "ID" columns. Cell types are set for all columns at
' once and then overridden for specific columns, and the four dropdown columns store item codes
' rather than display text. Returns an empty string when the sheet is built, or a message with the
' exception details otherwise.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType

Partial Module MdSprInit

	'ソリッド分割表作成
	Function SprInitSliceSolid(ByVal SprObj As Object) As String

		Try
			Dim Col As Integer
			Dim ColField As Integer
			Dim ColGyou As Integer
			Dim dataModel As FarPoint.Win.Spread.Model.DefaultSheetDataModel
			Dim grpColHd As String() = {"TYPE", "ID", "削除", "サーフェイスID", "埋め込みオプション", "", "オフセット/" & vbLf & "面座標", "座標系", "基点", "", "", "ポイント1/先端", "", "", "ポイント2", "", ""}
			Dim grpColHd2 As String() = {"", "", "", "", "埋込方向", "カーブ選択", "", "", "P1/X", "Y", "Z", "P2/X", "Y", "Z", "P3/X", "Y", "Z"}
			Dim txt As TextCellType = New TextCellType
			Dim numb As NumberCellType = New NumberCellType
			Dim gene As GeneralCellType = New GeneralCellType

			numb.DecimalPlaces = 0          '数値に設定(小数点なし)
			gene.FormatString = "0.0#####"  '数値に設定
			With SprObj

				'シートを1枚追加する
				.Sheets.Count = .Sheets.Count + 1
				'対象のシートを移動する
				.ActiveSheetIndex = .Sheets.Count - 1

				'タブカラーを設定する
				.TabStrip(.ActiveSheetIndex).BackColor = Color.LightSeaGreen

				'データモデルを取得
				dataModel = .ActiveSheet.Models.Data

				'シート設定
				With .ActiveSheet
					.SheetName = "ソリッド分割"
					.RowHeaderColumnCount = 1
					.ColumnHeaderRowCount = 2

					' The row count is fixed; the column count is the 17 fixed header columns plus
					' 99 ID columns, so 116 in total.
					.RowCount = 99999
					.ColumnCount = grpColHd.Length + 99

					'行列ヘッダ設定
					.RowHeader.Columns(0).Width = 40
					.RowHeader.Columns(0).HorizontalAlignment = CellHorizontalAlignment.Center
					.ColumnHeader.Rows(-1).Height = 25
					.Rows(-1).Height = 20
					.Rows(-1).VerticalAlignment = CellVerticalAlignment.Center

					.Columns(-1).Width = 70
					.Columns(0).Width = 53
					.Columns(1).Width = 60
					.Columns(2).Width = 100
					.Columns(4).Width = 90
					.Columns(7).Width = 50

					.Columns(-1).HorizontalAlignment = CellHorizontalAlignment.Right
					.Columns(0).HorizontalAlignment = CellHorizontalAlignment.Left
					.Columns(2).HorizontalAlignment = CellHorizontalAlignment.Left
					.Columns(4).HorizontalAlignment = CellHorizontalAlignment.Left
					.Columns(5).HorizontalAlignment = CellHorizontalAlignment.Left
					.Columns(7).HorizontalAlignment = CellHorizontalAlignment.Left
					' The whole-sheet number type with no decimals must be set before the
					' per-column assignments that follow (column 6, columns 8–16 and the dropdown
					' columns), because setting it afterwards would overwrite them.
					.Columns(-1).CellType = numb
					.Columns(6).CellType = gene

					For Col = 8 To 16
						.Columns(Col).CellType = gene
					Next Col

					'ヘッダー作成
					For Col = 0 To grpColHd.Length - 1
						.ColumnHeader.Cells(0, Col).Text = grpColHd(Col)
						.ColumnHeader.Cells(1, Col).Text = grpColHd2(Col)
						' A column whose second-row label is empty gets its top header cell merged
						' down over both rows; this covers columns 0–3, 6 and 7.
						If grpColHd2(Col).Length = 0 Then
							.Models.ColumnHeaderSpan.Add(0, Col, 2, 1)
						End If
						ColField = 1
						' Counts the empty top-row labels that follow and widens the current top
						' cell across them. At column 8 ("基点"), columns 9 and 10 are empty and
						' column 11 is not, so ColField becomes 3 and the span covers columns
						' 8–10. The upper bound of Length - 2 keeps ColGyou + 1 inside the array.
						For ColGyou = Col To grpColHd.Length - 2
							If grpColHd(ColGyou + 1).Length <> 0 Then
								Exit For
							End If
							ColField = ColField + 1
						Next ColGyou

						If ColField <> 1 Then
							.Models.ColumnHeaderSpan.Add(0, Col, 1, ColField)
						End If
					Next Col
					.Models.ColumnHeaderSpan.Add(0, 4, 1, 2)

					'連番セット
					Col = grpColHd.Length - 1
					For IdNo As Integer = 1 To 99
						Col = Col + 1
						.ColumnHeader.Cells(0, Col).Text = "ID" & IdNo.ToString
						.Models.ColumnHeaderSpan.Add(0, Col, 2, 1)
					Next IdNo

					'種類用コンボボックス
					Dim CboKind1 As New ComboBoxCellType
					Dim TypeText As String() = {"あり体積小", "あり体積大", "あり重心X大", "あり重心X小", "あり重心Y大", "あり重心Y小", "あり重心Z大", "あり重心Z小", "なし体積大小", "なし体積小大", "なし重心X大小", "なし重心X小大", "なし重心Y大小", "なし重心Y小大", "なし重心Z大小", "なし重心Z小大"}
					' With Option Strict Off, these Integer literals are converted to strings.
					' Setting EditorValue.ItemData makes the cell value the matching code rather
					' than the displayed text.
					Dim TypeData As String() = {1, 2, 11, 12, 21, 22, 31, 32, -1, -2, -11, -12, -21, -22, -31, -32}

					CboKind1.Items = TypeText
					CboKind1.ItemData = TypeData
					CboKind1.EditorValue = EditorValue.ItemData
					.Columns(2).CellType = CboKind1

					'埋め込みオプション用コンボボックス
					Dim CboKind2 As New ComboBoxCellType
					Dim TypeText2 As String() = {"自動", "方向の指定", "ｵﾌｾｯﾄ"}
					Dim TypeData2 As String() = {0, 1, 2}

					CboKind2.Items = TypeText2
					CboKind2.ItemData = TypeData2
					CboKind2.EditorValue = EditorValue.ItemData
					.Columns(4).CellType = CboKind2

					'カーブ選択用コンボボックス
					Dim CboKind3 As New ComboBoxCellType
					Dim TypeText3 As String() = {"ｱｳﾄﾗｲﾝ", "すべて"}
					Dim TypeData3 As String() = {0, 1}

					CboKind3.Items = TypeText3
					CboKind3.ItemData = TypeData3
					CboKind3.EditorValue = EditorValue.ItemData
					.Columns(5).CellType = CboKind3

					'座標系用コンボボックス
					Dim CboKind4 As New ComboBoxCellType
					Dim TypeText4 As String() = {"直交", "円筒", "球"}
					Dim TypeData4 As String() = {0, 1, 2}

					CboKind4.Items = TypeText4
					CboKind4.ItemData = TypeData4
					CboKind4.EditorValue = EditorValue.ItemData
					.Columns(7).CellType = CboKind4
					'バリエーション用コンボボックス
					Dim CboKindVariation As New ComboBoxCellType
					Dim TypeTextVariation As String() = {"PPL", "PPLX", "PPLY", "PPLZ", "PMA", "AL", "PEM", "NPL", "NPLX", "NPLY", "NPLZ", "NMA", "NEM"}
					Dim TypeDataVariationText As String() = {200, 1200, 2200, 3200, 201, 202, 203, 210, 1210, 2210, 3210, 211, 213}

					CboKindVariation.Items = TypeTextVariation
					CboKindVariation.ItemData = TypeDataVariationText
					CboKindVariation.EditorValue = EditorValue.ItemData
					' MaxDrop equals the item count, so all 13 entries show in the dropdown at
					' once.
					CboKindVariation.MaxDrop = TypeTextVariation.Length
					.Columns(0).CellType = CboKindVariation

					' Freezes all 17 fixed columns so that only the ID columns scroll sideways.
					.FrozenColumnCount = grpColHd.Length
				End With

				'シート色設定
				.Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
				' The second alternating row style reuses the tab colour assigned above, so the
				' row banding matches the tab.
				.Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor

			End With
			SprInitSliceSolid = ""

		Catch ex As Exception
			' The returned message joins the exception text and its stack trace with line feeds.
			SprInitSliceSolid = "｢ソリッド分割｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
		End Try

	End Function

End Module
