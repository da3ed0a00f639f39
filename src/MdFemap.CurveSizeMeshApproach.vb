' Applies mesh settings to the FEMAP model through the `femap` API object, using module-level
' arrays indexed from 1 up to the counts in NUM. Curve sizing passes each selected entry's
' division count to feMeshSizeCurve. The surface routine first checks each approach record's base
' surface and up to four corner points, then applies the approach to every surface in the record's
' ID range. Each function returns an empty string on success and a Japanese message on failure,
' and turns exceptions into such messages.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module MdFemap



	'============================================================================
	' Function: FemapCurveSizeAll
	' Output  : ""=OK, other=NG
	' 処理内容: 全カーブの分割
	'============================================================================
	Public Function FemapCurveSizeAll() As String
		Dim nret As Integer
		Dim i As Integer
		Dim IdCu As Integer
		Dim numElem As Integer
		Dim error_mode As Integer
		Dim spacing As Double
		Dim bias As Integer
		Dim bias_mode As Integer
		Dim blend_flag As Integer
		Dim link_length As Double
		Dim context As Integer
		Dim link_context As Integer
		Dim attach_end As Boolean
		Dim idCu2 As Integer
		Dim dv As Integer
		Dim prop3 As Object
		Dim itype As Integer
		Try
			' With no entries there is nothing to size, so this counts as success.
			If (NUM.Geometry = 0) Then
				Return ""
			End If
			prop3 = femap.feSurface
			prop3 = femap.feCurve
			prop3 = femap.feSet
			If (NUM.Geometry = 0) Then
				Return ""
			End If

			error_mode = 0

			spacing = 0.0
			bias = 0
			bias_mode = 0
			blend_flag = 1
			link_length = 0.0
			context = 0
			attach_end = True
			dv = NUM.Geometry
			For i = 1 To dv
				With Gm(i)
					numElem = .dv
					' A division count of zero leaves the entry unsized.
					If (numElem <> 0) Then
						Select Case .iType
							' Only these type codes are sized; every other type skips to the next
							' entry.
							Case 610, 618, 641
								' nop
							Case Else
								Continue For
						End Select


						' An entry with at most one FEMAP ID uses fidx; otherwise every ID in
						' fidxs(0) to fidxs(nfidxs - 1) gets the same count. Negating the ID makes
						' the FEMAP API read it as a single entity ID rather than a set ID.
						If (Gm(i).nfidxs <= 1) Then
							nret = femap.feMeshSizeCurve(-Gm(i).fidx, numElem, error_mode, spacing, bias, bias_mode, blend_flag, context, link_length, link_context, attach_end)
						Else
							For idCu2 = 0 To Gm(i).nfidxs - 1
								nret = femap.feMeshSizeCurve(-Gm(i).fidxs(idCu2), numElem, error_mode, spacing, bias, bias_mode, blend_flag, context, link_length, link_context, attach_end)
							Next idCu2
						End If
					End If
				End With
			Next i

			Return ""

		Catch ex As Exception
			Return "全カーブの分割中に予期しないエラーが発生しました。"

		End Try
	End Function



	'============================================================================
	' Function: FemapCurveSize
	' Input   :
	'   IdCu    - Curve ID
	'   numElem - 分割数
	' Output  : ""=OK, other=NG
	' 処理内容: カーブの分割
	'============================================================================
	Public Function FemapCurveSize(IdCu As Integer, numElem As Integer) As String
		Try
			Dim error_mode As Integer = 0
			Dim spacing As Double = 0.0
			Dim bias As Integer = 0
			Dim bias_mode As Integer = 0
			Dim blend_flag As Integer = 1
			Dim link_length As Double = 0.0
			Dim context As Integer = 0
			Dim link_context As Integer
			Dim attach_end As Boolean = True
			Dim nret As Integer
			' With Option Strict Off, the Integer is tested as a Boolean, so numElem = 0 skips the
			' call and still returns "".
			If numElem Then
				nret = femap.feMeshSizeCurve(-IdCu, numElem, error_mode, spacing, bias, bias_mode, blend_flag, context, link_length, link_context, attach_end)
			End If
			Return ""

		Catch ex As Exception
			Return "指定カーブの分割中に予期しないエラーが発生しました。"

		End Try
	End Function

	''' <summary>
	''' Loads the curve into the feCurve object and returns the element count that MeshParam writes
	''' back. There is no Try, so API errors reach the caller.
	''' </summary>
	Public Function GetCurveParam(IdCu As Integer) As Integer
		Dim numElem As Integer
		Dim CurveList As Double()
		Dim prop3 As Object
		prop3 = femap.feCurve
		prop3.Get(IdCu)
		prop3.MeshParam(numElem, CurveList)
		Return numElem
	End Function

	'*********************************************************************************
	'	機能：サーフェイスのメッシュアプローチをフェマップモデルに設定する関数
	'	返値：空：正常終了、以外：エラーメッセージ
	'	機能説明：
	'	備考：
	'*********************************************************************************
	Public Function FemapSuefaceMeshApproach() As String
		' Holds the first error found; each failure sets it and leaves the loops, so later records
		' are not processed.
		Dim Msg As String = ""
		Try
			If (NUM.SurfMeshAppr = 0) Then
				Return ""
			End If
			Dim ret As Integer
			Dim NumPoi As Integer
			Dim PoiID() As Integer

			Dim prop As Object = femap.feSurface
			Dim prop2 As Object = femap.fePoint

			Dim i As Integer
			For i = 1 To NUM.SurfMeshAppr
				With Sua(i)
					'存在チェック
					ret = prop.get(Gm(InIdx(Math.Abs(.idf)).Gm).fidx)
					' The code treats -1 as a successful get, so any other value means the surface
					' is missing.
					If (-1 <> ret) Then
						Msg = "サーフェイスのメッシュアプローチデータID:" & Sua(i).id & "のサーフェイスID:" & .idf.ToString & "は存在しません。"
						Exit For
					End If
					'選択中の面を取得(戻り値：選択した面の総数)
					Msg = GetSurfacePoint(Gm(InIdx(Math.Abs(.idf)).Gm).fidx, NumPoi, PoiID)
					If (0 <> Msg.Length) Then
						Msg = "サーフェイスのメッシュアプローチデータID:" & Sua(i).id & "でエラーが発生しました。" & vbLf & Msg
						Exit For
					End If

					' Has elements 0 to 3, one for each of P1 to P4; a corner left as 0 stays 0.
					Dim pId(3) As Integer
					Dim k As Integer
					For k = 0 To 4 - 1
						If (0 <> .p(k)) Then
							If (0 = Po(InIdx(.p(k)).Po).fidx) Then
								Msg = "サーフェイスのメッシュアプローチデータID:" & Sua(i).id & "のP" & (k + 1).ToString & "に入力されたP" & .p(k) & "は存在しません。"
								' This leaves only the k loop; the check after the loop then
								' leaves the record loop.
								Exit For
							End If
							prop2.get(Po(InIdx(.p(k)).Po).fidx)
							Dim ret2 As Integer = Gm(InIdx(Math.Abs(.idf)).Gm).fidx
							Dim oneID As Long
							' 入力された座標を含むポイントＩＤを取得
							Msg = GetSurfaceCoordPoint(ret2, prop2.x, prop2.y, prop2.z, oneID)
							If (0 <> Msg.Length) Then
								Msg = "サーフェイスのメッシュアプローチデータID:" & Sua(i).id & "のP" & (k + 1).ToString & "に入力されたP" & .p(k) & "をチェックして下さい。" & vbLf & Msg
								Exit For
							End If
							' A oneID of 0 means no point on the surface was found at the input
							' point's coordinates.
							If (0 = oneID) Then
								Msg = "サーフェイスのメッシュアプローチデータID:" & Sua(i).id & "のP" & (k + 1).ToString & "に入力されたP" & .p(k) & "がサーフェイスID:" & .idf.ToString & "に存在しません。" & vbLf & "ポイントが削除されている可能性があります。"
								Exit For
							End If
							Dim j As Integer
							' Linear search of the surface's points. If NumPoi is 0, the loop
							' never runs, no message is set and oneID is accepted.
							For j = 0 To NumPoi - 1
								If (oneID = PoiID(j)) Then
									Exit For
								End If
								If (j = NumPoi - 1) Then
									Msg = "サーフェイスのメッシュアプローチデータID:" & Sua(i).id & "のP" & (k + 1).ToString & "に入力されたP" & .p(k) & "がサーフェイスID:" & .idf.ToString & "に存在しません。" & vbLf & "ポイントが削除されている可能性があります。"
									Exit For
								End If
							Next j
							If (0 <> Msg.Length) Then
								Exit For
							End If
							pId(k) = oneID
						End If
					Next k
					If (0 <> Msg.Length) Then
						Exit For
					End If

					Dim NumApp As Integer = 0	  'Pの有効数をクリア
					Dim idx As Integer
					' Visits IDs from |idf| to idl in steps of inc. IDs with no mapped entry, or
					' with types outside these ranges, are skipped.
					For idx = Math.Abs(.idf) To .idl Step .inc
						If (0 = InIdx(idx).Gm) Then
							Continue For
						End If
						Select Case Gm(InIdx(idx).Gm).iType
							Case 80 To 127, 160 To 177, 620 To 628
								' nop
							Case Else
								Continue For
						End Select
						If (Gm(InIdx(idx).Gm).nfidxs <= 1) Then
							' Only surfaces that load (get returns -1) receive the approach and
							' are counted.
							ret = prop.get(Gm(InIdx(Math.Abs(idx)).Gm).fidx)
							If (-1 = ret) Then
								ret = femap.feMeshApproachSurface(-Gm(InIdx(Math.Abs(idx)).Gm).fidx, .Approach, pId)
								NumApp += 1
							End If
						Else
							For k = 0 To Gm(InIdx(idx).Gm).nfidxs - 1
								ret = prop.get(Gm(InIdx(idx).Gm).fidxs(k))
								If (-1 = ret) Then
									ret = femap.feMeshApproachSurface(-Gm(InIdx(idx).Gm).fidxs(k), .Approach, pId)
									NumApp += 1
								End If
							Next k
						End If
					Next idx
					' The record fails if its range contains no surface that could be loaded.
					If (0 = NumApp) Then
						Msg = "サーフェイスのメッシュアプローチデータID:" & Sua(i).id & "のIDF:" & Sua(i).idf & "～IDL:" & Sua(i).idl & "(INC:" & Sua(i).inc & ")にサーフェイスはありませんでした。"
						Exit For
					End If
				End With
			Next i

			prop2 = Nothing
			prop = Nothing
			Return Msg

		Catch ex As Exception
			' Adds the exception text and stack trace to the message.
			Return "サーフェイスのメッシュアプローチカーブを設定中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace

		End Try
	End Function

End Module
