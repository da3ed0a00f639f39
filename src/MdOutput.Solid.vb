' Writes the solid, solid-edit and solid-slice sections of an input-data text file from the shared
' Gm geometry table. Each function walks InIdx(1..MAX_INDEX) in order, keeps only records whose
' iType falls in its range, and writes a three-line "$" banner before the first such record. It
' then writes one comma-separated line per record, made of a keyword and fixed-width fields from
' FormInt/FormDou with widths from FmtL. Some fields are written only when they differ from an
' earlier record, and otherwise are blanked to the same width. Each function returns "" on
' success, or an error message after closing the writer. Option Strict Off is required because
' WriteLine and Close are late-bound calls on an Object parameter.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.SpreadJ
Imports FarPoint.Win
Imports GrapeCity.Spreadsheet.Drawing

Partial Module MdOutput
	'========================================================================================
	'　機能：ソリッドのインプットデータ書き込み
	'　引数：wFile:書き込みファイル
	'　戻値：エラーメッセージ
	'========================================================================================
	Public Function PutFileModelSolid(ByVal wFile As Object) As String

		' Any exception raised while formatting or writing goes to the Catch, so a partly written
		' section can be left in the file.
		Try
			' With no geometry records nothing is written, and the function still reports success.
			If (num.Geometry <> 0) Then

				Dim iLine As Integer
				Dim iLine0 As Integer
				Dim Cols As String
				Dim LopCtr As Integer
				Dim Lop As Integer
				Dim TitleLen As Integer
				Dim FirstDat As Boolean

				iLine0 = 0
				Cols = ""

				TitleLen = 0
				' First pass: TitleLen becomes the largest LenB of a trimmed title among
				' extrusions (iType 132) with iOperation 0, for example 4 for titles "AB" and
				' "ABCD"; if no such titled record exists it stays 0.
				For Lop = 1 To num.Geometry
					'UPGRADE_WARNING: オブジェクト Gm().Title の既定プロパティを解決できました。 詳細についてはクリックしてください。
					If (Gm(Lop).iType = 132) AndAlso (Gm(Lop).iOperation = 0) AndAlso (Gm(Lop).Title.Trim.Length <> 0) Then
						If (TitleLen < LenB(Gm(Lop).Title.Trim)) Then
							TitleLen = LenB(Gm(Lop).Title.Trim)
						End If
					End If
				Next

				' FirstDat triggers the banner and also forces pid onto the first line.
				FirstDat = True

				' Output order follows InIdx, not Gm; a zero Gm index marks an empty slot.
				For LopCtr = 1 To MAX_INDEX
					If (InIdx(LopCtr).Gm <> 0) Then
						iLine = InIdx(LopCtr).Gm

						With Gm(iLine)
							If (.iType >= 130) And (.iType <= 136) Then
								If FirstDat Then
									'UPGRADE_WARNING: オブジェクト wFile.WriteLine の既定プロパティを解決できました。 詳細についてはクリックしてください。
									wFile.WriteLine("$----------------------------------------------------")
									'UPGRADE_WARNING: オブジェクト wFile.WriteLine の既定プロパティを解決できました。 詳細についてはクリックしてください。
									wFile.WriteLine("$　ソリッドデータ")
									'UPGRADE_WARNING: オブジェクト wFile.WriteLine の既定プロパティを解決できました。 詳細についてはクリックしてください。
									wFile.WriteLine("$----------------------------------------------------")
								End If

								'Add-S 2010 / 03 / 05 #0001(No.11)
								Select Case .iType
									' Every keyword is padded to the same width before the comma
									' so that the data columns line up.
									Case 130 : Cols = "SOPEX ,"
									Case 131 : Cols = "SOPRE ,"
									Case 132 : Cols = "SOPR  ,"
									Case 135 : Cols = "SONEX ,"
									Case 136 : Cols = "SONRE ,"
								End Select

								Cols = Cols & FormInt(FmtL.IntW, .id)
								' pid is compared with the previous solid line written (iLine0),
								' whatever its type; pids 5, 5, 7 give "5", blank, "7".
								If FirstDat OrElse (.pid <> Gm(iLine0).pid) Then
									' 項目　<-データ
									Cols = Cols & " ," & FormInt(FmtL.IntW, .pid)
								Else
									' The blank keeps the column width equal to a printed integer.
									Cols = Cols & " ," & Space(FmtL.IntW)
								End If

								Select Case (.iType)
									' For types 130 and 131 the order is operation, depth mode,
									' direction mode, depth, p2, p3, t1, t2, then Dvs.
									Case 130, 131
										' 集合演算用
										Cols = Cols & " ," & FormInt(FmtL.IntW, .iOperation)
										Cols = Cols & " ," & FormInt(FmtL.IntW, .iDepthMode)
										Cols = Cols & " ," & FormInt(FmtL.IntW, .iDirMode)
										' Depth mode 0 writes a real value from c1(0); any other
										' mode writes the integer p1 in that column instead.
										If (.iDepthMode = 0) Then
											Cols = Cols & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c1(0))
										Else
											Cols = Cols & " ," & FormInt(FmtL.IntW, .p1)
										End If
										Cols = Cols & " ," & FormInt(FmtL.IntW, .p2)
										Cols = Cols & " ," & FormInt(FmtL.IntW, .p3)
										Cols = Cols & " ," & FormInt(FmtL.IntW, .t1)
										Cols = Cols & " ," & FormInt(FmtL.IntW, .t2)
										' One trailing field per Dvs element, so the line length
										' varies with the array size.
										For Lop = 0 To .Dvs.Length - 1
											Cols = Cols & " ," & FormInt(FmtL.IntW, .Dvs(Lop))
										Next

									Case 132
										' 押し出し用
										Cols = Cols & " ," & FormInt(FmtL.IntW, .iOperation)
										Cols = Cols & " ," & FormInt(FmtL.IntW, .iDirMode)
										Cols = Cols & " ," & FormInt(FmtL.IntW, .iShape)
										' The extrusion writes all three c1 components but only
										' the first two of sVe1.
										For Lop = 0 To 2
											Cols = Cols & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c1(Lop))
										Next
										Cols = Cols & " ," & FormDou(FmtL.DouW, FmtL.DouD, .sVe1(0))
										Cols = Cols & " ," & FormDou(FmtL.DouW, FmtL.DouD, .sVe1(1))
										Cols = Cols & " ," & FormInt(FmtL.IntW, .t2)
										'UPGRADE_WARNING: オブジェクト Gm().Title の既定プロパティを解決できました。 詳細についてはクリックしてください。
										If Gm(iLine).iOperation = 0 Then Cols = Cols & " ," & PadRightB(TitleLen, .Title.Trim) Else Cols = Cols & " ," & Space(TitleLen)
										For Lop = 0 To .Dvs.Length - 1
											Cols = Cols & " ," & FormInt(FmtL.IntW, .Dvs(Lop))
										Next

									' For types 135 and 136 the fields after iRota are
									' three-component c1, sVe1 and sVe2, then t1, t2 and Dvs.
									Case 135, 136
										' 回転体押し出し用
										Cols = Cols & " ," & FormInt(FmtL.IntW, .iOperation)
										Cols = Cols & " ," & FormInt(FmtL.IntW, .iDepthMode)
										Cols = Cols & " ," & FormInt(FmtL.IntW, .iDirMode)

										' 2009/10/15 マルチブロック対応
										Cols = Cols & " ," & FormInt(FmtL.IntW, .iRota)

										For Lop = 0 To 2
											Cols = Cols & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c1(Lop))
										Next

										For Lop = 0 To 2
											Cols = Cols & " ," & FormDou(FmtL.DouW, FmtL.DouD, .sVe1(Lop))
										Next
										For Lop = 0 To 2
											Cols = Cols & " ," & FormDou(FmtL.DouW, FmtL.DouD, .sVe2(Lop))
										Next
										Cols = Cols & " ," & FormInt(FmtL.IntW, .t1)
										Cols = Cols & " ," & FormInt(FmtL.IntW, .t2)
										For Lop = 0 To .Dvs.Length - 1
											Cols = Cols & " ," & FormInt(FmtL.IntW, .Dvs(Lop))
										Next
								End Select
								'UPGRADE_WARNING: オブジェクト wFile.WriteLine の既定プロパティを解決できました。 詳細についてはクリックしてください。
								wFile.WriteLine(Cols)
								' Updated after every line written, so the next pid comparison
								' uses this record.
								iLine0 = iLine
								FirstDat = False
							End If
						End With
					End If
				Next LopCtr

			End If

			' An empty string is the success signal that the callers test.
			PutFileModelSolid = ""

		Catch ex As Exception
			'UPGRADE_NOTE: オブジェクト wFile をメモリから解放できません。 詳細については、ヘルプをクリックしてください。
			If wFile IsNot Nothing Then wFile.Close()
			'UPGRADE_NOTE: オブジェクト wFile をメモリから解放できません。 詳細については、ヘルプをクリックしてください。
			wFile = Nothing
			' Setting wFile to Nothing clears only this ByVal copy; the caller still holds a
			' reference to the writer, which is now closed.
			PutFileModelSolid = "インプットデータ(ソリッド)の出力中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
		End Try

	End Function


	'========================================================================================
	'　機能：ソリッド編集のインプットデータ書き込み
	'　引数：wfile:書き込みファイル
	'　戻値：エラーメッセージ
	'========================================================================================
	Public Function PutFileModelEditSolid(ByVal wfile As Object) As String

		Try
			If (num.Geometry <> 0) Then

				Dim iLine As Integer
				Dim cols As String
				Dim LopCtr As Integer
				Dim Lop As Integer
				Dim FirstDat As Boolean
				' Four trackers hold the last record that actually printed Tol (180), Rad (182),
				' Leng (183) and Thic (184); 0 means none yet, which is safe because InIdx never
				' yields index 0.
				Dim iLine00 As Integer
				Dim iLine01 As Integer
				Dim iLine02 As Integer
				Dim iLine03 As Integer

				cols = ""
				FirstDat = True

				For LopCtr = 1 To MAX_INDEX
					If (InIdx(LopCtr).Gm <> 0) Then
						iLine = InIdx(LopCtr).Gm

						With Gm(iLine)
							' Only edit types 180 to 190 are written here.
							If ((.iType >= 180) And (.iType <= 190)) Then
								If FirstDat Then
									'UPGRADE_WARNING: オブジェクト wfile.WriteLine の既定プロパティを解決できました。 詳細についてはクリックしてください。
									wfile.WriteLine("$----------------------------------------------------")
									'UPGRADE_WARNING: オブジェクト wfile.WriteLine の既定プロパティを解決できました。 詳細についてはクリックしてください。
									wfile.WriteLine("$　ソリッド編集")
									'UPGRADE_WARNING: オブジェクト wfile.WriteLine の既定プロパティを解決できました。 詳細についてはクリックしてください。
									wfile.WriteLine("$----------------------------------------------------")
								End If

								' Keywords are padded to seven characters plus the comma.
								Select Case .iType																	'//Mod 2015-03-24
									Case 180 : cols = "ESOST  ,"													'//Mod 2015-03-24
									Case 181 : cols = "ESOEXPL," 													'//Mod 2015-03-24
									Case 182 : cols = "ESOFI  ,"   													'//Mod 2015-03-24
									Case 183 : cols = "ESOCH  ,"   													'//Mod 2015-03-24
									Case 184 : cols = "ESOSH  ,"   													'//Mod 2015-03-24
									Case 185 : cols = "ESOREFA," 													'//Mod 2015-03-24
									Case 186 : cols = "ESOAD  ,"   													'//Mod 2015-03-24
									Case 187 : cols = "ESOREMO," 													'//Mod 2015-03-24
									Case 188 : cols = "ESOCO  ," 													'//Mod 2015-03-24
									Case 189 : cols = "ESOEM  ," 													'//Mod 2015-03-24
									Case 190 : cols = "ESOIN  ," 													'//Mod 2015-03-24
								End Select																			'//Mod 2015-03-24

								' // 項目　<-データ
								cols = cols & FormInt(FmtL.IntW, .id)

								'//2015-03-25
								Select Case (.iType)
									Case 180
										' A tracker moves only when its value is printed, so Tol
										' values 0.1, 0.1, 0.2 give printed, blank, printed.
										If (iLine00 = 0) OrElse (.Tol <> Gm(iLine00).Tol) Then
											cols = cols & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Tol) : iLine00 = iLine
										Else
											' A blank of DouW width keeps the columns aligned with
											' the printed case.
											cols = cols & " ," & Space(FmtL.DouW)
										End If
									Case 182
										If (iLine01 = 0) OrElse (.Rad <> Gm(iLine01).Rad) Then
											cols = cols & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Rad) : iLine01 = iLine
										Else
											cols = cols & " ," & Space(FmtL.DouW)
										End If
									Case 183
										If (iLine02 = 0) OrElse (.Leng <> Gm(iLine02).Leng) Then
											cols = cols & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Leng) : iLine02 = iLine
										Else
											cols = cols & " ," & Space(FmtL.DouW)
										End If
									Case 184
										' Type 184 also writes p1 after the thickness, whether or
										' not the thickness was blanked.
										If (iLine03 = 0) OrElse (.Thic <> Gm(iLine03).Thic) Then
											cols = cols & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Thic) : iLine03 = iLine
										Else
											cols = cols & " ," & Space(FmtL.DouW)
										End If
										cols = cols & " ," & FormInt(FmtL.IntW, .p1)
									' Type 187 adds p1, types 188 and 189 add p1 and p2, and 181,
									' 185, 186 and 190 add no fields after the id.
									Case 187
										cols = cols & " ," & FormInt(FmtL.IntW, .p1)
									Case 188, 189
										cols = cols & " ," & FormInt(FmtL.IntW, .p1)
										cols = cols & " ," & FormInt(FmtL.IntW, .p2)
								End Select

								'(176)対象番号　<-データ リスト
								Select Case (.iType)
									' The target list lid goes on every edit type except 188 and
									' 189; an empty lid adds nothing.
									Case 180 To 187, 190
										For Lop = 0 To .lid.Length - 1
											cols = cols & " ," & FormInt(FmtL.IntW, .lid(Lop))
										Next
								End Select
								'UPGRADE_WARNING: オブジェクト wfile.WriteLine の既定プロパティを解決できました。 詳細についてはクリックしてください。
								wfile.WriteLine(cols)
								' Cleared after the first line so the banner is written only once
								' per call.
								FirstDat = False
							End If
						End With
					End If
				Next
			End If

			' An empty string is the success signal that the callers test.
			PutFileModelEditSolid = ""

		Catch ex As Exception
			'UPGRADE_NOTE: オブジェクト wfile をメモリから解放できません。 詳細については、ヘルプをクリックしてください。
			If wfile IsNot Nothing Then wfile.Close()
			'UPGRADE_NOTE: オブジェクト wfile をメモリから解放できません。 詳細については、ヘルプをクリックしてください。
			wfile = Nothing
			' The writer is closed before this message is returned, so the caller must not write
			' to it again.
			PutFileModelEditSolid = "インプットデータ(ソリッド編集)の出力中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
		End Try

	End Function


	'========================================================================================
	'　機能：ソリッドの分割のインプットデータ書き込み
	'　引数：wFile:書き込みファイル
	'　戻値：エラーメッセージ
	'========================================================================================
	Public Function PutFileModelSliceSolid(ByVal wfile As Object) As String

		Try
			If (num.Geometry <> 0) Then

				Dim iLine As Integer
				Dim cols As String
				Dim LopCtr As Integer
				Dim Lop As Integer
				' iLine00 is the last slice line written (for DradL). iLine01 and iLine02 track
				' iDirMode and iOperation for 203/213. iLine03 tracks iRota, shared by 213 and by
				' 210/211 with iSub 0. iLine04 tracks Leng for 210/211 with iSub 1 to 3.
				Dim iLine00 As Integer
				Dim iLine01 As Integer
				Dim iLine02 As Integer
				Dim iLine03 As Integer
				Dim iLine04 As Integer
				Dim FirstDat As Boolean

				iLine00 = 0
				cols = ""
				FirstDat = True

				For LopCtr = 1 To MAX_INDEX
					If (InIdx(LopCtr).Gm <> 0) Then
						iLine = InIdx(LopCtr).Gm

						With Gm(iLine)
							If ((.iType >= 200) And (.iType <= 213)) Then
								If FirstDat Then
									'UPGRADE_WARNING: オブジェクト wFile.WriteLine の既定プロパティを解決できました。 詳細についてはクリックしてください。
									wfile.WriteLine("$----------------------------------------------------")
									'UPGRADE_WARNING: オブジェクト wFile.WriteLine の既定プロパティを解決できました。 詳細についてはクリックしてください。
									wfile.WriteLine("$　ソリッドの分割")
									'UPGRADE_WARNING: オブジェクト wFile.WriteLine の既定プロパティを解決できました。 詳細についてはクリックしてください。
									wfile.WriteLine("$----------------------------------------------------")
								End If

								' For 200 and 210 the keyword depends on iSub: 0 gives the plain
								' form, and 1, 2 and 3 give the X, Y and Z variants.
								Select Case (.iType)
									Case 200
										Select Case (.iSub)
											Case 0 : cols = "SSOPPL ,"
											Case 1 : cols = "SSOPPLX,"
											Case 2 : cols = "SSOPPLY,"
											Case 3 : cols = "SSOPPLZ,"
										End Select
									Case 201 : cols = "SSOPMA ,"
									Case 202 : cols = "SSOAL  ,"
									Case 203 : cols = "SSOPEM ,"
									Case 210
										Select Case (.iSub)
											Case 0 : cols = "SSONPL ,"
											Case 1 : cols = "SSONPLX,"
											Case 2 : cols = "SSONPLY,"
											Case 3 : cols = "SSONPLZ,"
										End Select
									Case 211 : cols = "SSONMA ,"
									Case 213 : cols = "SSONEM ,"
									Case 212
								End Select
								' 項目　<-データ
								cols = cols & FormInt(FmtL.IntW, .id)
								' DradL is compared with the previous slice line of any type,
								' because iLine00 moves after every write.
								If (iLine00 = 0) OrElse (.DradL <> Gm(iLine00).DradL) Then
									cols = cols & " ," & FormInt(FmtL.IntW, .DradL)
								Else
									cols = cols & " ," & Space(FmtL.IntW)
								End If
								Select Case (.iType)
									' Type 200 always writes p1; p2 and p3 follow only when iSub
									' is 0.
									Case 200
										cols = cols & " ," & FormInt(FmtL.IntW, .p1)
										Select Case (.iSub)
											Case 0
												cols = cols & " ," & FormInt(FmtL.IntW, .p2)
												cols = cols & " ," & FormInt(FmtL.IntW, .p3)
											Case 1, 2, 3
										End Select
									Case 201
										cols = cols & " ," & FormInt(FmtL.IntW, .p1)
										cols = cols & " ," & FormInt(FmtL.IntW, .p2)
										cols = cols & " ," & FormInt(FmtL.IntW, .p3)
									Case 202
										cols = cols & " ," & FormInt(FmtL.IntW, .t1)
									Case 203, 213
										' iLine01 and iLine02 are set together for every 203 or
										' 213 line, so both compare against the same record.
										If (iLine01 = 0) OrElse (.iDirMode <> Gm(iLine01).iDirMode) Then
											cols = cols & " ," & FormInt(FmtL.IntW, .iDirMode)
										Else
											cols = cols & " ," & Space(FmtL.IntW)
										End If
										If (iLine02 = 0) OrElse (.iOperation <> Gm(iLine02).iOperation) Then
											cols = cols & " ," & FormInt(FmtL.IntW, .iOperation)
										Else
											cols = cols & " ," & Space(FmtL.IntW)
										End If
										Select Case (.iType)
											Case 203
												cols = cols & " ," & FormInt(FmtL.IntW, .p1)
												cols = cols & " ," & FormInt(FmtL.IntW, .p2)
											Case 213
												' Because 213 shares iLine03 with 210/211 iSub 0, an
												' iRota equal to that of an earlier 210 record is
												' blanked here too.
												If (iLine03 = 0) OrElse (.iRota <> Gm(iLine03).iRota) Then
													cols = cols & " ," & FormInt(FmtL.IntW, .iRota)
												Else
													cols = cols & " ," & Space(FmtL.IntW)
												End If
												For Lop = 0 To 2
													cols = cols & " ," & FormDou(FmtL.DouW, FmtL.DouD, .sVe1(Lop))
												Next
												For Lop = 0 To 2
													cols = cols & " ," & FormDou(FmtL.DouW, FmtL.DouD, .sVe2(Lop))
												Next
										End Select
										' Types 203 and 213 write Leng as a real value, unlike the
										' integer form used for 210/211.
										cols = cols & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Leng)
										cols = cols & " ," & FormInt(FmtL.IntW, .t1)
									Case 210, 211
										Select Case (.iSub)
											Case 0
												' The iSub 0 case writes rotation, then a
												' three-component c1, sVe1 and sVe2.
												If (iLine03 = 0) OrElse (.iRota <> Gm(iLine03).iRota) Then
													cols = cols & " ," & FormInt(FmtL.IntW, .iRota)
												Else
													cols = cols & " ," & Space(FmtL.IntW)
												End If
												For Lop = 0 To 2
													cols = cols & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c1(Lop))
												Next
												For Lop = 0 To 2
													cols = cols & " ," & FormDou(FmtL.DouW, FmtL.DouD, .sVe1(Lop))
												Next
												For Lop = 0 To 2
													cols = cols & " ," & FormDou(FmtL.DouW, FmtL.DouD, .sVe2(Lop))
												Next
											Case 1, 2, 3
												' The test uses the unrounded Leng, but CInt rounds
												' half to even, so 2.3 and 2.4 both print "2" and
												' 2.5 prints "2" while 3.5 prints "4".
												If (iLine04 = 0) OrElse (.Leng <> Gm(iLine04).Leng) Then
													cols = cols & " ," & FormInt(FmtL.IntW, CInt(.Leng))
												Else
													cols = cols & " ," & Space(FmtL.IntW)
												End If
										End Select
								End Select
								' (176)対象番号　<-データ リスト
								Select Case (.iType)
									' Only 200, 201, 210 and 211 carry the target list lid.
									Case 200, 201, 210, 211
										For Lop = 0 To .lid.Length - 1
											cols = cols & " ," & FormInt(FmtL.IntW, .lid(Lop))
										Next
								End Select

								'UPGRADE_WARNING: オブジェクト wFile.WriteLine の既定プロパティを解決できました。 詳細についてはクリックしてください。
								wfile.WriteLine(cols)
								' Moved after writing so that the following record compares DradL
								' with this one.
								iLine00 = iLine

								'Add 2010.02.23　for 不具合移送（修正） start
								Select Case .iType
									' The other trackers move only for the types and sub-cases
									' that use them, so each one points at the last record that
									' wrote or compared that field.
									Case 203, 213
										iLine01 = iLine00
										iLine02 = iLine00
										If .iType = 213 Then iLine03 = iLine00
									Case 210, 211
										Select Case .iSub
											Case 0
												iLine03 = iLine00
											Case 1, 2, 3
												' The length tracker moves on 210 and 211 records
												' with iSub 1 to 3.
												iLine04 = iLine00
										End Select
								End Select
								'Add 2010.02.23　for 不具合移送（修正） end

								FirstDat = False
							End If
						End With
					End If
				Next LopCtr

			End If

			' An empty string is the success signal that the callers test.
			PutFileModelSliceSolid = ""

		Catch ex As Exception
			'UPGRADE_NOTE: オブジェクト wFile をメモリから解放できません。 詳細については、ヘルプをクリックしてください。
			If wfile IsNot Nothing Then wfile.Close()
			'UPGRADE_NOTE: オブジェクト wFile をメモリから解放できません。 詳細については、ヘルプをクリックしてください。
			wfile = Nothing
			' As in the other two functions, the writer is closed here and the message includes
			' the exception text and stack trace.
			PutFileModelSliceSolid = "インプットデータ(サリッドの分割)の出力中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
		End Try

	End Function


End Module
