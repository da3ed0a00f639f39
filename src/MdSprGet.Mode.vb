' Validates the rows of the 固有値解析 sheet and copies each row's METHOD and 最高周波数 into the shared
' num, InIdx and Eg data, numbering rows through num.Eigen. Scanning stops at the first row whose
' columns from 1 onward are all blank. On the first invalid cell it calls SprTopLeftActive for
' that cell and returns a Japanese message; success returns an empty string.
Option Strict Off
Option Explicit On
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread
Imports FarPoint.Win
Imports System.Math
Imports BELVOZA.ClsMath
Imports FarPoint.Win.Spread.Model

Partial Module MdSprGet
	
	Function SprGetMode(ByVal SprObj As Object) As String
		Try
			Dim c As Integer
			Dim Sheet As Object
			
			Dim inFreq As Integer
			Dim inFreq2 As Double
			
			SprObj.ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "固有値解析")
			Sheet = SprObj.ActiveSheet
			
			' Column 0 is skipped by the blank test, so a row with text only in column 0 still
			' ends the scan.
			For rr As Integer = 0 To Sheet.RowCount - 1
				Dim DataSetCheck As Boolean = False
				For cc As Integer = 1 To Sheet.ColumnCount - 1
					With Sheet.Cells(rr, cc)
						If .Text.Trim.Length <> 0 Then
							DataSetCheck = True
							Exit For
						End If
					End With
				Next cc
				If Not DataSetCheck Then Exit For
				
				' Runs only while num.Eigen is 0, which holds for the first row read when the
				' counter starts at zero; later rows may leave optional cells blank.
				If num.Eigen = 0 Then
					'必須空白がないか確認
					For cc As Integer = 1 To Sheet.ColumnCount - 1
						With Sheet.Cells(rr, cc)
							If .Text.Length = 0 Then
								Call SprTopLeftActive(SprObj, rr, cc)
								Return "最初の行の" & Sheet.ColumnHeader.Cells(0, cc).Text & "は必ず入力して下さい。"
								
							End If
						End With
					Next cc
				End If
				' The counter is raised before the columns are read, so with a zero start the
				' first row writes to Eg(1).
				num.Eigen += 1
				For c = 0 To Sheet.ColumnCount - 1
					If Sheet.ColumnHeader.Cells(0, c).Text = "METHOD" Then
						With Sheet.Cells(rr, c)
							If .Text.Length = 0 Then
								Call SprTopLeftActive(SprObj, rr, c)
								Return Sheet.ColumnHeader.Cells(0, c).Text & "は必ず入力して下さい。"
								
							End If
						End With
					End If
					With Sheet.Cells(rr, c)
						If .Text.Length <> 0 Then
							Select Case Sheet.ColumnHeader.Cells(0, c).Text
								Case "METHOD"
									With Sheet.Cells(rr, c)
										If Not Integer.TryParse(.Text, inFreq) Then
											Call SprTopLeftActive(SprObj, rr, c)
											Return Sheet.ColumnHeader.Cells(0, c).Text & "には整数を入力して下さい。"
											
										End If
										If inFreq <= 0 Then
											Call SprTopLeftActive(SprObj, rr, c)
											Return Sheet.ColumnHeader.Cells(0, c).Text & "には1以上を入力して下さい。"
										End If
										' A nonzero entry means an earlier row already used this
										' METHOD; for example, two rows both holding 3 fail here
										' on the second.
										If InIdx(inFreq).Eg <> 0 Then
											Call SprTopLeftActive(SprObj, rr, c)
											Return "固有値解析のMETHODが重複しています。同じMETHODは使用しないで下さい。"
										End If
										' Links both ways: InIdx indexed by METHOD holds the row
										' number, and Eg indexed by row number holds the METHOD.
										InIdx(inFreq).Eg = num.Eigen
										Eg(num.Eigen).id = inFreq
									End With
								Case "最高周波数"
									With Sheet.Cells(rr, c)
										If Not Double.TryParse(.Text, inFreq2) Then
											Call SprTopLeftActive(SprObj, rr, c)
											Return Sheet.ColumnHeader.Cells(0, c).Text & "には実数を入力して下さい。"
											
										End If
										If inFreq2 <= 0 Then
											Call SprTopLeftActive(SprObj, rr, c)
											Return Sheet.ColumnHeader.Cells(0, c).Text & "には0より大きい値を入力して下さい。"
											
										End If
										Eg(num.Eigen).FreqMax = inFreq2
									End With
							End Select
						End If
					End With
				Next c
			Next rr
			
			Sheet = Nothing
			SprObj = Nothing
			Return ""
			
		Catch ex As Exception
			' Any exception raised while reading is returned as a message with its stack trace
			' instead of propagating to the caller.
			Return "｢固有値解析｣シートの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
		End Try
		
	End Function
	
End Module
