' Parses and validates one input row for a solid-slice geometry definition, returning an empty
' string on success or a Japanese error message naming the row and field. The row's id claims the
' next slot in the shared Gm array and is registered in InIdx. The type suffix then decides which
' columns are integers, reals or solid ids. Static jmp1 to jmp5 remember which earlier Gm slot
' last supplied DradL, iRota, iDirMode, iOperation and Leng, so a blank column inherits from that
' slot. Rows must therefore arrive in file order, and the caller clears the memory by passing
' FlagCrear as True for the first row.
Option Strict Off
Option Explicit On

Imports FemapStar.femap
Imports System.IO
Imports System.IO.File
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win
Imports FarPoint.Win.Spread
Imports GrapeCity.Spreadsheet.Data

Partial Module MdInput
    '================================================
    '      An error is found in the File section.
    '
    Function GetFileSliceSolid(numRow As Object, str As Object, ByRef FlagCrear As Object) As String

        ' Gm index of the last accepted row of any type; a blank del column copies DradL from it,
        ' and 0 means no row has been accepted since the last reset.
        Static jmp1 As Integer
        ' Gm index of the last accepted row that carries iRota; it is set by both NPL/NMA rows
        ' with iSub 0 and NEM rows, so inheritance crosses those types.
        Static jmp2 As Integer
        ' Gm index of the last accepted PEM or NEM row, the source for a blank dirmode column.
        Static jmp3 As Integer
        ' Gm index of the last accepted PEM or NEM row, the source for a blank curveopt column
        ' (iOperation).
        Static jmp4 As Integer
        ' Gm index of the last accepted NPL/NMA row with iSub 1 to 3, the source for a blank Leng
        ' column on NPLX/NPLY/NPLZ rows.
        Static jmp5 As Integer
        Dim i As Integer
        ' Field-name list chosen by type; it is used only to name the column in error messages,
        ' indexed as str1(j - 2) so column 2 maps to "del".
        Dim str1() As String
        Dim strl() As String = {"del", "p1", "p2", "p3"}
        Dim strl2() As String = {"del", "coord"}
        Dim strlm() As String = {"del", "dirmode", "curveopt", "p1", "p2", "offset", "t1"}
        Dim strLM2() As String = {"del", "irota", "depthvec1", "depthvec2", "depthvec3", "dirvec11", "dirvec12", "dirvec13", "dirvec21", "dirvec22", "dirvec23"}
        Dim strLM3() As String = {"del", "dirmode", "curveopt", "irota", "dirvec11", "dirvec12", "dirvec13", "dirvec21", "dirvec22", "dirvec23", "offset", "t1"}
        Dim j As Integer
        Dim dbl1 As Double
        ' Solid ids collected from the row, grown one element at a time with ReDim Preserve and
        ' later stored as the record's lid.
        Dim intLids() As Integer
        Dim IntId As Integer

        Try
            'クリアーフラグがTrueの時変数初期化
            If CBool(FlagCrear) Then
                ' Clearing all five indices means the next row has nothing to inherit, so its del
                ' and other carry-over columns must be filled in.
                jmp1 = 0
                jmp2 = 0
                jmp3 = 0
                jmp4 = 0
                jmp5 = 0
                ' FlagCrear is ByRef, so the caller's flag is switched off and only the first call
                ' after setting it performs the reset.
                FlagCrear = False
            End If

            '配列の要素数を読込データの数に
            For i = str.Length To str.Length + 99 - 1
                ' The For bounds are evaluated once, so exactly 99 blank entries are appended; a
                ' 10-field row becomes 109 entries. Reads past the last real field then see ""
                ' instead of failing, and the main loop visits these trailing blanks, where they
                ' trigger inheritance, a required-field error or Exit For.
                ReDim Preserve str(i)
                str(i) = ""
            Next

            'IDのチェック
            If Integer.TryParse(str(1), IntId) = True Then
                ' The count limit is tested before the id range, so a full table reports the limit
                ' even when the id itself is valid.
                If 99999 = num.Geometry Then
                    '制限に達している場合
                    Return numRow.ToString & "行目のソリッド分割データをチェックして下さい。" & vbLf &
                        "ソリッド分割データ数が制限" & 99999 & "を超えています。"
                ElseIf 99999 < IntId Then
                    '最大値を超えている場合
                    Return numRow.ToString & "行目のソリッド分割データのIDをチェックして下さい。" & vbLf &
                        "idが制限" & 99999 & "を超えています。"
                ElseIf IntId <= 0 Then
                    Return numRow.ToString & "行目のソリッド分割データのIDをチェックして下さい。" & vbLf &
                        "idには1以上を入力して下さい。"
                ElseIf InIdx(IntId).Gm <> 0 Then
                    '重複している場合
                    Return numRow.ToString & "行目のソリッド分割データのIDをチェックして下さい。" & vbLf &
                        "idが重複しています。"
                Else
                    ' The new record is filled in place through With on this slot, and every later
                    ' step of this call works on the same slot.
                    num.Geometry += 1
                    'インプットデータの変数に記録する
                    With Gm(num.Geometry)
                        ' The type is upper-cased and trimmed before the suffix match, so case and
                        ' surrounding spaces in column 0 do not matter.
                        .Type = str(0).toUpper.Trim
                        ' Only the text after the first three characters selects the case; a type
                        ' shorter than three characters makes Substring throw, and the Catch block
                        ' reports that.
                        Select Case .Type.Substring(3, .Type.Length - 3)
                            ' Plane slice by three points: iType 200, iSub 0, with del, p1, p2 and
                            ' p3 named for messages.
                            Case "PPL"
                                .iType = 200
                                .iSub = 0
                                str1 = strl
                            ' The X/Y/Z variants share iType 200 and differ only by iSub 1 to 3,
                            ' with a single coord column after del.
                            Case "PPLX"
                                .iType = 200
                                .iSub = 1
                                str1 = strl2
                            Case "PPLY"
                                .iType = 200
                                .iSub = 2
                                str1 = strl2
                            Case "PPLZ"
                                .iType = 200
                                .iSub = 3
                                str1 = strl2
                            ' PMA, AL, PEM, NPL, NMA and NEM do not assign iSub, so it keeps
                            ' whatever value the slot already holds.
                            Case "PMA"
                                .iType = 201
                                str1 = strl
                            Case "AL"
                                .iType = 202
                                str1 = strl
                            Case "PEM"
                                .iType = 203
                                str1 = strlm
                            ' NPL reads an iRota flag, a depth vector and two direction vectors
                            ' before its solid ids, as listed in strLM2.
                            Case "NPL"
                                .iType = 210
                                str1 = strLM2
                            Case "NPLX"
                                .iType = 210
                                .iSub = 1
                                str1 = strl2
                            Case "NPLY"
                                .iType = 210
                                .iSub = 2
                                str1 = strl2
                            Case "NPLZ"
                                .iType = 210
                                .iSub = 3
                                str1 = strl2
                            Case "NMA"
                                .iType = 211
                                str1 = strLM2
                            ' NEM has its own column layout (strLM3), mixing the PEM-style
                            ' dirmode/curveopt columns with the NPL-style vectors.
                            Case "NEM"
                                .iType = 213
                                str1 = strLM3
                            ' An unrecognised suffix ends parsing with a message quoting the
                            ' original column 0 text.
                            Case Else
                                Return numRow.ToString & "行目のソリッド分割データをチェックして下さい。" & vbLf &
                                "最初の文字の" & str(0) & "は使用出ません。"
                        End Select
                        .id = IntId
                        ' Registering the id makes later rows with the same id fail the duplicate
                        ' check above.
                        InIdx(IntId).Gm = num.Geometry
                    End With
                End If
            Else
                '整数以外が入力されていた時
                Return numRow.ToString & "行目のソリッド分割データのIDをチェックして下さい。" & vbLf &
                    "idには整数を入力して下さい。"
            End If
            With Gm(num.Geometry)
                ' The depth point and the two direction vectors are gathered locally and copied
                ' into the record only after the loop, for NPL/NMA with iSub 0 (c1) and for NEM
                ' (sVe1, sVe2).
                Dim c1(2) As Double
                Dim sVe1(2) As Double
                Dim sVe2(2) As Double
                ' Counts collected solid ids; it doubles as the next free index in intLids.
                Dim jnt As Integer = 0
                ' Column 0 is the type and column 1 the id, so the fields start at column 2; the
                ' padding guarantees at least 99 iterations.
                For j = 2 To str.Length - 1

                    ' Non-blank columns are parsed and stored; blank ones go to the inheritance
                    ' branch further down.
                    If str(j).Trim.Length <> 0 Then

                        'str(j)は入力データがある時
                        Dim FlgSet As Boolean = False
                        ' FlgSet marks columns that must parse as integers; every other non-blank
                        ' column must parse as a real.
                        Select Case .iType
                            Case 200, 201
                                Select Case .iSub
                                    Case 0
                                        Select Case j
                                            ' Columns 2 to 104 cover del, p1 to p3 and up to 99
                                            ' solid ids in columns 6 to 104.
                                            Case 2 To 104
                                                FlgSet = True
                                        End Select

                                    Case Else
                                        Select Case j
                                            ' With a single coord column, the 99 solid ids sit in
                                            ' columns 4 to 102.
                                            Case 2 To 102
                                                FlgSet = True
                                        End Select
                                End Select
                            Case 202
                                Select Case j
                                    ' AL rows use only del and t1, both integers.
                                    Case 2 To 3
                                        FlgSet = True
                                End Select
                            Case 203
                                Select Case j
                                    ' Column 7 (offset) is the only real column for PEM.
                                    Case 2 To 6, 8
                                        FlgSet = True
                                End Select
                            Case 210, 211
                                Select Case .iSub
                                    Case 0
                                        Select Case j
                                            ' Columns 4 to 12 are the three real vectors; solid
                                            ' ids run from 13 to 111, again up to 99.
                                            Case 2 To 3, 13 To 111
                                                FlgSet = True
                                        End Select
                                    Case Else
                                        Select Case j
                                            ' For the axis variants column 3 is a real length,
                                            ' stored as Leng, and solid ids follow in columns 4 to
                                            ' 102.
                                            Case 2, 4 To 102
                                                FlgSet = True
                                        End Select
                                End Select
                            Case 213
                                Select Case j
                                    ' Columns 6 to 12 hold the two direction vectors and the
                                    ' offset as reals; column 13 is the integer t1.
                                    Case 2 To 5, 13
                                        FlgSet = True
                                End Select
                        End Select

                        If FlgSet Then
                            '整数データか実数データ
                            '整数データでない場合
                            If Integer.TryParse(str(j), IntId) = False Then
                                Return numRow.ToString & "行目のソリッド分割データの" & str1(j - 2) & "をチェックして下さい。" & vbLf &
                                    str1(j - 2) & "には整数を入力して下さい。"
                            End If
                        Else
                            ' A real column leaves IntId untouched and puts the value in dbl1, so
                            ' only the real-valued branches below read dbl1.
                            If Not Double.TryParse(str(j), dbl1) Then
                                Return numRow.ToString & "行目のソリッド分割データの" & str1(j - 2) & "をチェックして下さい。" & vbLf &
                                    str1(j - 2) & "には実数を入力して下さい。"
                            End If
                        End If

                        ' Column 2 is the del code for every slice type and is checked before any
                        ' type-specific column.
                        If j = 2 Then
                            '削除フラグ(del)の時
                            Select Case .iType
                                Case 200 To 213
                                    ' The code is judged on its absolute value: units digit 1 or 2
                                    ' and tens digit 0 to 3. For example 12 gives units 2 and tens
                                    ' 1, and -21 gives units 1 and tens 2; both pass.
                                    If System.Math.Abs(IntId) Mod 10 < 1 Or System.Math.Abs(IntId) Mod 10 > 2 Then
                                        Return numRow.ToString & "行目のソリッド分割データの1桁目" & str1(j - 2) & "をチェックして下さい。" & vbLf &
                                            str1(j - 2) & "には1～2を入力して下さい。"
                                    ElseIf Int(System.Math.Abs(IntId) / 10) < 0 Or Int(System.Math.Abs(IntId) / 10) > 3 Then
                                        Return numRow.ToString & "行目のソリッド分割データの2桁目" & str1(j - 2) & "をチェックして下さい。" & vbLf &
                                            str1(j - 2) & "には1～3を入力して下さい。"
                                    Else
                                        ' The sign is kept, and a negative DradL is checked after
                                        ' the loop against the number of solid ids.
                                        .DradL = IntId
                                    End If
                            End Select

                        Else
                            Select Case .iType
                                Case 200, 201
                                    Select Case .iSub
                                        Case 0
                                            Select Case j
                                                Case 3
                                                    ' For the three-point form, columns 3 to 5 are the
                                                    ' point integers and every later integer column is a
                                                    ' solid id.
                                                    .p1 = IntId
                                                Case 4
                                                    .p2 = IntId
                                                Case 5
                                                    .p3 = IntId

                                                Case Else
                                                    ' The array grows by one per id, so lid ends with
                                                    ' exactly jnt entries in column order.
                                                    ReDim Preserve intLids(jnt)
                                                    intLids(jnt) = IntId
                                                    jnt += 1
                                            End Select
                                        Case Else
                                            Select Case j
                                                Case 3
                                                    ' For the axis forms the coord integer is kept in
                                                    ' p1, and solid ids start at column 4.
                                                    .p1 = IntId
                                                Case Else
                                                    ReDim Preserve intLids(jnt)
                                                    intLids(jnt) = IntId
                                                    jnt += 1
                                            End Select
                                    End Select
                                Case 202
                                    Select Case j
                                        Case 3
                                            ' AL has no solid-id columns; t1 must be positive.
                                            If IntId <= 0 Then
                                                Return numRow.ToString & "行目のソリッド分割データの" & str1(j - 2) & "をチェックして下さい。" & vbLf &
                                                    str1(j - 2) & "には0より大きい値を入力して下さい。"
                                            Else
                                                .t1 = IntId
                                            End If
                                    End Select
                                Case 203
                                    Select Case j
                                        Case 3
                                            ' dirmode accepts 0, 1 or 2.
                                            If IntId < 0 Or IntId > 2 Then
                                                Return numRow.ToString & "行目のソリッド分割データの" & str1(j - 2) & "をチェックして下さい。" & vbLf &
                                                    str1(j - 2) & "には0～2を入力して下さい。"
                                            Else
                                                .iDirMode = IntId
                                            End If
                                        Case 4
                                            ' curveopt accepts only 0 or 1 and is stored as
                                            ' iOperation.
                                            If IntId < 0 Or IntId > 1 Then
                                                Return numRow.ToString & "行目のソリッド分割データの" & str1(j - 2) & "をチェックして下さい。" & vbLf &
                                                    str1(j - 2) & "には0または1を入力して下さい。"
                                            Else
                                                .iOperation = IntId
                                            End If
                                        Case 5
                                            .p1 = IntId
                                        Case 6
                                            .p2 = IntId
                                        Case 7
                                            ' The offset is the one real column of PEM and is read
                                            ' from dbl1.
                                            .Leng = dbl1
                                        Case 8
                                            If IntId <= 0 Then
                                                Return numRow.ToString & "行目のソリッド分割データの" & str1(j - 2) & "をチェックして下さい。" & vbLf &
                                                    str1(j - 2) & "には0より大きい値を入力して下さい。"
                                            Else
                                                .t1 = IntId
                                            End If
                                    End Select
                                Case 210, 211
                                    Select Case .iSub
                                        Case 0
                                            Select Case j
                                                Case 3
                                                    ' iRota accepts 0, 1 or 2, the same range as NEM's
                                                    ' irota.
                                                    If IntId < 0 Or IntId > 2 Then
                                                        Return numRow.ToString & "行目のソリッド分割データの1桁目" & str1(j - 2) & "をチェックして下さい。" & vbLf &
                                                           str1(j - 2) & "には0～2を入力して下さい。"
                                                    Else
                                                        .iRota = IntId
                                                    End If
                                                Case 4 To 6
                                                    ' Columns 4 to 6 map to c1 indices 0 to 2; likewise
                                                    ' 7 to 9 fill sVe1 and 10 to 12 fill sVe2.
                                                    c1(j - 4) = dbl1
                                                Case 7 To 9
                                                    sVe1(j - 7) = dbl1
                                                Case 10 To 12
                                                    sVe2(j - 10) = dbl1
                                                Case Else
                                                    ReDim Preserve intLids(jnt)
                                                    intLids(jnt) = IntId
                                                    jnt += 1
                                            End Select
                                        Case Else
                                            Select Case j
                                                Case 3
                                                    ' For NPLX/NPLY/NPLZ and the NMA axis forms, column
                                                    ' 3 is a real length.
                                                    .Leng = dbl1
                                                Case Else
                                                    ReDim Preserve intLids(jnt)
                                                    intLids(jnt) = IntId
                                                    jnt += 1
                                            End Select
                                    End Select
                                Case 213
                                    Select Case j
                                        Case 3
                                            If IntId < 0 Or IntId > 2 Then
                                                Return numRow.ToString & "行目のソリッド分割データの" & str1(j - 2) & "をチェックして下さい。" & vbLf &
                                                    str1(j - 2) & "には0～2を入力して下さい。"
                                            Else
                                                .iDirMode = IntId
                                            End If
                                        Case 4
                                            If IntId < 0 Or IntId > 1 Then
                                                Return numRow.ToString & "行目のソリッド分割データの" & str1(j - 2) & "をチェックして下さい。" & vbLf &
                                                    str1(j - 2) & "には0または1を入力して下さい。"
                                            Else
                                                .iOperation = IntId
                                            End If
                                        Case 5
                                            If IntId < 0 Or IntId > 2 Then
                                                Return numRow.ToString & "行目のソリッド分割データの" & str1(j - 2) & "をチェックして下さい。" & vbLf &
                                                    str1(j - 2) & "には0～2を入力して下さい。"
                                            Else
                                                .iRota = IntId
                                            End If
                                        Case 6 To 8
                                            ' NEM's vectors sit one column earlier than NPL's: 6
                                            ' to 8 fill sVe1 and 9 to 11 fill sVe2.
                                            sVe1(j - 6) = dbl1
                                        Case 9 To 11
                                            sVe2(j - 9) = dbl1
                                        Case 12
                                            ' Column 12 is the offset, kept in Leng as in PEM.
                                            .Leng = dbl1
                                        Case 13
                                            If IntId <= 0 Then
                                                Return numRow.ToString & "行目のソリッド分割データの" & str1(j - 2) & "をチェックして下さい。" & vbLf &
                                                    str1(j - 2) & "には0より大きい値を入力して下さい。"
                                            Else
                                                .t1 = IntId
                                            End If
                                    End Select
                            End Select

                        End If
                    Else
                        ' A blank column either inherits from the last row that supplied that
                        ' field, raises a required-field error, stops the scan, or is passed over;
                        ' AL rows take no action on blanks at all.
                        Select Case .iType
                            Case 200, 201, 210, 211
                                'L:DradLが入力されていない場合はチェックし、前の行を入力する
                                Select Case j
                                    Case 2
                                        ' Without an earlier accepted row there is nothing to copy
                                        ' from, so the first row after a reset must give del
                                        ' explicitly.
                                        If jmp1 = 0 Then
                                            Return numRow.ToString & "行目のソリッド編集データの" & str1(j - 2) & "をチェックして下さい。" & vbLf &
                                                "最初の行の" & str1(j - 2) & "は必ず入力して下さい。"
                                        Else
                                            .DradL = Gm(jmp1).DradL
                                        End If
                                    Case 3
                                        ' Only NPL/NMA with iSub 0 inherit iRota here; the
                                        ' three-point forms have nothing to inherit in column 3.
                                        If .iType = 210 Or .iType = 211 Then
                                            If .iSub = 0 Then
                                                If jmp2 = 0 Then
                                                    Return numRow.ToString & "行目のソリッド編集データの" & str1(j - 2) & "をチェックして下さい。" & vbLf &
                                                        "最初の行の" & str1(j - 2) & "は必ず入力して下さい。"
                                                Else
                                                    .iRota = Gm(jmp2).iRota
                                                End If
                                            End If

                                        End If
                                        ' This applies to NPL axis forms only; NMA is excluded by
                                        ' the iType = 210 test.
                                        If .iType = 210 And .iSub <> 0 Then
                                            If jmp5 = 0 Then
                                                Return numRow.ToString & "行目のソリッド編集データの" & str1(j - 2) & "をチェックして下さい。" & vbLf &
                                                    "最初の行の" & str1(j - 2) & "は必ず入力して下さい。"
                                            Else
                                                .Leng = Gm(jmp5).Leng
                                            End If
                                        End If

                                    ' For the three-point forms a blank here is passed over, so
                                    ' the id list may have gaps before column 13. The vector
                                    ' columns of NPL/NMA with iSub 0 have no inheritance and must
                                    ' be given.
                                    Case 4 To 12
                                        If .iSub = 0 Then
                                            If .iType = 210 Or .iType = 211 Then
                                                Return numRow.ToString & "行目のソリッド編集データの" & str1(j - 2) & "をチェックして下さい。" & vbLf &
                                                    str1(j - 2) & "は必ず入力して下さい。"
                                            End If
                                        Else
                                            ' For the axis forms the first blank after column 3
                                            ' ends the scan, so later ids are ignored.
                                            Exit For
                                        End If
                                    Case Else
                                        ' From column 13 on, the first blank ends the id list; for
                                        ' example ids in columns 6 and 7 with columns 8 to 12
                                        ' blank still give jnt = 2.
                                        Exit For
                                End Select
                            ' PEM and NEM inherit del, dirmode and curveopt from the rows tracked
                            ' by jmp1, jmp3 and jmp4; the scan never exits early here.
                            Case 203, 213
                                Select Case j
                                    Case 2
                                        If jmp1 = 0 Then
                                            Return numRow.ToString & "行目のソリッド編集データの" & str1(j - 2) & "をチェックして下さい。" & vbLf &
                                                "最初の行の" & str1(j - 2) & "は必ず入力して下さい。"
                                        Else
                                            .DradL = Gm(jmp1).DradL
                                        End If
                                    Case 3
                                        If jmp3 = 0 Then
                                            Return numRow.ToString & "行目のソリッド編集データの" & str1(j - 2) & "をチェックして下さい。" & vbLf &
                                                "最初の行の" & str1(j - 2) & "は必ず入力して下さい。"
                                        Else
                                            .iDirMode = Gm(jmp3).iDirMode
                                        End If
                                    Case 4
                                        If jmp4 = 0 Then
                                            Return numRow.ToString & "行目のソリッド編集データの" & str1(j - 2) & "をチェックして下さい。" & vbLf &
                                                "最初の行の" & str1(j - 2) & "は必ず入力して下さい。"
                                        Else
                                            .iOperation = Gm(jmp4).iOperation
                                        End If
                                    Case 5
                                        ' Only NEM has irota in column 5; a blank column 5 on a
                                        ' PEM row (p1) is passed over.
                                        If .iType = 213 Then
                                            If jmp2 = 0 Then
                                                Return numRow.ToString & "行目のソリッド編集データの" & str1(j - 2) & "をチェックして下さい。" & vbLf &
                                                    "最初の行の" & str1(j - 2) & "は必ず入力して下さい。"
                                            Else
                                                .iRota = Gm(jmp2).iRota
                                            End If
                                        End If
                                    ' NEM's vectors, offset and t1 have no inheritance and must be
                                    ' given.
                                    Case 6 To 13
                                        If .iType = 213 Then
                                            Return numRow.ToString & "行目のソリッド編集データの" & str1(j - 2) & "をチェックして下さい。" & vbLf &
                                                str1(j - 2) & "は必ず入力して下さい。"
                                        End If
                                End Select
                        End Select
                    End If

                Next
                'id地域はここまで
                'str(j)がblankだった場合break
                Select Case .iType
                    ' Slice types that cut existing solids need at least one id; a negative del
                    ' code limits the list to a single id, which the message links to keeping the
                    ' solid after slicing.
                    Case 200, 201, 210, 211
                        If jnt = 0 Then
                            Return numRow.ToString & "行目のソリッド分割データの分割するソリッドidをチェックして下さい。" &
                                            "ソリッドidを入力して下さい。"
                        ElseIf .DradL < 0 AndAlso jnt > 1 Then
                            Return numRow.ToString & "行目のソリッド分割データの分割するソリッドidをチェックして下さい。" &
                                            "スライス後にソリッドを削除しない場合はスライスするソリッドidは1つ入力して下さい。"
                        End If
                End Select

                ' These updates run only when the row passed every check, so a rejected row never
                ' becomes an inheritance source.
                jmp1 = num.Geometry
                '変数に値を入力して保持する
                Select Case .iType
                    ' PEM and NEM rows become the source for dirmode and curveopt; NEM rows also
                    ' supply iRota, shared with NPL/NMA.
                    Case 203, 213
                        jmp3 = num.Geometry
                        jmp4 = num.Geometry
                        Select Case .iType
                            Case 213
                                jmp2 = num.Geometry
                        End Select

                    ' NPL/NMA with iSub 0 supply iRota; the axis forms supply Leng.
                    Case 210, 211
                        Select Case .iSub
                            Case 0
                                jmp2 = num.Geometry
                            Case 1 To 3
                                jmp5 = num.Geometry
                        End Select
                End Select

                ' The collected values are copied into the record only now, after the loop and its
                ' checks have finished.
                Select Case .iType
                    Case 200, 201
                        If jnt = 0 Then
                            Return numRow.ToString & "行目のソリッド分割データのIDをチェックして下さい。" & vbLf &
                            "IDは最低1つ入力して下さい。"
                        Else
                            .nId = jnt
                            .lid = intLids
                        End If
                    Case 210, 211
                        Select Case .iSub
                            Case 0
                                ' The local arrays are copied into the record; for the axis forms
                                ' c1, sVe1 and sVe2 are not set.
                                .c1 = c1
                                .sVe1 = sVe1
                                .sVe2 = sVe2
                                If jnt = 0 Then
                                    Return numRow.ToString & "行目のソリッド分割データのIDをチェックして下さい。" & vbLf &
                                        "IDは最低1つ入力して下さい。"
                                End If
                        End Select
                        ' nId and lid are stored for every NPL/NMA row, including the axis forms
                        ' whose id list started at column 4.
                        .nId = jnt
                        .lid = intLids
                    ' NEM stores its two direction vectors but no solid-id list.
                    Case 213
                        .sVe1 = sVe1
                        .sVe2 = sVe2
                End Select

            End With
            ' An empty string tells the caller the row was accepted.
            GetFileSliceSolid = ""

        Catch ex As Exception
            ' Any exception, such as a too-short type string, becomes a generic message carrying
            ' the row number, the exception text and the stack trace.
            GetFileSliceSolid = "｢ソリッド分割｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString &
                        "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace

        End Try
    End Function

End Module
