' Fills two spreadsheet sheets from the model arrays: boundary conditions from Bc and supports
' from Vs, both visited in InIdx order from 1 to MAX_INDEX. Each function selects its sheet by
' name, clears the sheet's data model, then writes one row per indexed entry. Values that repeat
' the previous entry's are left blank unless the matching vFlag option is set or the row is the
' first. Both return an empty string on success and a message with the stack trace on an
' exception.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports System.Windows.Forms

Imports BELVOZA.MdFEMHeader
Imports BELVOZA.MdMain

Imports GrapeCity.Spreadsheet.Win
Imports FarPoint.Excel


Partial Module MdSprSet
	
	''' <summary>
	''' Three indexes remember earlier written entries for blanking repeats: icntP is the previous
	''' entry of any type, icntX the previous one of type -3 to -1, and nextIcntP the previous one
	''' of type 1.
	''' </summary>
	Public Function SprSetBoundary(ByVal SprObj As Object) As String
		Dim axis As String
		Dim strBuf As String
		Dim nRow As Integer
		Dim ix, iTyp As Integer
		Dim cntP As Integer
		Dim icntX, icntP As Integer
		Dim nextIcntP As Integer
		Dim iCol, iIdx As Integer

		Dim cellT1 As NumberCellType
		Dim cellT2 As GeneralCellType

		Dim DataClass As FarPoint.Win.Spread.Model.DefaultSheetDataModel

		Try
			strBuf = ""
			cellT1 = New NumberCellType
			cellT2 = New GeneralCellType

			cellT1.DecimalPlaces = 0
			cellT2.FormatString = "0.0#####"

			' Starting at -1 makes the first increment land on row 0.
			nRow = -1
			icntX = 0 : nextIcntP = 0
			With SprObj
				.ActiveSheetIndex = GetSheetIndex(SprObj, "拘束条件")

				DataClass = .ActiveSheet.Models.Data ' Data Modelを取得

				DataClass.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)


				For ix = 1 To MAX_INDEX
					If (InIdx(ix).Bc <> 0) Then
						cntP = InIdx(ix).Bc

						With Bc(cntP)
							nRow = nRow + 1

							'iType(-1 〜 -3, 1 〜 4)
							iTyp = .iType
							' Type 0 entries store the axis X, Y or Z as -1, -2 or -3 in column 0,
							' and any other axis leaves column 0 empty; they match no case in the
							' later Select.
							If iTyp = 0 Then
								axis = .axis
								Select Case axis
									Case "X"
										DataClass.SetValue(nRow, 0, -1)
									Case "Y"
										DataClass.SetValue(nRow, 0, -2)
									Case "Z"
										DataClass.SetValue(nRow, 0, -3)
								End Select
								If vFlag.Boundary = True OrElse nRow = 0 OrElse .coord <> Bc(icntP).coord Then
									DataClass.SetValue(nRow, 4, .coord)
								End If
							Else
								DataClass.SetValue(nRow, 0, .iType)
							End If

							' Formatting runs after column 0 is set, and a non-empty result ends
							' the function with the sheet only partly filled.
							strBuf = SprFormatBoundary(SprObj, nRow)
							If (strBuf.Length() <> 0) Then
								SprSetBoundary = strBuf
								Exit Function
							End If


							DataClass.SetValue(nRow, 1, .id)
							If vFlag.Boundary = True OrElse nRow = 0 OrElse .sid <> Bc(icntP).sid Then
								DataClass.SetValue(nRow, 2, .sid)
							End If
							If vFlag.Boundary = True OrElse nRow = 0 OrElse .comp <> Bc(icntP).comp Then
								DataClass.SetValue(nRow, 3, .comp)
							End If


							'iType(-1 〜 -3, 1 〜 4)
							Select Case .iType
								Case -3 To -1
									' Compared against icntX, so type 0 entries never count as the
									' previous entry here.
									If vFlag.Boundary = True OrElse nRow = 0 OrElse .coord <> Bc(icntX).coord Then
										DataClass.SetValue(nRow, 4, .coord)
									End If
									icntX = cntP
								Case 1
									' Type 1 rows hold x, y, z triplets in general-format cells,
									' so index 2 goes to columns 11, 12 and 13.
									For iCol = 5 To SprObj.ActiveSheet.ColumnCount - 1
										SprObj.ActiveSheet.cells(nRow, iCol).CellType = cellT2
									Next
									For iIdx = 0 To UBound(.x)
										' A value is written when the array is longer than the
										' previous type 1 entry's or differs at that index; OrElse
										' stops the indexed comparison once the length test is
										' true.
										If vFlag.Boundary = True OrElse nextIcntP = 0 OrElse (.x.Length > Bc(nextIcntP).x.Length OrElse .x(iIdx) <> Bc(nextIcntP).x(iIdx)) Then
											DataClass.SetValue(nRow, 5 + iIdx * 3, .x(iIdx))
										End If
										If vFlag.Boundary = True OrElse nextIcntP = 0 OrElse (.y.Length > Bc(nextIcntP).y.Length OrElse .y(iIdx) <> Bc(nextIcntP).y(iIdx)) Then
											DataClass.SetValue(nRow, 6 + iIdx * 3, .y(iIdx))
										End If
										If vFlag.Boundary = True OrElse nextIcntP = 0 OrElse (.z.Length > Bc(nextIcntP).z.Length OrElse .z(iIdx) <> Bc(nextIcntP).z(iIdx)) Then
											DataClass.SetValue(nRow, 7 + iIdx * 3, .z(iIdx))
										End If
									Next iIdx
									nextIcntP = cntP
								' Types 2 to 4 put p values in whole-number cells in consecutive
								' columns from 5.
								Case 2 To 4
									For iCol = 5 To SprObj.ActiveSheet.ColumnCount - 1
										SprObj.ActiveSheet.cells(nRow, iCol).CellType = cellT1
									Next
									For iIdx = 0 To UBound(.p)
										DataClass.SetValue(nRow, 5 + iIdx, .p(iIdx))
									Next iIdx
							End Select
						End With
						' icntP is updated only for entries that produced a row.
						icntP = cntP

					End If
				Next ix

			End With
			SprSetBoundary = ""

		Catch ex As Exception
			SprSetBoundary = "｢拘束条件｣シートの表示中に予期しないエラーが発生しました。" & ControlChars.Lf & ex.Message & ControlChars.Lf & ex.StackTrace
		End Try
	End Function

	'----- 2024/11/09 引数変更 -----
	Public Function SprSetSupport(ByVal SprObj As Object) As String
		Dim nRow As Integer
		Dim ix, ns, nsMax As Integer

		Dim DataClass As FarPoint.Win.Spread.Model.DefaultSheetDataModel

		Try
			nRow = -1
			With SprObj
				.ActiveSheetIndex = GetSheetIndex(SprObj, "サポート")

				DataClass = .ActiveSheet.Models.Data ' Data Modelを取得

				DataClass.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)

				For ix = 1 To MAX_INDEX
					If (InIdx(ix).Vs <> 0) Then
						ns = InIdx(ix).Vs

						With Vs(ns)
							nRow = nRow + 1

							DataClass.SetValue(nRow, 1, .id)
							' comp is blanked when it equals the previous written support's; nsMax
							' holds that entry's index.
							If vFlag.Support = True OrElse nRow = 0 OrElse .comp <> Vs(nsMax).comp Then
								DataClass.SetValue(nRow, 2, .comp)
							End If
						End With
						nsMax = ns
					End If
				Next ix

			End With
			SprSetSupport = ""

		Catch ex As Exception
			SprSetSupport = "｢サポート｣シートの表示中に予期しないエラーが発生しました。" & ControlChars.Lf & ex.Message & ControlChars.Lf & ex.StackTrace
		End Try
	End Function

End Module
