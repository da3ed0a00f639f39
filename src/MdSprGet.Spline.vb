' Reads every data row of the sheet named スプライン into the Gm entries, one new entry per row, and
' returns an empty string on success or an error message after moving the cursor to the offending
' cell. Rows are read top to bottom until the first row whose cells are all blank; within a row,
' each focusable cell is routed by its row-0 header text and by the row's TYPE code held in iType.
' Filled cells are parsed and range-checked, while blank cells copy the value from the most recent
' earlier row of a matching type, found through tracker variables that are moved after each row is
' stored. IDs are registered in InIdx as they are read and PIDs are looked up in InIdx(...).Ba, so
' those shared tables and num.Geometry already hold this sheet's earlier rows when a later row
' fails. Any exception is turned into a message carrying its text and stack trace.
Option Strict Off
Option Explicit On
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Partial Module MdSprGet
	'********************************************************
	'功能：｢スプライン｣シート->構造体
	'返回值: エラーメッセージ
	'********************************************************
	Public Function SprGetSpline(ByVal SprObj As Object) As String
		' Every validation failure sets the function result and leaves with Exit Function; the
		' Catch below only handles exceptions thrown while reading.
		Try
			' WdInt and WdDbl receive the result of the latest TryParse and are read again further
			' down the same cell's branch, so the store step uses whichever one the validation
			' just filled.
			Dim WdInt As Integer
			Dim WdDbl As Double
			' These arrays live across rows; ReDim Preserve allocates a new array each time it
			' resizes one, so an array already handed to an earlier entry is not changed when a
			' later row resizes the variable.
			Dim jg_nSpoI() As Integer
			Dim jg_nSpoX() As Double, jg_nSpoY() As Double, jg_nSpoZ() As Double
			Dim Son As Integer = 0
			' fMsg takes the reply of the cell check helpers; an empty string means the value
			' passed.
			Dim fMsg As String = ""
			'直前の行のジオメトリ番号
			Dim Och As Integer = 0
			'種類ごとに直前に読み込んだジオメトリ番号
			Dim an1 As Integer = 0
			' These keep their values between rows of one read of the sheet. Zero means no earlier
			' row of that kind, and a blank cell that needs one is then reported as missing.
			Dim Tojr As Integer = 0
			Dim jg1 As Integer = 0
			Dim ell1 As Integer = 0
			Dim ip1 As Integer = 0
			Dim an2 As Integer = 0
			Dim sp1 As Integer = 0
			Dim Tojs As Integer = 0
			Dim jg2 As Integer = 0
			Dim ell2 As Integer = 0

			'シートオブジェクトを設定
			Dim Ls As Object = SprObj
			' The sheet is reached through late binding on Object, which Option Strict Off allows;
			' the index GetSheetIndex returns for the sheet name selects the sheet read below.
			Ls.ActiveSheetIndex = GetSheetIndex(SprObj, "スプライン")
			Dim s14 As Object = Ls.ActiveSheet
			'スプラインエッジ

			For cNo As Integer = 0 To s14.RowCount - 1
				' A row counts as present when any of its cells has text other than whitespace;
				' the first row with none ends reading, so rows below a blank row are never read.
				Dim CheckFlg As Boolean = False
				' jg_nGno stays zero until the row's ID or coordinate list reaches its end marker;
				' while it is zero, later list cells are still taken.
				Dim jg_nGno As Integer = 0
				For cCol As Integer = 0 To s14.ColumnCount - 1
					With s14.Cells(cNo, cCol)
						If .Text.Trim.Length <> 0 Then
							CheckFlg = True
							Exit For
						End If
					End With
				Next

				If Not CheckFlg Then Exit For

				'ＩＤの入力チェック
				With s14.Cells(cNo, 0)
					' Column 0 is checked trimmed here, before the entry index is advanced, so a
					' row whose first cell is blank is refused without touching num.Geometry.
					If .Text.Trim.Length = 0 Then
						SprTopLeftActive(SprObj, cNo, 0) '該当するセルをアクティブにする
						SprGetSpline = "最初の行の" & s14.ColumnHeader.Cells(0, 0).Text & "は必ず入力して下さい。"
						Exit Function
					End If
				End With

				' Declaring the buffers with bounds inside the loop allocates fresh zero-filled
				' arrays for each row; they are handed to the entry at the end of the row, so the
				' next row cannot overwrite them.
				Dim jg_nCnt As Integer = 0
				Dim bufSpoint(2) As Double, bufPpoint(2) As Double
				Dim bufCpoint(2) As Double, bufTvector(2) As Double
				Dim bufInpoint(2) As Double
				Dim errFld As Integer

				' The row's entry index is taken here, before any cell is checked, and every write
				' below for this row goes to Gm(num.Geometry).
				num.Geometry = num.Geometry + 1
				Son = Son + 1

				For cCol As Integer = 0 To s14.ColumnCount - 1
					' Only focusable cells are read or inherited; a cell that cannot take focus is
					' skipped entirely and its field keeps whatever the entry already held.
					If s14.cells(cNo, cCol).CanFocus Then
						If s14.ColumnHeader.Cells(0, cCol).Text = "ID" Then
							If s14.Cells(cNo, cCol).Text.Length = 0 Then
								SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
								SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "は必ず入力して下さい。"
								Exit Function
							End If
						End If
						' The test uses the untrimmed length, so a cell holding only spaces counts
						' as filled and then fails its TryParse.
						If s14.Cells(cNo, cCol).Text.Length <> 0 Then
							Select Case s14.ColumnHeader.Cells(0, cCol).Text 'ヘッダから項目を特定する
								Case "TYPE"
									Gm(num.Geometry).Type = s14.Cells(cNo, cCol).Text
									' Columns further right branch on iType, so the TYPE column
									' has to lie left of every type-dependent column for those
									' checks to see this row's code.
									Gm(num.Geometry).iType = s14.Cells(cNo, cCol).Value

								Case "ID"
									If Integer.TryParse(s14.Cells(cNo, cCol).Text, WdInt) = False Then 'キャスト失敗なら
										SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
										SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "には整数を入力して下さい。"
										Exit Function
									End If
									' Accepted IDs run from 1 to MAX_INDEX so they can index InIdx
									' directly; a nonzero InIdx(ID).Gm means another entry already
									' claimed the ID.
									If WdInt <= 0 Then
										SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
										SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "には１以上を入力して下さい。"
										Exit Function
									End If
									If WdInt > MAX_INDEX Then
										SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
										SprGetSpline = "スプラインIDが最大値を超えています。IDの最大値は" & MAX_INDEX & "です。"
										Exit Function
									End If
									If InIdx(WdInt).Gm <> 0 Then '既に存在するかチェック
										SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
										SprGetSpline = "スプラインIDが他のジオメトリIDと重複しています。同じIDは使用しないで下さい。1"
										Exit Function
									End If
									' Registering the ID points InIdx back at this row's entry, so
									' a later row with the same ID hits the duplicate check above.
									Gm(num.Geometry).id = WdInt
									InIdx(WdInt).Gm = num.Geometry

								Case "PID"
									If Integer.TryParse(s14.Cells(cNo, cCol).Text, WdInt) = False Then 'キャスト失敗なら
										SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
										SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "には整数を入力して下さい。"
										Exit Function
									Else
										' PID must be a non-negative integer; 0 is accepted
										' without lookup, and any other value must already have a
										' nonzero InIdx(PID).Ba.
										If WdInt < 0 Then
											SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
											SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "には0以上を入力して下さい。"
											Exit Function
										End If
										If WdInt <> 0 Then '0以外の時,既に存在するかチェック
											If InIdx(WdInt).Ba = 0 Then
												SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
												SprGetSpline = "スプラインのPIDが｢梁プロパティ｣シートに入力されていません。"
												Exit Function
											End If
										End If
										Gm(num.Geometry).Pid = WdInt '返り値を格納
									End If

								Case "楕円半径1", "楕円半径2", "作図位置"
									' FlgEntry selects integer parsing for these three headers; it
									' is set only for the two radius columns of types 66 and 76
									' and the drawing position column of types 62 and 72, and
									' every other combination is read as a real of at least 0.0.
									Dim FlgEntry As Boolean = False
									Select Case s14.ColumnHeader.Cells(0, cCol).Text
										Case "楕円半径1"
											Select Case Gm(num.Geometry).iType
												Case 66, 76
													FlgEntry = True
												Case Else
													FlgEntry = False
											End Select
										Case "楕円半径2"
											Select Case Gm(num.Geometry).iType
												Case 66, 76
													FlgEntry = True
												Case Else
													FlgEntry = False
											End Select
										Case "作図位置"
											Select Case Gm(num.Geometry).iType
												Case 62, 72
													FlgEntry = True
												Case Else
													FlgEntry = False
											End Select
									End Select

									If FlgEntry Then
										If Integer.TryParse(s14.Cells(cNo, cCol).Text, WdInt) = False Then 'キャスト失敗なら
											SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
											SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "には整数を入力して下さい。"
											Exit Function
										Else
											' Among the integer cases the drawing position of 62
											' and 72 may be 0, while the radius columns of 66 and
											' 76 need at least 1.
											Select Case Gm(num.Geometry).iType
												Case 62, 72 '作図位置
													If WdInt < 0 Then
														SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
														SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "には0以上を入力して下さい。"
														Exit Function
													End If
												Case Else
													If WdInt <= 0 Then
														SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
														SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "には1以上を入力して下さい。"
														Exit Function
													End If
											End Select
										End If
									Else
										If Double.TryParse(s14.Cells(cNo, cCol).Text, WdDbl) = False Then 'キャスト失敗なら
											SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
											SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "には実数を入力して下さい。"
											Exit Function
										End If
										If WdDbl < 0 Then
											SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
											SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "には0.0以上を入力して下さい。"
											Exit Function
										End If
									End If

									' The same header then picks which field receives the value;
									' for example a type 62 row with 楕円半径1 of 2.5 stores 2.5 in
									' both Rad and Ang, a type 64 row stores it in Ang only, and
									' types 63, 65, 73 and 75 drop it after validation.
									Select Case s14.ColumnHeader.Cells(0, cCol).Text
										Case "楕円半径1"
											Select Case Gm(num.Geometry).iType
												Case 63, 65, 73, 75
												Case 62, 72
													Gm(num.Geometry).Rad = WdDbl
													Gm(num.Geometry).Ang = WdDbl
												Case 64, 74
													Gm(num.Geometry).Ang = WdDbl
												Case 66, 76
													'NOTE：スプラインの核曲線の開始･終了は制御点と同じID
													fMsg = CellCheckCurve(SprObj, cNo, cCol, WdInt)
													If fMsg.Length <> 0 Then
														SprGetSpline = fMsg
														Exit Function
													End If
													' t1 is written only after CellCheckCurve returns an
													' empty message for the integer in WdInt.
													Gm(num.Geometry).t1 = WdInt
											End Select
										Case "楕円半径2"
											Select Case Gm(num.Geometry).iType
												Case 63, 65, 73, 75
												Case 62, 72
													Gm(num.Geometry).RadE = WdDbl
												Case 64, 74
													Gm(num.Geometry).Hei = WdDbl
												Case 66, 76
													'NOTE：スプラインの核曲線の開始･終了は制御点と同じID
													fMsg = CellCheckCurve(SprObj, cNo, cCol, WdInt)
													If fMsg.Length <> 0 Then
														SprGetSpline = fMsg
														Exit Function
													End If
													Gm(num.Geometry).t2 = WdInt
											End Select
										Case "作図位置"
											Select Case Gm(num.Geometry).iType
												Case 62, 72
													'NOTE：円弧の作図位置（0:円弧 1:扇形 2:弦）をチェックする
													fMsg = CellCheckEllLoc(SprObj, cNo, cCol, WdInt)
													If fMsg.Length <> 0 Then
														SprGetSpline = fMsg
														Exit Function
													End If
													' DradL takes the integer only after CellCheckEllLoc
													' accepts it; for 66 and 76 the same column is a
													' real stored in Fact instead.
													Gm(num.Geometry).DradL = WdInt
												Case 66, 76
													Gm(num.Geometry).Fact = WdDbl
											End Select
									End Select

								Case "分割数"
									If Integer.TryParse(s14.Cells(cNo, cCol).Text, WdInt) = False Then 'キャスト失敗なら
										SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
										SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "には整数を入力して下さい。"
										Exit Function
									End If
									' The division count is taken as any integer, with no range
									' check here.
									Gm(num.Geometry).Dv = WdInt

								Case "Y軸X", "Y軸Y", "Y軸Z"
									If Double.TryParse(s14.Cells(cNo, cCol).Text, WdDbl) = False Then 'キャスト失敗なら
										SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
										SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "には実数を入力して下さい。"
										Exit Function
									Else
										Select Case s14.ColumnHeader.Cells(0, cCol).Text
											Case "Y軸X"
												Gm(num.Geometry).x = WdDbl
											Case "Y軸Y"
												Gm(num.Geometry).y = WdDbl
											Case "Y軸Z"
												Gm(num.Geometry).z = WdDbl
										End Select
									End If

								Case Else
									' For the remaining headers FlgEntry marks point-ID columns
									' read as integers: every column for types 60 and 61, ID1 for
									' 62, ID1 to ID3 for 63, and ID1 and ID2 for 64 to 66; every
									' other column, including all cells of types 70 to 76, is read
									' as a real.
									Dim FlgEntry As Boolean = False
									Select Case Gm(num.Geometry).iType
										Case 60, 61
											FlgEntry = True
										Case 62
											If s14.ColumnHeader.Cells(0, cCol).Text = "ID1" Then
												FlgEntry = True
											End If
										Case 63
											Select Case s14.ColumnHeader.Cells(0, cCol).Text
												Case "ID1", "ID2", "ID3"
													FlgEntry = True
											End Select
										Case 64, 65, 66
											Select Case s14.ColumnHeader.Cells(0, cCol).Text
												Case "ID1", "ID2"
													FlgEntry = True
											End Select
										Case Else
											FlgEntry = False
									End Select
									If FlgEntry Then
										If Integer.TryParse(s14.Cells(cNo, cCol).Text, WdInt) = False Then 'キャスト失敗なら
											SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
											SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "には整数を入力して下さい。"
											Exit Function
										End If
										' While jg_nGno is zero, types 60 and 61 refuse only a
										' zero and accept any other integer, negative included;
										' every other integer column here needs at least 1.
										If (Gm(num.Geometry).iType = 60 Or Gm(num.Geometry).iType = 61) AndAlso jg_nGno = 0 Then
											If WdInt = 0 Then
												SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
												SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "には0以外を入力して下さい。"
												Exit Function
											End If
										Else
											If WdInt <= 0 Then
												SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
												SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "には1以上を入力して下さい。"
												Exit Function
											End If
										End If
									Else
										If Double.TryParse(s14.Cells(cNo, cCol).Text, WdDbl) = False Then 'キャスト失敗なら
											SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
											SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "には実数を入力して下さい。"
											Exit Function
										End If
									End If

									'入力値を格納
									Select Case Gm(num.Geometry).iType
										' IDs of types 60 and 61 are appended in column order to
										' jg_nSpoI while jg_nGno is zero, growing it one slot at a
										' time; a zero records the count so far in jg_nGno
										' instead.
										Case 60, 61
											If WdInt = 0 Then
												jg_nGno = jg_nCnt
											ElseIf jg_nGno = 0 Then
												ReDim Preserve jg_nSpoI(jg_nCnt)
												jg_nSpoI(jg_nCnt) = WdInt
												jg_nCnt = jg_nCnt + 1
											End If
										Case 62
											Select Case s14.ColumnHeader.Cells(0, cCol).Text
												Case "ID1"
													Gm(num.Geometry).p1 = WdInt
												Case "ID4", "ID5", "ID6"
													' The buffer index is the column minus a fixed
													' offset, so the code relies on ID1 sitting in
													' column 6 with the other IDs in the following
													' columns; ID5 in column 10, for example, lands in
													' bufSpoint(1).
													bufSpoint(cCol - 9) = WdDbl
											End Select
										Case 63
											Select Case s14.ColumnHeader.Cells(0, cCol).Text
												Case "ID1"
													Gm(num.Geometry).p1 = WdInt
												Case "ID2"
													Gm(num.Geometry).p2 = WdInt
												Case "ID3"
													Gm(num.Geometry).p3 = WdInt
											End Select
										Case 64, 65, 66
											Select Case s14.ColumnHeader.Cells(0, cCol).Text
												Case "ID1"
													Gm(num.Geometry).p1 = WdInt
												Case "ID2"
													Gm(num.Geometry).p2 = WdInt
												Case Else
													Select Case Gm(num.Geometry).iType
														Case 64
															Select Case s14.ColumnHeader.Cells(0, cCol).Text
																Case "ID4", "ID5", "ID6"
																	bufSpoint(cCol - 9) = WdDbl
															End Select
														Case 65
															Select Case s14.ColumnHeader.Cells(0, cCol).Text
																Case "ID4", "ID5", "ID6"
																	bufSpoint(cCol - 9) = WdDbl
																Case "ID10", "ID11", "ID12"
																	bufPpoint(cCol - 15) = WdDbl
															End Select
													End Select
											End Select
										Case 70, 71
											' The coordinate slot comes from the last character of
											' the header's second row and the array from its first
											' letter; a header of "Y4" gives index 3 and writes
											' jg_nSpoY(3), with any skipped slots left at 0.
											jg_nCnt = CInt(Right(s14.ColumnHeader.Cells(1, cCol).Text, 1)) - 1
											For cCol1 As Integer = 6 To s14.ColumnCount - 5
												Select Case Left(s14.ColumnHeader.Cells(1, cCol).Text, 1)
													Case "X"
														ReDim Preserve jg_nSpoX(jg_nCnt)
														jg_nSpoX(jg_nCnt) = WdDbl
													Case "Y"
														ReDim Preserve jg_nSpoY(jg_nCnt)
														jg_nSpoY(jg_nCnt) = WdDbl
													Case "Z"
														ReDim Preserve jg_nSpoZ(jg_nCnt)
														jg_nSpoZ(jg_nCnt) = WdDbl
												End Select
											Next
										Case 72
											Select Case s14.ColumnHeader.Cells(0, cCol).Text
												Case "ID1", "ID2", "ID3"
													bufCpoint(cCol - 6) = WdDbl
												Case "ID4", "ID5", "ID6"
													bufSpoint(cCol - 9) = WdDbl
											End Select
										Case 73
											Select Case s14.ColumnHeader.Cells(0, cCol).Text
												Case "ID1", "ID2", "ID3"
													bufCpoint(cCol - 6) = WdDbl
												Case "ID4", "ID5", "ID6"
													bufTvector(cCol - 9) = WdDbl
												Case "ID7", "ID8", "ID9"
													bufInpoint(cCol - 12) = WdDbl
											End Select
										Case 74, 75, 76
											Select Case s14.ColumnHeader.Cells(0, cCol).Text
												Case "ID1", "ID2", "ID3"
													bufCpoint(cCol - 6) = WdDbl
												Case Else
													Select Case Gm(num.Geometry).iType
														Case 74
															Select Case s14.ColumnHeader.Cells(0, cCol).Text
																Case "ID4", "ID5", "ID6"
																	bufSpoint(cCol - 9) = WdDbl
																Case "ID7", "ID8", "ID9"
																	bufTvector(cCol - 12) = WdDbl
															End Select
														Case 75
															Select Case s14.ColumnHeader.Cells(0, cCol).Text
																Case "ID4", "ID5", "ID6"
																	bufSpoint(cCol - 9) = WdDbl
																Case "ID7", "ID8", "ID9"
																	bufTvector(cCol - 12) = WdDbl
																Case "ID10", "ID11", "ID12"
																	bufPpoint(cCol - 15) = WdDbl
															End Select
														Case 76
															Select Case s14.ColumnHeader.Cells(0, cCol).Text
																Case "ID4", "ID5", "ID6"
																	bufTvector(cCol - 9) = WdDbl
															End Select
													End Select
											End Select
									End Select
							End Select
							' A filled cell is finished here; jumping past the inheritance block
							' keeps a typed value from being overwritten by an inherited one.
							GoTo next_case
						End If
					End If

					'空欄のセルは直前の同じ種類の行から値を引き継ぐ
					If s14.cells(cNo, cCol).CanFocus Then
						Select Case s14.ColumnHeader.Cells(0, cCol).Text
							Case "PID"
								' A blank PID copies from Och, the entry of the previous row of
								' any type; Och is zero only on the first data row, which
								' therefore must give a PID.
								If Och = 0 Then
									SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
									SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "は必ず入力して下さい。"
									Exit Function
								End If
								Gm(num.Geometry).Pid = Gm(Och).Pid

							Case "楕円半径1"
								' Radius blanks for types 62 and 72 copy from an1, the last 62 or
								' 72 row, types 64 and 74 from Tojr, and types 66 and 76 from
								' ell1; types 63, 65, 73 and 75 need nothing. A 62 row with 楕円半径1
								' of 3.0 followed by a 72 row with it blank gives the 72 row Rad
								' 3.0.
								Select Case Gm(num.Geometry).iType
									Case 63, 65, 73, 75
									Case 62, 72
										If an1 = 0 Then
											SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
											SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "は必ず入力して下さい。"
											Exit Function
										End If
										Gm(num.Geometry).Rad = Gm(an1).Rad
									Case 64, 74
										If Tojr = 0 Then
											SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
											SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "は必ず入力して下さい。"
											Exit Function
										End If
										Gm(num.Geometry).Ang = Gm(Tojr).Ang
									Case 66, 76
										If ell1 = 0 Then
											SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
											SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "は必ず入力して下さい。"
											Exit Function
										End If
										Gm(num.Geometry).t1 = Gm(ell1).t1
								End Select

							Case "楕円半径2"
								Select Case Gm(num.Geometry).iType
									Case 63, 65, 73, 75
									Case 62, 72
										If an1 = 0 Then
											SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
											SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "は必ず入力して下さい。"
											Exit Function
										End If
										Gm(num.Geometry).RadE = Gm(an1).RadE
									Case 64, 74
										If Tojr = 0 Then
											SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
											SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "は必ず入力して下さい。"
											Exit Function
										End If
										Gm(num.Geometry).Hei = Gm(Tojr).Hei
									Case 66, 76
										If ell1 = 0 Then
											SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
											SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "は必ず入力して下さい。"
											Exit Function
										End If
										Gm(num.Geometry).t2 = Gm(ell1).t2
								End Select

							Case "作図位置"
								Select Case Gm(num.Geometry).iType
									Case 62, 72
										If an1 = 0 Then
											SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
											SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "は必ず入力して下さい。"
											Exit Function
										End If
										Gm(num.Geometry).DradL = Gm(an1).DradL
									Case 66, 76
										If ell1 = 0 Then
											SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
											SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "は必ず入力して下さい。"
											Exit Function
										End If
										Gm(num.Geometry).Fact = Gm(ell1).Fact
								End Select

							Case "分割数"
								' The division count and the Y-axis components copy from Och, the
								' previous row of any type.
								Gm(num.Geometry).Dv = Gm(Och).Dv
							Case "Y軸X"
								Gm(num.Geometry).x = Gm(Och).x
							Case "Y軸Y"
								Gm(num.Geometry).y = Gm(Och).y
							Case "Y軸Z"
								Gm(num.Geometry).z = Gm(Och).z

							Case Else
								Select Case Gm(num.Geometry).iType
									' For types 60 and 61 a blank cell adds nothing, so the ID
									' list simply skips it.
									Case 60, 61
									Case 62
										Select Case s14.ColumnHeader.Cells(0, cCol).Text
											Case "ID1"
												' Point ID columns have no earlier row to copy from,
												' so a blank one is always an error for types 62 to
												' 66.
												SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
												SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "は必ず入力して下さい。"
												Exit Function
											Case "ID4", "ID5", "ID6"
												If an1 = 0 Then
													SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
													' Messages for inherited vector cells take their
													' column name from header row 2 rather than row 0.
													SprGetSpline = s14.ColumnHeader.Cells(2, cCol).Text & "は必ず入力して下さい。"
													Exit Function
												End If
												bufSpoint(cCol - 9) = Gm(an1).sVe1(cCol - 9)
										End Select
									Case 63
										Select Case s14.ColumnHeader.Cells(0, cCol).Text
											Case "ID1", "ID2", "ID3"
												SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
												SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "は必ず入力して下さい。"
												Exit Function
										End Select
									Case 64, 65, 66
										Select Case s14.ColumnHeader.Cells(0, cCol).Text
											Case "ID1", "ID2"
												SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
												SprGetSpline = s14.ColumnHeader.Cells(0, cCol).Text & "は必ず入力して下さい。"
												Exit Function
											Case Else
												Select Case Gm(num.Geometry).iType
													Case 64
														Select Case s14.ColumnHeader.Cells(0, cCol).Text
															Case "ID4", "ID5", "ID6"
																If Tojr = 0 Then
																	SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
																	SprGetSpline = s14.ColumnHeader.Cells(2, cCol).Text & "は必ず入力して下さい。"
																	Exit Function
																End If
																bufSpoint(cCol - 9) = Gm(Tojr).sVe1(cCol - 9)
														End Select
													Case 65
														Select Case s14.ColumnHeader.Cells(0, cCol).Text
															Case "ID4", "ID5", "ID6"
																If jg1 = 0 Then
																	SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
																	SprGetSpline = s14.ColumnHeader.Cells(2, cCol).Text & "は必ず入力して下さい。"
																	Exit Function
																End If
																bufSpoint(cCol - 9) = Gm(jg1).sVe1(cCol - 9)
															Case "ID10", "ID11", "ID12"
																If jg1 = 0 Then
																	SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
																	SprGetSpline = s14.ColumnHeader.Cells(2, cCol).Text & "は必ず入力して下さい。"
																	Exit Function
																End If
																bufPpoint(cCol - 15) = Gm(jg1).sVe2(cCol - 15)
														End Select
												End Select
										End Select
									Case 70, 71
										' Once the coordinate end is known, remaining blank cells
										' of a 70 or 71 row are skipped instead of being copied.
										If jg_nGno <> 0 Then 'NOTE:座標の終了位置が確定済みなら読み飛ばす
											GoTo next_case
										End If
										For cCol1 As Integer = 6 To s14.ColumnCount - 5
											' A blank cell with the two cells to its right also
											' blank fixes jg_nGno and leaves this cell unfilled;
											' otherwise the value is copied from the same slot of
											' ip1, the last 70 or 71 row.
											If cCol1 Mod 3 = 0 Then
												If s14.Cells(cNo, cCol).Text.trim.length = 0 Then
													If s14.Cells(cNo, cCol + 1).Text.trim.length = 0 Then
														If s14.Cells(cNo, cCol + 2).Text.trim.length = 0 Then
															jg_nGno = CInt(cCol1 / 3 - 1)
															GoTo next_case
														End If
													End If
												End If
											End If
											If ip1 = 0 Then
												SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
												SprGetSpline = s14.ColumnHeader.Cells(1, cCol).Text & "は必ず入力して下さい。"
												Exit Function
											End If
											jg_nCnt = CInt(Right(s14.ColumnHeader.Cells(1, cCol).Text, 1)) - 1
											' If the earlier row's coordinate list is shorter than
											' this slot there is nothing to copy, so the row is
											' refused and the message quotes ip1.
											If Gm(ip1).sPox.Length <= jg_nCnt Then
												SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
												SprGetSpline = s14.ColumnHeader.Cells(1, cCol).Text & "は必ず入力して下さい。" & ip1.ToString & "行目より座標値数が多くなっています。"
												Exit Function
											End If
											Select Case Left(s14.ColumnHeader.Cells(1, cCol).Text, 1)
												Case "X"
													ReDim Preserve jg_nSpoX(jg_nCnt)
													jg_nSpoX(jg_nCnt) = Gm(ip1).sPox(jg_nCnt)
												Case "Y"
													ReDim Preserve jg_nSpoY(jg_nCnt)
													jg_nSpoY(jg_nCnt) = Gm(ip1).sPoy(jg_nCnt)
												Case "Z"
													ReDim Preserve jg_nSpoZ(jg_nCnt)
													jg_nSpoZ(jg_nCnt) = Gm(ip1).sPoz(jg_nCnt)
											End Select
										Next
									Case 72
										' For 72, ID1 to ID3 copy from c1 of an2, the last 72 row,
										' while ID4 to ID6 copy from sVe1 of an1, which may also
										' be a 62 row.
										Select Case s14.ColumnHeader.Cells(0, cCol).Text
											Case "ID1", "ID2", "ID3"
												If an2 = 0 Then
													SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
													SprGetSpline = s14.ColumnHeader.Cells(2, cCol).Text & "は必ず入力して下さい。"
													Exit Function
												End If
												bufCpoint(cCol - 6) = Gm(an2).c1(cCol - 6)
											Case "ID4", "ID5", "ID6"
												If an1 = 0 Then
													SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
													SprGetSpline = s14.ColumnHeader.Cells(2, cCol).Text & "は必ず入力して下さい。"
													Exit Function
												End If
												bufSpoint(cCol - 9) = Gm(an1).sVe1(cCol - 9)
										End Select
									Case 73
										' Type 73 copies c1, c2 and c3 all from sp1, the last 73
										' row, and its messages take the column name from header
										' row 1.
										Select Case s14.ColumnHeader.Cells(0, cCol).Text
											Case "ID1", "ID2", "ID3"
												If sp1 = 0 Then
													SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
													SprGetSpline = s14.ColumnHeader.Cells(1, cCol).Text & "は必ず入力して下さい。"
													Exit Function
												End If
												bufCpoint(cCol - 6) = Gm(sp1).c1(cCol - 6)
											Case "ID4", "ID5", "ID6"
												If sp1 = 0 Then
													SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
													SprGetSpline = s14.ColumnHeader.Cells(1, cCol).Text & "は必ず入力して下さい。"
													Exit Function
												End If
												bufTvector(cCol - 9) = Gm(sp1).c2(cCol - 9)
											Case "ID7", "ID8", "ID9"
												If sp1 = 0 Then
													SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
													SprGetSpline = s14.ColumnHeader.Cells(1, cCol).Text & "は必ず入力して下さい。"
													Exit Function
												End If
												bufInpoint(cCol - 12) = Gm(sp1).c3(cCol - 12)
										End Select
									Case 74
										' Type 74 takes c1 and c2 from Tojs, the last 74 row, but
										' sVe1 from Tojr, so a 64 row read after the last 74 row
										' supplies it.
										Select Case s14.ColumnHeader.Cells(0, cCol).Text
											Case "ID1", "ID2", "ID3"
												If Tojs = 0 Then
													SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
													SprGetSpline = s14.ColumnHeader.Cells(2, cCol).Text & "は必ず入力して下さい。"
													Exit Function
												End If
												bufCpoint(cCol - 6) = Gm(Tojs).c1(cCol - 6)
											Case "ID4", "ID5", "ID6"
												If Tojr = 0 Then
													SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
													SprGetSpline = s14.ColumnHeader.Cells(2, cCol).Text & "は必ず入力して下さい。"
													Exit Function
												End If
												bufSpoint(cCol - 9) = Gm(Tojr).sVe1(cCol - 9)
											Case "ID7", "ID8", "ID9"
												If Tojs = 0 Then
													SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
													SprGetSpline = s14.ColumnHeader.Cells(2, cCol).Text & "は必ず入力して下さい。"
													Exit Function
												End If
												bufTvector(cCol - 12) = Gm(Tojs).c2(cCol - 12)
										End Select
									Case 75
										' Type 75 follows the same split, with jg2 for c1 and c2
										' and jg1, shared with type 65, for sVe1 and sVe2.
										Select Case s14.ColumnHeader.Cells(0, cCol).Text
											Case "ID1", "ID2", "ID3"
												If jg2 = 0 Then
													SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
													SprGetSpline = s14.ColumnHeader.Cells(2, cCol).Text & "は必ず入力して下さい。"
													Exit Function
												End If
												bufCpoint(cCol - 6) = Gm(jg2).c1(cCol - 6)
											Case "ID4", "ID5", "ID6"
												If jg1 = 0 Then
													SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
													SprGetSpline = s14.ColumnHeader.Cells(2, cCol).Text & "は必ず入力して下さい。"
													Exit Function
												End If
												bufSpoint(cCol - 9) = Gm(jg1).sVe1(cCol - 9)
											Case "ID7", "ID8", "ID9"
												If jg2 = 0 Then
													SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
													SprGetSpline = s14.ColumnHeader.Cells(2, cCol).Text & "は必ず入力して下さい。"
													Exit Function
												End If
												bufTvector(cCol - 12) = Gm(jg2).c2(cCol - 12)
											Case "ID10", "ID11", "ID12"
												If jg1 = 0 Then
													SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
													SprGetSpline = s14.ColumnHeader.Cells(2, cCol).Text & "は必ず入力して下さい。"
													Exit Function
												End If
												bufPpoint(cCol - 15) = Gm(jg1).sVe2(cCol - 15)
										End Select
									Case 76
										' Type 76 copies c1 and c2 only from ell2, the last 76
										' row.
										Select Case s14.ColumnHeader.Cells(0, cCol).Text
											Case "ID1", "ID2", "ID3"
												If ell2 = 0 Then
													SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
													SprGetSpline = s14.ColumnHeader.Cells(2, cCol).Text & "は必ず入力して下さい。"
													Exit Function
												End If
												bufCpoint(cCol - 6) = Gm(ell2).c1(cCol - 6)
											Case "ID4", "ID5", "ID6"
												If ell2 = 0 Then
													SprTopLeftActive(SprObj, cNo, cCol) '該当するセルをアクティブにする
													SprGetSpline = s14.ColumnHeader.Cells(2, cCol).Text & "は必ず入力して下さい。"
													Exit Function
												End If
												bufTvector(cCol - 9) = Gm(ell2).c2(cCol - 9)
										End Select
								End Select
						End Select
					End If
next_case:
				Next

				'PIDの入力チェック
				errFld = Gm(num.Geometry).Pid
				' PID is checked again after the row because a blank PID was copied from Och
				' without the lookup done for typed values; 0 means none, and the cursor goes to
				' column 2.
				If errFld <> 0 Then
					If InIdx(errFld).Ba = 0 Then
						SprTopLeftActive(SprObj, cNo, 2) '該当するセルをアクティブにする
						SprGetSpline = "PIDを確認して下さい。梁プロパティのPIDに" & errFld.ToString & "は入力されていません。"
						Exit Function
					End If
				End If

				' The row is complete, so its entry becomes Och for the next row; the tracker
				' updates below let later rows of related types inherit from it, e.g. a 72 row
				' moves both an2 and an1, so a later 62 row can take its radius.
				Och = num.Geometry
				With Gm(num.Geometry)
					Select Case .iType
						Case 60, 61
							' Buffers are handed over by reference here; type 63 stores nothing
							' extra and moves no tracker, and type 66 only moves ell1 because its
							' values were written directly.
							.sPoi = jg_nSpoI
						Case 62
							.sVe1 = bufSpoint
							an1 = num.Geometry
						Case 64
							.sVe1 = bufSpoint
							Tojr = num.Geometry
						Case 65
							.sVe1 = bufSpoint
							.sVe2 = bufPpoint
							jg1 = num.Geometry
						Case 66
							ell1 = num.Geometry
						Case 70, 71
							' Only type 70 and 71 rows move ip1, and a row whose list ended early
							' stores shorter arrays, which later rows then meet through the length
							' check above.
							.sPox = jg_nSpoX
							.sPoy = jg_nSpoY
							.sPoz = jg_nSpoZ
							ip1 = num.Geometry
						Case 72
							.c1 = bufCpoint
							.sVe1 = bufSpoint
							an2 = num.Geometry
							an1 = num.Geometry
						Case 73
							.c1 = bufCpoint
							.c2 = bufTvector
							.c3 = bufInpoint
							sp1 = num.Geometry
						Case 74
							.c1 = bufCpoint
							.c2 = bufTvector
							.sVe1 = bufSpoint
							Tojs = num.Geometry
							Tojr = num.Geometry
						Case 75
							.c1 = bufCpoint
							.sVe1 = bufSpoint
							.c2 = bufTvector
							.sVe2 = bufPpoint
							jg2 = num.Geometry
							jg1 = num.Geometry
						Case 76
							.c1 = bufCpoint
							.c2 = bufTvector
							ell2 = num.Geometry
							ell1 = num.Geometry
					End Select
				End With

			Next

			' The late-bound references are cleared before the empty return that signals every row
			' passed.
			s14 = Nothing
			Ls = Nothing
			SprGetSpline = ""

		Catch ex As Exception
			'例外が発生した時の処理
			SprGetSpline = "｢スプライン｣シートの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
		End Try

	End Function

End Module
