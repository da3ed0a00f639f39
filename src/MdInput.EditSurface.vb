' Reads one row of surface-edit input, already split into string fields, validates it and appends
' it as a new entry of the Gm table. It returns an empty string when the row is stored, or a
' message naming the row number when it is not. Field 0 picks the record kind, field 1 is an id
' registered in InIdx, field 2 is pid, and each later field is checked as an integer or a real by
' its position for that kind. A blank field takes its value from an earlier record whose Gm index
' is kept in the module-level nbMem variables, so rows must arrive in file order, and the caller
' passes FlagCrear as True on the first row to clear that memory. Any exception becomes an error
' message instead of being thrown to the caller.
Partial Module MdInput
    ''' <summary>
    ''' Gm indexes of the latest record that supplied each kind of value a blank field can take.
    ''' nbMem01 is the last record read and feeds the trailing count and x, y, z; the others feed
    ''' DradL, t1, t2, p1, p2 and the stored vectors, as mapped in the blank-field branch. They keep
    ''' their values between calls, are zeroed when FlagCrear is True, and are pointed at the
    ''' current record only after a row passes every check.
    ''' </summary>
    Private nbMem01, nbMem02, nbMem03, nbMem04, nbMem05, nbMem06, nbMem07, nbMem08, nbMem09 As Integer

    ''' <summary>
    ''' str is late-bound: index 0 holds the type code, 1 the id, 2 the pid, and the rest are
    ''' kind-specific values. numRow is used only in messages. FlagCrear is passed by reference so
    ''' that the reset below is done once per batch.
    ''' </summary>
    Public Function GetFileEditSurface(numRow As Object, str As Object, ByRef FlagCrear As Object) As String
        Dim str_msg As String

        Dim Labsur() As String
        Dim Labsur1() As String
        Dim Labsur2() As String
        Dim Labsur3() As String
        Dim Labsur4() As String
        Dim Labsur5() As String
        Dim Labsur6() As String
        Dim Labsur7() As String
        ' Labels for the trailing group that starts at i3 (division count, then x, y, z), indexed
        ' by i - i3 when a message for one of those fields is built.
        Dim Lab1() As String = {"ライン分割数", "x", "y", "z"}
        Dim nId As Integer
        Dim str_type As String
        ' c1t, ptv1, ptv2 and ptv3 collect coordinate or vector triples while the fields are
        ' scanned, and are attached to the record only after the scan succeeds.
        Dim c1t() As Double
        Dim ptv1() As Double
        Dim ptv2() As Double
        Dim ptv3() As Double
        Dim c1 As Double
        Dim nIdPoint As Integer
        Dim nIdPoint2 As Integer
        ' i3 is the position of the trailing division-count field, with x, y, z at i3+1 to i3+3.
        ' It is fixed by kind, except for kind 161, where it stays 0 until the second END marker
        ' is seen.
        Dim i3 As Integer
        Dim i As Integer

        Try

            ' Field names for positions 2 and up, indexed by i - 2. They are used only to name the
            ' offending field in messages.
            Labsur1 = {"pid", "分割方法", "削除1", "削除2", "サーフェイス1", "サーフェイス2"}
            Labsur2 = {"pid", "分割方法", "投影方法", "削除タイプ", "ベクトルX", "ベクトルY", "ベクトルZ"}
            Labsur3 = {"pid", "分割方法", "削除", "サーフェイスID", "カーブ生成方向", "X座標", "Y座標", "Z座標"}
            Labsur4 = {"pid", "削除", "サーフェイスID", "ベクトルX1", "ベクトルY1", "ベクトルZ1", "ベクトルX2", "ベクトルY2", "ベクトルZ2"}
            Labsur5 = {"pid", "削除", "サーフェイスID", "ポイント", "カーブ"}
            Labsur6 = {"pid", "削除", "サーフェイスID", "X座標1", "Y座標1", "Z座標1", "X座標2", "Y座標2", "Z座標2"}
            Labsur7 = {"pid", "削除", "サーフェイスID", "X座標", "Y座標", "Z座標", "カーブ"}

            ' Positions of the first and second END markers in a kind-161 row. Zero means the
            ' marker has not been seen yet, which steers both the integer/real choice and where
            ' the ids are stored.
            nIdPoint = 0
            nIdPoint2 = 0

            ' These are new arrays on every call, so the arrays stored into a record at the end
            ' are not shared with records built by other calls.
            ReDim ptv1(2)
            ReDim ptv2(2)
            ReDim c1t(2)
            ReDim ptv3(2)

            ' Clearing the memory makes blank fields on the first row of a batch hit the
            ' "required" checks instead of copying from an old table. The flag is set to False
            ' through ByRef so that later rows keep the memory.
            If FlagCrear Then
                nbMem01 = 0
                nbMem02 = 0
                nbMem03 = 0
                nbMem04 = 0
                nbMem05 = 0
                nbMem06 = 0
                nbMem07 = 0
                nbMem08 = 0
                nbMem09 = 0
                FlagCrear = False
            End If

            ' Pads the fields to index 20 with empty strings so that fixed-position reads never
            ' run past the end. Padded fields take the blank path and then inherit or are reported
            ' as required. For example, a 6-field row gains indices 6 to 20. A row already longer
            ' than 21 fields is left as it is.
            For i = str.Length To 20
                ReDim Preserve str(i)
                str(i) = ""
            Next i

            ' The id must parse as an integer. Otherwise the Else branch at the end of this block
            ' returns the "integer required" message.
            If Integer.TryParse(str(1), nId) = True Then
                ' num.Geometry counts the stored records, so the table-full check comes before the
                ' id range checks. Ids must lie in 1 to 99999.
                If num.Geometry = 99999 Then
                    str_msg = numRow.ToString & "行目のサーフェイス編集データをチェックして下さい。" & vbLf & _
                    "サーフェイス編集データ数が制限" & 99999 & "を超えています。"
                    GetFileEditSurface = str_msg
                    Exit Function
                ElseIf nId > 99999 Then
                    str_msg = numRow.ToString & "行目のサーフェイス編集データのIDをチェックして下さい。" & vbLf & _
                    "idが制限" & 99999 & "を超えています。"
                    GetFileEditSurface = str_msg
                    Exit Function
                ElseIf nId <= 0 Then
                    str_msg = numRow.ToString & "行目のサーフェイス編集データのIDをチェックして下さい。" & vbLf & _
                    "idには1以上を入力して下さい。"
                    GetFileEditSurface = str_msg
                    Exit Function
                End If

                ' InIdx maps an id to its Gm position. A nonzero entry means the id was already
                ' used by an earlier row.
                If InIdx(nId).Gm <> 0 Then
                    str_msg = numRow.ToString & "行目のサーフェイス編集データのIDをチェックして下さい。" & vbLf & _
                        "idが重複しています。"
                    GetFileEditSurface = str_msg
                    Exit Function
                End If
                ' The Gm slot is claimed here, before the kind and the fields are checked. A
                ' message returned later in this call leaves num.Geometry increased, and once the
                ' registration below has run, the InIdx entry is set as well.
                num.Geometry = num.Geometry + 1
                With Gm(num.Geometry)
                    ' The code is uppercased and trimmed. The kind comes from the characters after
                    ' the first three, so a five-character code ending in PA gives kind 162. A
                    ' code shorter than three characters makes Substring throw, and the Catch
                    ' handler reports it.
                    .Type = str(0).toUpper.Trim
                    str_type = .Type.Substring(3, .Type.Length - 3)
                    ' Each accepted suffix sets iType and the label set used for messages. Any
                    ' other suffix is rejected with the original field 0 quoted.
                    Select Case str_type
                        Case "CI"
                            .iType = 160
                            Labsur = Labsur1
                        Case "SU"
                            .iType = 161
                            Labsur = Labsur2
                        Case "PA"
                            .iType = 162
                            Labsur = Labsur3
                        Case "SL"
                            .iType = 163
                            Labsur = {"pid", "削除", "サーフェイスID", "X座標1", "Y座標1", "Z座標1", "X座標2", "Y座標2", "Z座標2", "X座標3", "Y座標3", "Z座標3"}
                        Case "PS"
                            .iType = 166
                            Labsur = Labsur4
                        Case "EP"
                            .iType = 167
                            Labsur = Labsur5
                        Case "PN"
                            .iType = 176
                            Labsur = Labsur6
                        Case "EN"
                            .iType = 177
                            Labsur = Labsur7
                        Case Else
                            str_msg = numRow.ToString & "行目のサーフェイス編集データをチェックして下さい。" & vbLf & _
                            "最初の文字の" & str(0) & "は使用出ません。"
                            GetFileEditSurface = str_msg
                            Exit Function
                    End Select
                    ' The id is stored now because nId is reused as scratch for every integer
                    ' field parsed in the loop below.
                    .id = nId
                    ' Sets i3 by kind. For kind 162, i3 = 10, so fields 7 to 9 are a real triple,
                    ' field 10 is the count and fields 11 to 13 are x, y, z. Kind 161 has no case
                    ' here; its i3 is found while scanning.
                    Select Case .iType
                        Case 160
                            i3 = 8
                        Case 162
                            i3 = 10
                        Case 163
                            i3 = 13
                        Case 166, 167
                            i3 = 7
                        Case 176
                            i3 = 11
                        Case 177
                            i3 = 9
                    End Select

                    ' Registers the id only after the kind is accepted, so an unknown kind leaves
                    ' InIdx untouched.
                    InIdx(nId).Gm = num.Geometry
                End With
            Else
                str_msg = numRow.ToString & "行目のサーフェイス編集データのIDをチェックして下さい。" & vbLf & _
                    "idには整数を入力して下さい。"
                GetFileEditSurface = str_msg
                Exit Function
            End If

            With Gm(num.Geometry)

                ' For kind 161, BlId collects the surface ids that come before the first END and
                ' BlId2 the curve ids between the two END markers; nBlId and nBlId3 are their
                ' counts.
                Dim BlId() As Integer
                Dim nBlId As Integer = 0

                Dim BlId2() As Integer
                Dim nBlId3 As Integer = 0
                ' When iC is True, the field is parsed as an integer into nId; when it is False,
                ' it is parsed as a real into c1.
                Dim iC As Boolean

                ' Scans from pid to the last field. After padding that is index 20 at least, and
                ' more for long kind-161 id lists.
                For i = 2 To str.Length - 1
                    ' A nonblank field is validated and then stored at debut. A blank one goes to
                    ' the Else branch, where it inherits a value or is reported as required.
                    If str(i).Trim.Length <> 0 Then
                        iC = False
                        Select Case .iType
                            ' For these kinds, every field up to and including i3 is an integer
                            ' and the fields after it are reals.
                            Case 160, 166, 167
                                If i <= i3 Then
                                    iC = True
                                Else
                                    iC = False
                                End If
                            Case 161
                                ' END is matched case-insensitively. The first marker ends the
                                ' surface-id list and the second ends the curve-id list.
                                If str(i).trim.toupper = "END" Then
                                    If nIdPoint = 0 Then
                                        ' Ids start at field 9, after the real vector in fields 6
                                        ' to 8, so a first END before field 10 means no id was
                                        ' given. The label falls back to a fixed text when i - 2
                                        ' runs past Labsur.
                                        If i - 9 < 1 Then
                                            str_msg = numRow.ToString & "行目のサーフェイスデータの" & If(i - 2 < Labsur.Length, Labsur(i - 2), "投影されるサーフェイスid") & "をチェックして下さい。" & vbLf & _
                                            "投影するカーブidは1つ以上入力して下さい。"
                                            GetFileEditSurface = str_msg
                                            Exit Function
                                        Else
                                            nIdPoint = i
                                        End If
                                    Else
                                        ' The count and x, y, z follow the second marker. For
                                        ' example, markers at 12 and 15 give surface ids in 9 to
                                        ' 11, curve ids in 13 and 14, the count at 16 and x, y, z
                                        ' at 17 to 19.
                                        nIdPoint2 = i
                                        i3 = i + 1
                                    End If
                                Else
                                    ' Fields 3 to 5 are integers and 6 to 8 are the real vector.
                                    ' Until both markers are seen, every field is an id; after
                                    ' that, only the count at i3 is an integer.
                                    If i <= 5 Then
                                        iC = True
                                    ElseIf i >= 6 And i <= 8 Then
                                        iC = False
                                    ElseIf nIdPoint = 0 Or nIdPoint2 = 0 Then
                                        iC = True
                                    ElseIf i = i3 Then
                                        iC = True
                                    Else
                                        iC = False
                                    End If
                                End If
                            Case 162
                                ' Kind 162 has integers in fields 3 to 6 and at i3, and reals
                                ' elsewhere, so fields 7 to 9 and the fields after i3 are reals.
                                If (i >= 3 And i <= 6) Or i = i3 Then
                                    iC = True
                                Else
                                    iC = False
                                End If
                            Case 163, 176
                                ' Kinds 163 and 176 have only fields 3, 4 and the count as
                                ' integers; kind 177 also has field 8.
                                If i = 3 Or i = 4 Or i = i3 Then
                                    iC = True
                                Else
                                    iC = False
                                End If
                            Case 177
                                If i = 3 Or i = 4 Or i = 8 Or i = i3 Then
                                    iC = True
                                Else
                                    iC = False
                                End If
                            Case 164
                            Case 165
                        End Select
                        ' The pid at field 2 is an integer for every kind.
                        If i = 2 Then iC = True
                        ' END markers are skipped, so they are neither parsed nor stored.
                        If nIdPoint = i Or nIdPoint2 = i Then
                            Continue For
                        End If
                        If iC = True Then
                            If Integer.TryParse(str(i), nId) = True Then
                                ' A pid of 0 is accepted and only negatives are rejected.
                                If i = 2 And nId < 0 Then
                                    str_msg = numRow.ToString & "行目のサーフェイス編集データの" & Labsur(i - 2) & "をチェックして下さい。" & vbLf & _
                                 Labsur(i - 2) & "には0以上を入力して下さい。"
                                    GetFileEditSurface = str_msg
                                    Exit Function
                                End If
                                Select Case .iType
                                    Case 164, 165
                                    Case 160
                                        If i = 3 Then
                                            ' The empty Then branch lets 0 and 1 fall through to
                                            ' the store step at debut.
                                            If nId = 0 Or nId = 1 Then
                                            Else
                                                str_msg = numRow.ToString & "行目のサーフェイス編集データの" & Labsur(i - 2) & "をチェックして下さい。" & vbLf & _
                                           Labsur(i - 2) & "には0又は1を入力して下さい。"
                                                GetFileEditSurface = str_msg
                                                Exit Function
                                            End If
                                        ElseIf i = 4 Or i = 5 Then
                                            ' The code check applies only when DradL is 1. DradL
                                            ' was set from field 3, or inherited, in an earlier
                                            ' pass of this loop, which is why the fields are
                                            ' handled in order. For example, -21 has absolute
                                            ' value 21, tens digit 2 ≤ 3 and units digit 1 ≤ 2, so
                                            ' it passes; 13 has units digit 3 and fails. When
                                            ' DradL is not 1, any integer is accepted.
                                            If .DradL = 1 Then
                                                If Int(Math.Abs(nId) / 10) <= 3 Then
                                                    If Math.Abs(nId) Mod 10 <= 2 Then
                                                        ' The jump lands on the store step, the same place
                                                        ' control would reach by leaving the nested Ifs.
                                                        GoTo debut
                                                    End If
                                                End If

                                                str_msg = numRow.ToString & "行目のサーフェイス編集データの" & Labsur(i - 2) & "をチェックして下さい。" & vbLf & _
                                                Labsur(i - 2) & "にはプラス、マイナスの1,2,11,12,21,22,31,32を入力して下さい。"
                                                GetFileEditSurface = str_msg
                                                Exit Function
                                            End If

                                        ElseIf i = i3 Then
                                            ' The division count at i3 must not be negative.
                                            If nId >= 0 Then
                                                GoTo debut
                                            Else
                                                str_msg = numRow.ToString & "行目のカーブ編集データの" & Lab1(0) & "をチェックして下さい。" & vbLf & _
                                                   Lab1(0) & "には0以上を入力して下さい。"
                                                GetFileEditSurface = str_msg
                                                Exit Function
                                            End If
                                        End If
                                    Case 161
                                        ' Fields 3 and 4 of kind 161 must each be 0 or 1; they are
                                        ' stored as DradL and t1.
                                        If i >= 3 And i <= 4 Then
                                            If nId = 0 Or nId = 1 Then
                                            Else
                                                str_msg = numRow.ToString & "行目のサーフェイス編集データの" & Labsur(i - 2) & "をチェックして下さい。" & vbLf & _
                                           Labsur(i - 2) & "には0又は1を入力して下さい。"
                                                GetFileEditSurface = str_msg
                                                Exit Function
                                            End If
                                        ElseIf i = 5 Then
                                            ' This is the same DradL-gated code check as for kind
                                            ' 160, applied to field 5 only.
                                            If .DradL = 1 Then
                                                If Int(Math.Abs(nId) / 10) <= 3 Then
                                                    If Math.Abs(nId) Mod 10 <= 2 Then
                                                        GoTo debut
                                                    End If
                                                End If

                                                str_msg = numRow.ToString & "行目のサーフェイス編集データの" & Labsur(i - 2) & "をチェックして下さい。" & vbLf & _
                                                Labsur(i - 2) & "にはプラス、マイナスの1,2,11,12,21,22,31,32を入力して下さい。"
                                                GetFileEditSurface = str_msg
                                                Exit Function
                                            End If

                                        ElseIf i = i3 Then
                                            If nId >= 0 Then
                                                GoTo debut
                                            Else
                                                str_msg = numRow.ToString & "行目のカーブ編集データの" & Lab1(0) & "をチェックして下さい。" & vbLf & _
                                                   Lab1(0) & "には0以上を入力して下さい。"
                                                GetFileEditSurface = str_msg
                                                Exit Function
                                            End If
                                        End If

                                    Case 162
                                        If i = 3 Then
                                            If nId = 0 Or nId = 1 Then
                                            Else
                                                str_msg = numRow.ToString & "行目のサーフェイス編集データの" & Labsur(i - 2) & "をチェックして下さい。" & vbLf & _
                                           Labsur(i - 2) & "には0又は1を入力して下さい。"
                                                GetFileEditSurface = str_msg
                                                Exit Function
                                            End If
                                        ElseIf i = 4 Then
                                            ' Here the value must be non-negative, with no
                                            ' absolute value taken. Int(nId / 10) uses floating
                                            ' division and then floors: 32 gives 3.2 and then 3,
                                            ' so it passes; 40 gives 4 and fails.
                                            If (nId >= 0 And Int(nId / 10) <= 3) And (nId Mod 10 <= 2) Then
                                                GoTo debut
                                            End If

                                            str_msg = numRow.ToString & "行目のサーフェイス編集データの" & Labsur(i - 2) & "をチェックして下さい。" & vbLf & _
                                            Labsur(i - 2) & "には1,2,11,12,21,22,31,32を入力して下さい。"
                                            GetFileEditSurface = str_msg
                                            Exit Function

                                        ElseIf i = 5 Then
                                            ' Field 5 is stored as p1 and must be positive.
                                            If nId > 0 Then
                                                GoTo debut
                                            Else

                                                str_msg = numRow.ToString & "行目のサーフェイス編集データの" & Labsur(i - 2) & "をチェックして下さい。" & vbLf & _
                                                Labsur(i - 2) & "には1以上を入力して下さい。"
                                                GetFileEditSurface = str_msg
                                                Exit Function
                                            End If
                                        ElseIf i = 6 Then
                                            ' Field 6 is stored as p2 and must be 0 or 1.
                                            If nId = 0 Or nId = 1 Then
                                                GoTo debut
                                            Else
                                                str_msg = numRow.ToString & "行目のサーフェイス編集データの" & Labsur(i - 2) & "をチェックして下さい。" & vbLf & _
                                 Labsur(i - 2) & "には0または1を入力して下さい。"
                                                GetFileEditSurface = str_msg
                                                Exit Function
                                            End If

                                        ElseIf i = i3 Then
                                            If nId >= 0 Then
                                                GoTo debut
                                            Else
                                                str_msg = numRow.ToString & "行目のカーブ編集データの" & Lab1(0) & "をチェックして下さい。" & vbLf & _
                                                  Lab1(0) & "には0以上を入力して下さい。"
                                                GetFileEditSurface = str_msg
                                                Exit Function
                                            End If
                                        End If
                                    Case 163, 176
                                        If i = 3 Then
                                            ' For kinds 163 and 176, field 3 must pass the
                                            ' non-negative code check and field 4 must be
                                            ' positive.
                                            If (nId >= 0 And Int(nId / 10) <= 3) And (nId Mod 10 <= 2) Then
                                                GoTo debut
                                            Else
                                                str_msg = numRow.ToString & "行目のサーフェイス編集データの" & Labsur(i - 2) & "をチェックして下さい。" & vbLf & _
                                           Labsur(i - 2) & "には1,2,11,12,21,22,31,32を入力して下さい。"
                                                GetFileEditSurface = str_msg
                                                Exit Function
                                            End If
                                        ElseIf i = 4 Then
                                            If nId > 0 Then
                                                GoTo debut
                                            Else

                                                str_msg = numRow.ToString & "行目のサーフェイス編集データの" & Labsur(i - 2) & "をチェックして下さい。" & vbLf & _
                                                Labsur(i - 2) & "には1以上を入力して下さい。"
                                                GetFileEditSurface = str_msg
                                                Exit Function
                                            End If

                                        ElseIf i = i3 Then
                                            If nId >= 0 Then
                                                GoTo debut
                                            Else
                                                str_msg = numRow.ToString & "行目のカーブ編集データの" & Lab1(0) & "をチェックして下さい。" & vbLf & _
                                                 Lab1(0) & "には0以上を入力して下さい。"
                                                GetFileEditSurface = str_msg
                                                Exit Function
                                            End If

                                        End If
                                    Case 166, 167
                                        If i = 3 Then
                                            ' For kinds 166 and 167, field 3 is the code and
                                            ' fields 4 to 6 are ids that must be positive; they
                                            ' are stored as p1, p2 and p3.
                                            If (nId >= 0 And Int(nId / 10) <= 3) And (nId Mod 10 <= 2) Then
                                                GoTo debut
                                            Else
                                                str_msg = numRow.ToString & "行目のサーフェイス編集データの" & Labsur(i - 2) & "をチェックして下さい。" & vbLf & _
                                           Labsur(i - 2) & "には1,2,11,12,21,22,31,32を入力して下さい。"
                                                GetFileEditSurface = str_msg
                                                Exit Function
                                            End If

                                        ElseIf i >= 4 And i <= 6 Then
                                            If nId > 0 Then
                                                GoTo debut
                                            Else

                                                str_msg = numRow.ToString & "行目のサーフェイス編集データの" & Labsur(i - 2) & "をチェックして下さい。" & vbLf & _
                                                Labsur(i - 2) & "には1以上を入力して下さい。"
                                                GetFileEditSurface = str_msg
                                                Exit Function
                                            End If

                                        ElseIf i = i3 Then
                                            If nId >= 0 Then
                                                GoTo debut
                                            Else
                                                str_msg = numRow.ToString & "行目のカーブ編集データの" & Lab1(0) & "をチェックして下さい。" & vbLf & _
                                                 Lab1(0) & "には0以上を入力して下さい。"
                                                GetFileEditSurface = str_msg
                                                Exit Function
                                            End If

                                        End If
                                    Case 177
                                        If i = 3 Then
                                            ' For kind 177, field 3 is the code, and fields 4 and
                                            ' 8 must be positive; they are stored as p1 and p3.
                                            If (nId >= 0 And Int(nId / 10) <= 3) And (nId Mod 10 <= 2) Then
                                                GoTo debut
                                            Else
                                                str_msg = numRow.ToString & "行目のサーフェイス編集データの" & Labsur(i - 2) & "をチェックして下さい。" & vbLf & _
                                           Labsur(i - 2) & "には1,2,11,12,21,22,31,32を入力して下さい。"
                                                GetFileEditSurface = str_msg
                                                Exit Function
                                            End If

                                        ElseIf i = 4 Or i = 8 Then
                                            If nId > 0 Then
                                                GoTo debut
                                            Else

                                                str_msg = numRow.ToString & "行目のサーフェイス編集データの" & Labsur(i - 2) & "をチェックして下さい。" & vbLf & _
                                                Labsur(i - 2) & "には1以上を入力して下さい。"
                                                GetFileEditSurface = str_msg
                                                Exit Function
                                            End If

                                        ElseIf i = i3 Then
                                            If nId >= 0 Then
                                                GoTo debut
                                            Else
                                                str_msg = numRow.ToString & "行目のカーブ編集データの" & Lab1(0) & "をチェックして下さい。" & vbLf & _
                                                Lab1(0) & "には0以上を入力して下さい。"
                                                GetFileEditSurface = str_msg
                                                Exit Function
                                            End If

                                        End If
                                End Select
                            Else
                                ' A field expected to be an integer that does not parse is
                                ' rejected, named by its Labsur label.
                                str_msg = numRow.ToString & "行目のサーフェイス編集データの" & Labsur(i - 2) & "をチェックして下さい。" & vbLf & _
                                Labsur(i - 2) & "には整数を入力して下さい。"
                                GetFileEditSurface = str_msg
                                Exit Function
                            End If
                        Else
                            ' real number
                            If Double.TryParse(str(i), c1) = False Then
                                ' Before i3, the message names the field from Labsur. From i3 on,
                                ' it uses Lab1(i - i3): with i3 = 10, field 12 is named by
                                ' Lab1(2). A successful parse leaves the value in c1 for the store
                                ' step.
                                If i < i3 Then
                                    Select Case .iType
                                        Case 160 To 163, 172, 173

                                            str_msg = numRow.ToString & "行目のサーフェイス編集データの" & Labsur(i - 2) & "をチェックして下さい。" & vbLf & _
                                             Labsur(i - 2) & "には実数を入力して下さい。"
                                            GetFileEditSurface = str_msg
                                            Exit Function

                                        Case Else

                                            str_msg = numRow.ToString & "行目のサーフェイス編集データの" & Labsur(i - 2) & "をチェックして下さい。" & vbLf & _
                                             Labsur(i - 2) & "には実数を入力して下さい。"
                                            GetFileEditSurface = str_msg
                                            Exit Function
                                    End Select
                                Else
                                    str_msg = numRow.ToString & "行目のカーブ編集データの" & Lab1(i - i3) & "をチェックして下さい。" & vbLf & _
                                     Lab1(0) & "には実数を入力して下さい。"
                                    GetFileEditSurface = str_msg
                                    Exit Function
                                End If

                            End If
                        End If
' The store step, reached by every nonblank field except END markers once it is validated. Integer
' fields are taken from nId and real fields from c1.
debut:
                        If i = 2 Then
                            .pid = nId
                        Else
                            ' Maps each field position to a record member or a local triple, by
                            ' kind. Triples are attached only after the loop.
                            Select Case .iType
                                Case 164, 165
                                Case 160
                                    If i = 3 Then
                                        .DradL = nId
                                    ElseIf i = 4 Then
                                        .t1 = nId
                                    ElseIf i = 5 Then
                                        .t2 = nId
                                    ElseIf i = 6 Then
                                        .p1 = nId
                                    ElseIf i = 7 Then
                                        .p2 = nId
                                    End If
                                Case 161

                                    ' For kind 161, fields 3 to 5 go to DradL, t1 and t2, and the
                                    ' vector goes to ptv1. Ids go to BlId before the first END and
                                    ' to BlId2 between the markers.
                                    If i = 3 Then
                                        .DradL = nId
                                    ElseIf i = 4 Then
                                        .t1 = nId
                                    ElseIf i = 5 Then
                                        .t2 = nId
                                    ElseIf i >= 6 And i <= 8 Then
                                        ptv1(i - 6) = c1
                                    ElseIf nIdPoint = 0 Then
                                        ' The error fires when the 99th surface id is added, so at
                                        ' most 98 are kept.
                                        If nBlId + 1 = 99 Then
                                            str_msg = numRow.ToString & "行目のサーフェイス編集データの投影されるサーフェイスid:" & (nBlId + 1).ToString & "をチェックして下さい。" & vbLf & _
                                                       "サーフェイスidは最大" & 99 & "までしか入力できません。"
                                            GetFileEditSurface = str_msg
                                            Exit Function
                                        End If
                                        ReDim Preserve BlId(nBlId)
                                        BlId(nBlId) = nId
                                        nBlId = nBlId + 1
                                    Else
                                        If nIdPoint2 = 0 Then
                                            ' This limit covers both lists plus the two markers.
                                            ' With 10 surface ids, the error fires at the 88th
                                            ' curve id, leaving 87, which matches 99 - 10 - 2 in
                                            ' the message.
                                            If nBlId + nBlId3 + 2 = 99 Then
                                                str_msg = numRow.ToString & "行目のサーフェイス編集データのカーブid:" & (nBlId3 + 1).ToString & _
                                                    "をチェックして下さい。" & vbLf & _
                                                   "カーブidは最大(" & 99 & "－ 断面を構成するカーブid －2)までしか入力できません。"
                                                GetFileEditSurface = str_msg
                                                Exit Function
                                            End If
                                            ReDim Preserve BlId2(nBlId3)
                                            BlId2(nBlId3) = nId
                                            nBlId3 = nBlId3 + 1
                                        End If
                                    End If

                                Case 162
                                    ' For kind 162, fields 3 to 6 go to DradL, t2, p1 and p2, and
                                    ' fields 7 to 9 fill c1t.
                                    If i = 3 Then
                                        .DradL = nId
                                    ElseIf i = 4 Then
                                        .t2 = nId
                                    ElseIf i = 5 Then
                                        .p1 = nId
                                    ElseIf i = 6 Then
                                        .p2 = nId
                                    ElseIf i >= 7 And i <= 9 Then
                                        c1t(i - 7) = c1
                                    End If

                                Case 163
                                    ' For kind 163, fields 5 to 7 fill c1t, 8 to 10 fill ptv1, and
                                    ' 11 and up fill ptv2.
                                    If i = 3 Then
                                        .p1 = nId
                                    ElseIf i = 4 Then
                                        .t2 = nId
                                    ElseIf i >= 5 And i <= 7 Then
                                        c1t(i - 5) = c1
                                    ElseIf i >= 8 And i <= 10 Then
                                        ptv1(i - 8) = c1
                                    ElseIf i >= 11 And i <= 13 Then
                                        ptv2(i - 11) = c1
                                    End If
                                Case 166, 167
                                    ' For kinds 166 and 167, field 3 is t2 and fields 4 to 6 are
                                    ' p1, p2 and p3; there are no triples.
                                    If i = 3 Then
                                        .t2 = nId
                                    ElseIf i = 4 Then
                                        .p1 = nId
                                    ElseIf i = 5 Then
                                        .p2 = nId
                                    ElseIf i = 6 Then
                                        .p3 = nId
                                    End If
                                Case 176
                                    ' For kind 176, fields 5 to 7 fill c1t and 8 to 10 fill ptv3,
                                    ' which is later stored as c2.
                                    If i = 3 Then
                                        .t2 = nId
                                    ElseIf i = 4 Then
                                        .p1 = nId
                                    ElseIf i >= 5 And i <= 7 Then
                                        c1t(i - 5) = c1
                                    ElseIf i >= 8 And i <= 10 Then
                                        ptv3(i - 8) = c1
                                    End If

                                Case 177
                                    ' For kind 177, fields 5 to 7 fill c1t and field 8 is p3.
                                    If i = 3 Then
                                        .t2 = nId
                                    ElseIf i = 4 Then
                                        .p1 = nId
                                    ElseIf i >= 5 And i <= 7 Then
                                        c1t(i - 5) = c1
                                    ElseIf i = 8 Then
                                        .p3 = nId
                                    End If


                            End Select

                        End If

                        ' The offset from i3 selects the trailing group. The count is stored from
                        ' nId and x, y, z from the real parsed into c1.
                        Select Case i - i3
                            Case 0
                                .dv = nId
                            Case 1
                                .x = c1
                            Case 2
                                .y = c1
                            Case 3
                                .z = c1
                        End Select

                    Else
                        ' The first record in the table has nothing to inherit from, so any blank
                        ' field between 3 and i3 - 1 is an error there.
                        If .iType >= 160 And .iType <= 177 Then
                            If i >= 3 And i <= i3 - 1 Then
                                If num.Geometry = 1 Then
                                    str_msg = numRow.ToString & "行目のサーフェイス編集データの" & Labsur(i - 2) & "をチェックして下さい。" & vbLf & _
                                       "最初の" & Labsur(i - 2) & "は入力して下さい。"
                                    GetFileEditSurface = str_msg
                                    Exit Function
                                End If
                            End If
                        End If
                        ' A blank pid copies the pid of the Gm entry just before this one, not one
                        ' found through nbMem.
                        If i = 2 Then
                            .pid = Gm(num.Geometry - 1).pid
                        Else
                            ' A blank field copies from the record held in the memory slot for
                            ' that value. Positions that have no slot are required even after the
                            ' first row; for kind 160, those are fields 6 and 7.
                            Select Case .iType
                                Case 164, 165
                                Case 160

                                    If i = 3 Then
                                        .DradL = Gm(nbMem03).DradL
                                    ElseIf i = 4 Then
                                        .t1 = Gm(nbMem04).t1
                                    ElseIf i = 5 Then
                                        .t2 = Gm(nbMem05).t2
                                    ElseIf i >= 3 AndAlso i <= i3 - 1 Then
                                        str_msg = numRow.ToString & "行目のサーフェイス編集データの" & Labsur(i - 2) & "をチェックして下さい。" & vbLf & _
                                         Labsur(i - 2) & "は入力して下さい。"
                                        GetFileEditSurface = str_msg
                                        Exit Function
                                    End If
                                Case 161

                                    If i = 3 Then
                                        .DradL = Gm(nbMem03).DradL
                                    ElseIf i = 4 Then
                                        .t1 = Gm(nbMem06).t1
                                    ElseIf i = 5 Then
                                        .t2 = Gm(nbMem05).t2
                                    ElseIf i >= 6 And i <= 8 Then
                                        ' A blank vector component copies from the kind-161 record
                                        ' last stored in nbMem07.
                                        ptv1(i - 6) = Gm(nbMem07).sVe1(i - 6)
                                    ElseIf i >= 3 AndAlso i <= i3 - 1 Then
                                        str_msg = numRow.ToString & "行目のサーフェイス編集データの" & Labsur(i - 2) & "をチェックして下さい。" & vbLf & _
                                         Labsur(i - 2) & "は入力して下さい。"
                                        GetFileEditSurface = str_msg
                                        Exit Function
                                    End If
                                Case 162
                                    If i = 3 Then
                                        .DradL = Gm(nbMem03).DradL
                                    ElseIf i = 4 Then
                                        .t2 = Gm(nbMem05).t2
                                    ElseIf i = 5 Then
                                        .p1 = Gm(nbMem02).p1
                                    ElseIf i = 6 Then
                                        .p2 = Gm(nbMem08).p2
                                    ElseIf i >= 5 AndAlso i <= i3 - 1 Then
                                        str_msg = numRow.ToString & "行目のサーフェイス編集データの" & Labsur(i - 2) & "をチェックして下さい。" & vbLf & _
                                         Labsur(i - 2) & "は入力して下さい。"
                                        GetFileEditSurface = str_msg
                                        Exit Function
                                    End If
                                Case 163

                                    If i = 3 Then
                                        .t2 = Gm(nbMem05).t2
                                    ElseIf i = 4 Then
                                        .p1 = Gm(nbMem02).p1
                                    ElseIf i >= 7 And i <= 9 Then
                                        ' The vectors inherit from the kind-163 record last stored
                                        ' in nbMem09.
                                        ptv1(i - 7) = Gm(nbMem09).sVe1(i - 7)
                                    ElseIf i >= 10 And i <= 12 Then
                                        ptv2(i - 10) = Gm(nbMem09).sVe2(i - 10)
                                    ElseIf i >= 3 AndAlso i <= i3 - 1 Then
                                        str_msg = numRow.ToString & "行目のサーフェイス編集データの" & Labsur(i - 2) & "をチェックして下さい。" & vbLf & _
                                         Labsur(i - 2) & "は入力して下さい。"
                                        GetFileEditSurface = str_msg
                                        Exit Function
                                    End If
                                ' For these kinds, only t2 and p1 can be inherited, and any other
                                ' blank field before i3 is required.
                                Case 166, 167, 176, 177
                                    If i = 3 Then
                                        .t2 = Gm(nbMem05).t2
                                    ElseIf i = 4 Then
                                        .p1 = Gm(nbMem02).p1
                                    Else
                                        If i >= 3 AndAlso i <= i3 - 1 Then
                                            str_msg = numRow.ToString & "行目のサーフェイス編集データの" & Labsur(i - 2) & "をチェックして下さい。" & vbLf & _
                                             Labsur(i - 2) & "は入力して下さい。"
                                            GetFileEditSurface = str_msg
                                            Exit Function
                                        End If
                                    End If
                            End Select
                        End If
                        ' Blank trailing fields copy the count and x, y, z from the last record
                        ' read, of whatever kind, held in nbMem01.
                        Select Case i - i3
                            Case 0
                                .dv = Gm(nbMem01).dv
                            Case 1
                                .x = Gm(nbMem01).x
                            Case 2
                                .y = Gm(nbMem01).y
                            Case 3
                                .z = Gm(nbMem01).z
                        End Select
                    End If
                Next i

                ' This record becomes the last one read, so the next row's blank trailing fields
                ' copy from it.
                nbMem01 = num.Geometry
                ' Points the memory slots at this record for the values it holds. For example,
                ' after a kind-162 row, a later kind-162 row with a blank field 6 copies this
                ' row's p2 through nbMem08.
                Select Case .iType
                    Case 160
                        nbMem03 = nbMem01
                        nbMem04 = nbMem01
                        nbMem05 = nbMem01
                    Case 999
                        If ptv1(0) = 0 And ptv1(1) = 0 And ptv1(2) = 0 Then
                            str_msg = numRow.ToString & "行目のサーフェイス編集データの投影ベクトルをチェックして下さい。" & vbLf & _
                                                               "ベクトル値が全て0.0になっています。"
                            GetFileEditSurface = str_msg
                            Exit Function
                        ElseIf nBlId = 0 Then
                            str_msg = numRow.ToString & "行目のサーフェイス編集データのカーブIDは1つ以上入力して下さい。"
                            GetFileEditSurface = str_msg
                            Exit Function
                        End If
                        nbMem03 = nbMem01
                        nbMem07 = nbMem01
                        nbMem06 = nbMem01
                        nbMem07 = nbMem01
                        .sVe1 = ptv1
                        .nId = nBlId
                        .lid = BlId

                    Case 161
                        ' A kind-161 record needs a nonzero projection vector, at least one
                        ' surface id and at least one curve id. The memory is updated only after
                        ' these pass.
                        If ptv1(0) = 0 And ptv1(1) = 0 And ptv1(2) = 0 Then
                            str_msg = numRow.ToString & "行目のサーフェイス編集データの投影ベクトルをチェックして下さい。" & vbLf & _
                                                               "ベクトル値が全て0.0になっています。"
                            GetFileEditSurface = str_msg
                            Exit Function
                        ElseIf nBlId = 0 Then
                            str_msg = numRow.ToString & "行目のサーフェイス編集データのサーフェイスIDは1つ以上入力して下さい。"
                            GetFileEditSurface = str_msg
                            Exit Function
                        ElseIf nBlId3 = 0 Then
                            str_msg = numRow.ToString & "行目のサーフェイス編集データのカーブIDは1つ以上入力して下さい。"
                            GetFileEditSurface = str_msg
                            Exit Function
                        End If
                        nbMem03 = nbMem01
                        nbMem05 = nbMem01
                        nbMem06 = nbMem01
                        nbMem07 = nbMem01
                        ' The local arrays and counts are attached now that the scan is complete;
                        ' nId and nId2 give the list lengths.
                        .sVe1 = ptv1
                        .nId = nBlId
                        .lid = BlId
                        .nId2 = nBlId3
                        .lid2 = BlId2

                    Case 162
                        ' Kind 162 becomes the source for p1, DradL, t2 and p2, and keeps its c1t
                        ' triple.
                        nbMem02 = nbMem01
                        nbMem03 = nbMem01
                        nbMem05 = nbMem01
                        nbMem08 = nbMem01
                        .c1 = c1t
                    Case 163
                        ' Kind 163 becomes the source for t2, p1 and its two vectors.
                        nbMem05 = nbMem01
                        nbMem02 = nbMem01
                        nbMem09 = nbMem01
                        .c1 = c1t
                        .sVe1 = ptv1
                        .sVe2 = ptv2
                    Case 166, 167
                        ' Kinds 166 and 167 store no triples, so only the t2 and p1 sources move
                        ' here.
                        nbMem05 = nbMem01
                        nbMem02 = nbMem01
                    Case 176
                        ' Kind 176 keeps both triples, c1t as c1 and ptv3 as c2.
                        nbMem05 = nbMem01
                        nbMem02 = nbMem01
                        .c1 = c1t
                        .c2 = ptv3
                    Case 177
                        ' Kind 177 keeps only its c1t triple.
                        nbMem05 = nbMem01
                        nbMem02 = nbMem01
                        .c1 = c1t

                End Select
            End With

            ' An empty string tells the caller that the row was accepted and stored.
            GetFileEditSurface = ""

        Catch ex As Exception
            ' Any exception, including a late-bound call failing on str, is returned as a message
            ' with the row number, the exception text and the stack trace.
            GetFileEditSurface = "｢サーフェイス編集｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
