' Resets one spreadsheet row after its code changes, on the constraint, static-load and view
' sheets. Each function clears the row's entry cells and then calls SprSetFocus for single columns
' and SprSetFocus2 for column ranges, passing True or False per column. The code read from the row
' chooses which columns get which flag, and on the first two sheets it also chooses the cell type.
' On success each function returns an empty string; on any exception it returns a message with the
' exception text and stack trace instead of throwing.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType

Partial Module MdSprChange

	''=========================================================================================
	''　機能：｢拘束条件｣シートのフォーカス設定をする
	''　引数：I  object SprObj  ：対象スプレッド
	''　　　：I  int    IdxRow  ：行Index
	''　戻値：string ：エラーメッセージ
	''=========================================================================================
	Public Function SprFormatBoundary(ByVal SprObj As Object, ByVal IdxRow As Integer) As String

		' A failure in any late-bound call on SprObj or its sheet lands in the Catch below and is
		' returned as text.
		Try

			Dim objCNum As New NumberCellType
			Dim objCGen As New GeneralCellType
			Dim objREL As String
			Dim i As Integer

			'-----　セル タイプ設定　-----
			objCNum.DecimalPlaces = 0
			' Shows at least one and up to six decimals: 2 displays as 2.0 and 1.25 as 1.25.
			objCGen.FormatString = "0.0#####"

			'-----　Spread情報取得　-----
			Dim objBnd As Object = SprObj.ActiveSheet

			'-----　参照座標取得　-----
			objREL = objBnd.Cells(IdxRow, 0).Text()

			'-----　全てのセルの値をクリア　-----
			For i = 2 To objBnd.ColumnCount - 1
				' Clearing starts at column 2, so column 0 (the code just read) and column 1 keep
				' their contents.
				objBnd.Cells(IdxRow, i).text = ""
			Next i

			'-----　各セルをフォーカス設定・状態設定　-----
			Select Case objREL
				' A code outside these seven changes no flags, although the row's cells have
				' already been cleared.
				Case "X", "Y", "Z"
					SprSetFocus(SprObj, IdxRow, 4, True)
					SprSetFocus2(SprObj, IdxRow, 5, objBnd.ColumnCount - 1, False)

				Case "N", "P", "C", "S"
					SprSetFocus(SprObj, IdxRow, 4, False)
					SprSetFocus2(SprObj, IdxRow, 5, objBnd.ColumnCount - 1, True)

			End Select

			'-----　セルタイプ設定　-----
			If objREL = "N" Then
				' Only N gets the decimal format. P, C and S get number cells with zero decimal
				' places, from column 5 to the last column.
				For i = 5 To objBnd.ColumnCount - 1
					objBnd.Cells(IdxRow, i).CellType = objCGen
				Next i
			ElseIf objREL = "P" OrElse objREL = "C" OrElse objREL = "S" Then
				For i = 5 To objBnd.ColumnCount - 1
					objBnd.Cells(IdxRow, i).CellType = objCNum
				Next i
			End If

			objBnd = Nothing

			'-----　戻り値設定　-----
			SprFormatBoundary = ""

		Catch ex As Exception
			SprFormatBoundary = "｢拘束条件｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
		End Try

	End Function

	''=========================================================================================
	''　機能：｢静解析｣シートのフォーカス設定をする
	''　引数：I  object SprObj  ：対象スプレッド
	''　　　：I  int    IdxRow  ：行Index
	''　戻値：string ：エラーメッセージ
	''=========================================================================================
	Public Function SprFormatLoad(ByVal SprObj As Object, ByVal IdxRow As Integer) As String

		Try

			Dim objCNum As New NumberCellType
			Dim objCGen As New GeneralCellType
			Dim objREL As String
			Dim i As Integer

			'-----　セル タイプ設定　-----
			objCNum.DecimalPlaces = 0
			objCGen.FormatString = "0.0#####"

			'-----　Spread情報取得　-----
			Dim objBnd As Object = SprObj.ActiveSheet

			'-----　参照座標取得　-----
			objREL = objBnd.Cells(IdxRow, 0).Text

			'-----　全てのセルの値をクリア　-----
			For i = 2 To objBnd.ColumnCount - 1
				objBnd.Cells(IdxRow, i).text = ""
			Next i

			'-----　各セルをフォーカス設定・状態設定　-----
			Select Case objREL.Substring(0, 4)
				' A code shorter than four characters makes Substring throw. The row then stays
				' cleared and the error message is returned.
				Case "GRAV"
					SprSetFocus2(SprObj, IdxRow, 3, 7, True)
					SprSetFocus2(SprObj, IdxRow, 8, objBnd.ColumnCount - 1, False)

				Case "PRES"
					SprSetFocus2(SprObj, IdxRow, 5, 7, False)
					SprSetFocus2(SprObj, IdxRow, 8, objBnd.ColumnCount - 1, True)

				' Unlike PRES, the True range stops at column 13, and columns 14 onward get False.
				Case "PREB"
					SprSetFocus2(SprObj, IdxRow, 5, 7, False)
					SprSetFocus2(SprObj, IdxRow, 8, 13, True)
					SprSetFocus2(SprObj, IdxRow, 14, objBnd.ColumnCount - 1, False)

				Case "FORB"
					SprSetFocus2(SprObj, IdxRow, 4, 13, True)
					SprSetFocus2(SprObj, IdxRow, 14, objBnd.ColumnCount - 1, False)


				' Column 7 alone gets False, between the True ranges of columns 4–6 and column 8
				' onward.
				Case "PCFX", "PCFY", "PCFZ", "PCXE", "PCYE", "PCZE"
					SprSetFocus2(SprObj, IdxRow, 4, 6, True)
					SprSetFocus(SprObj, IdxRow, 7, False)
					SprSetFocus2(SprObj, IdxRow, 8, objBnd.ColumnCount - 1, True)


				Case "PBFX", "PBFY", "PBFZ", "PBXE", "PBYE", "PBZE"
					SprSetFocus2(SprObj, IdxRow, 4, 6, True)
					SprSetFocus(SprObj, IdxRow, 7, False)
					SprSetFocus2(SprObj, IdxRow, 8, 13, True)
					SprSetFocus2(SprObj, IdxRow, 14, objBnd.ColumnCount - 1, False)

				' Columns 2 and 3 get no flag call here, so they keep whatever state they had.
				Case Else
					SprSetFocus2(SprObj, IdxRow, 4, objBnd.ColumnCount - 1, True)
			End Select

			'-----　セルタイプ設定　-----
			Select Case Right(objREL, 1)
				' The cell type is chosen by the code's last character, independently of the
				' prefix match above. For example, PREB ends in B and gets general cells from
				' column 8. A code ending in any other letter leaves the cell types as they were.
				Case "N", "B"
					For i = 8 To objBnd.ColumnCount - 1
						objBnd.Cells(IdxRow, i).CellType = objCGen
					Next i

				Case "P", "C", "S"
					For i = 8 To objBnd.ColumnCount - 1
						objBnd.Cells(IdxRow, i).CellType = objCNum
					Next i
			End Select

			objBnd = Nothing

			'-----　戻り値設定　-----
			SprFormatLoad = ""

		Catch ex As Exception
			SprFormatLoad = "｢静解析｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
		End Try

	End Function

	''=========================================================================================
	''　機能：｢ビュー｣シートのフォーカス設定をする
	''　引数：I  object SprObj  ：対象スプレッド
	''　　　：I  int    IdxRow  ：行Index
	''　戻値：string ：エラーメッセージ
	''=========================================================================================
	Public Function SprFormatView(ByVal SprObj As Object, ByVal IdxRow As Integer) As String

		Try

			Dim objVEC As Object
			Dim i As Integer

			'-----　Spread情報取得　-----
			Dim objVW As Object = SprObj.ActiveSheet

			'-----　Vector方向取得　-----
			objVEC = objVW.Cells(IdxRow, 3)

			'-----　変形後ベクトルの場合　-----
			If objVEC.Value = 0 Then

				'-----　全てのセルの値をクリア　-----
				For i = 4 To objVW.ColumnCount - 1
					' Each column from 4 is cleared and set True one cell at a time.
					objVW.Cells(IdxRow, i).text = ""
					SprSetFocus(SprObj, IdxRow, i, True)
				Next i

				'-----　変形前ベクトルの場合　-----
			Else
				' For any value other than 0, the cell contents are kept and columns 4 onward are
				' set False in one range call.
				SprSetFocus2(SprObj, IdxRow, 4, objVW.ColumnCount - 1, False)
			End If

			objVW = Nothing

			'-----　戻り値設定　-----
			SprFormatView = ""

		Catch ex As Exception
			' The same message layout is used in all three functions: text, exception message and
			' stack trace, separated by vbLf.
			SprFormatView = "｢ビュー｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
		End Try

	End Function

End Module
