' Reads the work-plane sheet of a spreadsheet control into the global Ws table, one plane per row,
' and returns an empty string on success or a Japanese error message. Rows are read top down until
' the first row with no filled focusable cell. num.WorkSys counts planes and indexes Ws from 1,
' while InIdx links each WID to its plane and is checked for point IDs. Blank cells inherit values
' from earlier planes, so rows must be read in order and the first row must be complete. On each
' error, SprTopLeftActive moves the view to the offending cell.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module MdSprGet
	
	'************************************************************************************************
	'* 機能      : {ワークプレーン}シートを読む
	'*
	'* 返り値    : String                :空白         =正常
	'*                                    それ以外     ="エラーメッセージ"
	'*
	'* 機能説明  : {ワークプレーン}シートのデータをグローバル変数に読込み
	'*
	'* 備考      :
	'************************************************************************************************
	Public Function SprGetWorkSys(ByVal SprObj As Object) As String
		
		Try
			Dim Row, Col As Integer
			Dim WId, SurfCnt As Integer
			Dim X As Double
			Dim XWk(2) As Double
			Dim YWk(2) As Double
			Dim ZWk(2) As Double
			Dim PoId(2) As Integer
			' These four start at 0 on every read, so a blank coordinate is copied only from a
			' plane read earlier on this sheet.
			Dim lType As Integer = 0
			Dim lPoId As Integer = 0
			Dim i3D As Integer = 0
			Dim i2D As Integer = 0
			
			Dim Ret As Boolean
			
			With SprObj
				' The sheet is made active first, because every read below goes through
				' .ActiveSheet.
				.ActiveSheetIndex = GetSheetIndex(SprObj, "ワークプレーン")
				With .ActiveSheet
					For Row = 0 To .RowCount - 1
						Ret = False
						' Arrays are reference types, and the post-row step assigns these arrays
						' to Ws by reference. ReDim gives each row new arrays, so the next row
						' cannot overwrite an earlier plane's coordinates.
						ReDim XWk(2)
						ReDim YWk(2)
						ReDim ZWk(2)
						ReDim PoId(2)
						For Col = 0 To .ColumnCount - 1
							If .Cells(Row, Col).CanFocus = True Then
								If .Cells(Row, Col).Text.Trim.Length <> 0 Then
									Ret = True
									Exit For
								End If
							End If
						Next 
						' The first blank row ends the read, so any rows below it are ignored even
						' if they are filled.
						If Ret = False Then
							Exit For
						End If
						' The first plane has no earlier row to inherit from, so every focusable
						' cell from column 1 on must be filled. Column 0 is not checked here.
						If num.WorkSys = 0 Then
							For Col = 1 To .ColumnCount - 1
								If .Cells(Row, Col).CanFocus = True Then
									If .Cells(Row, Col).Text.Length = 0 Then
										SprTopLeftActive(SprObj, Row, Col)
										SprGetWorkSys = "最初の行の" & .ColumnHeader.Cells(0, Col).Text & "は必ず入力して下さい。"
										Exit Function
									End If
								End If
							Next 
						End If
						' The count is raised before any cell is read, so Ws entries start at 1
						' and a zero in InIdx means "no entry".
						num.WorkSys = num.WorkSys + 1
						For Col = 0 To .ColumnCount - 1
							' Filled focusable cells (and the WID cell) are read from the sheet. Blank focusable cells go to
							' the ElseIf branch and take their value from an earlier row. Cells that cannot take focus are skipped.
							If .Cells(Row, Col).CanFocus = True AndAlso (.Cells(Row, Col).Text.Length <> 0 OrElse .ColumnHeader.Cells(0, Col).Text = "WID") Then
								Select Case .ColumnHeader.Cells(0, Col).Text
									Case "WID"
										If .Cells(Row, Col).Text.Length = 0 Then
											SprTopLeftActive(SprObj, Row, Col)
											SprGetWorkSys = .ColumnHeader.Cells(0, Col).Text & "は必ず入力して下さい。"
											Exit Function
										End If
								End Select
								
								If .Cells(Row, Col).Text.Length <> 0 Then
									Select Case .ColumnHeader.Cells(0, Col).Text
										Case "TYPE"
											Ws(num.WorkSys).iType = .Cells(Row, Col).Value
										Case "WID"
											If Integer.TryParse(.Cells(Row, Col).Text, WId) = False Then
												SprTopLeftActive(SprObj, Row, Col)
												SprGetWorkSys = .ColumnHeader.Cells(0, Col).Text & "には整数を入力して下さい。"
												Exit Function
											End If
											If WId <= 0 Then
												SprTopLeftActive(SprObj, Row, Col)
												SprGetWorkSys = .ColumnHeader.Cells(0, Col).Text & "には1以上を入力して下さい。"
												Exit Function
											End If
											If .ColumnHeader.Cells(0, Col).Text = "WID" Then
												' A nonzero InIdx(WId).Ws means an earlier row
												' already claimed this WID.
												If InIdx(WId).Ws <> 0 Then
													SprTopLeftActive(SprObj, Row, Col)
													SprGetWorkSys = "WIDが重複しています。同じWIDは使用しないで下さい。"
													Exit Function
												End If
												Ws(num.WorkSys).id = WId
												InIdx(WId).Ws = num.WorkSys
											End If
										Case "座標系"
											Ws(num.WorkSys).type = .Cells(Row, Col).value
										Case Else
											Select Case Ws(num.WorkSys).iType
												Case -3 To 1
													If Double.TryParse(.Cells(Row, Col).Text, X) = False Then
														SprTopLeftActive(SprObj, Row, Col)
														SprGetWorkSys = .ColumnHeader.Cells(0, Col).Text & "には実数を入力して下さい。"
														Exit Function
													End If
													' Coordinate columns start at index 3, with three
													' per point. For example, Col 7 gives SurfCnt =
													' Int(4/3) = 1 and (7-3) Mod 3 = 1, so the value
													' becomes the Y of point 1.
													SurfCnt = VB.Int((Col - 3) / 3)
													Select Case (Col - 3) Mod 3
														Case 0
															XWk(SurfCnt) = X
														Case 1
															YWk(SurfCnt) = X
														Case 2
															ZWk(SurfCnt) = X
															' For negative types, reading stops at the first Z
															' (column 5). Only point 0 is read and the rest of
															' the row is skipped.
															If Ws(num.WorkSys).iType < 0 Then
																Exit For
															End If
													End Select
												Case 2
													' Type 2 takes point IDs in columns 3 to 5. Each ID
													' must already be recorded in InIdx(...).Po.
													If Integer.TryParse(.Cells(Row, Col).Text, WId) = False Then
														SprTopLeftActive(SprObj, Row, Col)
														SprGetWorkSys = .ColumnHeader.Cells(0, Col).Text & "には整数を入力して下さい。"
														Exit Function
													End If
													If WId < 0 Then
														SprTopLeftActive(SprObj, Row, Col)
														SprGetWorkSys = .ColumnHeader.Cells(0, Col).Text & "には0以上を入力して下さい。"
														Exit Function
													End If
													
													If InIdx(WId).Po = 0 Then
														SprTopLeftActive(SprObj, Row, Col)
														SprGetWorkSys = .ColumnHeader.Cells(0, Col).Text & "のポイントID:" & WId & "は入力されていません。"
														Exit Function
													End If
													PoId(Col - 3) = WId
											End Select
									End Select
								End If
							ElseIf .Cells(Row, Col).CanFocus = True Then
								' For the first plane, a blank cell keeps its default value.
								Select Case num.WorkSys
									Case 1
									Case Else
										Select Case .ColumnHeader.Cells(0, Col).Text
											Case "TYPE"
												' A blank TYPE inherits the previous row's type. A
												' TYPE column placed left of the coordinates lets
												' the later branches see the right iType.
												Ws(num.WorkSys).iType = Ws(num.WorkSys - 1).iType
											Case "WID"
												SprTopLeftActive(SprObj, Row, Col)
												SprGetWorkSys = .ColumnHeader.Cells(0, Col).Text & "は必ず入力して下さい。"
												Exit Function
											Case "座標系"
												' lType is the latest plane whose type is between -3
												' and 1, so type-2 rows are never the source here.
												Ws(num.WorkSys).type = Ws(lType).type
											Case Else
												' Type 1 copies blanks from the last type-1 plane.
												' Other types copy from the last plane of types -3
												' to 0. Without such a plane, the cell must be
												' filled.
												If Ws(num.WorkSys).iType = 1 Then
													lPoId = i2D
												Else
													lPoId = i3D
												End If
												If lPoId = 0 Then
													SprTopLeftActive(SprObj, Row, Col)
													SprGetWorkSys = .ColumnHeader.Cells(0, Col).Text & "は必ず入力して下さい。"
													Exit Function
												End If
												Select Case Ws(num.WorkSys).iType
													Case -3 To 1
														SurfCnt = VB.Int((Col - 3) / 3)
														Select Case (Col - 3) Mod 3
															Case 0
																XWk(SurfCnt) = Ws(lPoId).x(SurfCnt)
															Case 1
																YWk(SurfCnt) = Ws(lPoId).y(SurfCnt)
															Case 2
																ZWk(SurfCnt) = Ws(lPoId).z(SurfCnt)
																If Ws(num.WorkSys).iType < 0 Then
																	Exit For
																End If
														End Select
													' A point-ID cell can never inherit a value, so a
													' blank one is rejected.
													Case 2
														SprTopLeftActive(SprObj, Row, Col)
														SprGetWorkSys = .ColumnHeader.Cells(0, Col).Text & "には0以上を入力して下さい。"
														Exit Function
												End Select
										End Select
								End Select
							End If
						Next 
Continue1: 
						' Once the row is stored, it becomes the latest source that later rows
						' copy blank cells from.
						Select Case Ws(num.WorkSys).iType
							Case -3 To 1
								Ws(num.WorkSys).x = XWk
								Ws(num.WorkSys).y = YWk
								Ws(num.WorkSys).z = ZWk
								If Ws(num.WorkSys).iType = 1 Then
									i2D = num.WorkSys
								Else
									i3D = num.WorkSys
								End If
								lType = num.WorkSys
							Case 2
								Ws(num.WorkSys).p = PoId
						End Select
					Next 
				End With 
			End With 
			
			SprGetWorkSys = ""
		Catch ex As Exception
			
			' The returned text carries the exception message and the stack trace after the fixed
			' message.
			SprGetWorkSys = "｢ワークプレーン｣シートの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
		End Try
		
	End Function
End Module
