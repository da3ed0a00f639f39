' Reads one input row that has already been split into fields and holds a copy instruction for
' either layer settings or multi-point constraints, checks it, and stores it in the shared copy
' tables in MdMain. Each function first counts the fields up to the last non-blank one. It then
' checks the keyword in field 0 and that the count equals three header fields plus whole repeat
' groups. Next it parses the first and last IDs and each group's values into arrays that line up
' by group number. The matching counter in MdMain.num is raised before any ID is parsed, and a
' With block fills the entry at that index. Both functions return an empty string on success and
' otherwise a message that names the row.
Partial Module MdInput
    ''' <summary>
    ''' The parameters are untyped, so str is used late-bound as an indexable array of field strings
    ''' and numRow is used only for its ToString text. Only the first problem found is reported;
    ''' later fields are not examined once a message is returned.
    ''' </summary>
    Public Function GetFileCopyLayerId(numRow, str) As String
        Try
            Dim i As Integer
            Dim cnt As Integer

            ' Scans backwards for the last field with non-blank text so that trailing empty cells
            ' are not counted. cnt is that index plus one; it stays 0 when every field is blank,
            ' and the keyword check below then rejects the row.
            For i = str.Length - 1 To 0 Step -1
                If str(i).trim.length <> 0 Then
                    cnt = i + 1
                    Exit For
                End If
            Next

            ' The keyword match ignores surrounding spaces and letter case. Layout: keyword, first
            ' ID, last ID, then groups of three integers (repeat count, layer ID increment, layer
            ' setting ID increment).
            Select Case str(0).trim.toupper
                Case "CPLYP", "CPLYC", "CPLYS"
                    If cnt < 6 Then
                        Return numRow.ToString & "行目のレイヤ設定のコピーデータをチェックして下さい。" & vbLf &
                               "データ数は最低６つ入力して下さい。"
                    End If
                    ' Example: 9 fields gives (9 - 3) Mod 3 = 0, which is two groups. 8 fields
                    ' leaves a remainder of 2 and is rejected.
                    If (cnt - 3) Mod 3 <> 0 Then
                        Return numRow.ToString & "行目のレイヤ設定のコピーデータをチェックして下さい。" & vbLf &
                               "データ数は３＋３×ｎ入力して下さい。"
                    End If
                Case Else
                    Return numRow.ToString & "行目のレイヤ設定のコピーデータをチェックして下さい。" & vbLf &
                           str(0) & "は使用できません。"
            End Select

            ' k counts completed groups and indexes n, inc and incC. id is reused for every
            ' integer parse.
            Dim k As Integer = 0
            Dim id As Integer

            Dim title() As String
            Dim n() As Integer
            Dim inc() As Integer
            Dim incC() As Integer

            ' The slot is claimed before any value is parsed, so a validation return after this
            ' point leaves the counter advanced and the entry only partly filled.
            MdMain.num.CopyLy += 1
            With MdMain.CopyLy(MdMain.num.CopyLy)

                ' Fields 1 and 2 are the first and last layer setting IDs, and both must be
                ' positive integers. The second pass compares against the first ID already stored
                ' in .idf, so the order of the two passes matters.
                For i = 1 To 2
                    Select Case i
                        Case 1, 2
                            title = {"最初のレイヤ設定ID", "最後のレイヤ設定ID"}
                            If Integer.TryParse(str(i), id) Then
                                If id <= 0 Then
                                    Return numRow.ToString & "行目のレイヤ設定IDのコピーデータをチェックして下さい。" & vbLf _
                                        & title(i - 1) & "には1以上を入力して下さい。"
                                End If
                            Else
                                Return numRow.ToString & "行目のレイヤ設定IDのコピーデータをチェックして下さい。" & vbLf _
                                    & title(i - 1) & "には整数を入力して下さい。"
                            End If
                    End Select

                    Select Case i
                        Case 1
                            .idf = id
                        Case 2
                            ' Equal first and last IDs pass, so a range covering a single ID is
                            ' accepted.
                            If id < .idf Then
                                Return numRow.ToString & "行目のレイヤ設定IDのコピーデータをチェックして下さい。" & vbLf _
                                     & "最後のレイヤ設定IDが最初のレイヤ設定IDより小さい値が入力されています。"
                            End If
                            .idl = id
                    End Select
                Next

                Select Case str(0).trim.toupper
                    Case "CPLYP", "CPLYC", "CPLYS"
                        title = {"繰り返し数",
                                 "レイヤIDの増分",
                                 "レイヤ設定IDの増分",
                                 "ポイントIDの増分"}

                        ' (i - 3) Mod 3 gives the position within a group. Only position 0, the
                        ' repeat count, must be at least 1; the two increments may be zero or
                        ' negative. A blank field between filled ones fails TryParse and is
                        ' rejected.
                        For i = 3 To cnt - 1
                            If Integer.TryParse(str(i), id) Then
                                If (i - 3) Mod 3 = 0 AndAlso id <= 0 Then
                                    Return numRow.ToString & "行目のレイヤ設定のコピーデータをチェックして下さい。" & vbLf _
                                        & title((i - 3) Mod 3) & "には1以上を入力して下さい。"
                                End If
                            Else
                                Return numRow.ToString & "行目のレイヤ設定のコピーデータをチェックして下さい。" & vbLf _
                                    & title((i - 3) Mod 3) & "には整数を入力して下さい。"
                            End If

                            ' The three arrays grow in step, and k advances only after the third
                            ' field, so n(k), inc(k) and incC(k) describe the same group. Example:
                            ' CPLYP,1,5,3,10,100,2,20,200 gives idf 1, idl 5, n {3,2}, inc
                            ' {10,20}, incC {100,200}.
                            Select Case (i - 3) Mod 3
                                Case 0
                                    ReDim Preserve n(k)
                                    n(k) = id
                                Case 1
                                    ReDim Preserve inc(k)
                                    inc(k) = id
                                Case 2
                                    ReDim Preserve incC(k)
                                    incC(k) = id
                                    k += 1
                            End Select
                        Next

                        ' The keyword selects iType: 2 for CPLYP, 3 for CPLYC, 4 for CPLYS.
                        Select Case str(0).trim.toupper
                            Case "CPLYP"
                                .iType = 2
                            Case "CPLYC"
                                .iType = 3
                            Case "CPLYS"
                                .iType = 4
                        End Select
                        ' The length checks above guarantee at least one full group, so each array
                        ' assigned here has at least one element.
                        .n = n
                        .inc = inc
                        .incC = incC

                End Select
            End With

            Return ""
        Catch ex As Exception
            ' Any exception raised inside the Try becomes a returned message with the row number,
            ' the exception text and the stack trace, instead of propagating to the caller.
            Return "｢レイヤ設定｣のコピーインプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString() & "行目をチェックして下さい。" & vbLf _
                & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' Handles multi-point constraint copy rows with the same header of keyword, first ID and last
    ''' ID. The four keyword forms differ in group width and in which fields are integers or reals;
    ''' each group's values go into parallel arrays indexed by k.
    ''' </summary>
    Public Function GetFileCopyCupling(numRow, str) As String
        Try
            Dim i As Integer
            Dim cnt As Integer
            For i = str.Length - 1 To 0 Step -1
                If str(i).trim.length <> 0 Then
                    cnt = i + 1
                    Exit For
                End If
            Next

            ' Group widths are as follows. CPMPN uses 6: repeat count, constraint ID increment,
            ' scalar point ID increment, X, Y, Z. CPMPP, CPMPC and CPMPS use 5: the first three,
            ' then two point, line, curve or surface ID increments. CPMPB uses 7: the first four
            ' as point ID increment plus X, Y, Z. Each minimum is exactly one full group.
            Select Case str(0).trim.toupper
                Case "CPMPN"
                    If cnt < 9 Then
                        Return numRow.ToString & "行目の多点拘束のコピーデータをチェックして下さい。" & vbLf _
                            & "データ数は最低９つ入力して下さい。"
                    End If
                    If (cnt - 3) Mod 6 <> 0 Then
                        Return numRow.ToString & "行目の多点拘束のコピーデータをチェックして下さい。" & vbLf _
                               & "データ数は３＋６×ｎ入力して下さい。"
                    End If
                Case "CPMPP", "CPMPC", "CPMPS"
                    If cnt < 8 Then
                        Return numRow.ToString & "行目の多点拘束のコピーデータをチェックして下さい。" & vbLf _
                            & "データ数は最低８つ入力して下さい。"
                    End If
                    ' Example: 13 fields gives (13 - 3) Mod 5 = 0, which is two groups; 12 fields
                    ' is rejected.
                    If (cnt - 3) Mod 5 <> 0 Then
                        Return numRow.ToString & "行目の多点拘束のコピーデータをチェックして下さい。" & vbLf _
                               & "データ数は３＋５×ｎ入力して下さい。"
                    End If
                Case "CPMPB"
                    If cnt < 10 Then
                        Return numRow.ToString & "行目の多点拘束のコピーデータをチェックして下さい。" & vbLf _
                            & "データ数は最低１０個入力して下さい。"
                    End If
                    If (cnt - 3) Mod 7 <> 0 Then
                        Return numRow.ToString & "行目の多点拘束のコピーデータをチェックして下さい。" & vbLf _
                            & "データ数は３＋７×ｎ入力して下さい。"
                    End If
                Case Else
                    Return numRow.ToString & "行目の多点拘束のコピーデータをチェックして下さい。" & vbLf _
                            & str(0) & "は使用できません。"
            End Select

            ' id holds the latest integer parse and d the latest real parse, so each storage case
            ' reads whichever variable its own parse step has just set.
            Dim j, k As Integer
            Dim d As Double
            Dim id As Integer
            Dim title() As String

            Dim n() As Integer, incM() As Integer, incS() As Integer, incP1() As Integer, incP2() As Integer

            Dim x() As Double
            Dim y() As Double
            Dim z() As Double

            k = 0
            ' As in the layer-setting parser, the slot is counted before parsing starts, so any
            ' validation return below leaves it counted.
            MdMain.num.CopyMp += 1
            With MdMain.CopyMp(MdMain.num.CopyMp)

                ' The first and last constraint IDs must be positive integers, and the last must
                ' not be smaller than the first stored in .idf.
                For i = 1 To 2
                    Select Case i
                        Case 1, 2
                            title = {"最初の多点拘束ID", "最後の多点拘束ID"}
                            If Integer.TryParse(str(i), id) Then
                                If id <= 0 Then
                                    Return numRow.ToString & "行目の多点拘束のコピーデータをチェックして下さい。" & vbLf _
                                        & title(i - 1) & "には1以上を入力して下さい。"
                                End If
                            Else
                                Return numRow.ToString & "行目の多点拘束のコピーデータをチェックして下さい。" & vbLf _
                                    & title(i - 1) & "には整数を入力して下さい。"
                            End If
                    End Select

                    Select Case i
                        Case 1
                            .idf = id
                        Case 2
                            If id < .idf Then
                                Return numRow.ToString & "行目の多点拘束のコピーデータをチェックして下さい。" & vbLf _
                                     & "最後の多点拘束IDが最初の多点拘束IDより小さい値が入力されています。"
                            End If
                            .idl = id
                    End Select
                Next

                Select Case str(0).trim.toupper
                    Case "CPMPN"
                        title = {"繰り返し数",
                                     "多点拘束IDの増分",
                                     "スカラーポイントIDの増分",
                                     "X座標値",
                                     "Y座標値",
                                     "Z座標値"}
                        ' j is the position within the six-field group. The repeat count (j = 0)
                        ' must be at least 1, and the constraint ID increment (j = 1) may be any
                        ' integer. The scalar point increment (j = 2) must be 0 or more, and j = 3
                        ' to 5 are reals parsed into d.
                        For i = 3 To cnt - 1
                            j = (i - 3) Mod 6
                            Select Case j
                                Case 0, 1
                                    If Integer.TryParse(str(i), id) Then
                                        If (i - 3) Mod 6 = 0 AndAlso id <= 0 Then
                                            Return numRow.ToString & "行目の多点拘束のコピーデータをチェックして下さい。" & vbLf _
                                                & title(j) & "には1以上を入力して下さい。"
                                        End If
                                    Else
                                        Return numRow.ToString & "行目の多点拘束のコピーデータをチェックして下さい。" & vbLf _
                                            & title(j) & "には整数を入力して下さい。"
                                    End If
                                Case 2
                                    If Integer.TryParse(str(i), id) Then
                                        If id < 0 Then
                                            Return numRow.ToString & "行目の多点拘束のコピーデータをチェックして下さい。" & vbLf _
                                                & title(j) & "には0以上を入力して下さい。"
                                        End If
                                    Else
                                        Return numRow.ToString & "行目の多点拘束のコピーデータをチェックして下さい。" & vbLf _
                                            & title(j) & "には整数を入力して下さい。"
                                    End If
                                Case 3, 4, 5
                                    If Double.TryParse(str(i), d) = False Then
                                        Return numRow.ToString & "行目の多点拘束のコピーデータをチェックして下さい。" & vbLf _
                                            & title(j) & "には実数を入力して下さい。"
                                    End If
                            End Select

                            ' k advances only after the Z value, so n, incM, incS, x, y and z all
                            ' line up by group.
                            Select Case j
                                Case 0
                                    ReDim Preserve n(k)
                                    n(k) = id
                                Case 1
                                    ReDim Preserve incM(k)
                                    incM(k) = id
                                Case 2
                                    ReDim Preserve incS(k)
                                    incS(k) = id
                                Case 3
                                    ReDim Preserve x(k)
                                    x(k) = d
                                Case 4
                                    ReDim Preserve y(k)
                                    y(k) = d
                                Case 5
                                    ReDim Preserve z(k)
                                    z(k) = d
                                    k += 1
                            End Select
                        Next
                        ' iType 1 marks the coordinate-based CPMPN form; incP1 and incP2 are not
                        ' assigned for it.
                        .iType = 1

                        .n = n
                        .incM = incM
                        .incS = incS

                        .x = x
                        .y = y
                        .z = z

                    Case "CPMPP", "CPMPC", "CPMPS"
                        title = {"繰り返し数",
                                     "多点拘束IDの増分",
                                     "スカラーポイントIDの増分",
                                     "ポイント、ライン及びカーブ又はサーフェイスIDの増分1",
                                     "ポイント、ライン及びカーブ又はサーフェイスIDの増分2"}
                        ' j is computed only when the field parses as an integer; the else branch
                        ' works from (i - 3) Mod 5 directly.
                        For i = 3 To cnt - 1
                            If Integer.TryParse(str(i), id) Then
                                j = (i - 3) Mod 5
                                Select Case j
                                    Case 0, 1
                                        ' Only the repeat count must be at least 1. The constraint
                                        ' ID increment is unrestricted, and positions 2 to 4 must
                                        ' be 0 or more.
                                        If (i - 3) Mod 5 = 0 AndAlso id <= 0 Then
                                            Return numRow.ToString & "行目の多点拘束のコピーデータをチェックして下さい。" & vbLf _
                                                & title((i - 3) Mod 5) & "には1以上を入力して下さい。"
                                        End If
                                    Case 2, 3, 4
                                        If id < 0 Then
                                            Return numRow.ToString & "行目の多点拘束のコピーデータをチェックして下さい。" & vbLf _
                                                & title((i - 3) Mod 5) & "には0以上を入力して下さい。"
                                        End If
                                End Select
                            Else
                                ' A non-integer fifth field, for example an empty cell between
                                ' filled ones, takes the group's first increment: incP2(k) copies
                                ' incP1(k), which position 3 has already set, and then the group
                                ' is closed. A blank fifth field at the very end of the row never
                                ' reaches this branch, because trailing blanks shrink cnt and the
                                ' count check rejects the row.
                                If (i - 3) Mod 5 = 4 Then
                                    ReDim Preserve incP2(k)
                                    incP2(k) = incP1(k)
                                    k += 1
                                    Continue For
                                Else
                                    Return numRow.ToString & "行目の多点拘束のコピーデータをチェックして下さい。" & vbLf _
                                        & title((i - 3) Mod 5) & "には整数を入力して下さい。"
                                End If
                            End If

                            Select Case j
                                Case 0
                                    ReDim Preserve n(k)
                                    n(k) = id
                                Case 1
                                    ReDim Preserve incM(k)
                                    incM(k) = id
                                Case 2
                                    ReDim Preserve incS(k)
                                    incS(k) = id
                                Case 3
                                    ReDim Preserve incP1(k)
                                    incP1(k) = id
                                ' The fifth field completes the group, so k advances and the next
                                ' repeat count starts a new index.
                                Case 4
                                    ReDim Preserve incP2(k)
                                    If id > 0 Then incP2(k) = id
                                    k += 1
                            End Select
                        Next

                        ' iType is 2 for CPMPP, 3 for CPMPC and 4 for CPMPS.
                        Select Case str(0).trim.toupper
                            Case "CPMPP"
                                .iType = 2
                            Case "CPMPC"
                                .iType = 3
                            Case "CPMPS"
                                .iType = 4
                        End Select

                        .n = n
                        .incM = incM
                        .incS = incS
                        .incP1 = incP1
                        .incP2 = incP2
                    Case "CPMPB"
                        title = {"繰り返し数",
                                     "多点拘束IDの増分",
                                     "スカラーポイントIDの増分",
                                     "ポイントIDの増分",
                                     "X座標値",
                                     "Y座標値",
                                     "Z座標値"}
                        ' Seven-field groups: positions 0 and 1 follow the same rules as CPMPN,
                        ' positions 2 and 3 (scalar point and point ID increments) must be 0 or
                        ' more, and positions 4 to 6 are real coordinates.
                        For i = 3 To cnt - 1
                            j = (i - 3) Mod 7
                            Select Case j
                                Case 0, 1
                                    If Integer.TryParse(str(i), id) Then
                                        If (i - 3) Mod 7 = 0 AndAlso id <= 0 Then
                                            Return numRow.ToString & "行目の多点拘束のコピーデータをチェックして下さい。" & vbLf _
                                                & title(j) & "には1以上を入力して下さい。"
                                        End If
                                    Else
                                        Return numRow.ToString & "行目の多点拘束のコピーデータをチェックして下さい。" & vbLf _
                                            & title(j) & "には整数を入力して下さい。"
                                    End If
                                Case 2, 3
                                    If Integer.TryParse(str(i), id) Then
                                        If id < 0 Then
                                            Return numRow.ToString & "行目の多点拘束のコピーデータをチェックして下さい。" & vbLf _
                                                        & title(j) & "には0以上を入力して下さい。"
                                        End If
                                    Else
                                        Return numRow.ToString & "行目の多点拘束のコピーデータをチェックして下さい。" & vbLf _
                                                    & title(j) & "には整数を入力して下さい。"
                                    End If
                                Case 4, 5, 6
                                    If Double.TryParse(str(i), d) = False Then
                                        Return numRow.ToString & "行目の多点拘束のコピーデータをチェックして下さい。" & vbLf _
                                            & title(j) & "には実数を入力して下さい。"
                                    End If
                            End Select

                            ' The point ID increment goes into incP1, the same array the CPMPP
                            ' forms use for their first increment; incP2 is not assigned for this
                            ' keyword.
                            Select Case j
                                Case 0
                                    ReDim Preserve n(k)
                                    n(k) = id
                                Case 1
                                    ReDim Preserve incM(k)
                                    incM(k) = id
                                Case 2
                                    ReDim Preserve incS(k)
                                    incS(k) = id
                                Case 3
                                    ReDim Preserve incP1(k)
                                    incP1(k) = id
                                Case 4
                                    ReDim Preserve x(k)
                                    x(k) = d
                                Case 5
                                    ReDim Preserve y(k)
                                    y(k) = d
                                Case 6
                                    ReDim Preserve z(k)
                                    z(k) = d
                                    k += 1
                            End Select
                        Next

                        ' iType 11 marks the CPMPB form, whose entry carries both an ID increment
                        ' in incP1 and X, Y, Z coordinates.
                        .iType = 11
                        .n = n
                        .incM = incM
                        .incS = incS
                        .incP1 = incP1
                        .x = x
                        .y = y
                        .z = z

                End Select
            End With

            ' An empty string signals that the row was accepted and stored.
            Return ""
        Catch ex As Exception
            ' Unexpected exceptions are reported in the same way as in the layer-setting parser,
            ' with the row number, the exception text and the stack trace.
            Return "｢多点拘束｣のコピーインプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString() & "行目をチェックして下さい。" & vbLf _
                & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
End Module
