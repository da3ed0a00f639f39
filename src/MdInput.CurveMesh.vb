' Parses one row of curve mesh size input into the next slot of the shared Cum array, returning an
' empty string on success or a Japanese error message naming the row. The caller passes the row's
' fields in str, with the type code in str(0), the id in str(1) and the twelve settings titled in
' strTitle in str(2) to str(13). A True FlagCrear on the first call resets the inheritance state
' and seeds Cum(1) with defaults, and the function then sets it False through ByRef. Blank
' settings are copied from the last row that parsed fully, which the module field ci tracks across
' calls, and InIdx maps each id to its Cum slot so repeated ids are rejected.
Imports BELVOZA.MdMain

Partial Module MdInput

    ''' <summary>
    ''' Cum slot of the last row that finished without error; zero means no such row yet, so blank
    ''' fields are not copied from anywhere.
    ''' </summary>
    Dim ci As Integer

    Public Function GetFileCurveMesh(ByVal numRow, ByVal str, ByRef FlagCrear) As String

        Try

            ' Titles of the fields str(2) to str(13), in order, so field i is named by strTitle(i
            ' - 2) in error messages; for example str(6) is the element size.
            Dim strTitle() As String = New String(11) {"最初のID",
                                                       "最後のID",
                                                       "IDの増分",
                                                       "カーブ分割数",
                                                       "エレメントサイズ",
                                                       "カーブ最小分割数",
                                                       "閉曲線最小分割数",
                                                       "他の最小分割数",
                                                       "間隔",
                                                       "分割方法",
                                                       "バイアス値",
                                                       "バイアス位置"}

            ' Runs only for the first row of a read: clears ci and seeds Cum(1) with default
            ' settings. If that first row lands in Cum(1), its blank fields keep these defaults,
            ' because with ci at zero nothing is copied over them.
            If FlagCrear Then

                ci = 0

                FlagCrear = False

                With Cum(1)

                    .numElem = 8
                    .meshSize = 10
                    .minLine = 1
                    .minClosed = 12
                    .minOther = 2
                    .biasMethod = 0
                    .spacing = 0
                    .bias = 2
                    .biasLoc = 0
                End With

            End If

            Select Case True

                Case Else
                    ' Pads str with empty strings up to index 13 so every field read below exists;
                    ' a row of 5 fields gets str(5) to str(13) added as blanks, and a row already
                    ' that long is left as is.
                    For i As Integer = str.Length To strTitle.Length + 1

                        ReDim Preserve str(i)
                        str(i) = ""

                    Next

            End Select

            Dim er As Integer

            ' The id must be an integer; anything else falls to the Else branch below.
            If Integer.TryParse(str(1), er) = True Then

                ' Checks run in this order, and the first that matches returns its message: the
                ' record count already at 99999, an id above 99999, an id of zero or less, then an
                ' id already claimed in InIdx by an earlier row.
                Select Case True

                    Case num.CurveMesh = 99999
                        GetFileCurveMesh = numRow.ToString & "行目のカーブメッシュサイズデータをチェックして下さい。" & vbLf & _
                                           "メッシュサイズ数が制限" & 99999 & "を超えています。"
                        Exit Function

                    Case er > 99999
                        GetFileCurveMesh = numRow.ToString & "行目のカーブメッシュサイズデータのIDをチェックして下さい。" & vbLf & _
                                               "idが制限" & 99999 & "を超えています。"
                        Exit Function

                    Case er <= 0
                        GetFileCurveMesh = numRow.ToString & "行目のカーブメッシュサイズデータのIDをチェックして下さい。" & vbLf & _
                                           "idには1以上を入力して下さい。"
                        Exit Function

                    Case InIdx(er).Cum
                        GetFileCurveMesh = numRow.ToString & "行目のカーブメッシュサイズデータのIDをチェックして下さい。" & vbLf & _
                                               "idが重複しています。"
                        Exit Function

                End Select

                ' The new record takes the next slot of Cum, and num.CurveMesh stays at that
                ' slot's index for the rest of the call.
                num.CurveMesh += 1

                With Cum(num.CurveMesh)

                    .Type = str(0).toUpper.Trim

                    Dim typ As String

                    ' Everything after the third character of the type code must be SI, so a
                    ' five-character code ending in SI gives iType 0. A code shorter than three
                    ' characters makes Substring throw, which the Catch turns into the general
                    ' error message.
                    typ = .Type.Substring(3, .Type.Length - 3)

                    Select Case typ
                        Case "SI"
                            .iType = 0
                        Case Else
                            GetFileCurveMesh = numRow.ToString & "行目のカーブメッシュサイズデータをチェックして下さい。" & vbLf & _
                                           "最初の文字の" & str(0) & "は使用出ません。"
                            Exit Function
                    End Select


                    .id = er

                    ' Records the slot for this id so the duplicate check above rejects the same
                    ' id on later rows.
                    InIdx(er).Cum = num.CurveMesh

                End With

            Else
                GetFileCurveMesh = numRow.ToString & _
                                   "行目のカーブメッシュサイズデータのIDをチェックして下さい。" & vbLf & vbLf & "idには整数を入力して下さい。"
                Exit Function

            End If

            Dim d_val As Double
            Dim i_val As Integer

            With Cum(num.CurveMesh)

                ' Each pass validates field i and then stores it, so a failure returns before that
                ' field is written, while fields before it on the same row are already stored.
                For i As Integer = 2 To strTitle.Length + 1

                    Select Case True

                        ' A blank field copies the same setting from the last fully parsed row
                        ' Cum(ci) and skips the store below; with ci at zero the record keeps
                        ' whatever its slot already holds.
                        Case str(i).Trim.Length = 0

                            If ci Then

                                Select Case True

                                    Case i = 2
                                        .idf = Cum(ci).idf
                                    Case i = 3
                                        .idl = Cum(ci).idl
                                    Case i = 4
                                        .inc = Cum(ci).inc
                                    Case i = 5
                                        .numElem = Cum(ci).numElem
                                    Case i = 6
                                        .meshSize = Cum(ci).meshSize
                                    Case i = 7
                                        .minLine = Cum(ci).minLine
                                    Case i = 8
                                        .minClosed = Cum(ci).minClosed
                                    Case i = 9
                                        .minOther = Cum(ci).minOther
                                    Case i = 10
                                        .biasMethod = Cum(ci).biasMethod
                                    Case i = 11
                                        .spacing = Cum(ci).spacing
                                    Case i = 12
                                        .bias = Cum(ci).bias
                                    Case i = 13
                                        .biasLoc = Cum(ci).biasLoc
                                End Select

                            End If

                            Continue For

                        ' Element size and bias value are reals; every other field must be an
                        ' integer.
                        Case i = 6 Or i = 12

                            If Double.TryParse(str(i), d_val) = False Then
                                GetFileCurveMesh = numRow.ToString & "行目のカーブメッシュサイズデータの" & strTitle(i - 2) & "をチェックして下さい。" & _
                                           strTitle(i - 2) & "には実数を入力して下さい。"
                                Exit Function
                            End If

                            Select Case i

                                Case 6
                                    ' Element size must lie strictly between 1E-15 and 9.99E+30.
                                    If d_val <= 0.000000000000001 Or d_val >= 9.99E+30 Then
                                        GetFileCurveMesh = numRow.ToString & "行目のカーブメッシュサイズデータの" & strTitle(i - 2) & "をチェックして下さい。" & _
                                               strTitle(i - 2) & "には0より大きく9.99E+30より小さい数値を入力して下さい。"
                                        Exit Function
                                    End If

                                Case 12
                                    ' Bias value is checked only when the bias method is nonzero,
                                    ' using the method set at i = 10 on this row or held from a
                                    ' copy or default. Then -1 is accepted, and otherwise the
                                    ' value must be above 1 and below 9.99E+30, so 1.0 fails and
                                    ' 1.5 passes.
                                    If .biasMethod <> 0 And (d_val <> -1 And (d_val <= 1 Or d_val >= 9.99E+30)) Then
                                        GetFileCurveMesh = numRow.ToString & "行目のカーブメッシュサイズデータの" & strTitle(i - 2) & "をチェックして下さい。" & _
                                       strTitle(i - 2) & "には1より大きく9.99E+30より小さい数値を入力して下さい。"
                                        Exit Function
                                    End If

                            End Select

                        Case Else

                            If Integer.TryParse(str(i), i_val) = False Then
                                GetFileCurveMesh = numRow.ToString & "行目のカーブメッシュサイズデータの" & strTitle(i - 2) & "をチェックして下さい。" & _
                                           strTitle(i - 2) & "には整数を入力して下さい。"
                                Exit Function
                            End If

                            Select Case True

                                ' First id, last id and id increment must each be at least 1.
                                Case i = 2 Or i = 3 Or i = 4

                                    If i_val < 1 Then
                                        GetFileCurveMesh = numRow.ToString & "行目のカーブメッシュサイズデータの" & strTitle(i - 2) & "をチェックして下さい。" & _
                                       strTitle(i - 2) & "には1以上を入力して下さい。"
                                        Exit Function
                                    End If

                                ' Curve division count may be 0, unlike the three minimum division
                                ' counts below, which must be at least 1.
                                Case i = 5

                                    If i_val < 0 Then
                                        GetFileCurveMesh = numRow.ToString & "行目のカーブメッシュサイズデータの" & strTitle(i - 2) & "をチェックして下さい。" & _
                                       strTitle(i - 2) & "には0以上を入力して下さい。"
                                        Exit Function
                                    End If

                                Case i = 7 Or i = 8 Or i = 9

                                    If i_val < 1 Then
                                        GetFileCurveMesh = numRow.ToString & "行目のカーブメッシュサイズデータの" & strTitle(i - 2) & "をチェックして下さい。" & _
                                       strTitle(i - 2) & "には1以上を入力して下さい。"
                                        Exit Function
                                    End If

                                ' Division method accepts 0, 1 or 2, and interval just below
                                ' accepts 0 or 1.
                                Case i = 10

                                    If i_val < 0 Or i_val > 2 Then
                                        GetFileCurveMesh = numRow.ToString & "行目のカーブメッシュサイズデータの" & strTitle(i - 2) & "をチェックして下さい。" & _
                                       strTitle(i - 2) & "には0～2を入力して下さい。"
                                        Exit Function
                                    End If

                                Case i = 11

                                    If i_val < 0 Or i_val > 1 Then
                                        GetFileCurveMesh = numRow.ToString & "行目のカーブメッシュサイズデータの" & strTitle(i - 2) & "をチェックして下さい。" & _
                                       strTitle(i - 2) & "には0または1を入力して下さい。"
                                        Exit Function
                                    End If

                                Case i = 13

                                    ' Bias position, like bias value, is range-checked only for a
                                    ' nonzero bias method; otherwise any integer is stored.
                                    If .biasMethod <> 0 And (i_val < 0 Or i_val > 3) Then

                                        GetFileCurveMesh = numRow.ToString & "行目のカーブメッシュサイズデータの" & strTitle(i - 2) & "をチェックして下さい。" & _
                                       strTitle(i - 2) & "には0～3を入力して下さい。"
                                        Exit Function
                                    End If
                            End Select

                    End Select

                    ' Stores the parsed value: d_val for element size and bias value, i_val for
                    ' the rest. Both were set by this pass's TryParse, so no value carries over
                    ' from an earlier field.
                    Select Case i
                        Case 2
                            .idf = i_val
                        Case 3
                            .idl = i_val
                        Case 4
                            .inc = i_val
                        Case 5
                            .numElem = i_val
                        Case 6
                            .meshSize = d_val
                        Case 7
                            .minLine = i_val
                        Case 8
                            .minClosed = i_val
                        Case 9
                            .minOther = i_val
                        Case 10
                            .biasMethod = i_val
                        Case 11
                            .spacing = i_val
                        Case 12
                            .bias = d_val
                        Case 13
                            .biasLoc = i_val
                    End Select
                Next
            End With

            ' Only a row that reaches here becomes the source for the next row's blank fields; a
            ' row that returned an error leaves ci at the previous good row.
            ci = num.CurveMesh

            Return ""

        Catch ex As Exception

            ' Any exception, such as one from a type code shorter than three characters, is
            ' returned as a message with the row number, exception text and stack trace rather
            ' than thrown.
            Return "｢カーブメッシュ｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace

        End Try

    End Function

End Module
