' Parses single input rows that copy work planes (CPWSX, CPWSY, CPWSZ, CPWSN, CPWSP) and
' work-plane settings (CPWPC, CPWPS) into the next slot of the module-level CopyWs or CopyWp
' arrays. Each function finds the last non-blank field, checks the field count against the layout
' for the command, reads the first and last IDs from fields 1 and 2, then reads the remaining
' fields as repeated groups whose members go into parallel arrays. The counters num.CopyWs and
' num.CopyWp pick the slot and advance once per call that passes the count check. Success returns
' an empty string; a failure returns a Japanese message naming the row, and exceptions become such
' a message with the stack trace.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module MdInput

    '**********************************************************************************
    '   機能：タイプ｢CPWSX, CPWSY, CPWSZ, CPWSN, CPWSP｣インプットデータの読込み
    '   引数：numRow ：  - 行番号
    '         str()  : I - コマンドデータ
    '
    '      戻値：エラーメッセージ
    '**********************************************************************************
    Public Function GetFileCopyWorkSys(numRow, str) As String

        ' i walks the field index and j counts completed groups; n holds the last integer parsed
        ' and x the last real parsed.
        Dim i, j As Integer
        Dim x As Double
        Dim n, idf, idl, incW As Integer
        Dim axis As String
        Dim Num_n(), Num_incW() As Integer
        Dim Num_C() As Double
        Dim lenS As Integer
        Dim incP() As Integer
        Dim X2(), y2(), Z2() As Double

        Try
            ' lenS becomes the index of the last non-blank field plus one, so trailing empty cells
            ' are ignored; for fields CPWSX,1,3,2,5,10.0,"","" it is 6. If every field is blank,
            ' lenS stays 0 and the blank command falls to the Case Else branch below.
            For j = str.Length - 1 To 0 Step -1
                If str(j).trim.length <> 0 Then lenS = j + 1 : Exit For
            Next

            ' The layout is 3 leading fields (command, first ID, last ID) followed by whole
            ' groups: 3 fields per group for X/Y/Z and P, 5 for N. For CPWSX with lenS = 9, (9 -
            ' 3) Mod 3 = 0 gives two groups, while lenS = 10 fails the modulus check.
            Select Case str(0).trim.toupper
                Case "CPWSX", "CPWSY", "CPWSZ"
                    If lenS < 5 Then
                        GetFileCopyWorkSys = numRow.ToString + "行目のワークプレーンのコピーデータをチェックして下さい。" &
                                            Chr(10) & "データ数は最低５つ入力して下さい。"
                        Exit Function
                    ElseIf (lenS - 3) Mod 3 <> 0 Then
                        GetFileCopyWorkSys = numRow.ToString + "行目のワークプレーンのコピーデータをチェックして下さい。" &
                                            Chr(10) & "データ数は３＋３×ｎ入力して下さい。"
                        Exit Function
                    End If
                Case "CPWSN"
                    ' For CPWSN the smallest count that passes is 8, one group of five after the
                    ' three leading fields.
                    If lenS < 8 Then
                        GetFileCopyWorkSys = numRow.ToString + "行目のワークプレーンのコピーデータをチェックして下さい。" &
                                            Chr(10) & "データ数は最低８つ入力して下さい。"
                        Exit Function
                    ElseIf (lenS - 3) Mod 5 <> 0 Then
                        GetFileCopyWorkSys = numRow.ToString + "行目のワークプレーンのコピーデータをチェックして下さい。" &
                                            Chr(10) & "データ数は３＋５×ｎ入力して下さい。"
                        Exit Function
                    End If
                Case "CPWSP"
                    If lenS < 6 Then
                        GetFileCopyWorkSys = numRow.ToString + "行目のワークプレーンのコピーデータをチェックして下さい。" &
                                            Chr(10) & "データ数は最低６つ入力して下さい。"
                        Exit Function
                    ElseIf (lenS - 3) Mod 3 <> 0 Then
                        GetFileCopyWorkSys = numRow.ToString + "行目のワークプレーンのコピーデータをチェックして下さい。" &
                                            Chr(10) & "データ数は３＋３×ｎ入力して下さい。"
                        Exit Function
                    End If
                ' Any other command is rejected before the counter moves, so no slot is taken.
                Case Else
                    GetFileCopyWorkSys = numRow.ToString + "行目のワークプレーンのコピーデータをチェックして下さい。" &
                                   Chr(10) & str(0) & "は使用できません。"
                    Exit Function
            End Select

            j = 0
            ' The slot index is taken by advancing num.CopyWs; CopyWs must already be sized to
            ' hold this index, or the access throws and is reported through the Catch block.
            num.CopyWs += 1

            With CopyWs(num.CopyWs)
                ' Fields 1 and 2 are the first and last IDs of the range; both must parse as
                ' integers of at least 1 and the last may not be smaller than the first, so 4 then
                ' 4 is accepted as a one-plane range while 5 then 3 is rejected.
                For i = 1 To 2
                    Select Case i
                        Case 1, 2
                            Dim name() = {"最初のワークプレーンID", "最後のワークプレーンID"}
                            If Integer.TryParse(str(i), n) Then
                                If n <= 0 Then
                                    GetFileCopyWorkSys = numRow.ToString + "行目のワークプレーンのコピーデータをチェックして下さい。" &
                                           Chr(10) & name(i - 1) & "には1以上を入力して下さい。"
                                    Exit Function
                                End If
                            Else
                                GetFileCopyWorkSys = numRow.ToString + "行目のワークプレーンのコピーデータをチェックして下さい。" &
                                       Chr(10) & name(i - 1) & "には整数を入力して下さい。"
                                Exit Function
                            End If
                    End Select

                    Select Case i
                        Case 1
                            ' .idf is stored before field 2 is read because the range check on the
                            ' next pass compares against it.
                            .idf = n
                        Case 2
                            If n < .idf Then
                                GetFileCopyWorkSys = numRow.ToString + "行目のワークプレーンのコピーデータをチェックして下さい。" &
                                        Chr(10) & "最後のワークプレーンIDが最初のワークプレーンIDより小さい値が入力されています。"
                                Exit Function
                            End If
                            .idl = n
                    End Select
                Next i

                ' The command is read again to choose how the fields after field 2 are parsed; the
                ' count checks above guarantee lenS - 3 is a whole number of groups, so the loops
                ' never stop mid-group.
                Select Case str(0).trim.toupper
                    'タイプ"CPWSX","CPWSY","CPWSZ"
                    Case "CPWSX", "CPWSY", "CPWSZ"
                        Dim name() = {"繰り返し数", "ワークプレーンIDの増分", "面座標値"}
                        ' Each group is repeat count, ID increment and plane coordinate. Position
                        ' (i - 3) Mod 3 picks the member: 0 and 1 are integers, and only the
                        ' repeat count must be 1 or more, so an increment of 0 or below is
                        ' accepted; 2 is a real.
                        For i = 3 To lenS - 1
                            If (i - 3) Mod 3 >= 0 AndAlso (i - 3) Mod 3 <= 1 Then '繰り返し数とワークプレーンIDの増分

                                If Integer.TryParse(str(i), n) Then
                                    If (i - 3) Mod 3 = 0 AndAlso n <= 0 Then '繰り返し数
                                        GetFileCopyWorkSys = numRow.ToString + "行目のワークプレーンのコピーデータをチェックして下さい。" &
                                            Chr(10) & name((i - 3) Mod 3) & "には1以上を入力して下さい。"
                                        Exit Function
                                    End If
                                Else
                                    GetFileCopyWorkSys = numRow.ToString + "行目のワークプレーンのコピーデータをチェックして下さい。" &
                                       Chr(10) & name((i - 3) Mod 3) & "には整数を入力して下さい。"
                                    Exit Function
                                End If

                            Else
                                If Not Double.TryParse(str(i), x) Then
                                    GetFileCopyWorkSys = numRow.ToString + "行目のワークプレーンのコピーデータをチェックして下さい。。" &
                                       Chr(10) & name((i - 3) Mod 3) & "には実数を入力して下さい。"
                                    Exit Function
                                End If
                            End If

                            ' j is the group index shared by the parallel arrays and moves only on
                            ' the last member, so Num_n(j), Num_incW(j) and Num_C(j) describe the
                            ' same group; for fields 2,5,10.0,1,3,20.5 the arrays end as {2,1},
                            ' {5,3} and {10.0,20.5}.
                            Select Case (i - 3) Mod 3
                                Case 0 : ReDim Preserve Num_n(j) : Num_n(j) = n
                                Case 1 : ReDim Preserve Num_incW(j) : Num_incW(j) = n
                                Case 2
                                    ReDim Preserve Num_C(j) : Num_C(j) = x : j += 1
                                Case Else
                            End Select
                        Next

                        ' The fifth character of the command is the axis letter, so CPWSY gives Y
                        ' and iType -2; the negative values set these axis-aligned copies apart
                        ' from 1 and 2 used by the N and P forms and 3 and 4 used by
                        ' GetFileCopyWorkId.
                        .axis = str(0).Trim.ToUpper.substring(4, 1)
                        Select Case .axis
                            Case "X"
                                .iType = -1
                            Case "Y"
                                .iType = -2
                            Case "Z"
                                .iType = -3
                        End Select

                        ' The local arrays are handed over whole; each call declares and grows its
                        ' own, so separate slots do not share an array.
                        .n = Num_n
                        .incW = Num_incW
                        .c = Num_C

                        'タイプ"CPWSN"
                    Case "CPWSN"
                        Dim name() = {"繰り返し数", "ワークプレーンIDの増分", "X座標値", "Y座標値", "Z座標値"}
                        Dim Y As Double
                        ' Each group is five fields: repeat count, ID increment, then X, Y and Z
                        ' reals; lenS = 8 gives one group and lenS = 13 gives two.
                        For i = 3 To lenS - 1
                            If (i - 3) Mod 5 >= 0 AndAlso (i - 3) Mod 5 <= 1 Then '整数
                                If Integer.TryParse(str(i), n) Then
                                    If (i - 3) Mod 5 = 0 AndAlso n <= 0 Then
                                        GetFileCopyWorkSys = numRow.ToString + "行目のワークプレーンのコピーデータをチェックして下さい。" &
                                            Chr(10) & name((i - 3) Mod 5) & "には1以上を入力して下さい。"
                                        Exit Function
                                    End If
                                Else
                                    GetFileCopyWorkSys = numRow.ToString + "行目のワークプレーンのコピーデータをチェックして下さい。" &
                                       Chr(10) & name((i - 3) Mod 5) & "には整数を入力して下さい。"
                                    Exit Function
                                End If
                            Else
                                If Not Double.TryParse(str(i), x) Then
                                    GetFileCopyWorkSys = numRow.ToString + "行目のワークプレーンのコピーデータをチェックして下さい。" &
                                       Chr(10) & name((i - 3) Mod 5) & "には実数を入力して下さい。"
                                    Exit Function
                                End If
                            End If
                            ' Z closes a group, so j advances there and the five arrays stay the
                            ' same length.
                            Select Case (i - 3) Mod 5
                                Case 0 : ReDim Preserve Num_n(j) : Num_n(j) = n
                                Case 1 : ReDim Preserve Num_incW(j) : Num_incW(j) = n
                                Case 2 : ReDim Preserve X2(j) : X2(j) = x
                                Case 3 : ReDim Preserve y2(j) : y2(j) = x
                                Case 4 : ReDim Preserve Z2(j) : Z2(j) = x : j += 1
                                Case Else
                            End Select
                        Next

                        ' iType 1 marks the CPWSN form, whose groups carry a full X, Y, Z point
                        ' instead of one coordinate.
                        .iType = 1
                        .n = Num_n
                        .incW = Num_incW
                        .incP = incP
                        .x = X2
                        .y = y2
                        .z = Z2

                        'タイプ"CPWSP"
                    Case "CPWSP"
                        Dim name() = {"繰り返し数", "ワークプレーンIDの増分", "ポイントIDの増分"}
                        ' Every member of a P group is an integer: repeat count (1 or more),
                        ' work-plane ID increment and point ID increment, the last two allowing 0
                        ' or negative values.
                        For i = 3 To lenS - 1
                            If Integer.TryParse(str(i), n) Then
                                If (i - 3) Mod 3 = 0 AndAlso n <= 0 Then
                                    GetFileCopyWorkSys = numRow.ToString + "行目のワークプレーンのコピーデータをチェックして下さい。" &
                                       Chr(10) & name((i - 3) Mod 3) & "には1以上を入力して下さい。"
                                    Exit Function
                                End If
                            Else
                                GetFileCopyWorkSys = numRow.ToString + "行目のワークプレーンのコピーデータをチェックして下さい。" &
                                   Chr(10) & name((i - 3) Mod 3) & "には整数を入力して下さい。"
                                Exit Function
                            End If
                            Select Case (i - 3) Mod 3
                                Case 0 : ReDim Preserve Num_n(j) : Num_n(j) = n
                                Case 1 : ReDim Preserve Num_incW(j) : Num_incW(j) = n
                                Case 2 : ReDim Preserve incP(j) : incP(j) = n : j += 1
                                Case Else
                            End Select
                        Next

                        ' iType 2 marks the CPWSP form; the point ID increments gathered in incP
                        ' go to .incP.
                        .iType = 2
                        .n = Num_n
                        .incW = Num_incW
                        .incP = incP

                End Select
            End With

            ' An empty string tells the caller that the row was read without error.
            GetFileCopyWorkSys = ""

        Catch ex As Exception
            ' Any runtime error, such as a slot index beyond the bounds of CopyWs, is returned as
            ' a message with the row number, exception text and stack trace instead of propagating
            ' to the caller.
            GetFileCopyWorkSys = "｢ワークプレーン｣のコピーインプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString + "行目をチェックして下さい。" &
               Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function

    '**********************************************************************************
    '   機能：タイプ｢CPWPC, CPWPS｣インプットデータの読込み
    '   引数：numRow ：  - 行番号
    '         str()  : I - コマンドデータ
    '
    '      戻値：エラーメッセージ
    '**********************************************************************************
    Public Function GetFileCopyWorkId(numRow, str) As String

        Dim i, n, incW, inc, j As Integer
        Dim Num_n(), Num_incW(), Num_inc(), incC() As Integer
        Dim lenS As Integer

        Try
            ' lenS counts up to the last non-blank field, ignoring trailing empty cells, in the
            ' same way as in GetFileCopyWorkSys.
            For j = str.Length - 1 To 0 Step -1
                If str(j).trim.length <> 0 Then lenS = j + 1 : Exit For
            Next

            ' Both commands share one layout of 3 leading fields plus groups of 4, so valid counts
            ' are 7, 11, 15 and so on; lenS = 9 fails because (9 - 3) Mod 4 = 2.
            Select Case str(0).trim.toupper
                Case "CPWPC", "CPWPS"
                    If lenS < 7 Then
                        GetFileCopyWorkId = numRow.ToString + "行目のワークプレーン設定のコピーデータをチェックして下さい。" &
                                            Chr(10) & "データ数は最低７つ入力して下さい。"
                        Exit Function
                    ElseIf (lenS - 3) Mod 4 <> 0 Then
                        GetFileCopyWorkId = numRow.ToString + "行目のワークプレーン設定のコピーデータをチェックして下さい。" &
                                            Chr(10) & "データ数は３＋４×ｎ入力して下さい。"
                        Exit Function
                    End If
                Case Else
                    GetFileCopyWorkId = numRow.ToString + "行目のワークプレーン設定のコピーデータをチェックして下さい。" &
                                  Chr(10) & str(0) & "は使用できません。"
                    Exit Function
            End Select

            j = 0
            ' The slot is chosen by advancing num.CopyWp, so CopyWp must already be large enough
            ' for the new index.
            num.CopyWp += 1

            With CopyWp(num.CopyWp)

                ' The first and last setting IDs follow the same rules as the work-plane range:
                ' integers of at least 1, with the last not below the first.
                For i = 1 To 2
                    Select Case i
                        Case 1, 2
                            Dim name() = {"最初のワークプレーン設定ID", "最後のワークプレーン設定ID"}
                            If Integer.TryParse(str(i), n) Then
                                If n <= 0 Then
                                    GetFileCopyWorkId = numRow.ToString + "行目のワークプレーン設定IDのコピーデータをチェックして下さい。" &
                                               Chr(10) & name(i - 1) & "には1以上を入力して下さい。"
                                    Exit Function
                                End If
                            Else
                                GetFileCopyWorkId = numRow.ToString + "行目のワークプレーン設定IDのコピーデータをチェックして下さい。" &
                                           Chr(10) & name(i - 1) & "には整数を入力して下さい。"
                                Exit Function
                            End If
                    End Select

                    Select Case i
                        Case 1
                            ' .idf is kept before field 2 is checked because the range test on the
                            ' second pass compares against it.
                            .idf = n
                        Case 2
                            If n < .idf Then
                                GetFileCopyWorkId = numRow.ToString + "行目のワークプレーン設定IDのコピーデータをチェックして下さい。" &
                                        Chr(10) & "最後のワークプレーン設定IDが最初のワークプレーン設定IDより小さい値が入力されています。"
                                Exit Function
                            End If
                            .idl = n
                    End Select
                Next i

                Select Case str(0).trim.toupper
                    Case "CPWPC", "CPWPS"
                        Dim name() = {"繰り返し数", "ワークプレーンIDの増分", "ワークプレーン設定IDの増分", "ポイントIDの増分"}
                        ' Every group member must be an integer, and only the repeat count at
                        ' position 0 must be 1 or more.
                        For i = 3 To lenS - 1
                            If Integer.TryParse(str(i), n) Then
                                If (i - 3) Mod 4 = 0 AndAlso n <= 0 Then
                                    GetFileCopyWorkId = numRow.ToString + "行目のワークプレーン設定のコピーデータをチェックして下さい。" &
                                       Chr(10) & name((i - 3) Mod 4) & "には1以上を入力して下さい。"
                                    Exit Function
                                End If
                            Else
                                GetFileCopyWorkId = numRow.ToString + "行目のワークプレーン設定のコピーデータをチェックして下さい。" &
                                   Chr(10) & name((i - 3) Mod 4) & "には整数を入力して下さい。"
                                Exit Function
                            End If
                            ' Position 1 goes into Num_inc, position 2 into Num_incW and position
                            ' 3 into incC, which is how .inc, .incW and .incC below receive them;
                            ' j moves only after position 3. For one group 2,1,4,10 this yields n
                            ' {2}, inc {1}, incW {4}, incC {10}.
                            Select Case (i - 3) Mod 4
                                Case 0 : ReDim Preserve Num_n(j) : Num_n(j) = n
                                Case 1 : ReDim Preserve Num_inc(j) : Num_inc(j) = n
                                Case 2 : ReDim Preserve Num_incW(j) : Num_incW(j) = n
                                Case 3 : ReDim Preserve incC(j) : incC(j) = n : j += 1
                                Case Else
                            End Select
                        Next

                        ' iType 3 marks CPWPC and 4 marks CPWPS; the group data is stored the same
                        ' way for both.
                        Select Case str(0).trim.toupper
                            Case "CPWPC"
                                .iType = 3
                            Case "CPWPS"
                                .iType = 4
                        End Select
                        .n = Num_n
                        .inc = Num_inc
                        .incW = Num_incW
                        .incC = incC

                End Select
            End With

            ' An empty string tells the caller that the row was read without error.
            GetFileCopyWorkId = ""

        Catch ex As Exception
            ' Any runtime error, such as a slot index beyond the bounds of CopyWp, is returned as
            ' a message with the row number, exception text and stack trace instead of propagating
            ' to the caller.
            GetFileCopyWorkId = "｢ワークプレーン設定｣のコピーインプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString + "行目をチェックして下さい。" &
               Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try

    End Function


End Module
