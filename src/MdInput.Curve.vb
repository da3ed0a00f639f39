' Validates one row of curve input, already split into cells, and stores it as the next record in
' Gm, returning an empty string on success or a Japanese error message naming the row. Cell 0
' picks the curve form and cell 1 is the id. The remaining cells follow a column layout that
' depends on the form: point numbers for one family, explicit coordinate triples for the other. A
' blank cell takes the value of the most recent earlier record that supplied that field, tracked
' in static indexes that persist between calls. The caller must pass FlagCrear as True for the
' first row of a file so those indexes are cleared, and must feed rows in file order.
Partial Module MdInput

    ' ****************************************************************
    '	機能      : カーブインプットファイルの読込み
    '	返り値    : エラーメッセージ
    '	機能説明  : 
    '	備考      : 
    ' ****************************************************************
    Public Function GetFileCurve(ByVal numRow As Object, ByVal str As Object, ByRef FlagCrear As Object) As String

        ' Field labels used only to build error messages; entry k labels cell k+2, so Param1(0)
        ' "pid" names cell 2. Param1 to Param4 serve the point-number forms (types 20 to 25) and
        ' Param5 to Param8 the coordinate forms (30 to 35), differing in whether cell 5 or cell 9
        ' holds a third point, radius, angle or length.
        Dim Param1(7) As String
        Dim Param2(7) As String
        Dim Param3(7) As String
        Dim Param4(7) As String
        Dim Param5(13) As String
        Dim Param6(11) As String
        Dim Param7(11) As String
        Dim Param8(11) As String
        ' iCurve first holds the parsed id, then is reused for every integer cell, so after the id
        ' checks it no longer holds the id; .id is therefore set before the cell loop starts.
        Dim iCurve As Integer
        Dim iNumCrs As Integer
        ' Index of the division-count cell; the x, y and z cells follow it at iColDv+1 to
        ' iColDv+3.
        Dim iColDv As Integer
        Dim iCol As Integer
        ' These statics survive between calls and hold Gm indexes of the latest records that
        ' supplied each inheritable field: ID1 any record (pid, division count, x, y, z), ID2
        ' point forms (points 1 and 2), ID3 three-point forms (point 3), ID4 coordinate forms
        ' (first two triples), ID5 three-triple forms (third triple), ID6 angle, ID7 radius, ID8
        ' length. Zero means nothing has been supplied since the last reset.
        Static ID1 As Integer
        Static ID2 As Integer
        Static ID3 As Integer
        Static ID4 As Integer
        Static ID5 As Integer
        Static ID6 As Integer
        Static ID7 As Integer
        Static ID8 As Integer
        Dim dParam As Double
        ' Staging for the coordinate triples of types 30 to 35; the Dim runs on every call, so
        ' each call gets new arrays, and they are attached to the record only after the whole row
        ' has passed.
        Dim dParam1(2) As Double
        Dim dParam2(2) As Double
        Dim dParam3(2) As Double

        Try
            Param1(0) = "pid" : Param1(1) = "ポイント1" : Param1(2) = "ポイント2" : Param1(3) = "ポイント3" : Param1(4) = "ライン分割数" : Param1(5) = "x" : Param1(6) = "y" : Param1(7) = "z"
            Param2(0) = "pid" : Param2(1) = "ポイント1" : Param2(2) = "ポイント2" : Param2(3) = "半径" : Param2(4) = "ライン分割数" : Param2(5) = "x" : Param2(6) = "y" : Param2(7) = "z"
            Param3(0) = "pid" : Param3(1) = "ポイント1" : Param3(2) = "ポイント2" : Param3(3) = "角度" : Param3(4) = "ライン分割数" : Param3(5) = "x" : Param3(6) = "y" : Param3(7) = "z"
            Param4(0) = "pid" : Param4(1) = "ポイント1" : Param4(2) = "ポイント2" : Param4(3) = "長さ" : Param4(4) = "ライン分割数" : Param4(5) = "x" : Param4(6) = "y" : Param4(7) = "z"
            Param5(0) = "pid" : Param5(1) = "X座標1" : Param5(2) = "Y座標1" : Param5(3) = "Z座標1" : Param5(4) = "X座標2" : Param5(5) = "Y座標2" : Param5(6) = "Z座標2" : Param5(7) = "X座標3" : Param5(8) = "Y座標3" : Param5(9) = "Z座標3" : Param5(10) = "ライン分割数" : Param5(11) = "x" : Param5(12) = "y" : Param5(13) = "z"
            Param6(0) = "pid" : Param6(1) = "X座標1" : Param6(2) = "Y座標1" : Param6(3) = "Z座標1" : Param6(4) = "X座標2" : Param6(5) = "Y座標2" : Param6(6) = "Z座標2" : Param6(7) = "半径" : Param6(8) = "ライン分割数" : Param6(9) = "x" : Param6(10) = "y" : Param6(11) = "z"
            Param7(0) = "pid" : Param7(1) = "X座標1" : Param7(2) = "Y座標1" : Param7(3) = "Z座標1" : Param7(4) = "X座標2" : Param7(5) = "Y座標2" : Param7(6) = "Z座標2" : Param7(7) = "角度" : Param7(8) = "ライン分割数" : Param7(9) = "x" : Param7(10) = "y" : Param7(11) = "z"
            Param8(0) = "pid" : Param8(1) = "X座標1" : Param8(2) = "Y座標1" : Param8(3) = "Z座標1" : Param8(4) = "X座標2" : Param8(5) = "Y座標2" : Param8(6) = "Z座標2" : Param8(7) = "長さ" : Param8(8) = "ライン分割数" : Param8(9) = "x" : Param8(10) = "y" : Param8(11) = "z"

            '初期処理
            If FlagCrear Then
                ' Clearing to 0 makes the first-row checks below demand every inheritable point,
                ' coordinate and scalar cell; FlagCrear is ByRef, so the caller's flag becomes
                ' False and later rows keep inheriting instead of clearing again.
                ID1 = 0 : ID2 = 0 : ID3 = 0 : ID4 = 0 : ID5 = 0 : ID6 = 0 : ID7 = 0 : ID8 = 0
                FlagCrear = False
            End If

            '配列の拡張、初期化
            iNumCrs = str.Length
            ' Pads the cell array with empty strings up to index 15, the z cell of types 30 and 31
            ' (12+3), so missing trailing cells are read as blanks that inherit rather than being
            ' out of range. A row of 5 cells becomes 16 with indexes 5 to 15 empty; a row of 16 or
            ' more is left as is.
            While iNumCrs <= 15
                ReDim Preserve str(iNumCrs)
                str(iNumCrs) = ""
                iNumCrs += 1
            End While

            'id
            If Int32.TryParse(str(1), iCurve) Then
                ' These checks run in order and the first failing one returns; num.Geometry counts
                ' records already stored, so once 99999 are stored every further row is refused
                ' whatever its id.
                If 99999 = num.Geometry Then
                    'データ数最大のチェック
                    Return numRow.ToString & "行目のカーブデータをチェックして下さい。" & ControlChars.Lf & "カーブデータ数が制限" & 99999 & "を超えています。"
                ElseIf 99999 < iCurve Then
                    'idの上限チェック
                    Return numRow.ToString & "行目のカーブデータのIDをチェックして下さい。" & ControlChars.Lf & "idが制限" & 99999 & "を超えています。"
                ElseIf iCurve <= 0 Then
                    'idの下限チェック
                    Return numRow.ToString & "行目のカーブデータのIDをチェックして下さい。" & ControlChars.Lf & "idには1以上を入力して下さい。"
                ElseIf InIdx(iCurve).Gm <> 0 Then
                    'idの重複チェック
                    Return numRow.ToString & "行目のカーブデータのIDをチェックして下さい。" & ControlChars.Lf & "idが重複しています。"
                Else
                    ' The new slot is taken here: num.Geometry is incremented and the record at
                    ' that index is filled for the rest of the call.
                    num.Geometry += 1
                    With Gm(num.Geometry)

                        ' 3社共通
                        .Type = str(0).toUpper.Trim
                        ' The form comes from the upper-cased, trimmed cell 0 after its first
                        ' three characters: nothing or 3P gives 20, CSE 21, SER 22, SEA 23, CSA
                        ' 24, CSL 25, and anything else is refused. A value shorter than three
                        ' characters makes Substring throw, which ends in the Catch message.
                        Select Case .Type.Substring(3, .Type.Length - 3)
                            Case "", "3P"
                                .iType = 20
                            Case "CSE"
                                .iType = 21
                            Case "SER"
                                .iType = 22
                            Case "SEA"
                                .iType = 23
                            Case "CSA"
                                .iType = 24
                            Case "CSL"
                                .iType = 25
                            Case Else
                                Return numRow.ToString & "行目のカーブデータをチェックして下さい。" & ControlChars.Lf & "最初の文字の" & str(0) & "は使用出ません。"
                        End Select
                        ' An N as the third character moves the form into the coordinate family,
                        ' 30 to 35. For example "abnsea" becomes ABNSEA, suffix SEA gives 23, and
                        ' the N at index 2 makes it 33.
                        If .Type.Substring(2, 1) = "N" Then
                            .iType += 10
                        End If
                        .id = iCurve
                        ' Division-count column: 6 for point forms (pid and three point or scalar
                        ' cells before it), 12 for 30/31 (pid plus three triples), 10 for 32 to 35
                        ' (pid, two triples, one scalar).
                        Select Case .iType
                            Case 20 To 25
                                iColDv = 6
                            Case 30, 31
                                iColDv = 12
                            Case 32 To 35
                                iColDv = 10
                        End Select
                        ' Records the slot for this id so a later row with the same id is caught
                        ' by the duplicate check above.
                        InIdx(iCurve).Gm = num.Geometry
                    End With
                End If
            Else
                Return numRow.ToString & "行目のカーブデータのIDをチェックして下さい。" & ControlChars.Lf & "idには整数を入力して下さい。"
            End If

            ' Cells 2 onward are visited left to right; a non-blank cell past iColDv+3 is parsed
            ' but not stored.
            With Gm(num.Geometry)
                For iCol = 2 To str.Length - 1
                    ' A cell holding only spaces counts as blank and goes to the inheritance
                    ' branch.
                    If str(iCol).Trim.Length <> 0 Then
                        Select Case .iType
                            ' Point forms: cells 2 to 4, cell 5 for types 20 and 21, and cell 6
                            ' are integers; every other cell is parsed as a double into dParam. A
                            ' failed integer parse quotes the raw cell text instead of a label.
                            Case 20 To 25
                                ' 3社共通
                                If iCol <= 4 OrElse (iCol = 5 AndAlso .iType = 20) OrElse (iCol = 5 AndAlso .iType = 21) OrElse iCol = 6 Then
                                    '整数
                                    If Not Int32.TryParse(str(iCol), iCurve) Then

                                        Return numRow.ToString & "行目のカーブデータの" & str(iCol) & "をチェックして下さい。"
                                    End If
                                    ' Integer bounds: pid (cell 2) and the division count (cell 6)
                                    ' may be 0, while point numbers must be at least 1.
                                    If iCol = 2 Then
                                        If 0 > iCurve Then
                                            '下限チェック
                                            Return numRow.ToString & "行目のカーブデータの" & Param1(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & Param1(iCol - 2) & "には0以上を入力して下さい。"
                                        End If
                                    ElseIf iCol = iColDv Then
                                        If 0 > iCurve Then
                                            '下限チェック
                                            Return numRow.ToString & "行目のラインデータの" & Param1(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & Param1(iCol - 2) & "には0以上を入力して下さい。"
                                        End If
                                    Else
                                        If 0 >= iCurve Then
                                            '下限チェック
                                            Return numRow.ToString & "行目のカーブデータの" & Param1(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & Param1(iCol - 2) & "には0より大きい値を入力して下さい。"
                                        End If
                                    End If
                                Else
                                    '実数
                                    If Not Double.TryParse(str(iCol), dParam) Then
                                        ' The label depends on the type because cell 5 means point
                                        ' 3, radius, angle or length.
                                        Select Case .iType
                                            Case 20, 21
                                                Return numRow.ToString & "行目のカーブデータの" & Param1(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & Param1(iCol - 2) & "には実数を入力して下さい。"
                                            Case 22
                                                Return numRow.ToString & "行目のカーブデータの" & Param2(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & Param2(iCol - 2) & "には実数を入力して下さい。"
                                            Case 23, 24
                                                Return numRow.ToString & "行目のカーブデータの" & Param3(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & Param3(iCol - 2) & "には実数を入力して下さい。"
                                            Case 25
                                                Return numRow.ToString & "行目のカーブデータの" & Param4(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & Param4(iCol - 2) & "には実数を入力して下さい。"
                                        End Select
                                    End If
                                End If
                                ' Cells 3 and 4 store the integer just parsed; cell 5 goes to p3
                                ' for 20/21, or to Rad, Ang or Leng from the double just parsed.
                                Select Case iCol
                                    Case 2
                                        .pid = iCurve
                                    Case 3
                                        .p1 = iCurve
                                    Case 4
                                        .p2 = iCurve
                                    Case 5
                                        Select Case .iType
                                            Case 20, 21
                                                .p3 = iCurve
                                            Case 22
                                                .Rad = dParam
                                            Case 23, 24
                                                .Ang = dParam
                                            Case 25
                                                .Leng = dParam
                                        End Select
                                End Select
                            ' Coordinate forms: only pid and the division count are integers and
                            ' every other cell is a double. Cells 3 to 5 and 6 to 8 are the first
                            ' two triples; cells 9 to 11 are the third triple for 30/31, or cell 9
                            ' is the radius, angle or length for 32 to 35.
                            Case 30 To 35
                                'solidworks用
                                If iCol <= 2 OrElse (iCol = 12 AndAlso .iType = 30) OrElse (iCol = 12 AndAlso .iType = 31) OrElse (iCol = 10 AndAlso .iType >= 32) Then
                                    '整数
                                    If Not Int32.TryParse(str(iCol), iCurve) Then

                                        Return numRow.ToString & "行目のカーブデータの" & str(iCol) & "をチェックして下さい。"
                                    End If
                                    ' Both pid and the division count only need to be 0 or more;
                                    ' the division-count label comes from Param5 or Param6 because
                                    ' that column is 12 for 30/31 but 10 for 32 to 35.
                                    If iCol = 2 Then
                                        If 0 > iCurve Then
                                            '下限チェック
                                            Return numRow.ToString & "行目のカーブデータの" & Param5(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & Param5(iCol - 2) & "には0以上を入力して下さい。"
                                        End If
                                    ElseIf iCol = iColDv Then
                                        If 0 > iCurve Then
                                            '下限チェック
                                            If .iType <= 31 Then
                                                Return numRow.ToString & "行目のラインデータの" & Param5(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & Param5(iCol - 2) & "には0以上を入力して下さい。"
                                            Else
                                                Return numRow.ToString & "行目のラインデータの" & Param6(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & Param6(iCol - 2) & "には0以上を入力して下さい。"
                                            End If
                                        End If
                                    Else
                                        If 0 >= iCurve Then
                                            '下限チェック
                                            Return numRow.ToString & "行目のカーブデータの" & Param1(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & Param1(iCol - 2) & "には0より大きい値を入力して下さい。"
                                        End If
                                    End If
                                Else
                                    '実数
                                    If Not Double.TryParse(str(iCol), dParam) Then
                                        Select Case .iType
                                            Case 30, 31
                                                Return numRow.ToString & "行目のカーブデータの" & Param5(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & Param5(iCol - 2) & "には実数を入力して下さい。"
                                            Case 32
                                                Return numRow.ToString & "行目のカーブデータの" & Param6(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & Param6(iCol - 2) & "には実数を入力して下さい。"
                                            Case 33, 34
                                                Return numRow.ToString & "行目のカーブデータの" & Param7(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & Param7(iCol - 2) & "には実数を入力して下さい。"
                                            Case 35
                                                Return numRow.ToString & "行目のカーブデータの" & Param8(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & Param8(iCol - 2) & "には実数を入力して下さい。"
                                        End Select
                                    End If
                                End If
                                ' Triples are staged in dParam1 to dParam3 instead of being
                                ' written to the record directly.
                                Select Case iCol
                                    Case 2
                                        .pid = iCurve
                                    Case 3
                                        dParam1(0) = dParam
                                    Case 4
                                        dParam1(1) = dParam
                                    Case 5
                                        dParam1(2) = dParam
                                    Case 6
                                        dParam2(0) = dParam
                                    Case 7
                                        dParam2(1) = dParam
                                    Case 8
                                        dParam2(2) = dParam
                                End Select
                                Select Case .iType
                                    Case 30, 31
                                        Select Case iCol
                                            Case 9
                                                dParam3(0) = dParam
                                            Case 10
                                                dParam3(1) = dParam
                                            Case 11
                                                dParam3(2) = dParam
                                        End Select
                                    Case 32
                                        If iCol = 9 Then
                                            .Rad = dParam
                                        End If
                                    Case 33, 34
                                        If iCol = 9 Then
                                            .Ang = dParam
                                        End If
                                    Case 35
                                        If iCol = 9 Then
                                            .Leng = dParam
                                        End If
                                End Select
                        End Select
                        ' Shared by both families: with iColDv 6, cell 6 is the division count
                        ' from iCurve and cells 7, 8, 9 are x, y, z from dParam; with iColDv 10
                        ' these are cells 10 to 13. Since iCurve and dParam are reused, this
                        ' relies on the cell having just been parsed above.
                        Select Case iCol - iColDv
                            Case 0
                                .dv = iCurve
                            Case 1
                                .x = dParam
                            Case 2
                                .y = dParam
                            Case 3
                                .z = dParam
                        End Select
                    Else
                        ' 未入力は直前データを使用
                        Select Case .iType
                            ' A blank is refused when no earlier record since the last reset
                            ' supplied that field; these checks cover point, triple and scalar
                            ' cells, but not cell 2 or the division count, x, y and z.
                            Case 20 To 25
                                If iCol > 2 AndAlso iCol <= 5 Then
                                    Select Case .iType
                                        Case 20, 21
                                            ' For 20/21 all of cells 3 to 5 are checked against
                                            ' ID3; ID3 is always set together with ID2, so a
                                            ' non-zero ID3 also guarantees the ID2 record used for
                                            ' cells 3 and 4.
                                            If ID3 = 0 Then
                                                Return numRow.ToString & "行目のカーブデータの" & Param1(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & "最初の" & Param1(iCol - 2) & "は入力して下さい。"
                                            End If
                                        Case 22 To 25
                                            If iCol > 2 AndAlso iCol <= 4 Then
                                                If ID2 = 0 Then
                                                    Return numRow.ToString & "行目のカーブデータの" & Param2(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & "最初の" & Param2(iCol - 2) & "は入力して下さい。"
                                                End If
                                            ElseIf iCol = 5 Then
                                                Select Case .iType
                                                    Case 22
                                                        If ID7 = 0 Then
                                                            Return numRow.ToString & "行目のカーブデータの" & Param2(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & "最初の" & Param2(iCol - 2) & "は入力して下さい。"
                                                        End If
                                                    Case 23, 24
                                                        If ID6 = 0 Then
                                                            Return numRow.ToString & "行目のカーブデータの" & Param3(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & "最初の" & Param3(iCol - 2) & "は入力して下さい。"
                                                        End If
                                                    Case 25
                                                        If ID8 = 0 Then
                                                            Return numRow.ToString & "行目のカーブデータの" & Param4(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & "最初の" & Param4(iCol - 2) & "は入力して下さい。"
                                                        End If
                                                End Select
                                            End If
                                    End Select
                                End If
                                ' Points 1 and 2 come from the latest point-form record of any of
                                ' 20 to 25, point 3 only from the latest 20/21, the scalar from
                                ' the latest record of the same scalar kind, and pid from the
                                ' latest record of any type.
                                Select Case iCol
                                    Case 2
                                        .pid = Gm(ID1).pid
                                    Case 3
                                        .p1 = Gm(ID2).p1
                                    Case 4
                                        .p2 = Gm(ID2).p2
                                    Case 5
                                        Select Case .iType
                                            Case 20, 21
                                                .p3 = Gm(ID3).p3
                                            Case 22
                                                .Rad = Gm(ID7).Rad
                                            Case 23, 24
                                                .Ang = Gm(ID6).Ang
                                            Case 25
                                                .Leng = Gm(ID8).Leng
                                        End Select
                                End Select
                            Case 30 To 35
                                Select Case .iType
                                    Case 30, 31
                                        ' For 30/31 every cell 3 to 11 is checked against ID5; ID5
                                        ' is set together with ID4, so this also covers the first
                                        ' two triples copied from ID4.
                                        If iCol > 2 AndAlso iCol <= 11 AndAlso ID5 = 0 Then
                                            Return numRow.ToString & "行目のカーブデータの" & Param5(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & "最初の" & Param5(iCol - 2) & "は入力して下さい。"
                                        End If
                                    Case 32 To 35
                                        ' For 32 to 35, cells 3 to 8 need an earlier
                                        ' coordinate-form record and cell 9 needs one of the same
                                        ' scalar kind; ID6, ID7 and ID8 are shared with the point
                                        ' forms, so a radius given on a type 22 row can fill a
                                        ' blank on a type 32 row.
                                        If iCol > 2 AndAlso iCol <= 8 Then
                                            If ID4 = 0 Then
                                                Return numRow.ToString & "行目のカーブデータの" & Param6(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & "最初の" & Param6(iCol - 2) & "は入力して下さい。"
                                            End If
                                        ElseIf iCol = 9 Then
                                            Select Case .iType
                                                Case 32
                                                    If ID7 = 0 Then
                                                        Return numRow.ToString & "行目のカーブデータの" & Param6(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & "最初の" & Param6(iCol - 2) & "は入力して下さい。"
                                                    End If
                                                Case 33, 34
                                                    If ID6 = 0 Then
                                                        Return numRow.ToString & "行目のカーブデータの" & Param7(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & "最初の" & Param7(iCol - 2) & "は入力して下さい。"
                                                    End If
                                                Case 35
                                                    If ID8 = 0 Then
                                                        Return numRow.ToString & "行目のカーブデータの" & Param8(iCol - 2) & "をチェックして下さい。" & ControlChars.Lf & "最初の" & Param8(iCol - 2) & "は入力して下さい。"
                                                    End If
                                            End Select
                                        End If
                                End Select
                                ' The first two triples come from the latest record of any of 30
                                ' to 35, which may be newer than the ID5 record supplying the
                                ' third. Example: rows of type 30, then 32, then a 31 with blanks
                                ' take triples 1 and 2 from the 32 row and triple 3 from the 30
                                ' row.
                                Select Case iCol
                                    Case 2
                                        .pid = Gm(ID1).pid
                                    Case 3
                                        dParam1(0) = Gm(ID4).c1(0)
                                    Case 4
                                        dParam1(1) = Gm(ID4).c1(1)
                                    Case 5
                                        dParam1(2) = Gm(ID4).c1(2)
                                    Case 6
                                        dParam2(0) = Gm(ID4).c2(0)
                                    Case 7
                                        dParam2(1) = Gm(ID4).c2(1)
                                    Case 8
                                        dParam2(2) = Gm(ID4).c2(2)
                                End Select
                                Select Case .iType
                                    Case 30, 31
                                        Select Case iCol
                                            Case 9
                                                dParam3(0) = Gm(ID5).c3(0)
                                            Case 10
                                                dParam3(1) = Gm(ID5).c3(1)
                                            Case 11
                                                dParam3(2) = Gm(ID5).c3(2)
                                        End Select
                                    Case 32
                                        If iCol = 9 Then
                                            .Rad = Gm(ID7).Rad
                                        End If
                                    Case 33, 34
                                        If iCol = 9 Then
                                            .Ang = Gm(ID6).Ang
                                        End If
                                    Case 35
                                        If iCol = 9 Then
                                            .Leng = Gm(ID8).Leng
                                        End If
                                End Select
                        End Select
                        ' Division count and x, y, z blanks copy from ID1, the record stored just
                        ' before this one, whichever family it belongs to.
                        Select Case iCol - iColDv
                            Case 0
                                .dv = Gm(ID1).dv
                            Case 1
                                .x = Gm(ID1).x
                            Case 2
                                .y = Gm(ID1).y
                            Case 3
                                .z = Gm(ID1).z
                        End Select
                    End If
                Next
            End With

            ' 直前データの退避
            ID1 = num.Geometry
            ' ID1 now points at this record; these indexes change only after the whole row has
            ' passed, so blanks in a row inherit from earlier rows, never from the same row, and a
            ' row that returns an error moves no index.
            With Gm(num.Geometry)
                Select Case .iType
                    Case 20, 21
                        ' ポイント3点
                        ID3 = num.Geometry
                        ID2 = num.Geometry

                    Case 22 To 25
                        ' ポイント + 半径
                        ID2 = num.Geometry

                    Case 30, 31
                        ' x,y,z * 3
                        ID5 = num.Geometry
                        ID4 = num.Geometry
                        ' The staged arrays are attached by reference; no later call touches them
                        ' because each call allocates its own.
                        .c1 = dParam1
                        .c2 = dParam2
                        .c3 = dParam3

                    Case 32 To 35
                        ' x,y,z * 2
                        ID4 = num.Geometry
                        .c1 = dParam1
                        .c2 = dParam2

                End Select
                ' The scalar indexes are shared across families: 22 and 32 set the radius index,
                ' 23, 24, 33 and 34 the angle index, 25 and 35 the length index.
                Select Case .iType
                    Case 22, 32
                        ID7 = num.Geometry
                    Case 23, 24, 33, 34
                        ID6 = num.Geometry
                    Case 25, 35
                        ID8 = num.Geometry
                End Select
                ' An empty string tells the caller the row was accepted.
                Return ""
            End With

        Catch ex As Exception
            ' Any exception, including one from a cell-0 value too short for Substring, is turned
            ' into a message with the row number, the exception text and its stack trace, so the
            ' caller only ever gets a string back.
            Return "｢カーブ｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & ControlChars.Lf & ex.Message & ControlChars.Lf & ex.StackTrace
        End Try

    End Function


End Module
