' Parses one row that has already been split into fields, for copy commands of curve mesh and
' surface mesh entries, and appends a record to shared tables. Each function counts the fields up
' to the last non-blank one and checks that count against the shape its keyword requires. It then
' reads a first and last ID and reads repeated integer groups into parallel arrays stored on the
' new record. Records are placed by advancing a counter on num and writing at that index of
' CopyCum, CopySua, CopySum or CopySup. Both functions return an empty string on success and
' otherwise a Japanese message naming the row.
Option Strict Off
Option Explicit On

Imports BELVOZA.MdMain

Partial Module MdInput

    ''' <summary>
    ''' ｢カーブメッシュ｣のコピーインプットデータを読み込みます
    ''' </summary>
    ''' <param name="numRow">行番号</param>
    ''' <param name="str">行のデータ</param>
    ''' <returns>エラーメッセージ（正常時は空文字）</returns>
    Public Function GetFileCopyCurveMesh(ByVal numRow, ByVal str) As String
        Dim i2 As Integer
        ' n, inc and incL grow by one slot per complete group and stay Nothing when no group is
        ' read; they are assigned to the record only for CPMCUSI.
        Dim n() As Integer = Nothing
        Dim inc() As Integer = Nothing
        Dim incL() As Integer = Nothing
        Dim myStr As String
        Dim num2 As Integer

        Try
            Dim i, cnt As Integer
            ' Scans from the end for the last field that is not blank after trimming, so num2 is
            ' the field count up to and including that field; trailing empty fields are ignored,
            ' and num2 stays 0 if every field is blank.
            For i = str.Length - 1 To 0 Step -1
                If str(i).trim.length <> 0 Then
                    num2 = i + 1
                    Exit For
                End If
            Next
            ' Only the CPMCUSI keyword gets shape checks: at least six fields, in the form 3 + 3k.
            ' For example num2 = 9 passes with two groups, while num2 = 7 fails because 4 Mod 3 is
            ' 1; other keywords go on to read only the two IDs.
            If str(0).trim.toupper = "CPMCUSI" Then
                If num2 < 6 Then
                    myStr = numRow.ToString & "行目のカーブメッシュのコピーデータをチェックして下さい。" & vbLf & "データ数は最低６つ入力して下さい。"
                    Return myStr
                End If
                If (num2 - 3) Mod 3 <> 0 Then
                    myStr = numRow.ToString & "行目のカーブメッシュのコピーデータをチェックして下さい。" & vbLf & "データ数は３＋３×ｎ入力して下さい。"
                    Return myStr
                End If
            End If
            cnt = 0
            ' Appends by advancing num.CopyCum and filling CopyCum at the new index through the
            ' With block.
            num.CopyCum = num.CopyCum + 1
            With CopyCum(num.CopyCum)
                ' Fields 1 and 2 are the first and last IDs; both must parse as integers of at
                ' least 1, and the last must not be smaller than the first, so equal IDs such as 5
                ' and 5 are accepted.
                For i2 = 1 To 2
                    Dim str2() As String = {"最初のカーブメッシュサイズID", "最後のカーブメッシュサイズID"}
                    If Not Integer.TryParse(str(i2), i) Then
                        myStr = numRow.ToString & "行目のカーブメッシュのコピーデータをチェックして下さい。" & vbLf & str2(i2 - 1) & "には整数を入力して下さい。"
                        Return myStr
                    End If
                    If i <= 0 Then
                        myStr = numRow.ToString & "行目のカーブメッシュのコピーデータをチェックして下さい。" & vbLf & str2(i2 - 1) & "には1以上を入力して下さい。"
                        Return myStr
                    End If
                    Select Case i2
                        Case 1
                            .idf = i
                        Case 2
                            If i < .idf Then
                                myStr = numRow.ToString & "行目のカーブメッシュのコピーデータをチェックして下さい。" & vbLf &
                                "最後のカーブメッシュサイズIDが最初のカーブメッシュサイズIDより小さい値が入力されています。"
                                Return myStr
                            End If
                            .idl = i
                    End Select
                Next
                If str(0).trim.toupper = "CPMCUSI" Then
                    Dim str2() As String = {"繰り返し数", "IDの増分", "ジオメトリIDの増分"}
                    ' Fields from index 3 are read in groups of three, with (i2 - 3) Mod 3
                    ' choosing the slot: 0 is the repeat count, which must be at least 1, while 1
                    ' and 2 are the ID and geometry ID increments, which may be zero or negative.
                    For i2 = 3 To num2 - 1
                        If Not Integer.TryParse(str(i2), i) Then
                            myStr = numRow.ToString & "行目のカーブメッシュのコピーデータをチェックして下さい。" & vbLf & str2(((i2 - 3) Mod 3)) & "には整数を入力して下さい。"
                            Return myStr
                        End If
                        If (i2 - 3) Mod 3 = 0 Then
                            If i <= 0 Then
                                myStr = numRow.ToString & "行目のカーブメッシュのコピーデータをチェックして下さい。" & vbLf & str2(((i2 - 3) Mod 3)) & "には1以上を入力して下さい。"
                                Return myStr
                            End If
                        End If

                        ' Each array is resized to cnt + 1 before storing, and cnt advances only
                        ' after the third slot, so the three arrays stay the same length; with
                        ' num2 = 9, fields 3 to 8 give cnt = 2 and arrays of length 2.
                        Select Case (i2 - 3) Mod 3
                            Case 0
                                ReDim Preserve n(cnt)
                                n(cnt) = i
                            Case 1
                                ReDim Preserve inc(cnt)
                                inc(cnt) = i
                            Case 2
                                ReDim Preserve incL(cnt)
                                incL(cnt) = i
                                cnt += 1
                        End Select
                    Next

                    ' The arrays replace whatever the record held; for keywords other than CPMCUSI
                    ' this block is skipped and only idf and idl are set.
                    .iType = 0
                    .n = n
                    .inc = inc
                    .incL = incL
                End If
            End With
            myStr = ""
        Catch ex As Exception
            ' Any exception becomes a returned message with the row number, exception text and
            ' stack trace instead of propagating to the caller.
            myStr = "｢カーブメッシュ｣のコピーインプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
        Return myStr
    End Function

    ''' <summary>
    ''' ｢サーフェイスメッシュ｣のコピーインプットデータを読み込みます
    ''' </summary>
    ''' <param name="numRow">行番号</param>
    ''' <param name="str">行のデータ</param>
    ''' <returns>エラーメッセージ（正常時は空文字）</returns>
    Public Function GetFileCopySurfaceMesh(ByVal numRow, ByVal str) As String
        Dim i, i2, num2 As Integer
        Dim n() As Integer = Nothing
        Dim inc() As Integer = Nothing
        Dim incS() As Integer = Nothing
        Dim incP() As Integer = Nothing
        Dim myStr As String
        ' message names the three entry kinds and is indexed by num1, which stays -1 until a
        ' keyword is recognised; the catch block uses that value to choose a generic or a
        ' kind-specific message.
        Dim message() As Object = {"サーフェイスメッシュアプローチ", "サーフェイスメッシュサイズ", "サーフェイスオートメッシュ"}
        Dim num1 As Integer = -1

        Try
            Dim id1, id2 As Integer
            Dim cnt As Integer

            For i = str.Length - 1 To 0 Step -1
                If str(i).trim.length <> 0 Then
                    num2 = i + 1
                    Exit For
                End If
            Next
            ' The keyword selects the kind and its shape: CPMSUAP needs 3 + 4k fields with k at
            ' least 1 (7, 11, 15, ...), while CPMSUSI and CPMSUAU need 3 + 3k with k at least 1
            ' (6, 9, ...). An unknown keyword is rejected here with a message that uses the
            ' approach name.
            Select Case str(0).trim.toupper
                Case "CPMSUAP"
                    num1 = 0
                    If num2 < 7 Then
                        myStr = numRow.ToString & "行目の" & message(num1) & "のコピーデータをチェックして下さい。" & vbLf & _
                        "データ数は最低７つ入力して下さい。"
                        Return myStr
                    End If
                    If (num2 - 3) Mod 4 <> 0 Then
                        myStr = numRow.ToString & "行目の" & message(num1) & "のコピーデータをチェックして下さい。" & vbLf & _
                        "データ数は７＋４×ｎ入力して下さい。"
                        Return myStr
                    End If

                Case "CPMSUSI"
                    num1 = 1
                    If num2 < 6 Then
                        myStr = numRow.ToString & "行目の" & message(num1) & "のコピーデータをチェックして下さい。" & vbLf & _
                        "データ数は最低６つ入力して下さい。"
                        Return myStr
                    End If
                    If (num2 - 3) Mod 3 <> 0 Then
                        myStr = numRow.ToString & "行目の" & message(num1) & "のコピーデータをチェックして下さい。" & vbLf & _
                        "データ数は６＋３×ｎ入力して下さい。"
                        Return myStr
                    End If

                Case "CPMSUAU"
                    num1 = 2
                    If num2 < 6 Then
                        myStr = numRow.ToString & "行目の" & message(num1) & "のコピーデータをチェックして下さい。" & vbLf & _
                        "データ数は最低６つ入力して下さい。"
                        Return myStr
                    End If
                    If (num2 - 3) Mod 3 <> 0 Then
                        myStr = numRow.ToString & "行目の" & message(num1) & "のコピーデータをチェックして下さい。" & vbLf & _
                        "データ数は６＋３×ｎ入力して下さい。"
                        Return myStr
                    End If

                Case Else
                    myStr = numRow.ToString & "行目の" & message(0) & "のコピーデータ" & str(0) & "をチェックして下さい。"
                    Return myStr
            End Select

            ' Fields 1 and 2 go into id1 and id2 under the same rules as in the curve version:
            ' positive integers, with the last not below the first. They are held locally until
            ' both pass.
            For i = 1 To 2
                Dim str2() As String = {"最初の", "最後の"}
                If Not Integer.TryParse(str(i), i2) Then
                    myStr = numRow.ToString & "行目の" & message(num1) & "のコピーデータをチェックして下さい。" & vbLf & str2(i - 1) & message(num1) & "IDには整数を入力して下さい。"
                    Return myStr
                End If
                If i2 <= 0 Then
                    myStr = numRow.ToString & "行目の" & message(num1) & "のコピーデータをチェックして下さい。" & vbLf & str2(i - 1) & message(num1) & "IDには1以上を入力して下さい。"
                    Return myStr
                End If
                Select Case i
                    Case 1
                        id1 = i2
                    Case 2
                        If i2 < id1 Then
                            myStr = numRow.ToString & "行目の" & message(num1) & "のコピーデータをチェックして下さい。" & vbLf & _
                              "最後の" & message(num1) & "IDが最初の" & message(num1) & "IDより小さい値が入力されています。"
                            Return myStr
                        End If
                        id2 = i2
                End Select
            Next

            ' Only now is the counter for the chosen kind advanced and the new record given its
            ' IDs, so a line rejected by the count or ID checks leaves every table unchanged.
            Select Case str(0).trim.toupper
                Case "CPMSUAP"
                    num.CopySua = num.CopySua + 1
                    CopySua(num.CopySua).idf = id1
                    CopySua(num.CopySua).idl = id2
                Case "CPMSUSI"
                    num.CopySum = num.CopySum + 1
                    CopySum(num.CopySum).idf = id1
                    CopySum(num.CopySum).idl = id2
                Case "CPMSUAU"
                    num.CopySup = num.CopySup + 1
                    CopySup(num.CopySup).idf = id1
                    CopySup(num.CopySup).idl = id2

            End Select
            cnt = 0
            Select Case num1
                Case 0
                    With CopySua(num.CopySua)
                        Dim str2() As String = {"繰り返し数", "IDの増分", "サーフェイスメッシュアプローチ", "ポイント"}

                        ' For the approach kind, fields are read in groups of four selected by (i
                        ' - 3) Mod 4: repeat count (at least 1), ID increment, surface mesh
                        ' approach increment and point increment. For example num2 = 11 gives two
                        ' groups and arrays of length 2.
                        For i = 3 To num2 - 1
                            If Not Integer.TryParse(str(i), i2) Then
                                myStr = numRow.ToString & "行目の" & message(num1) & "のコピーデータをチェックして下さい。" & vbLf & _
                                str2((i - 3) Mod 4) & "IDの増分には整数を入力して下さい。"
                                Return myStr
                            End If
                            If (i - 3) Mod 4 = 0 Then
                                If i2 <= 0 Then
                                    myStr = numRow.ToString & "行目の" & message(num1) & "のコピーデータをチェックして下さい。" & vbLf & _
                                    str2((i - 3) Mod 4) & "IDの増分には1以上を入力して下さい。"
                                    Return myStr
                                End If
                            End If

                            ' cnt advances only after the fourth value, which keeps n, inc, incS
                            ' and incP the same length.
                            Select Case (i - 3) Mod 4
                                Case 0
                                    ReDim Preserve n(cnt)
                                    n(cnt) = i2
                                Case 1
                                    ReDim Preserve inc(cnt)
                                    inc(cnt) = i2
                                Case 2
                                    ReDim Preserve incS(cnt)
                                    incS(cnt) = i2
                                Case 3
                                    ReDim Preserve incP(cnt)
                                    incP(cnt) = i2
                                    cnt += 1
                            End Select
                        Next

                        .iType = 0
                        .n = n
                        .inc = inc
                        .incS = incS
                        .incP = incP
                    End With

                Case 1, 2
                    ' The third label is taken from message so that errors in the third slot name
                    ' the size or auto-mesh kind.
                    Dim str2() As String = {"繰り返し数", "IDの増分", ""}
                    str2(2) = message(num1)

                    For i = 3 To num2 - 1
                        If (i - 3) Mod 2 >= 0 AndAlso (i - 3) Mod 3 <= 2 Then
                            If Not Integer.TryParse(str(i), i2) Then
                                myStr = numRow.ToString & "行目の" & message(num1) & "のコピーデータをチェックして下さい。" & vbLf & _
                                str2((i - 3) Mod 3) & "IDの増分には整数を入力して下さい。"
                                Return myStr
                            End If
                            If (i - 3) Mod 3 = 0 Then
                                If i2 <= 0 Then
                                    myStr = numRow.ToString & "行目の" & message(num1) & "のコピーデータをチェックして下さい。" & vbLf & _
                                    str2((i - 3) Mod 3) & "IDの増分には1以上を入力して下さい。"
                                    Return myStr
                                End If
                            End If
                        End If
                        ' Groups of three fill n, inc and incS, and cnt advances after the third
                        ' value; incP is not used for these kinds.
                        Select Case (i - 3) Mod 3
                            Case 0
                                ReDim Preserve n(cnt)
                                n(cnt) = i2
                            Case 1
                                ReDim Preserve inc(cnt)
                                inc(cnt) = i2
                            Case 2
                                ReDim Preserve incS(cnt)
                                incS(cnt) = i2
                                cnt += 1
                        End Select
                    Next
                    ' The arrays go to the record just appended for the matching kind, at the
                    ' index set by the counter above.
                    Select Case num1
                        Case 1
                            With CopySum(num.CopySum)
                                .iType = 0
                                .n = n
                                .inc = inc
                                .incS = incS
                            End With
                        Case 2
                            With CopySup(num.CopySup)
                                .iType = 0
                                .n = n
                                .inc = inc
                                .incS = incS
                            End With
                    End Select
            End Select

            myStr = ""
        Catch ex As Exception
            ' If num1 is still -1, the failure came before a keyword was recognised, so no kind
            ' name is available for the message.
            If num1 = -1 Then
                myStr = "｢サーフェイスメッシュ｣のコピーインプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace
            Else
                myStr = "｢" & message(num1) & "｣のコピーインプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace
            End If
        End Try
        Return myStr
    End Function

End Module
