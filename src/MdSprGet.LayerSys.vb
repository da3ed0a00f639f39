' Reads the layer sheet of a Spread control into the shared layer table, one row at a time, and
' returns an empty string on success or a user-facing error message. Reading stops at the first
' row whose cells, from column 1 on and ignoring the タイトル column, are all blank. Each counted row
' gets the next index in num.LayerSys and then writes its LAYER id and title into Ls at that
' index. InIdx maps each id back to its row index, so repeated ids are rejected. Any validation
' failure selects the offending cell and stops at once.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports FarPoint.Win.Spread

Partial Module MdSprGet

	Public Function SprGetLayerSys(ByVal SprObj As Object) As String

		Dim work As String
		Dim wrk As String

		Dim MyRow As Integer
		Dim MyCol As Integer

		Static IdIdx As Integer = 0
		Static LsIdx As Integer = 0
		Static TiIdx As Integer = 0

		Dim IdId As Integer

		Dim vntChangeAfter1 As Object
		Dim Burst As Boolean

		Dim MySheet As Object

		Dim MyCell As Object

		Dim vBuf3 As Object

		Try

			'''''''''''''''''''''''''''''''''''''''''''''''
			'	読み込み開始前処理
			'''''''''''''''''''''''''''''''''''''''''''''''
			'列のインデックスを求めます


			With SprObj
				' The sheet is looked up by its tab name, and every later cell access goes through
				' this active sheet.
				.ActiveSheetIndex = GetSheetIndex(SprObj, "レイヤ")

				MySheet = .ActiveSheet

				'行
				For MyRow = 0 To MySheet.RowCount - 1

					Burst = False

					' A title alone does not count as data, so a row holding only a title ends the
					' read just like an empty row.
					For MyCol = 1 To MySheet.ColumnCount - 1

						MyCell = MySheet.ColumnHeader.Cells(0, MyCol)

						If MyCell.Text <> "タイトル" Then
							MyCell = MySheet.Cells(MyRow, MyCol)

							If MyCell.Text.Trim.Length <> 0 Then

								Burst = True

								Exit For

							End If

						End If

					Next MyCol

					If Not Burst Then	'データ未入力ならチェック終了
						Exit For
					End If

					'1列目の場合はデータ入力必須
					If num.LayerSys = 0 Then

						' Only the first row requires every focusable cell to be filled; later
						' rows may leave cells empty.
						For MyCol = 1 To MySheet.ColumnCount - 1

							MyCell = MySheet.Cells(MyRow, MyCol)

							Burst = False
							If MyCell.CanFocus Then
								MyCell = MySheet.Cells(MyRow, MyCol)
								If MyCell.Text.Length = 0 Then	'データ未入力
									Burst = True
								End If
							End If

							If Burst Then
								Call SprTopLeftActive(SprObj, MyRow, MyCol)
								work = "最初の行の"

								vntChangeAfter1 = MySheet.ColumnHeader.Cells(0, MyCol)

								wrk = vntChangeAfter1.Text

								work = work & wrk & "は必ず入力して下さい。"

								SprGetLayerSys = work
								Exit Function

							End If

						Next MyCol
					End If

					' The counter is incremented before any cells are stored, so Ls entries start
					' at index 1 and index 0 is never written here.
					num.LayerSys += 1

					'列
					For MyCol = 0 To MySheet.ColumnCount - 1

						'=======================================================================
						'1.ユーザID
						'=======================================================================
						MyCell = MySheet.Cells(MyRow, MyCol)

						' Cells that cannot take focus, and empty cells, are skipped entirely, so
						' the title branch below sees only non-empty text.
						If MyCell.CanFocus Then

							MyCell = MySheet.Cells(MyRow, MyCol)

							If MyCell.Text.Length <> 0 Then	'データ有り

								vntChangeAfter1 = MySheet.ColumnHeader.Cells(0, MyCol)

								Select Case vntChangeAfter1.Text

									Case "TYPE" 'TYPE　（202003以降は更新しない）
									Case "LAYER" 'LAYER
										'''''''
										'ID
										''''''''
										vBuf3 = MySheet.Cells(MyRow, MyCol)
										' For example, "5" on the third counted row passes the
										' checks and sets Ls(3).id = 5 and InIdx(5).Ls = 3.
										If Integer.TryParse(vBuf3.Text, IdId) Then		'データは数値である
											If IdId <= 1 Then
												Call SprTopLeftActive(SprObj, MyRow, MyCol)
												vntChangeAfter1 = MySheet.ColumnHeader.Cells(0, MyCol)

												wrk = vntChangeAfter1.Text
												work = wrk & "には2以上を入力して下さい。"

												SprGetLayerSys = work
												Exit Function
											End If
											If IdId = 9999 Then
												Call SprTopLeftActive(SprObj, MyRow, MyCol)
												vntChangeAfter1 = MySheet.ColumnHeader.Cells(0, MyCol)

												wrk = vntChangeAfter1.Text
												work = wrk & "には9999は入力出来ない。"

												SprGetLayerSys = work
												Exit Function
											End If
											' Because row indices start at 1, a nonzero entry
											' means this id was already used; a second 5 would
											' find 3 here.
											If InIdx(IdId).Ls <> 0 Then
												Call SprTopLeftActive(SprObj, MyRow, MyCol)

												work = "IDが重複しています。同じIDは使用しないで下さい。"
												SprGetLayerSys = work
												Exit Function
											End If
											Ls(num.LayerSys).id = IdId
											InIdx(IdId).Ls = num.LayerSys	'ワーク追加
										Else						'データは数値ではない
											Call SprTopLeftActive(SprObj, MyRow, MyCol)
											vntChangeAfter1 = MySheet.ColumnHeader.Cells(0, MyCol)

											wrk = vntChangeAfter1.Text
											work = wrk & "には整数を入力して下さい。"

											SprGetLayerSys = work
											Exit Function
										End If
									Case "タイトル"
										'''''''
										'Title
										''''''''
										vBuf3 = MySheet.Cells(MyRow, MyCol)
										' The else branch is reached only for whitespace-only
										' text, which inherits the previous row's title; on the
										' first row that is Ls(0).Title.
										If vBuf3.Text.trim.length <> 0 Then		'データ有る
											Ls(num.LayerSys).Title = vBuf3.Text.trim
										Else								'データ無し
											'前行のデータをセット
											Ls(num.LayerSys).Title = Ls(num.LayerSys - 1).Title
										End If
									Case Else
								End Select
							End If

						End If

					Next MyCol

				Next MyRow

				MySheet = Nothing

			End With

			' Reached only after every non-blank row has passed validation.
			SprGetLayerSys = ""

		Catch ex As Exception
			' Errors are returned as text rather than thrown, so the caller must check for a
			' non-empty result.
			SprGetLayerSys = "｢レイヤ｣シートの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
		End Try
	End Function

End Module
