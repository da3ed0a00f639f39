' Appends a text check list to a file in code page 932, listing each point and geometry entry with
' its ID and Femap index. A first pass over Po and Gm finds the largest ID and index so that a
' second pass can right-align those columns. The second pass walks the InIdx slots in order, so
' output order follows InIdx rather than array order. The function returns an empty string on
' success or an error message, and does not throw.
Imports System.IO
Imports System.IO.Path
Imports BELVOZA.MdMain

Partial Module MdInput

    ''' <summary>
    ''' チェックリスト出力
    ''' </summary>
    ''' <param name="PutFile">出力するファイル名とパス</param>
    ''' <returns>エラーメッセージ</returns>
    Public Function CheckOutputList(ByVal PutFile) As String

		Dim objStreamWriter As StreamWriter

		Try

			Try
				' Opens in append mode, so repeated runs add to the same file. An open failure
				' returns its own message before anything is written.
				objStreamWriter = New StreamWriter(PutFile, True, System.Text.Encoding.GetEncoding(932))
			Catch e As Exception
				Return "チェックリストファイルのオープンに失敗しました。"
			End Try

			'Femap内の要素の最大IDと最大Indexの検索
			'Point
			Dim MaxIdPo = 0
            Dim MaxIdxPo = 0
            Dim i_Po As Integer
			For i_Po = 1 To num.Point
                With Po(i_Po)
                    'ID
                    If (MaxIdPo < .id) Then MaxIdPo = .id
                    'Femap ID
                    If (MaxIdxPo < .fidx) Then MaxIdxPo = .fidx
                End With
			Next i_Po
			'Line
			Dim MaxIdLine = 0
            Dim MaxIdxLine = 0
            Dim i_Gm As Integer
			For i_Gm = 1 To num.Geometry
                With Gm(i_Gm)
                    'ID
                    If (MaxIdLine < .id) Then MaxIdLine = .id
                    '要素タイプステータス
                    If (.nfidxs <= 1) Then
                        'Femap ID
                        If (MaxIdxLine < .fidx) Then MaxIdxLine = .fidx
                    Else
                        '複数持ちの場合
                        If (IsNothing(.fidxs)) Then
                            '警告文を返す場合
                        Else
                            For j_Gm = 0 To .nfidxs - 1
                                'Femap ID
                                If (MaxIdxLine < .fidxs(j_Gm)) Then MaxIdxLine = .fidxs(j_Gm)
                            Next j_Gm
                        End If
                    End If
                End With
			Next i_Gm

			' Column widths are the digit counts of the maxima. For example, a largest ID of 1234
			' gives width 4, so ID 7 is written after three spaces.
			Dim LenIdPo = MaxIdPo.ToString.Length
            Dim LenIdxPo = MaxIdxPo.ToString.Length
            Dim LenIdLine = MaxIdLine.ToString.Length
            Dim LenIdxLine = MaxIdxLine.ToString.Length
            Dim OutLine As String
            Dim tLine As String

            objStreamWriter.WriteLine("=== Femap Model File Geometry Index Check ===")

            objStreamWriter.WriteLine("Total Point:" & num.Point)
            ' Scans InIdx slots 1 through 99999 and skips any slot with no point assigned.
            For I_InIdxPo = 1 To 99999
                If (InIdx(I_InIdxPo).Po = Nothing) Then Continue For
                With Po(InIdx(I_InIdxPo).Po)
                    objStreamWriter.WriteLine("ID:" & Space(LenIdPo - .id.ToString.Length) & .id & " Femap ID:" & Space(LenIdxPo - .fidx.ToString.Length) & .fidx)
                End With
            Next
            objStreamWriter.WriteLine("")

            objStreamWriter.WriteLine("Total Geometry:" & num.Geometry)
            For I_InIdxLine = 1 To 99999
                If (InIdx(I_InIdxLine).Gm = Nothing) Then Continue For
                With Gm(InIdx(I_InIdxLine).Gm)
                    ' Picks a key prefix from the iType range. For example, iType 45 gives "CI"
                    ' and 130 gives "SO". Values in the gaps, such as 220 to 599, give an empty
                    ' prefix.
                    Select Case .iType
                        Case 0 To 19
                            tLine = "LI"
                        Case 20 To 39
                            tLine = "CU"
                        Case 40 To 59
                            tLine = "CI"
                        Case 60 To 79
                            tLine = "SP"
                        Case 80 To 129
                            tLine = "SU"
                        Case 130 To 139
                            tLine = "SO"
                        Case 140 To 159
                            tLine = "EC"
                        Case 160 To 179
                            tLine = "ESU"
                        Case 180 To 199
                            tLine = "ESO"
                        Case 200 To 219
                            tLine = "SSO"
                        Case 600 To 699
                            tLine = "ID"
                        Case Else
                            tLine = ""
                    End Select
                    tLine = tLine & .Type
                    ' The key (prefix plus Type) is padded to 8 characters, and TYPE is
                    ' right-aligned in 4.
                    OutLine = "ID:" & Space(LenIdLine - .id.ToString.Length) & .id & " KEY:" & tLine & Space(8 - tLine.Length) & " TYPE:" & Space(4 - .iType.ToString.Length) & .iType & " Femap ID:"
                    If (.nfidxs <= 1) Then
                        OutLine = OutLine & Space(LenIdxLine - .fidx.ToString.Length) & .fidx
                    ElseIf (Not IsNothing(.fidxs)) Then
                        ' Several indexes are joined with commas, and each one is padded to the
                        ' index width.
                        For j = 0 To .nfidxs - 1
                            If (j <> 0) Then OutLine = OutLine & ","
                            OutLine = OutLine & Space(LenIdxLine - .fidxs(j).ToString.Length) & .fidxs(j)
                        Next
                    End If
                    objStreamWriter.WriteLine(OutLine)
                End With
            Next
			' Closing the writer flushes the buffered lines to the file before the empty success
			' result is returned.
			If (objStreamWriter IsNot Nothing) Then
				objStreamWriter.Close()
				objStreamWriter = Nothing
			End If

            Return ""

        Catch ex As Exception
			If (objStreamWriter IsNot Nothing) Then
				objStreamWriter.Close()
				objStreamWriter = Nothing
			End If
			' The error text joins the message and stack trace with vbLf so the caller can show
			' the full detail.
			Return "チェックリストの出力中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
		End Try

	End Function

End Module
