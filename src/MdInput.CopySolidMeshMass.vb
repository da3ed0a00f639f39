' Validates one tokenised row of copy input read from a text file and, when every check passes,
' appends a copy record to a shared table whose count is held in num. GetFileCopySolidMesh handles
' the two solid-mesh keywords and writes to CopySom or CopySop. GetFileCopyMass handles the two
' nodal-mass keywords and writes to CopyMs. Both take the row number and the row's token array.
' Each returns an empty string on success and otherwise a Japanese message naming the row, so the
' caller can report the first problem found. Unexpected exceptions are caught and turned into a
' message carrying the exception text and stack trace.
Partial Module MdInput
#Region "■ｘｆｅｍｔファイルからコピーインプットデータ読込【ソリッドオートメッシュサイズ】"
	''' <summary>
	''' Expects str(0) to be the keyword, str(1) and str(2) the first and last IDs, and the
	''' remaining tokens groups of three integers; the parameters are untyped, so members such as
	''' trim and length are resolved at run time.
	''' </summary>
	Function GetFileCopySolidMesh(numRow, str) As String
        Dim ida, nData, idf, idl As Integer
        Dim n(), i(), s() As Integer
        ' Index 0 is a placeholder so that Err_No 1 and 2 select the text for each keyword; Err_No
        ' stays -1 until a keyword is recognised.
        Dim Err_Text() As Object = {"", "ソリッドメッシュサイズ", "ソリッドオートメッシュ"}
        Dim Err_No As Integer = -1
        Try
            ' nData is the position after the last non-blank token, so trailing empty columns are
            ' ignored while blank tokens in the middle still count and later fail parsing; an
            ' all-blank row leaves nData at 0.
            For k As Integer = str.Length - 1 To 0 Step -1
                If str(k).trim.length <> 0 Then
                    nData = k + 1
                    Exit For
                End If
            Next
            Select Case str(0).trim.toupper
                Case "CPMSOSI", "CPMSOAU"
                    If str(0).trim.toupper = "CPMSOSI" Then Err_No = 1 Else Err_No = 2
                    ' Valid counts are 6, 9, 12 and so on: three header tokens plus one or more
                    ' whole groups of three, so for example 7 tokens fails the Mod test.
                    If nData < 6 Then
                        Return numRow.ToString & "行目の" & Err_Text(Err_No) & "のコピーデータをチェックして下さい。" & vbLf & _
                               "データ数は最低６つ入力して下さい。"
                    ElseIf (nData - 3) Mod 3 <> 0 Then
                        Return numRow.ToString & "行目の" & Err_Text(Err_No) & "のコピーデータをチェックして下さい。" & vbLf & _
                               "データ数は６＋３×ｎ入力して下さい。"
                    End If
            End Select
            ' Both IDs must parse as integers of at least 1, and the last may not be below the
            ' first; equal values are accepted.
            For kk As Integer = 1 To 2
                Select Case kk
                    Case 1, 2
                        Dim ErrIdText() As String = {"最初の", "最後の"}
                        If Integer.TryParse(str(kk), ida) Then
                            If ida <= 0 Then
                                Return numRow.ToString & "行目の" & Err_Text(Err_No) & "のコピーデータをチェックして下さい。" & vbLf & _
                                       ErrIdText(kk - 1) & Err_Text(Err_No) & "IDには1以上を入力して下さい。"
                            End If
                        Else
                            Return numRow.ToString & "行目の" & Err_Text(Err_No) & "のコピーデータをチェックして下さい。" & vbLf & _
                                   ErrIdText(kk - 1) & Err_Text(Err_No) & "IDには整数を入力して下さい。"
                        End If
                End Select
                Select Case kk
                    Case 1 : idf = ida
                    Case 2
                        ' idf was stored in the first pass, so the first ID is available for this
                        ' comparison.
                        If ida < idf Then
                            Return numRow.ToString & "行目の" & Err_Text(Err_No) & "のコピーデータをチェックして下さい。" & vbLf & _
                                   "最後の" & Err_Text(Err_No) & "IDが最初の" & Err_Text(Err_No) & "IDより小さい値が入力されています。"
                        End If
                        idl = ida
                End Select
            Next
            ' An entry is added only after every check passes, so a rejected row leaves the
            ' copy tables unchanged.
            Select Case str(0).trim.toupper
                ' Err_No is recomputed from the keyword; for any other keyword it stays -1 and the
                ' storing block below is skipped.
                Case "CPMSOSI" : Err_No = 1
                Case "CPMSOAU" : Err_No = 2
            End Select
            Dim l As Integer = 0
            Select Case Err_No
                Case 1, 2
                    Dim ErrItemText() As String = {"繰り返し数", "IDの増分", ""}
                    ErrItemText(2) = Err_Text(Err_No)
                    ' Each token from index 3 on is parsed as an integer and placed by (kk - 3)
                    ' Mod 3: 0 into n, 1 into i, 2 into s, and l advances after each third value
                    ' so the three arrays grow together. For example, tokens "3", "1", "100" at
                    ' indexes 3 to 5 give n = {3}, i = {1}, s = {100}.
                    For kk As Integer = 3 To nData - 1
                        If (kk - 3) Mod 2 >= 0 AndAlso (kk - 3) Mod 3 <= 2 Then
                            If Integer.TryParse(str(kk), ida) Then
                                ' Only the first value of a group must be at least 1; the other
                                ' two may be zero or negative.
                                If (kk - 3) Mod 3 = 0 AndAlso ida <= 0 Then
                                    Return numRow.ToString & "行目の" & Err_Text(Err_No) & "のコピーデータをチェックして下さい。" & vbLf & _
                                           ErrItemText((kk - 3) Mod 3) & "IDの増分には1以上を入力して下さい。"
                                End If
                            Else
                                Return numRow.ToString & "行目の" & Err_Text(Err_No) & "のコピーデータをチェックして下さい。" & vbLf & _
                                       ErrItemText((kk - 3) Mod 3) & "IDの増分には整数を入力して下さい。"
                            End If
                        End If
                        Select Case (kk - 3) Mod 3
                            ' ReDim Preserve grows each array by one element per group and keeps
                            ' the values of earlier groups.
                            Case 0 : ReDim Preserve n(l) : n(l) = ida
                            Case 1 : ReDim Preserve i(l) : i(l) = ida
                            Case 2 : ReDim Preserve s(l) : s(l) = ida : l += 1
                        End Select
                    Next
                    Select Case Err_No
                        ' The count is raised first and the new record is written at that index,
                        ' so entries run from 1 up to the count; iType is set to 0 for records
                        ' from this reader.
                        Case 1 : num.CopySom += 1 : With CopySom(num.CopySom) : .idf = idf : .idl = idl : .iType = 0 : .n = n : .inc = i : .incS = s : End With
                        Case 2 : num.CopySop += 1 : With CopySop(num.CopySop) : .idf = idf : .idl = idl : .iType = 0 : .n = n : .inc = i : .incS = s : End With
                    End Select
            End Select
            Return ""
        Catch ex As Exception
            ' Err_No is still -1 if the failure happened before the keyword was recognised, so a
            ' general solid-mesh message is used instead of indexing Err_Text.
            If Err_No = -1 Then
                Return "｢ソリッドメッシュ｣のコピーインプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace
            Else
                Return "｢" & Err_Text(Err_No) & "｣のコピーインプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace
            End If
        End Try
    End Function
#End Region
#Region "■ｘｆｅｍｔファイルからコピーインプットデータ読込【節点質量】"
	''' <summary>
	''' Expects str(0) to be CPNMP or CPNMN, str(1) and str(2) the first and last IDs, then groups
	''' of three integers for CPNMP or groups of five values for CPNMN.
	''' </summary>
	Function GetFileCopyMass(numRow, str) As String
        Dim Ida As Integer
        Dim x As Double
        Dim gc(), inc(), pgc() As Integer
		Dim ix(), iy(), iz() As Double
        Try
            Dim nData, j As Integer
            ' The trailing-blank rule is the same as in the solid-mesh reader: nData counts up to
            ' the last non-blank token, or stays 0 for an empty row.
            For j = str.Length - 1 To 0 Step -1
                If str(j).trim.length <> 0 Then
                    nData = j + 1
                    Exit For
                End If
            Next
            Select Case str(0).trim.toupper
                Case "CPNMP"
                    ' CPNMP accepts 6, 9, 12 and so on tokens, that is, three header tokens plus
                    ' whole groups of three.
                    If nData < 6 Then
                        Return numRow.ToString & _
                               "行目の節点質量のコピーデータをチェックして下さい。" & vbLf & _
                               "データ数は最低８つ入力して下さい。"
                    ElseIf (nData - 3) Mod 3 <> 0 Then
                        Return numRow.ToString & _
                               "行目の節点質量のコピーデータをチェックして下さい。" & vbLf & _
                               "データ数は３＋５×ｎ入力して下さい。"
                    End If
                Case "CPNMN"
                    ' CPNMN accepts 8, 13, 18 and so on tokens, that is, three header tokens plus
                    ' whole groups of five.
                    If nData < 8 Then
                        Return numRow.ToString & _
                               "行目の節点質量のコピーデータをチェックして下さい。" & vbLf & _
                               "データ数は最低５つ入力して下さい。"
                    ElseIf (nData - 3) Mod 5 <> 0 Then
                        Return numRow.ToString & _
                               "行目の節点質量のコピーデータをチェックして下さい。" & vbLf & _
                               "データ数は８＋５×ｎ入力して下さい。"
                    End If
                Case Else
                    ' Any other keyword is rejected here, so nothing past this point runs for an
                    ' unknown keyword.
                    Return numRow.ToString & _
                           "行目の節点質量のコピーデータをチェックして下さい。" & vbLf & str(0) & "は使用できません。"
            End Select
            Dim l As Integer = 0
            ' The new entry is written into the slot after the current count, and the count is
            ' raised only once every field has been read.
            With CopyMs(num.CopyMs + 1)
                ' IDs are read straight into the pending slot; if a later check fails, the values
                ' already written there remain but the count is not raised, so the next accepted
                ' row overwrites them.
                For jj As Integer = 1 To 2
                    Select Case jj
                        Case 1, 2
                            Dim ErrIdText() As String = {"最初の節点質量ID", "最後の節点質量ID"}
                            If Integer.TryParse(str(jj), Ida) Then
                                If Ida <= 0 Then
                                    Return numRow.ToString & _
                                           "行目の節点質量のコピーデータをチェックして下さい。" & vbLf & _
                                           ErrIdText(jj - 1) & "には1以上を入力して下さい。"
                                End If
                            Else
                                Return numRow.ToString & _
                                       "行目の節点質量のコピーデータをチェックして下さい。" & vbLf & _
                                       ErrIdText(jj - 1) & "には整数を入力して下さい。"
                            End If
                    End Select
                    Select Case jj
                        Case 1 : .idf = Ida
                        Case 2
                            ' .idf was set in the first pass, so the last ID is compared with it;
                            ' equal IDs pass.
                            If Ida < .idf Then
                                Return numRow.ToString & _
                                       "行目のポイントのコピーデータをチェックして下さい。" & vbLf & _
                                       "最後の節点質量IDが最初の節点質量IDより小さい値が入力されています。"
                            End If
                            .idl = Ida
                    End Select
                Next
                Select Case str(0).trim.toupper
                    Case "CPNMN"
                        Dim ErrItemText() As String = {"繰り返し数", _
                                                       "節点質量IDの増分", _
                                                       "X座標値", _
                                                       "Y座標値", _
                                                       "Z座標値"}
                        ' Within each group of five, offsets 0 and 1 are integers stored in gc and
                        ' inc (the first must be at least 1), and offsets 2 to 4 are reals stored
                        ' in ix, iy and iz; l advances after the fifth value. For example, "2",
                        ' "1", "0", "0", "1.5" gives gc = {2}, inc = {1}, ix = {0}, iy = {0}, iz =
                        ' {1.5}.
                        For i As Integer = 3 To nData - 1
                            If (i - 3) Mod 5 >= 0 AndAlso (i - 3) Mod 5 <= 1 Then
                                If Integer.TryParse(str(i), Ida) Then
                                    If (i - 3) Mod 5 = 0 AndAlso Ida <= 0 Then
                                        Return numRow.ToString & _
                                               "行目の節点質量のコピーデータをチェックして下さい。" & vbLf & _
                                               ErrItemText((i - 3) Mod 5) & "には1以上を入力して下さい。"
                                    End If
                                Else
                                    Return numRow.ToString & _
                                           "行目の節点質量のコピーデータをチェックして下さい。" & vbLf & _
                                           ErrItemText((i - 3) Mod 5) & "には整数を入力して下さい。"
                                End If
                            ElseIf Double.TryParse(str(i), x) = False Then
                                Return numRow.ToString & _
                                       "行目の節点質量のコピーデータをチェックして下さい。" & vbLf & _
                                       ErrItemText((i - 3) Mod 5) & "には実数を入力して下さい。"
                            End If
                            Select Case (i - 3) Mod 5
                                Case 0 : ReDim Preserve gc(l) : gc(l) = Ida
                                Case 1 : ReDim Preserve inc(l) : inc(l) = Ida
                                Case 2 : ReDim Preserve ix(l) : ix(l) = x
                                Case 3 : ReDim Preserve iy(l) : iy(l) = x
                                Case 4 : ReDim Preserve iz(l) : iz(l) = x : l += 1
                            End Select
                        Next
                        ' iType 1 marks records that hold coordinates; the CPNMP branch sets 2 and
                        ' fills incP instead, and it does not assign x, y or z in the slot.
                        .iType = 1 : .n = gc : .incM = inc
                        .x = ix : .y = iy : .z = iz
                    Case "CPNMP"
                        Dim ErrItemText() As String = {"繰り返し数", "節点質量IDの増分", _
                                                       "ポイント、ライン及びカーブ又はサーフェイスIDの増分"}
                        ' Every token of a CPNMP group is an integer; offset 0 must be at least 1,
                        ' offsets 1 and 2 go into inc and pgc, and l advances after the third. For
                        ' example, "4", "1", "10" gives gc = {4}, inc = {1}, pgc = {10}.
                        For i As Integer = 3 To nData - 1
                            If Integer.TryParse(str(i), Ida) Then
                                If (i - 3) Mod 3 = 0 AndAlso Ida <= 0 Then
                                    Return numRow.ToString & _
                                           "行目の節点質量のコピーデータをチェックして下さい。" & vbLf & _
                                           ErrItemText((i - 3) Mod 3) & "には1以上を入力して下さい。"
                                End If
                            Else
                                Return numRow.ToString & _
                                       "行目の節点質量のコピーデータをチェックして下さい。" & vbLf & _
                                       ErrItemText((i - 3) Mod 3) & "には整数を入力して下さい。"
                            End If
                            Select Case (i - 3) Mod 3
                                Case 0 : ReDim Preserve gc(l) : gc(l) = Ida
                                Case 1 : ReDim Preserve inc(l) : inc(l) = Ida
                                Case 2 : ReDim Preserve pgc(l) : pgc(l) = Ida : l += 1
                            End Select
                        Next
                        .iType = 2 : .n = gc : .incM = inc : .incP = pgc
                End Select
            End With
            ' Raising the count last means the filled slot joins the table only after every group
            ' has parsed.
            num.CopyMs += 1
            Return ""
        Catch ex As Exception
            Return "｢節点質量｣のコピーインプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
#End Region
End Module
