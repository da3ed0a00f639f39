' Parses one input row at a time, either a layer setting or a multi-point constraint. Each column
' is checked, and the values go into the next entry of Ly or Mp. The counters in num advance by
' one for each row read. Both functions return an empty string on success, or a message carrying
' the row number, so the caller can stop at the first bad row. Each function also records the new
' entry's position in InIdx, keyed by the parsed ID. GetFileCupling keeps static state between
' calls so that blank columns can inherit values from earlier rows. That state is cleared only
' when num.Mpc is zero, so the counter must be reset before a new read.
Option Strict Off
Option Explicit On
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model

Partial Module MdInput

    ''' <summary>
    ''' Expects str to be an array of column strings in the order key, ID, LAYER, then one or more
    ''' further IDs. Returns "" when the row is stored in Ly(num.LayerId), otherwise a message for
    ''' the user.
    ''' </summary>
    Public Function GetFileLayerId(numRow As Object, str As Object) As String

        Dim type As Integer
        ' Collects the IDs from column 3 onward and grows by one element per non-blank column; it
        ' is left unallocated until the first such column.
        Dim c() As Integer
        Dim strHead() As String
        Dim i As Integer

        Try

            ' Pads str to at least four elements so columns 0 to 3 can be read without an index
            ' error. If the row already has four or more columns, the loop body does not run.
            For i = str.Length To 3
                ReDim Preserve str(i)
                str(i) = ""
            Next i

            ' The limit is checked before the increment, so at most 999 rows are accepted, and a
            ' row over the limit does not advance the counter.
            If 999 = num.LayerId Then
                GetFileLayerId = numRow.ToString & "行目のレイヤ設定データをチェックして下さい。ワークプレーン設定データ数が制限" & 999 & "を超えています。"
                Exit Function
            End If

            ' The counter advances before any column is validated, so a row rejected below still
            ' leaves num.LayerId pointing at a partly filled entry.
            num.LayerId = num.LayerId + 1
            strHead = New String() {"ID", "LAYER", "ジオメトリID"}


            With Ly(num.LayerId)
                For i = 0 To str.Length - 1
                    ' Non-blank columns are validated and stored. Blank columns either inherit a
                    ' value or end the row in the Else branch.
                    If Not str(i).Trim.Length = 0 Then
                        ' Column 0 is a text key and is not parsed. Every other column must parse
                        ' as an integer into type, which the Select below then stores.
                        If Not i = 0 Then
                            If Integer.TryParse(str(i), type) Then
                                ' Columns 1 and 2 (ID and LAYER) must be positive. Columns 3 and
                                ' up only need to be non-zero, so a negative ID passes here.
                                If i <= 2 Then
                                    If Not type > 0 Then
                                        GetFileLayerId = numRow.ToString & "行目のレイヤ設定データの" & strHead(i - 1) & "をチェックして下さい。" & vbLf & strHead(i - 1) & "には1以上を入力して下さい。"
                                        Exit Function
                                    End If
                                Else
                                    If type = 0 Then
                                        ' The column number in the message is i - 1. For example,
                                        ' a zero in column 4 is reported as ID3.
                                        GetFileLayerId = numRow.ToString & "行目のレイヤ設定データの" & str(i) & "をチェックして下さい。" & vbLf & "ID" & (i - 1).ToString & "には0以外を入力して下さい。"
                                        Exit Function
                                    End If
                                End If
                            Else
                                If i <= 2 Then
                                    GetFileLayerId = numRow.ToString & "行目のレイヤ設定データの" & strHead(i - 1) & "をチェックして下さい。" & vbLf & strHead(i - 1) & "には整数を入力して下さい。"
                                    Exit Function
                                Else
                                    GetFileLayerId = numRow.ToString & "行目のレイヤ設定データの" & str(i) & "をチェックして下さい。" & vbLf & "ID" & (i - 1).ToString & "には整数を入力して下さい。"
                                    Exit Function
                                End If
                            End If
                        End If

                        Select Case i
                            Case 0
                                ' Only the third character of the upper-cased key chooses the
                                ' type: P gives 2, C gives 3, S gives 4. A key shorter than three
                                ' characters makes Substring throw, and the Catch below reports
                                ' that as an unexpected error for this row.
                                Select Case str(i).Trim.ToUpper.substring(2, 1)

                                    Case "P"
                                        .iType = 2
                                    Case "C"
                                        .iType = 3
                                    Case "S"
                                        .iType = 4
                                    Case Else
                                        GetFileLayerId = numRow.ToString & "行目のレイヤ設定データの設定タイプをチェックして下さい。"
                                        Exit Function
                                End Select

                            ' Records, under the parsed ID, which Ly entry holds it, so other code
                            ' can go from an ID to its entry.
                            Case 1 : InIdx(type).Ly = num.LayerId

                                .id = type

                            Case 2 : .Layer = type

                            Case Else
                                If type = 0 Then
                                    GetFileLayerId = numRow.ToString & "行目のレイヤ設定データの" & "ID" & (i - 1).ToString & "をチェックして下さい。" & vbLf & "IDには0以外を入力して下さい。"
                                    Exit Function
                                Else
                                    ' Appends the value while keeping earlier ones. For example,
                                    ' columns 3 and 4 holding 10 and 11 give c = {10, 11}.
                                    ReDim Preserve c(i - 3)
                                    c(i - 3) = type
                                End If
                        End Select
                    Else
                        Select Case i
                            ' A blank key inherits the type of the previous layer entry, so
                            ' consecutive rows of the same kind may leave column 0 empty.
                            Case 0 : .iType = Ly(num.LayerId - 1).iType
                            Case 1 To 3
                                GetFileLayerId = numRow.ToString & "行目のレイヤ設定データの" & strHead(i - 1) & "をチェックして下さい。" & vbLf & strHead(i - 1) & "は必ず入力して下さい。"
                                Exit Function
                            ' The first blank column from index 4 onward ends the list of IDs. Any
                            ' columns after it are ignored even if they hold values.
                            Case Else
                                Exit For
                        End Select
                    End If
                Next i
                ' Assigns the collected ID list to the entry. Because a blank column 3 is rejected
                ' above, a successful row always stores at least one ID.
                .c = c
            End With

            GetFileLayerId = ""

        Catch e As Exception
            GetFileLayerId = "｢レイヤ設定｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & e.Message & vbLf & e.StackTrace

        End Try

    End Function

    ''' <summary>
    ''' Expects str to hold up to 13 column strings: key, ID, MID, scalar point, degrees of freedom,
    ''' then coordinates and/or geometry IDs laid out according to the key. Returns "" after filling
    ''' Mp(num.Mpc), otherwise a message.
    ''' </summary>
    Public Function GetFileCupling(numRow As Object, str As Object) As String

        Dim strComp As String = ""
        Dim ID As Integer
        Dim POS As Double
        Dim strhead() As String
        Dim pid As Integer
        Dim wk_x() As Double
        Dim wk_y() As Double
        Dim wk_z() As Double
        Dim arrp() As Integer
        Dim wk_p As Integer
        ' Static arrays keep their values between calls. Slot 0 and slot 1 each hold the index of
        ' the most recent Mp entry that supplied geometry IDs (idMpcs) or coordinates (idsp) for
        ' that slot. A later row with a blank in that position copies the value from that entry.
        Static idMpcs(1) As Integer
        Static idsp(1) As Integer
        Dim i As Integer

        Try
            Dim strCoord() As String = New String() {"X座標値", "Y座標値", "Z座標値"}
            Dim strPoints() As String = New String() {"ポイントID", "ラインID", "サーフェイスID"}

            ' num.Mpc is zero only before the first row of a read. Clearing the slots here means
            ' the first row cannot inherit values left over from a previous read.
            If num.Mpc = 0 Then
                Array.Clear(idMpcs, 0, idMpcs.Length)
                Array.Clear(idsp, 0, idsp.Length)
            End If

            pid = -1
            wk_p = 0
            ' Fresh two-element arrays are allocated on every call, so each entry gets its own
            ' arrays. Slots that the row's type does not use stay zero.
            ReDim arrp(1)
            ReDim wk_x(1)
            ReDim wk_y(1)
            ReDim wk_z(1)

            ' Pads str to indices 0 to 12 so the widest layout, ending at column 10, can be
            ' indexed safely.
            For i = str.Length To 12
                ReDim Preserve str(i)
                str(i) = ""
            Next i
            If 99999 = num.Mpc Then
                GetFileCupling = numRow.ToString & "行目の多点拘束データをチェックして下さい。" & vbLf & "多点拘束データ数が制限" & 99999 & "を超えています。"
                Exit Function
            End If

            num.Mpc = num.Mpc + 1
            strhead = New String() {"TYPE", "ID", "MID", "スカラーポイント", "自由度"}

            With Mp(num.Mpc)
                For i = 0 To str.Length - 1
                    If Not str(i).Trim.Length = 0 Then
                        Select Case i
                            Case 0
                                Select Case str(i).trim.toupper
                                    Case "MPN"
                                        .iType = 1
                                    Case "MP", "MPP"
                                        .iType = 2
                                    Case "MPC"
                                        .iType = 3
                                    Case "MPS"
                                        .iType = 4
                                    Case "MPNP"
                                        .iType = 11
                                    Case "MPPN"
                                        .iType = 12
                                    Case Else
                                        GetFileCupling = numRow.ToString & "行目の多点拘束データのキーをチェックして下さい。"
                                        Exit Function
                                End Select
                            ' Columns 1 to 4 must all be integers. ID and MID must be at least 1,
                            ' the scalar point may be 0, and the degrees-of-freedom value is
                            ' accepted only when CheckComp returns an empty message.
                            Case 1 To 4
                                If Integer.TryParse(str(i), ID) Then
                                    Select Case i
                                        Case 1
                                            If Not ID > 0 Then
                                                GetFileCupling = numRow.ToString & "行目の多点拘束データの" & strhead(i) & "をチェックして下さい。" & vbLf & strhead(i) & "には1以上を入力して下さい。"
                                                Exit Function
                                            Else
                                                ' A non-zero InIdx(ID).mp means an earlier row
                                                ' already claimed this ID. Otherwise the new entry's
                                                ' index is recorded there.
                                                If InIdx(ID).mp <> 0 Then
                                                    GetFileCupling = numRow.ToString & "行目の多点拘束データの" & strhead(i) & "をチェックして下さい。" & vbLf & strhead(i) & "が重複しています。"
                                                    Exit Function
                                                Else
                                                    InIdx(ID).mp = num.Mpc
                                                    .id = ID
                                                End If
                                            End If
                                        Case 2
                                            If Not ID > 0 Then
                                                GetFileCupling = numRow.ToString & "行目の多点拘束データの" & strhead(i) & "をチェックして下さい。" & vbLf & strhead(i) & "には1以上を入力して下さい。"
                                                Exit Function
                                            Else
                                                .mid = ID
                                            End If
                                        Case 3
                                            If ID < 0 Then
                                                GetFileCupling = numRow.ToString & "行目の多点拘束データの" & strhead(i) & "をチェックして下さい。" & vbLf & strhead(i) & "には0以上を入力して下さい。"
                                                Exit Function
                                            Else
                                                .sp = ID
                                            End If
                                        Case 4
                                            strComp = CheckComp(ID)
                                            If strComp.Length <> 0 Then
                                                GetFileCupling = numRow.ToString & "行目の多点拘束データの" & strhead(i) & "をチェックして下さい。" & strComp
                                                Exit Function
                                            Else
                                                .comp = ID
                                            End If
                                    End Select
                                Else
                                    GetFileCupling = numRow.ToString & "行目の多点拘束データの" & strhead(i) & "をチェックして下さい。" & vbLf & strhead(i) & "には整数を入力して下さい。"
                                    Exit Function
                                End If

                            Case Else
                                ' How coordinate and ID columns are laid out depends on .iType,
                                ' which column 0 sets in an earlier pass of this loop, so the key
                                ' must be handled before column 5 is reached.
                                Select Case .iType
                                    Case 1
                                        If Not Double.TryParse(str(i), POS) Then
                                            GetFileCupling = numRow.ToString & "行目の座標値をチェックして下さい。" & vbLf & strCoord((i - 5) Mod 3) & "には実数を入力して下さい。"
                                            Exit Function
                                        Else
                                            ' For type 1, columns 5 to 10 are two points of X, Y,
                                            ' Z. For example, i = 9 gives Int(4 / 3) = 1 and 4 Mod
                                            ' 3 = 1, so the value is the Y of point 1.
                                            pid = Int((i - 5) / 3)
                                            Select Case (i - 5) Mod 3
                                                Case 0 : wk_x(pid) = POS
                                                Case 1 : wk_y(pid) = POS
                                                Case 2 : wk_z(pid) = POS
                                            End Select
                                        End If

                                    Case 2, 3, 4
                                        If Integer.TryParse(str(i), ID) Then
                                            If Not 0 < ID Then
                                                GetFileCupling = numRow.ToString & "行目の多点拘束データの" & strPoints(.iType - 2) & "をチェックして下さい。" & vbLf & "ジオメトリIDには1以上を入力して下さい。"
                                                Exit Function
                                            Else
                                                ' Types 2 to 4 take two geometry IDs: column 5 goes
                                                ' to slot 0 and column 6 to slot 1.
                                                pid = i - 5
                                                arrp(pid) = ID
                                                wk_p = wk_p + 1
                                            End If
                                        Else
                                            GetFileCupling = numRow.ToString & "行目の多点拘束データの" & strPoints(.iType - 2) & "をチェックして下さい。" & vbLf & "ジオメトリIDには整数を入力して下さい。"
                                            Exit Function
                                        End If
                                    ' Type 11 takes a point's coordinates in columns 5 to 7 (slot
                                    ' 0), then a geometry ID in column 8 (slot 1).
                                    Case 11
                                        Select Case i
                                            Case 5 To 7
                                                If Not Double.TryParse(str(i), POS) Then
                                                    GetFileCupling = numRow.ToString & "行目の座標値をチェックして下さい。" & vbLf & strCoord((i - 5) Mod 3) & "には実数を入力して下さい。"
                                                    Exit Function
                                                Else
                                                    pid = 0
                                                    Select Case (i - 5) Mod 3
                                                        Case 0 : wk_x(pid) = POS
                                                        Case 1 : wk_y(pid) = POS
                                                        Case 2 : wk_z(pid) = POS
                                                    End Select
                                                End If
                                            Case 8
                                                If Integer.TryParse(str(i), ID) Then
                                                    If Not 0 < ID Then
                                                        GetFileCupling = numRow.ToString & "行目の多点拘束データの" & strPoints(1) & "をチェックして下さい。" & vbLf & "ジオメトリIDには1以上を入力して下さい。"
                                                        Exit Function
                                                    Else
                                                        arrp(1) = ID
                                                    End If
                                                Else
                                                    GetFileCupling = numRow.ToString & "行目の多点拘束データの" & strPoints(1) & "をチェックして下さい。" & vbLf & "ジオメトリIDには整数を入力して下さい。"
                                                    Exit Function
                                                End If
                                        End Select
                                    ' Type 12 is the mirror of type 11: a geometry ID in column 5
                                    ' (slot 0), then coordinates in columns 6 to 8 (slot 1), with
                                    ' (i - 6) Mod 3 picking the axis.
                                    Case 12
                                        Select Case i
                                            Case 5
                                                If Integer.TryParse(str(i), ID) Then
                                                    If Not 0 < ID Then
                                                        GetFileCupling = numRow.ToString & "行目の多点拘束データの" & strPoints(0) & "をチェックして下さい。" & vbLf & "ジオメトリIDには1以上を入力して下さい。"
                                                        Exit Function
                                                    Else
                                                        arrp(0) = ID
                                                    End If
                                                Else
                                                    GetFileCupling = numRow.ToString & "行目の多点拘束データの" & strPoints(0) & "をチェックして下さい。" & vbLf & "ジオメトリIDには整数を入力して下さい。"
                                                    Exit Function
                                                End If

                                            Case 6 To 8
                                                If Not Double.TryParse(str(i), POS) Then
                                                    GetFileCupling = numRow.ToString & "行目の座標値をチェックして下さい。" & vbLf & strCoord((i - 6) Mod 3) & "には実数を入力して下さい。"
                                                    Exit Function
                                                Else
                                                    pid = 1
                                                    Select Case (i - 6) Mod 3
                                                        Case 0 : wk_x(pid) = POS
                                                        Case 1 : wk_y(pid) = POS
                                                        Case 2 : wk_z(pid) = POS
                                                    End Select
                                                End If

                                        End Select
                                End Select
                        End Select
                    Else
                        ' Only the first row of a read has no earlier entry to inherit from, so
                        ' its key, ID, MID and degrees-of-freedom columns must be filled. The
                        ' scalar point (column 3) may be blank.
                        If num.Mpc = 1 Then

                            If (i >= 0 And i <= 4) And Not i = 3 Then
                                GetFileCupling = numRow.ToString & "行目の多点拘束データの" & strhead(i) & "をチェックして下さい。" & vbLf & "最初の" & strhead(i) & "は必ず入力して下さい。"
                                Exit Function
                            End If

                            Select Case .iType
                                Case 1
                                    ' On the first row of type 1, a blank is tolerated only in
                                    ' column 3 or in columns 5 to 10.
                                    If i = 3 Or (i >= 5 And i <= 10) Then
                                    Else
                                        GetFileCupling = numRow.ToString & "行目の多点拘束データの座標値をチェックして下さい。"
                                        Exit Function
                                    End If
                                Case 2, 3, 4
                                    If i >= 5 Or i <= 6 Then
                                    Else
                                        GetFileCupling = numRow.ToString & "行目の多点拘束データのジオメトリIDをチェックして下さい。"
                                        Exit Function
                                    End If
                                Case 11, 12
                                    If Not (i >= 5 Or i <= 8) Then
                                        GetFileCupling = numRow.ToString & "行目の多点拘束データの座標値とジオメトリIDをチェックして下さい。"
                                        Exit Function
                                    End If
                            End Select
                        End If

                        Select Case i
                            Case 0
                                ' A blank key, MID, scalar point or degrees of freedom is copied
                                ' from the entry immediately before this one. A blank ID is always
                                ' rejected, because IDs must be unique.
                                .iType = Mp(num.Mpc - 1).iType

                            Case 1
                                GetFileCupling = numRow.ToString & "行目の多点拘束データの" & strhead(i) & "をチェックして下さい。" & vbLf & strhead(i) & "は必ず入力して下さい。"
                                Exit Function

                            Case 2 : .mid = Mp(num.Mpc - 1).mid
                            Case 3 : .sp = Mp(num.Mpc - 1).sp
                            Case 4 : .comp = Mp(num.Mpc - 1).comp

                            Case Else
                                Select Case .iType
                                    Case 1

                                        ' A blank coordinate is taken from the latest entry
                                        ' recorded in idsp for the same point slot, at the same
                                        ' axis. If no such entry exists yet, the row is rejected.
                                        pid = Int((i - 5) / 3)
                                        If idsp(pid) = 0 Then
                                            GetFileCupling = numRow.ToString & "行目の多点拘束データの座標値をチェックして下さい。" & vbLf & strCoord((i - 5) Mod 3) & "値にブランクは入力できません。"
                                            Exit Function
                                        Else

                                            Select Case (i - 5) Mod 3
                                                Case 0 : wk_x(pid) = Mp(idsp(pid)).x(pid)
                                                Case 1 : wk_y(pid) = Mp(idsp(pid)).y(pid)
                                                Case 2 : wk_z(pid) = Mp(idsp(pid)).z(pid)
                                            End Select
                                        End If

                                    Case 2, 3, 4
                                        ' A blank geometry ID is taken from the latest entry
                                        ' recorded in idMpcs for that slot, reading the same index
                                        ' of its p array.
                                        pid = i - 5
                                        If idMpcs(pid) = 0 Then
                                            GetFileCupling = numRow.ToString & "行目の多点拘束データの座標値をチェックして下さい。" & vbLf & "IDにブランクは入力できません。"
                                            Exit Function
                                        Else
                                            arrp(pid) = Mp(idMpcs(pid)).p(pid)
                                        End If
                                    Case 11
                                        Select Case i
                                            Case 5 To 7
                                                pid = 0
                                                If idsp(pid) = 0 Then
                                                    GetFileCupling = numRow.ToString & "行目の多点拘束データの座標値をチェックして下さい。" & vbLf & strCoord((i - 5) Mod 3) & "値にブランクは入力できません。"
                                                    Exit Function
                                                Else
                                                    Select Case (i - 5) Mod 3
                                                        Case 0 : wk_x(pid) = Mp(idsp(pid)).x(pid)
                                                        Case 1 : wk_y(pid) = Mp(idsp(pid)).y(pid)
                                                        Case 2 : wk_z(pid) = Mp(idsp(pid)).z(pid)
                                                    End Select
                                                End If

                                            Case 8
                                                pid = 1
                                                If idMpcs(pid) = 0 Then
                                                    GetFileCupling = numRow.ToString & "行目の多点拘束データの座標値をチェックして下さい。" & vbLf & "IDにブランクは入力できません。"
                                                    Exit Function
                                                Else
                                                    arrp(pid) = Mp(idMpcs(pid)).p(pid)
                                                End If
                                        End Select
                                    Case 12
                                        Select Case i
                                            Case 5
                                                pid = 0
                                                If idMpcs(pid) = 0 Then
                                                    GetFileCupling = numRow.ToString & "行目の多点拘束データの座標値をチェックして下さい。" & vbLf & "IDにブランクは入力できません。"
                                                    Exit Function
                                                Else
                                                    arrp(pid) = Mp(idMpcs(pid)).p(pid)
                                                End If
                                            Case 6 To 8
                                                pid = 1
                                                If idsp(pid) = 0 Then
                                                    GetFileCupling = numRow.ToString & "行目の多点拘束データの座標値をチェックして下さい。" & vbLf & strCoord((i - 6) Mod 3) & "値にブランクは入力できません。"
                                                    Exit Function
                                                Else
                                                    Select Case (i - 6) Mod 3
                                                        Case 0 : wk_x(pid) = Mp(idsp(pid)).x(pid)
                                                        Case 1 : wk_y(pid) = Mp(idsp(pid)).y(pid)
                                                        Case 2 : wk_z(pid) = Mp(idsp(pid)).z(pid)
                                                    End Select
                                                End If
                                        End Select
                                End Select
                        End Select
                    End If

                    ' Stops the scan at the last column the type uses: 10 for type 1, 6 for types
                    ' 2 to 4, and 8 for types 11 and 12. Extra columns after that are never read.
                    Select Case .iType
                        Case 1
                            If i = 10 Then Exit For
                        Case 2, 3, 4
                            If i = 6 Then Exit For
                        Case 11, 12
                            If i = 8 Then Exit For
                    End Select

                Next i

                .x = wk_x
                .y = wk_y
                .z = wk_z
                .p = arrp
                ' Marks this entry as the source of each slot it filled: coordinates go to idsp,
                ' geometry IDs to idMpcs. Type 1 fills both coordinate slots, types 2 to 4 fill
                ' both ID slots, and types 11 and 12 fill one of each. Later rows read these when
                ' their columns are blank.
                If .iType = 1 Or .iType = 11 Then idsp(0) = num.Mpc
                If .iType = 1 Or .iType = 12 Then idsp(1) = num.Mpc
                If (1 < .iType And .iType <= 10) Or .iType = 12 Then idMpcs(0) = num.Mpc
                If (1 < .iType And .iType <= 10) Or .iType = 11 Then idMpcs(1) = num.Mpc

                ' The scalar point check runs only after the entry is fully stored, and only when
                ' a non-zero scalar point was given or inherited. A non-empty result from
                ' CheckSpoint rejects the row.
                If .sp <> 0 Then
                    strComp = CheckSpoint()
                    If strComp.Length <> 0 Then
                        GetFileCupling = numRow.ToString & "行目の多点拘束データのスカラーポイントをチェックして下さい。" & strComp
                        Exit Function
                    End If
                End If
            End With

            GetFileCupling = ""

        Catch e As Exception
            ' Any exception raised during parsing, such as an index outside the Mp or InIdx
            ' bounds, becomes a message with the row number, the exception text and its stack
            ' trace, so the caller receives a string rather than an exception.
            GetFileCupling = "｢多点拘束｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & e.Message & vbLf & e.StackTrace
        End Try

    End Function

End Module
