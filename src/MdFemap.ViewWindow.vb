' Sets up how Femap displays the model through its View object, and adds cards to a NASTRAN input
' deck. FemapViewModel and FemapViewGeometry both load the active view with Get, set its colour,
' draw and label options, then pass the same view object to FemapViewWindow. FemapViewWindow sets
' the rotation, stores the view with Put, and then either autoscales a single window or creates
' one window per Vi entry and tiles them. The view functions read the shared module state (Main,
' num, Vi, Lo, UserColor) and write the shared rc. They return an empty string on success, or a
' message with the exception text and stack trace. PutCmass2 copies the deck line by line to a
' temp file, adds a GRID card and a CMASS2 card after every SUPORT line, then copies the temp file
' over the input.
Option Strict Off
Option Explicit On

Imports femap
Imports System.IO
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model

Partial Module MdFemap
	'Femap使用


#Region "Femap画面制御関数"

	'---------------------------------------------------------------------------------'
	'　機能:Femap 画面表示の設定(ウィンドウ)
	'　引数:ARG1-VIew
	'　戻値:エラーメッセージ(正常時は空文字)
	'　備考:
	'　　　:
	'---------------------------------------------------------------------------------'
	Function FemapViewWindow(ByVal feVi As Object) As String

		Try
			' When num.View is 0, the passed view is only re-oriented and stored as view 1;
			' otherwise each Vi entry becomes its own view window.
			With feVi
				'表示前処理
				If num.View = 0 Then
					'投影設定
					If Main.Dimension = 2 Then
						'投影設定
						If Main.Solver <= 3 Then
							' For 2D models, Solver values up to 3 rotate -90 about the first axis
							' and the rest use 0; the other two angles are zeroed below.
							.rotation(0) = -90
						Else
							.rotation(0) = 0
						End If
						.rotation(1) = 0
						.rotation(2) = 0
					ElseIf Main.Dimension = 3 Then
						'投影設定
						'アイソメ
						.rotation(0) = -60
						' A 3D model gets fixed isometric angles; any other Dimension value leaves
						' the rotation that Get loaded.
						.rotation(1) = 0
						.rotation(2) = -54.73561
					End If

					' Put always writes to view ID 1 here, whatever ID the settings were read
					' from.
					rc = feVi.Put(1)

					'モデル全体が表示されるように設定
					rc = feVi.AutoscaleVisible(True)

					'画面表示
					rc = femap.feViewRegenerate(0)
				Else
					' The first Vi entry goes to ID 1; each later ID comes from Info_NextID at the
					' end of the previous pass.
					Dim NewView As Integer = 1

					Dim LoopX As Integer

					For LoopX = 1 To num.View
						' fidx records the Femap view ID used for this entry, so the activation
						' loop below can find it again.
						Vi(LoopX).fidx = NewView
						' The same feVi object is reused for every entry, so settings not changed
						' here, such as the caller's colours and draw options, carry into each new
						' view.
						.title = Vi(LoopX).Title
						'投影設定
						Select Case Vi(LoopX).iType
							' Case 0 takes the user's angles; cases 1 to 9 are fixed presets; an
							' unlisted iType keeps the rotation left by the previous pass.
							Case 0
								.rotation(0) = Vi(LoopX).RotaX
								.rotation(1) = Vi(LoopX).RotaY
								.rotation(2) = Vi(LoopX).RotaZ

							Case 1       '-------- X-Y 平面
								.rotation(0) = 0.0
								.rotation(1) = 0.0
								.rotation(2) = 0.0
							Case 2       '-------- Y-Z 平面
								.rotation(0) = 180.0
								.rotation(1) = 0.0
								.rotation(2) = 0.0
							Case 3       '-------- Z-X 平面
								.rotation(0) = 0.0
								.rotation(1) = -90.0
								.rotation(2) = 0.0
							Case 4       '-------- Y-X 平面
								.rotation(0) = 0.0
								.rotation(1) = 90.0
								.rotation(2) = 0.0
							Case 5       '-------- Z-Y 平面
								.rotation(0) = -90.0
								.rotation(1) = 0.0
								.rotation(2) = 0.0
							Case 6       '-------- X-Z 平面
								.rotation(0) = 90.0
								.rotation(1) = 0.0
								.rotation(2) = 0.0
							Case 7       '-------- XYZ アイソメ
								.rotation(0) = 35.26439
								.rotation(1) = -45.0
								.rotation(2) = 0.0
							Case 8       '-------- DEC アイソメ
								.rotation(0) = -60.0
								.rotation(1) = 0.0
								.rotation(2) = -54.73561
							Case 9       '-------- CCD アイソメ
								.rotation(0) = 30.0
								.rotation(1) = 30.0
								.rotation(2) = 0.0
						End Select
						' Each view is stored, made visible and redrawn before the next ID is
						' fetched.
						rc = feVi.Put(NewView)
						rc = femap.feViewVisible(NewView, True)
						rc = femap.feViewRegenerate(0)
						NewView = femap.Info_NextID(CType(22, zDataType))
					Next
					' Activating in reverse leaves the first entry's view active before tiling;
					' with num.View = 3 the views of entries 3, 2 and 1 are activated in that
					' order.
					For LoopX = num.View To 1 Step -1
						rc = femap.feAppSetActiveView(Vi(LoopX).fidx)
					Next
					'画面表示タイル化
					rc = femap.feviewTile()
				End If
			End With

			' An empty string tells callers the setup succeeded.
			FemapViewWindow = ""

		Catch ex As Exception
			FemapViewWindow = "画面表示の設定中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
		End Try

	End Function

	'---------------------------------------------------------------------------------'
	'　機能:Femap 画面表示の設定
	'　引数:無し
	'　戻値:エラーメッセージ(正常時は空文字)
	'　備考:
	'　　　:
	'---------------------------------------------------------------------------------'
	Public Function FemapViewModel() As String
		' vWindowID is never assigned, so Get is called with its default 0.
		Dim vWindowID As Integer

		Try
			Dim feVi As Global.femap.View

			feVi = femap.feView
			With feVi
				'アクティブビューの表示設定取得
				rc = .Get(vWindowID)

				' Set the model window background and foreground  back
				.WindowBackColor = CType(124, zColor)
				.WindowShadeBack = False
				.WindowBackColor2 = CType(80, zColor)
				.WindowShadeBack = False
				'色付けモード
				.Mode = CType(3, zViewMode)

				' Options 0, 31 and 40 all get ColorMode -1 with colour 0.
				.ColorMode(CType(0, zViewOptions)) = -1
				.color(CType(0, zViewOptions)) = CType(0, zColor)
				.ColorMode(CType(31, zViewOptions)) = -1
				.color(CType(31, zViewOptions)) = CType(0, zColor)
				.ColorMode(CType(40, zViewOptions)) = -1
				.color(CType(40, zViewOptions)) = CType(0, zColor)

				' wDraw is True only when Main.StepNo is 3, and it switches draw options 1, 2, 3,
				' 4, 27 and 33 and labels 2 and 3 together.
				Dim wDraw As Boolean = False
				If Main.StepNo = 3 Then
					wDraw = True
				End If
				.Draw(CType(1, zViewOptions)) = wDraw
				.Draw(CType(2, zViewOptions)) = wDraw
				.Draw(CType(3, zViewOptions)) = wDraw
				.Draw(CType(4, zViewOptions)) = wDraw
				.Draw(CType(27, zViewOptions)) = wDraw
				.Draw(CType(4, zViewOptions)) = wDraw
				.Draw(CType(33, zViewOptions)) = wDraw
				.Label(CType(2, zViewOptions)) = wDraw
				.Label(CType(3, zViewOptions)) = wDraw

				' These colour settings apply even when wDraw has turned the items off.
				.ColorMode(CType(2, zViewOptions)) = 1
				.color(CType(2, zViewOptions)) = CType(0, zColor)
				.ColorMode(CType(3, zViewOptions)) = 1
				.color(CType(3, zViewOptions)) = CType(0, zColor)
				.ColorMode(CType(34, zViewOptions)) = 0
				.color(CType(34, zViewOptions)) = CType(100, zColor)

				' b is True when any shell, bar or mass count is positive; for example, Shell 0,
				' Bar 0 and Mass 2 still draws option 25.
				Dim b As Boolean = False
				If num.Shell + num.Bar + num.Mass > 0 Then
					b = True
				End If
				.Draw(CType(25, zViewOptions)) = b

				.Draw(CType(7, zViewOptions)) = True
				.Label(CType(7, zViewOptions)) = 0
				.ColorMode(CType(7, zViewOptions)) = 1
				.color(CType(7, zViewOptions)) = UserColor.Node

				.Draw(CType(9, zViewOptions)) = True
				.Label(CType(9, zViewOptions)) = 0
				.ColorMode(CType(9, zViewOptions)) = 3

				' Option 12 is only touched when shells or bars exist; otherwise it keeps the
				' state loaded by Get.
				If num.Shell + num.Bar > 0 Then
					.Draw(CType(12, zViewOptions)) = False
					.Label(CType(12, zViewOptions)) = 1
					.ColorMode(CType(12, zViewOptions)) = 1
					.color(CType(12, zViewOptions)) = UserColor.Orient
				End If

				.Draw(CType(94, zViewOptions)) = True
				.Label(CType(94, zViewOptions)) = 1
				.ColorMode(CType(94, zViewOptions)) = 1

				.Draw(CType(20, zViewOptions)) = True
				.Label(CType(20, zViewOptions)) = 1
				.ColorMode(CType(20, zViewOptions)) = 1
				.color(CType(20, zViewOptions)) = UserColor.Bound

				.Draw(CType(21, zViewOptions)) = True
				.Label(CType(21, zViewOptions)) = 3
				.ColorMode(CType(21, zViewOptions)) = 1
				.color(CType(21, zViewOptions)) = UserColor.Cupling

				'境界条件   BC
				.BC = Main.Sid

				'荷重
				If Main.Load Then
					' Main.Load is both the condition and the value given to .load; each Lo entry
					' turns on the draw option for its type group, e.g. iType 33 falls in 31 To 34
					' and enables option 14, and types outside the listed groups enable nothing.
					Dim i As Integer
					For i = 1 To num.Load
						Select Case Lo(i).iType
							Case 11
								.Draw(CType(100, zViewOptions)) = True
								.load = Main.Load
							Case 24, 26
								.Draw(CType(17, zViewOptions)) = True
								.load = Main.Load
							Case 31 To 34, 36
								.Draw(CType(14, zViewOptions)) = True
								.load = Main.Load
							Case 41 To 56
								.Draw(CType(71, zViewOptions)) = True
								.load = Main.Load
						End Select
					Next
				End If
				' The settings take effect only through FemapViewWindow, which does the Put, and
				' its message becomes this function's result.
				FemapViewModel = FemapViewWindow(feVi)
			End With

			' The reference is released only on the success path.
			feVi = Nothing

		Catch ex As Exception
			FemapViewModel = "画面表示の設定中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
		End Try
	End Function

	'---------------------------------------------------------------------------------'
	'　機能:ジオメトリ確認用　Femap 画面表示の設定
	'　引数:無し
	'　戻値:エラーメッセージ(正常時は空文字)
	'　備考:
	'　　　:
	'---------------------------------------------------------------------------------'
	Public Function FemapViewGeometry() As String
		Dim vWindowID As Integer

		Try
			Dim feVi As Global.femap.View

			feVi = femap.feView
			'アクティブビューの表示設定取得
			rc = feVi.Get(vWindowID)

			' Set the model window background and foreground  back
			feVi.WindowBackColor = CType(124, zColor)
			feVi.WindowShadeBack = False
			feVi.WindowBackColor2 = CType(80, zColor)
			feVi.WindowShadeBack = False

			' Unlike FemapViewModel, there is no StepNo check here, so options 2, 3 and 34 are
			' always drawn.
			feVi.Draw(CType(22, zViewOptions)) = True

			feVi.ColorMode(CType(0, zViewOptions)) = -1
			feVi.color(CType(0, zViewOptions)) = CType(0, zColor)

			feVi.Draw(CType(2, zViewOptions)) = True
			feVi.Draw(CType(3, zViewOptions)) = True
			feVi.Draw(CType(34, zViewOptions)) = True
			feVi.Label(CType(2, zViewOptions)) = True
			feVi.Label(CType(3, zViewOptions)) = True

			feVi.ColorMode(CType(2, zViewOptions)) = 1
			feVi.color(CType(2, zViewOptions)) = CType(0, zColor)
			feVi.ColorMode(CType(3, zViewOptions)) = 1
			feVi.color(CType(3, zViewOptions)) = CType(0, zColor)
			feVi.color(CType(34, zViewOptions)) = CType(100, zColor)

			' The geometry settings are stored and shown through the same window setup as the
			' model view.
			FemapViewGeometry = FemapViewWindow(feVi)

		Catch ex As Exception
			FemapViewGeometry = "画面表示の設定中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
		End Try
	End Function

#End Region

#Region "置換文作成"

	'---------------------------------------------------------------------------------'
	'　機能:地震荷重ステップの作成　PutMass
	'　引数:
	'　戻値:エラーメッセージ(正常時は空文字)
	'　備考:
	'---------------------------------------------------------------------------------'
	Public Function PutCmass2(ByVal GetFile As String) As String
		' The empty default is the result when every step succeeds.
		PutCmass2 = ""
		Dim ErrorMessage = ""

		' A missing file returns a message before any stream is opened.
		If Not File.Exists(GetFile) Then
			PutCmass2 = "NASTRANインプット" & GetFile & "は存在しません。"
			Exit Function
		End If

		'ファイルオープン
		Dim fileR As StreamReader
		Dim fileW As StreamWriter
		Try
			' Code page 932 (Shift_JIS) is used for both reading and writing, so Japanese text
			' passes through unchanged.
			fileR = New StreamReader(GetFile, System.Text.Encoding.GetEncoding(932))
		Catch
			PutCmass2 = "NASTRANインプット" & GetFile & "のオープンに失敗しました。"
			Exit Function
		End Try

		'出力ファイル
		Dim tmpfile As String '出力ファイル(中間ファイル)
		' GetTempFileName creates an empty file, which the writer below overwrites because append
		' is False.
		tmpfile = System.IO.Path.GetTempFileName()
		Try
			fileW = New StreamWriter(tmpfile, False, System.Text.Encoding.GetEncoding(932))
		Catch
			fileR.Close()
			PutCmass2 = "テンポラリファイルのオープンに失敗しました。"
			Exit Function
		End Try

		'ファイルを読み込む
		Dim rLine As String
		rLine = ""
		Try
			Do Until fileR.EndOfStream

				rLine = fileR.ReadLine()
				fileW.WriteLine(rLine)
				' Padding with ten spaces keeps Substring(0, 6) valid for short lines; an empty
				' line becomes ten spaces and does not match. The test is case-sensitive and
				' starts at column 1.
				If (rLine + Space(10)).Substring(0, 6) = "SUPORT" Then
					Dim sid As String
					' The id is right-aligned in an 8-character field, e.g. 123 becomes five
					' spaces plus "123"; an id longer than 8 characters makes Space throw, which
					' the Catch reports.
					sid = Vs(1).id.ToString.Trim
					sid = Space(8 - sid.Length) & sid
					' A GRID card in 8-character fields with the same ID, a blank CP field and
					' coordinates 0.0, 0.0, 0.0.
					fileW.WriteLine("GRID    " & sid & "             0.0     0.0     0.0")
					' The CMASS2 element reuses sid as both element ID and grid ID, with mass
					' "1.0+15" (NASTRAN shorthand for 1.0E15) and Vs(1).comp right-aligned as the
					' component.
					fileW.WriteLine("CMASS2  " & sid & "  1.0+15" & sid & Space(8 - Vs(1).comp.ToString.Length) & Vs(1).comp.ToString())
				End If
			Loop

			'正常終了
			If Not fileR Is Nothing Then
				fileR.Close()
				fileR = Nothing
			End If
			If Not fileW Is Nothing Then
				fileW.Close()
				fileW = Nothing
			End If

			' The original file is replaced only here, so an error while reading or writing leaves
			' it unchanged.
			File.Copy(tmpfile, GetFile, True)
			File.Delete(tmpfile)
			PutCmass2 = ErrorMessage

		Catch ex As Exception
			' On failure the streams are closed and the temp file removed, so nothing is left
			' behind.
			If Not fileR Is Nothing Then fileR.Close()
			If Not fileW Is Nothing Then fileW.Close()
			If File.Exists(tmpfile) Then File.Delete(tmpfile)
			PutCmass2 = "NASTRANインプットの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
		End Try

	End Function
#End Region

End Module
