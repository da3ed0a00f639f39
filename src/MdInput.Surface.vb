Partial Module MdInput
    Private flagCurvePoint, flagCurveLine, flagSurfaceAngle, flagSurfaceCylinder, flagSurfacePipe, flagSurfaceSpherePt, flagSurfaceEdge, flagSurfaceRuled, flagSurfaceSweptPl, flagSurfaceSphere As Integer
    Public Function GetFileSurface(ByVal numRow As Object, ByVal str As Object, ByRef FlagCrear As Object) As String
        Try
            Dim kwd1() As String = {"pid", "カーブ1", "カーブ2", "カーブ3", "カーブ4"}
            Dim kwd2() As String = {"pid", "ポイント1", "ポイント2", "ポイント3"}
            Dim kwd3() As String = {"pid", "座標系", "基点座標X", "基点座標Y", "基点座標Z", "先端座標X", "先端座標Y", "先端座標Z", "カーブ1", "カーブ2", "カーブ3"}
            Dim kwd4() As String = {"pid", "角度", "座標系", "基点座標X", "基点座標Y", "基点座標Z", "先端座標X", "先端座標Y", "先端座標Z", "カーブ1"}
            Dim kwd5() As String = {"pid", "幅", "高さ", "ポイント1", "ポイント2", "ポイント3"}
            Dim kwd6() As String = {"pid", "下面半径", "上面半径", "座標系", "基点座標X", "基点座標Y", "基点座標Z", "先端座標X", "先端座標Y", "先端座標Z", "サーフェイス開始座標X", "サーフェイス開始座標Y", "サーフェイス開始座標Z", "サーフェイス先端座標X", "サーフェイス先端座標Y", "サーフェイス先端座標Z"}
            Dim kwd7() As String = {"pid", "半径", "座標系", "球の中心座標X", "球の中心座標Y", "球の中心座標Z", "球の極座標X", "球の極座標Y", "球の極座標Z", "サーフェイス先端座標X", "サーフェイス先端座標Y", "サーフェイス先端座標Z"}
            Dim kwd8() As String = {"pid", "X座標値1", "Y座標値1", "Z座標値1", "X座標値2", "Y座標値2", "Z座標値2", "X座標値3", "Y座標値3", "Z座標値3"}

            Dim kwd() As String
            ' actData first holds the id, then is reused for every integer cell. After a failed
            ' Integer.TryParse it holds 0.
            Dim actData As Integer
            Dim flagLid As Integer = 0
            Dim flagLid2 As Integer = 0
            Dim flagC1(2) As Double
            Dim flagC2(2) As Double
            Dim flagC3(2) As Double
            Dim flagC4(2) As Double
            Dim C1(2) As Double
            Dim C2(2) As Double
            Dim C3(2) As Double
            Dim C4(2) As Double

            ' A true FlagCrear clears the index of the last stored row of each kind, so nothing
            ' read before the reset is inherited. It is ByRef and set to False so that following
            ' rows keep inheriting.
            If FlagCrear Then
                flagCurvePoint = 0
                flagCurveLine = 0
                flagSurfaceAngle = 0
                flagSurfaceCylinder = 0
                flagSurfacePipe = 0
                flagSurfaceSpherePt = 0
                flagSurfaceEdge = 0
                flagSurfaceRuled = 0
                flagSurfaceSweptPl = 0
                flagSurfaceSphere = 0
                FlagCrear = False
            End If

            ' Pads the row to at least 21 cells (indexes 0 to 20) with empty strings, so every
            ' column index used below exists. A 5-cell row gains indexes 5 to 20. Rows already
            ' longer are left as they are.
            For i As Integer = str.Length To 20
                ReDim Preserve str(i)
                str(i) = ""
            Next

            ' Column 0 holds the type code, column 1 the id and column 2 the pid. Kind-specific
            ' fields start at column 3, and kwd(j - 2) names the field in column j.
            If Integer.TryParse(str(1), actData) Then
                ' The checks run in this order: table full, id above 99999, id below 1, id already
                ' used. A nonzero InIdx entry means the id already points at a stored entry.
                If num.Geometry = 99999 Then
                    GetFileSurface = numRow.ToString & "行目のサーフェイスデータをチェックして下さい。" & Chr(10) & "サーフェイスデータ数が制限" & 99999 & "を超えています。"
                    Exit Function
                ElseIf actData > 99999 Then
                    ' An id of exactly 99999 passes this test and 100000 is refused. Zero and
                    ' negative ids are caught by the next test, so only ids from 1 to 99999 can
                    ' reach the duplicate check.
                    GetFileSurface = numRow.ToString & "行目のサーフェイスデータのIDをチェックして下さい。" & Chr(10) & "idが制限" & 99999 & "を超えています。"
                    Exit Function
                ElseIf actData <= 0 Then
                    GetFileSurface = numRow.ToString & "行目のサーフェイスデータのIDをチェックして下さい。" & Chr(10) & "idには1以上を入力して下さい。"
                    Exit Function
                ElseIf InIdx(actData).Gm <> 0 Then
                    ' A duplicate id is refused before any entry is claimed, so the earlier row
                    ' that owns the id keeps its entry and its InIdx link unchanged.
                    GetFileSurface = numRow.ToString & "行目のサーフェイスデータのIDをチェックして下さい。" & Chr(10) & "idが重複しています。"
                    Exit Function
                Else
                    ' num.Geometry is both the number of stored entries and the index of the entry
                    ' this call fills. Everything below relies on that, including a blank pid,
                    ' which is copied from index num.Geometry - 1.
                    num.Geometry += 1
                    With Gm(num.Geometry)
                        ' .Type keeps the whole upper-cased and trimmed code, prefix included.
                        ' Only the switch below looks past the first two characters.
                        .Type = str(0).toUpper.Trim
                        ' The kind is chosen by the code after its first two characters, compared
                        ' after ToUpper and Trim. A code shorter than two characters makes
                        ' Substring throw, and the Catch turns that into the general message.
                        Select Case .Type.Substring(2, .Type.Length - 2)
                            ' For example, a code of " xxbc" becomes "XXBC", the switch sees "BC",
                            ' and the row is read as kind 80 with the kwd1 names. Kinds 80, 82,
                            ' 83, 100, 101, 102 and 105 all use kwd1, so their messages name
                            ' columns with the same words.
                            Case "BC"
                                .iType = 80
                                kwd = kwd1
                            Case "BP"
                                .iType = 81
                                kwd = kwd2
                            Case "BN"
                                .iType = 91
                                ' BN and NP share kwd8 although their columns differ. Kind 91
                                ' reads coordinates from column 3, while kind 126 reads width and
                                ' height in columns 3 and 4 first, so a 126 message names a column
                                ' by the kwd8 entry at that position.
                                kwd = kwd8
                            Case "BS"
                                .iType = 82
                                kwd = kwd1
                            Case "BA"
                                .iType = 83
                                kwd = kwd1
                            Case "C4"
                                .iType = 100
                                kwd = kwd1
                            Case "AC"
                                .iType = 101
                                kwd = kwd1
                            Case "RU"
                                .iType = 102
                                kwd = kwd1
                            Case "EX"
                                .iType = 103
                                ' EX and ER get their own name lists because their
                                ' coordinate-system and coordinate columns come before the curve
                                ' ids. ER has one extra leading angle column, so every later
                                ' column sits one place to the right of EX.
                                kwd = kwd3
                            Case "ER"
                                .iType = 104
                                kwd = kwd4
                            Case "SW"
                                .iType = 105
                                kwd = kwd1
                            Case "PP"
                                .iType = 106
                                kwd = kwd5
                            Case "CY"
                                .iType = 107
                                kwd = kwd6
                            Case "SP"
                                .iType = 108
                                kwd = kwd7
                            Case "NP"
                                .iType = 126
                                kwd = kwd8
                            Case Else
                                ' An unknown code returns here. The message quotes the cell as it
                                ' was typed, before ToUpper and Trim were applied.
                                GetFileSurface = numRow.ToString & "行目のサーフェイスデータをチェックして下さい。" & Chr(10) & "最初の文字の" & str(0) & "は使用出ません。"
                                Exit Function
                        End Select
                        ' The id is written into InIdx only after the type code has been accepted.
                        .id = actData
                        ' From here on InIdx(id).Gm points at the new entry, so any later row that
                        ' reuses this id fails the duplicate check above.
                        InIdx(actData).Gm = num.Geometry
                    End With
                End If
            Else
                ' A non-integer id returns before any entry is claimed, so num.Geometry and InIdx
                ' are left as they were.
                GetFileSurface = numRow.ToString & "行目のサーフェイスデータのIDをチェックして下さい。" & Chr(10) & "idには整数を入力して下さい。"
                Exit Function
            End If

            ' Every field set in the loop and in the closing switch goes to the entry claimed
            ' above. pid, iRota, Ang, Width, Hei, Rad and RadT are written as soon as they are
            ' read. Ids, division counts and coordinate triples stay in locals until the whole row
            ' has been checked.
            With Gm(num.Geometry)
                ' lid counts the ids of the first list, or the points for kind 91. lid2 counts the
                ' second list of kind 105, and dvs counts the division counts. lidAry and lid2Ary
                ' get no elements until their first id is stored.
                Dim lid As Integer = 0
                Dim lid2 As Integer = 0
                Dim dvs As Integer = 0
                Dim lidAry() As Integer
                Dim lid2Ary() As Integer
                ' dvsAry starts with one element. A row with no division counts therefore stores a
                ' one-element array holding 0, and .nDv carries the real count.
                Dim dvsAry(0) As Integer

                ' Columns run from the pid at index 2 to the last cell, and the padding above
                ' guarantees that index 20 exists. Several kinds leave early with Exit For once
                ' they hold the division counts they expect, and kinds 80, 82 and 83 also leave at
                ' a blank cell before END.
                For j As Integer = 2 To str.Length - 1
                    ' Declared inside the loop without an initializer, c keeps its last value
                    ' across iterations. It is read only in cells where Double.TryParse has just
                    ' set it.
                    Dim c As Double
                    Dim flagC As Boolean

                    ' Nonblank cells are parsed and stored. Blank cells go to the Else branch,
                    ' which either refuses a required column, ends the row, inherits a value from
                    ' an earlier row, or skips the cell.
                    If str(j).Trim.Length() <> 0 Then
                        ' flagC picks the parser. True reads the cell as an Integer into actData,
                        ' and False reads it as a Double into c. Each kind below sets which
                        ' columns are integers.
                        flagC = False

                        ' This switch only decides flagC and records END columns; nothing is
                        ' stored yet. Columns a case leaves unmarked keep flagC False and are
                        ' parsed as real numbers, such as columns 3 and 4 of kind 106.
                        Select Case .iType
                            Case 80, 101
                                ' The comparison ignores case and surrounding spaces, so " end"
                                ' also closes the list. If no END appears, every integer cell in
                                ' the row is taken as a curve id.
                                If str(j).trim.toupper = "END" Then
                                    ' Ids start in column 3, so j - 3 is the number of ids before
                                    ' END. END in column 6 leaves three ids and passes. END in
                                    ' column 5 leaves two and is rejected.
                                    If j - 3 < 3 Then
                                        GetFileSurface = numRow.ToString & "行目のサーフェイスデータの" & kwd(j - 2) & "をチェックして下さい。" & Chr(10) & "カーブidは3つ以上入力して下さい。"

                                        Exit Function
                                    Else
                                        ' flagLid records the END column. Integer cells after it
                                        ' are division counts, not curve ids, and the END cell
                                        ' itself is skipped below.
                                        flagLid = j
                                    End If
                                Else
                                    flagC = True
                                End If
                            ' Every cell of these kinds is parsed as an integer. They never set
                            ' flagLid, so for 82 and 83 every integer cell goes to the curve-id
                            ' list, while 81, 100 and 102 split ids from division counts by column
                            ' position.
                            Case 81, 82, 83, 100, 102
                                flagC = True
                            Case 103
                                ' Column 3 (coordinate system) is an integer. Columns 4 to 9 are
                                ' real coordinates. From column 10 on come curve ids closed by
                                ' END, then division counts.
                                If j = 3 Then
                                    flagC = True
                                ElseIf j < 10 Then
                                Else
                                    If str(j).trim.toupper = "END" Then
                                        If j - 3 < 3 Then
                                            GetFileSurface = numRow.ToString & "行目のサーフェイスデータの" & kwd(j - 2) & "をチェックして下さい。" & Chr(10) & "カーブidは3つ以上入力して下さい。"
                                            Exit Function

                                        Else
                                            flagLid = j
                                        End If
                                    Else
                                        flagC = True
                                    End If
                                End If
                            Case 104
                                ' Column 3 (angle) is real and column 4 (coordinate system) is an
                                ' integer. Columns 5 to 10 are coordinates. Curve ids start at
                                ' column 11.
                                If j = 4 Then
                                    flagC = True
                                ElseIf j < 11 Then

                                Else
                                    If str(j).trim.toupper = "END" Then
                                        If j - 3 < 3 Then
                                            GetFileSurface = numRow.ToString & "行目のサーフェイスデータの" & kwd(j - 2) & "をチェックして下さい。" & Chr(10) & "カーブidは3つ以上入力して下さい。"
                                            Exit Function

                                        Else
                                            flagLid = j
                                        End If
                                    Else
                                        flagC = True
                                    End If
                                End If
                            Case 105
                                ' The first END closes the section-curve list and the second
                                ' closes the path-curve list. Cells after the second END are
                                ' division counts.
                                If str(j).trim.toupper = "END" Then
                                    ' The first END must follow at least one id. END in column 3
                                    ' is refused, and END in column 4 leaves one section curve and
                                    ' is accepted.
                                    If flagLid = 0 Then
                                        If j - 3 < 1 Then
                                            GetFileSurface = numRow.ToString & "行目のサーフェイスデータの" & kwd(j - 2) & "をチェックして下さい。" & Chr(10) & "断面を構成するカーブidは1つ以上入力して下さい。"
                                            Exit Function

                                        Else
                                            flagLid = j
                                        End If
                                    Else
                                        ' An END directly after the first leaves no path ids. That
                                        ' row passes here and is refused after the loop, where
                                        ' lid2 = 0 is tested.
                                        If flagLid2 = 0 Then
                                            If j - flagLid < 1 Then
                                                GetFileSurface = numRow.ToString & "行目のサーフェイスデータの" & kwd(j - 2) & "をチェックして下さい。" & Chr(10) & "パスカーブidは1つ以上入力して下さい。"
                                                Exit Function

                                            Else
                                                flagLid2 = j
                                            End If
                                        End If
                                    End If
                                Else
                                    flagC = True
                                End If
                            Case 106
                                ' Columns 3 and 4 (width and height) are real. Every column from 5
                                ' on is an integer.
                                If j >= 5 Then
                                    flagC = True
                                End If
                            Case 107
                                ' Columns 3 and 4 (radii) are real and column 5 is an integer.
                                ' Columns 6 to 17 are coordinates, and integer division counts
                                ' start at column 18.
                                If j = 5 Then
                                    flagC = True
                                ElseIf j >= 18 Then
                                    flagC = True
                                End If
                            Case 108
                                ' Column 3 (radius) is real and column 4 is an integer. Columns 5
                                ' to 16 are coordinates, and division counts start at column 17.
                                If j = 4 Then
                                    flagC = True
                                ElseIf j >= 17 Then
                                    flagC = True
                                End If
                            Case 91
                                ' Columns 3 to 14 are real coordinates. Integer division counts
                                ' start at column 15.
                                If j >= 15 Then
                                    flagC = True
                                End If
                            Case 126
                                ' Columns 3 and 4 and the coordinates in columns 5 to 13 are real.
                                ' Division counts start at column 14.
                                If j >= 14 Then
                                    flagC = True
                                End If
                        End Select
                        ' Column 2 is the pid for every kind, so it is always read as an integer,
                        ' whatever the case above chose.
                        If j = 2 Then
                            flagC = True
                        End If
                        ' END cells recorded in flagLid or flagLid2 are neither parsed nor stored. Any
                        ' other END in an integer column reads as 0, which the point kinds skip.
                        If flagLid = j Then
                        ElseIf flagLid2 = j Then
                        Else
                            If flagC = True Then
                                ' On success actData holds the value. On a tolerated failure,
                                ' which is an END outside flagLid and flagLid2, it holds 0, and
                                ' the storage step below handles the cell as the value 0.
                                If Integer.TryParse(str(j), actData) Then
                                ElseIf j = 2 OrElse str(j).Trim.ToUpper <> "END" Then
                                    ' For columns past the end of kwd the message says "id"
                                    ' instead of a field name. For kind 80, column 7 gives j - 2 =
                                    ' 5, which equals the length of kwd1, so "id" is used.
                                    GetFileSurface = numRow.ToString & "行目のサーフェイスデータの" & If(j - 2 < kwd.Length, kwd(j - 2), "id") & "をチェックして下さい。" & Chr(10) & "idには整数を入力して下さい。"
                                    Exit Function
                                End If
                            Else
                                ' Double.TryParse without a format provider uses the current
                                ' culture, so the decimal separator it accepts follows the
                                ' settings of the machine running the code.
                                If Double.TryParse(str(j), c) = False Then
                                    Select Case .iType
                                        Case 103, 104, 106, 107, 108
                                            GetFileSurface = numRow.ToString & "行目のサーフェイスデータの" & kwd(j - 2) & "をチェックして下さい。" & Chr(10) & kwd(j - 2) & "には実数を入力して下さい。"
                                            Exit Function
                                        Case Else
                                            GetFileSurface = numRow.ToString & "行目のサーフェイスデータの" & kwd(j - 2) & "をチェックして下さい。" & Chr(10) & kwd(j - 2) & "には実数を入力して下さい。"
                                            Exit Function
                                    End Select
                                End If
                            End If
                            ' The pid may be 0, unlike the id, which must be at least 1.
                            If j = 2 Then
                                If actData < 0 Then
                                    ' kwd1(0) is "pid", and every kwd array starts with "pid", so
                                    ' using kwd1 here gives the same name whatever the kind.
                                    GetFileSurface = numRow.ToString & "行目のサーフェイスデータの" & kwd1(j - 2) & "をチェックして下さい。" & Chr(10) & kwd1(j - 2) & "には0以上を入力して下さい。"
                                    Exit Function
                                Else
                                    ' Only a nonblank pid is written here. A blank pid is handled
                                    ' in the blank branch, which copies it from the previous
                                    ' entry.
                                    .pid = actData
                                End If
                            Else

                                ' The value is routed by kind and column. Real cells use c and
                                ' integer cells use actData, and each case decides whether the
                                ' value is an id, a division count, a scalar field or one
                                ' coordinate of a triple.
                                Select Case .iType
                                    Case 92, 93, 94, 95, 96, 97, 98, 99
                                    Case 80, 82, 83, 101
                                        ' Before END the integer is a curve id appended to lidAry.
                                        ' After END it is a division count appended to dvsAry.
                                        If flagLid = 0 Then
                                            ' The test runs before storing. With 98 ids already
                                            ' stored, lid + 1 equals 99 and the next id is
                                            ' refused, so at most 98 ids are kept.
                                            If lid + 1 = 99 Then
                                                If .iType <> 1 Then
                                                    GetFileSurface = numRow.ToString & "行目のサーフェイスデータのカーブid: " & (lid + 1).ToString & "をチェックして下さい。" & Chr(10) & "カーブidは最大" & 99 & "までしか入力できません。"
                                                    Exit Function
                                                ElseIf .iType = 1 Then
                                                    GetFileSurface = numRow.ToString & "行目のサーフェイスデータのソリッドid:" & (lid + 1).ToString & "をチェックして下さい。" & Chr(10) & "カーブidは最大" & 99 & "までしか入力できません。"
                                                    Exit Function
                                                End If
                                            End If
                                            If dvs + 1 = 99 Then
                                                GetFileSurface = numRow.ToString & "行目のサーフェイスデータの分割数をチェックして下さい。" & Chr(10) & "入力数が最大数の" & 99 & "を超えています。"
                                                Exit Function
                                            End If
                                            ' Arrays grow one element at a time, and lid is both
                                            ' the count so far and the next free index.
                                            ReDim Preserve lidAry(lid)
                                            lidAry(lid) = actData
                                            lid += 1
                                        Else
                                            ' After END a division count of 0 is accepted and
                                            ' stored, unlike kinds 81 and 100, which skip zero
                                            ' cells.
                                            If actData < 0 Then
                                                GetFileSurface = numRow.ToString & "行目のーフェイスデータの分割数をチェックして下さい。" & Chr(10) & "分割数には0以上を入力して下さい。"
                                                Exit Function
                                            Else
                                                ReDim Preserve dvsAry(dvs)
                                                dvsAry(dvs) = actData
                                                dvs += 1
                                            End If
                                        End If
                                        Exit Select
                                    Case 81, 100
                                        ' For these kinds a zero cell is skipped, but the column
                                        ' still advances. A zero in a point column leaves one
                                        ' fewer point id, and a zero division count is not stored.
                                        If actData = 0 Then

                                        ElseIf j - 3 < 4 Then
                                            ' Columns 3 to 6 (j - 3 below 4) hold ids, so at most
                                            ' four are kept. From column 7 on the integers are
                                            ' division counts.
                                            ReDim Preserve lidAry(lid)
                                            lidAry(lid) = actData
                                            lid += 1

                                        Else
                                            If actData < 0 Then
                                                GetFileSurface = numRow.ToString & "行目のーフェイスデータの分割数をチェックして下さい。" & Chr(10) & "分割数には0以上を入力して下さい。"
                                                Exit Function
                                            Else
                                                If dvs + 1 = 99 Then
                                                    GetFileSurface = numRow.ToString & "行目のサーフェイスデータの分割数をチェックして下さい。" & Chr(10) & "入力数が4つを超えています。"
                                                    Exit Function
                                                Else
                                                    ReDim Preserve dvsAry(dvs)
                                                    dvsAry(dvs) = actData
                                                    dvs += 1
                                                    ' One division count is read per point id, and
                                                    ' reading stops when the two counts match. Points in
                                                    ' columns 3, 4 and 5 with 0 in column 6 give lid 3,
                                                    ' so divisions in columns 7, 8 and 9 end the row.
                                                    If dvs = lid Then
                                                        Exit For
                                                    Else

                                                    End If
                                                End If
                                            End If
                                        End If
                                        Exit Select
                                    Case 102
                                        ' Kind 102 takes ids only from columns 3 and 4 (j - 3
                                        ' below 2). A zero in either leaves fewer than two, and
                                        ' the row is then refused after the loop. Division counts
                                        ' from column 5 on have no early stop.
                                        If actData = 0 Then
                                        ElseIf j - 3 < 2 Then
                                            ReDim Preserve lidAry(lid)
                                            lidAry(lid) = actData
                                            lid += 1
                                        Else
                                            If actData < 0 Then
                                                GetFileSurface = numRow.ToString & "行目のーフェイスデータの分割数をチェックして下さい。" & Chr(10) & "分割数には0以上を入力して下さい。"
                                                Exit Function
                                            Else
                                                If dvs + 1 = 99 Then
                                                    GetFileSurface = numRow.ToString & "行目のサーフェイスデータの分割数をチェックして下さい。" & Chr(10) & "入力数が最大数の" & 99 & "を超えています。"
                                                    Exit Function
                                                Else
                                                    ReDim Preserve dvsAry(dvs)
                                                    dvsAry(dvs) = actData
                                                    dvs += 1
                                                End If
                                            End If
                                        End If
                                        Exit Select
                                    Case 103
                                        If j = 3 Then
                                            ' Column 3 of kind 103 is the coordinate-system number
                                            ' and goes straight to iRota.
                                            .iRota = actData
                                        Else
                                            ' flagC is False only for the real coordinates in
                                            ' columns 4 to 9. It is True for the ids and division
                                            ' counts from column 10 on.
                                            If flagC = False Then
                                                ' Columns 4 to 9 fill two triples. (j - 4) \ 3 picks
                                                ' C1 or C2, and (j - 4) Mod 3 picks X, Y or Z.
                                                ' Column 8 gives 4 \ 3 = 1 and 4 Mod 3 = 1, which is
                                                ' the Y of C2.
                                                Select Case (j - 4) \ 3
                                                    Case 0
                                                        C1((j - 4) Mod 3) = c
                                                    Case 1
                                                        C2((j - 4) Mod 3) = c
                                                    Case Else
                                                End Select
                                            Else
                                                If flagLid = 0 Then
                                                    ' As in the other curve lists, this test runs before
                                                    ' storing, so with 98 ids stored the next one is
                                                    ' refused.
                                                    If lid + 1 = 99 Then
                                                        GetFileSurface = numRow.ToString & "行目のサーフェイスデータのカーブid:" & (lid + 1).ToString & "をチェックして下さい。" & Chr(10) & "カーブidは最大" & (99).ToString & "までしか入力できません。"
                                                        Exit Function
                                                    End If
                                                    ReDim Preserve lidAry(lid)
                                                    lidAry(lid) = actData
                                                    lid += 1
                                                Else
                                                    ' A division count after END must be 0 or more. It
                                                    ' is checked against the same 99 budget as the curve
                                                    ' ids.
                                                    If actData < 0 Then
                                                        GetFileSurface = numRow.ToString & "行目のーフェイスデータの分割数をチェックして下さい。" & Chr(10) & "分割数には0以上を入力して下さい。"
                                                        Exit Function
                                                    Else
                                                        If dvs + 1 = 99 Then
                                                            GetFileSurface = numRow.ToString & "行目のサーフェイスデータの分割数をチェックして下さい。" & Chr(10) & "入力数が最大数の" & 99 & "を超えています。"
                                                            Exit Function
                                                        End If
                                                        ReDim Preserve dvsAry(dvs)
                                                        dvsAry(dvs) = actData
                                                        dvs += 1
                                                    End If
                                                End If
                                            End If
                                        End If
                                        Exit Select
                                    Case 104
                                        If j = 3 Then
                                            ' A zero angle is rejected. Any other value, negative
                                            ' ones included, is kept.
                                            If c = 0 Then
                                                GetFileSurface = numRow.ToString & "行目のサーフェイスデータの角度をチェックして下さい。" & Chr(10) & "角度には0以外を入力して下さい。"
                                                Exit Function
                                            Else
                                                .Ang = c
                                            End If
                                        ElseIf j = 4 Then
                                            ' Column 4 of kind 104 is the coordinate system,
                                            ' stored as an integer in iRota.
                                            .iRota = actData
                                        Else
                                            ' flagC is False only for the coordinates in columns 5
                                            ' to 10. Integers from column 11 on are curve ids
                                            ' until END, then division counts.
                                            If flagC = False Then
                                                ' The angle shifts the coordinates one column right
                                                ' of kind 103. Column 9 gives (9 - 5) \ 3 = 1 and 4
                                                ' Mod 3 = 1, which is the Y of C2.
                                                Select Case (j - 5) \ 3
                                                    Case 0
                                                        C1((j - 5) Mod 3) = c
                                                    Case 1
                                                        C2((j - 5) Mod 3) = c
                                                    Case Else
                                                End Select
                                            Else
                                                If flagLid = 0 Then
                                                    If lid + 1 = 99 Then
                                                        GetFileSurface = numRow.ToString & "行目のサーフェイスデータのカーブid:" & (lid + 1).ToString & "をチェックして下さい。" & Chr(10) & "カーブidは最大" & 99 & "までしか入力できません。"
                                                        Exit Function
                                                    End If
                                                    ReDim Preserve lidAry(lid)
                                                    lidAry(lid) = actData
                                                    lid += 1
                                                Else
                                                    If actData < 0 Then
                                                        GetFileSurface = numRow.ToString & "行目のーフェイスデータの分割数をチェックして下さい。" & Chr(10) & "分割数には0以上を入力して下さい。"
                                                        Exit Function
                                                    Else
                                                        If dvs + 1 = 99 Then
                                                            GetFileSurface = numRow.ToString & "行目のサーフェイスデータの分割数をチェックして下さい。" & Chr(10) & "入力数が最大数の" & 99 & "を超えています。"
                                                            Exit Function
                                                        End If
                                                        ReDim Preserve dvsAry(dvs)
                                                        dvsAry(dvs) = actData
                                                        dvs += 1
                                                    End If
                                                End If
                                            End If
                                        End If
                                        Exit Select
                                    Case 105
                                        ' Before the first END the ids are section curves, kept in
                                        ' lidAry and counted by lid.
                                        If flagLid = 0 Then
                                            If lid + 1 = 99 Then
                                                GetFileSurface = numRow.ToString & "行目のサーフェイスデータの断面を構成するカーブid:" & (lid + 1).ToString & "をチェックして下さい。" & Chr(10) & "カーブidは最大" & 99 & "までしか入力できません。"
                                                Exit Function
                                            End If
                                            ReDim Preserve lidAry(lid)
                                            lidAry(lid) = actData
                                            lid += 1
                                        Else
                                            ' Between the two ENDs the ids are path curves, kept
                                            ' in lid2Ary and counted by lid2.
                                            If flagLid2 = 0 Then
                                                ' The budget counts both id lists plus the two END
                                                ' cells. With 40 section curves the check fires once
                                                ' 57 path ids are stored, since 40 + 57 + 2 = 99, so
                                                ' at most 99 - 40 - 2 = 57 path curves fit.
                                                If lid + lid2 + 2 = 99 Then
                                                    GetFileSurface = numRow.ToString & "行目のサーフェイスデータのパスカーブid:" & (lid2 + 1).ToString & "をチェックして下さい。" & Chr(10) & "カーブidは最大(" & 99 & "－ 断面を構成するカーブid －2)までしか入力できません。"
                                                    Exit Function
                                                End If
                                                ReDim Preserve lid2Ary(lid2)
                                                lid2Ary(lid2) = actData
                                                lid2 += 1
                                            Else
                                                ' After the second END the integers are division
                                                ' counts. Negative ones are refused and the 99th is
                                                ' refused.
                                                If actData < 0 Then
                                                    GetFileSurface = numRow.ToString & "行目のーフェイスデータの分割数をチェックして下さい。" & Chr(10) & "分割数には0以上を入力して下さい。"
                                                    Exit Function
                                                Else
                                                    If dvs + 1 = 99 Then
                                                        GetFileSurface = numRow.ToString & "行目のサーフェイスデータの分割数をチェックして下さい。" & Chr(10) & "入力数が最大数の" & 99 & "を超えています。"
                                                        Exit Function
                                                    Else
                                                        ReDim Preserve dvsAry(dvs)
                                                        dvsAry(dvs) = actData
                                                        dvs += 1
                                                    End If
                                                End If
                                            End If
                                        End If

                                        Exit Select
                                    Case 106
                                        ' Width and height are real values written straight to the
                                        ' entry. Blank cells in these columns are filled from the
                                        ' last 106 or 126 row instead.
                                        If j = 3 Then
                                            .Width = c
                                        ElseIf j = 4 Then
                                            .Hei = c
                                        ElseIf j < 8 Then
                                            ' Columns 5, 6 and 7 give the three point ids.
                                            ReDim Preserve lidAry(lid)
                                            lidAry(lid) = actData
                                            lid += 1

                                        ElseIf j > 11 Then
                                        Else
                                            ' Columns 8 to 11 hold up to four division counts.
                                            ' Reading stops when the fourth is stored, and cells
                                            ' past column 11 are ignored.
                                            If actData < 0 Then
                                                GetFileSurface = numRow.ToString & "行目のーフェイスデータの分割数をチェックして下さい。" & Chr(10) & "分割数には0以上を入力して下さい。"
                                                Exit Function
                                            Else
                                                ReDim Preserve dvsAry(dvs)
                                                dvsAry(dvs) = actData
                                                dvs += 1
                                                If dvs = 4 Then
                                                    Exit For
                                                End If
                                            End If
                                        End If

                                        Exit Select
                                    Case 107
                                        If j = 3 Then
                                            ' The two radii in columns 3 and 4 are written
                                            ' straight to the entry.
                                            .Rad = c
                                        ElseIf j = 4 Then
                                            .RadT = c
                                        ElseIf j = 5 Then
                                            ' Column 5 is the coordinate system, stored in iRota.
                                            .iRota = actData
                                        Else
                                            If flagC = False Then
                                                ' Columns 6 to 17 fill four triples, C1 to C4.
                                                ' Column 13 gives 7 \ 3 = 2 and 7 Mod 3 = 1, which
                                                ' is the Y of C3.
                                                Select Case (j - 6) \ 3
                                                    Case 0
                                                        C1((j - 6) Mod 3) = c
                                                    Case 1
                                                        C2((j - 6) Mod 3) = c
                                                    Case 2
                                                        C3((j - 6) Mod 3) = c
                                                    Case 3
                                                        C4((j - 6) Mod 3) = c
                                                    Case Else
                                                End Select
                                            Else
                                                ' From column 18 on the integers are division
                                                ' counts. Kind 107 stores no ids, so lid stays 0 for
                                                ' it.
                                                If actData < 0 Then
                                                    GetFileSurface = numRow.ToString & "行目のーフェイスデータの分割数をチェックして下さい。" & Chr(10) & "分割数には0以上を入力して下さい。"
                                                    Exit Function
                                                Else
                                                    ' At most three division counts are accepted. A
                                                    ' fourth returns a message.
                                                    If dvs = 3 Then
                                                        GetFileSurface = numRow.ToString & "行目のサーフェイスデータの分割数をチェックして下さい。" & Chr(10) & "入力数が3つを超えています。"
                                                        Exit Function
                                                    End If
                                                    ReDim Preserve dvsAry(dvs)
                                                    dvsAry(dvs) = actData
                                                    dvs += 1
                                                    If dvs = lid Then
                                                        Exit For
                                                    Else

                                                    End If
                                                End If
                                            End If
                                        End If

                                        Exit Select
                                    Case 108
                                        If j = 3 Then
                                            ' Column 3 is the radius and column 4 the coordinate
                                            ' system, both written straight to the entry.
                                            .Rad = c
                                        ElseIf j = 4 Then
                                            .iRota = actData
                                        Else
                                            If flagC = False Then
                                                ' Columns 5 to 16 fill C1 to C4. Column 16 gives 11
                                                ' \ 3 = 3 and 11 Mod 3 = 2, which is the Z of C4.
                                                Select Case (j - 5) \ 3
                                                    Case 0
                                                        C1((j - 5) Mod 3) = c
                                                    Case 1
                                                        C2((j - 5) Mod 3) = c
                                                    Case 2
                                                        C3((j - 5) Mod 3) = c
                                                    Case 3
                                                        C4((j - 5) Mod 3) = c
                                                    Case Else
                                                End Select
                                            Else
                                                ' Division counts start at column 17 and must be 0
                                                ' or more.
                                                If actData < 0 Then
                                                    GetFileSurface = numRow.ToString & "行目のーフェイスデータの分割数をチェックして下さい。" & Chr(10) & "分割数には0以上を入力して下さい。"
                                                    Exit Function
                                                Else
                                                    ' At most twelve division counts are accepted.
                                                    If dvs = 12 Then
                                                        GetFileSurface = numRow.ToString & "行目のサーフェイスデータの分割数をチェックして下さい。" & Chr(10) & "入力数が12を超えています。"
                                                        Exit Function
                                                    End If
                                                    ReDim Preserve dvsAry(dvs)
                                                    dvsAry(dvs) = actData
                                                    dvs += 1
                                                End If
                                            End If
                                        End If
                                        Exit Select
                                    Case 91
                                        ' flagC is False for columns 3 to 14, so each of those
                                        ' cells is one coordinate. Later integer cells are
                                        ' division counts.
                                        If flagC = False Then
                                            If j - 3 > 11 Then

                                            Else
                                                ' Columns 3 to 14 fill C1 to C4. Column 7 gives 4 \
                                                ' 3 = 1 and 4 Mod 3 = 1, which is the Y of C2.
                                                Select Case (j - 3) \ 3
                                                    Case 0
                                                        C1((j - 3) Mod 3) = c
                                                    Case 1
                                                        C2((j - 3) Mod 3) = c
                                                    Case 2
                                                        C3((j - 3) Mod 3) = c
                                                    Case 3
                                                        C4((j - 3) Mod 3) = c
                                                End Select
                                                ' Here lid counts coordinate points, not curve ids:
                                                ' it becomes the number of triples reached so far. A
                                                ' last coordinate in column 11 gives (11 - 3) \ 3 +
                                                ' 1 = 3 points, so three nonzero division counts are
                                                ' then read.
                                                lid = (j - 3) \ 3 + 1
                                            End If
                                        Else
                                            ' A zero division count is skipped without being
                                            ' counted, so reading goes on until lid nonzero counts
                                            ' are found or the row ends.
                                            If actData = 0 Then

                                            ElseIf actData < 0 Then
                                                GetFileSurface = numRow.ToString & "行目のーフェイスデータの分割数をチェックして下さい。" & Chr(10) & "分割数には0以上を入力して下さい。"
                                                Exit Function
                                            Else
                                                If dvs + 1 = 99 Then
                                                    GetFileSurface = numRow.ToString & "行目のサーフェイスデータの分割数をチェックして下さい。" & Chr(10) & "入力数が4つを超えています。"
                                                    Exit Function
                                                Else
                                                    ReDim Preserve dvsAry(dvs)
                                                    dvsAry(dvs) = actData
                                                    dvs += 1
                                                    ' One division count is read per point. The loop
                                                    ' ends as soon as the count equals the number of
                                                    ' points, so later cells in the row are never looked
                                                    ' at.
                                                    If dvs = lid Then
                                                        Exit For
                                                    Else

                                                    End If
                                                End If
                                            End If
                                        End If
                                        Exit Select
                                    Case 126
                                        If j = 3 Then
                                            ' Width and height for kind 126 come from columns 3
                                            ' and 4, as for kind 106, and blank values are
                                            ' inherited through the same index.
                                            .Width = c
                                        ElseIf j = 4 Then
                                            .Hei = c
                                        Else
                                            If flagC = False Then
                                                ' Only C1 to C3 can be reached, through columns 5 to
                                                ' 13, because from column 14 on cells are read as
                                                ' integers.
                                                Select Case (j - 5) \ 3
                                                    Case 0
                                                        C1((j - 5) Mod 3) = c
                                                    Case 1
                                                        C2((j - 5) Mod 3) = c
                                                    Case 2
                                                        C3((j - 5) Mod 3) = c
                                                    Case 3
                                                        C4((j - 5) Mod 3) = c
                                                    Case Else
                                                End Select
                                            Else
                                                If actData < 0 Then
                                                    GetFileSurface = numRow.ToString & "行目のーフェイスデータの分割数をチェックして下さい。" & Chr(10) & "分割数には0以上を入力して下さい。"
                                                    Exit Function
                                                Else
                                                    ' Reading stops after the fourth division count, so
                                                    ' the limit check below it is reached only through
                                                    ' the loop exit.
                                                    If dvs = 4 Then
                                                        GetFileSurface = numRow.ToString & "行目のサーフェイスデータの分割数をチェックして下さい。" & Chr(10) & "入力数が2つを超えています。"
                                                        Exit Function
                                                    End If
                                                    ReDim Preserve dvsAry(dvs)
                                                    dvsAry(dvs) = actData
                                                    dvs += 1
                                                    ' When the fourth division count is stored the loop
                                                    ' ends, so later cells in the row are never looked
                                                    ' at.
                                                    If dvs = 4 Then
                                                        Exit For
                                                    Else

                                                    End If
                                                End If
                                            End If
                                        End If

                                        Exit Select
                                    Case Else
                                End Select
                            End If
                        End If
                    Else

                        ' For a blank cell, the kind first decides whether this column may be
                        ' blank at all. A required column returns a message naming the field.
                        Select Case .iType
                            Case 80
                                ' Kinds 80, 82 and 83 require only column 3, the first curve id. A
                                ' later blank ends the row instead.
                                If j >= 3 AndAlso j <= 3 Then
                                    GetFileSurface = numRow.ToString & "行目のサーフェイスデータの" & kwd(j - 2) & "をチェックして下さい。" & Chr(10) & "最初の" & kwd(j - 2) & "は入力して下さい。"
                                    Exit Function
                                End If
                            Case 81
                                ' Kinds 81 and 100 require columns 3 to 5, the first three ids. A
                                ' blank column 6 just leaves three ids.
                                If j >= 3 AndAlso j <= 5 Then
                                    GetFileSurface = numRow.ToString & "行目のサーフェイスデータの" & kwd(j - 2) & "をチェックして下さい。" & Chr(10) & "最初の" & kwd(j - 2) & "は入力して下さい。"
                                    Exit Function
                                End If
                            Case 91
                                ' Kind 91 requires columns 3 to 11, the first three points.
                                ' Columns 12 to 14 may be blank, and the fourth point then keeps
                                ' the zeros a new Double array starts with.
                                If j >= 3 AndAlso j <= 11 Then
                                    GetFileSurface = numRow.ToString & "行目のサーフェイスデータの" & kwd(j - 2) & "をチェックして下さい。" & Chr(10) & "最初の" & kwd(j - 2) & "は入力して下さい。"
                                    Exit Function
                                End If
                            Case 82
                                If j >= 3 AndAlso j <= 3 Then
                                    GetFileSurface = numRow.ToString & "行目のサーフェイスデータの" & kwd(j - 2) & "をチェックして下さい。" & Chr(10) & "最初の" & kwd(j - 2) & "は入力して下さい。"
                                    Exit Function
                                End If
                            Case 83
                                If j >= 3 AndAlso j <= 3 Then
                                    GetFileSurface = numRow.ToString & "行目のサーフェイスデータの" & kwd(j - 2) & "をチェックして下さい。" & Chr(10) & "最初の" & kwd(j - 2) & "は入力して下さい。"
                                    Exit Function
                                End If
                            Case 100
                                If j >= 3 AndAlso j <= 5 Then
                                    GetFileSurface = numRow.ToString & "行目のサーフェイスデータの" & kwd(j - 2) & "をチェックして下さい。" & Chr(10) & "最初の" & kwd(j - 2) & "は入力して下さい。"
                                    Exit Function
                                End If
                            Case 101
                                ' Kinds 101 and 102 require columns 3 and 4.
                                If j >= 3 AndAlso j <= 4 Then
                                    GetFileSurface = numRow.ToString & "行目のサーフェイスデータの" & kwd(j - 2) & "をチェックして下さい。" & Chr(10) & "最初の" & kwd(j - 2) & "は入力して下さい。"
                                    Exit Function
                                End If
                            Case 102
                                If j >= 3 AndAlso j <= 4 Then
                                    GetFileSurface = numRow.ToString & "行目のサーフェイスデータの" & kwd(j - 2) & "をチェックして下さい。" & Chr(10) & "最初の" & kwd(j - 2) & "は入力して下さい。"
                                    Exit Function
                                End If
                            Case 103
                                ' For 103, 104 and 107, blank geometry columns are allowed only
                                ' after an earlier row of the same kind has been stored. The
                                ' coordinate-system column may also be blank once any 103, 104,
                                ' 107 or 108 row has set flagCurveLine. The test compares the
                                ' field name text, so editing a kwd entry changes which column is
                                ' exempt.
                                If j >= 3 AndAlso j <= 10 AndAlso flagSurfaceEdge = 0 Then
                                    If flagCurveLine = 0 OrElse kwd(j - 2) <> "座標系" Then
                                        GetFileSurface = numRow.ToString & "行目のサーフェイスデータの" & kwd(j - 2) & "をチェックして下さい。" & Chr(10) & "最初の" & kwd(j - 2) & "は入力して下さい。"
                                        Exit Function
                                    End If
                                End If
                            Case 104
                                If j >= 3 AndAlso j <= 11 AndAlso flagSurfaceRuled = 0 Then
                                    If flagCurveLine = 0 OrElse kwd(j - 2) <> "座標系" Then
                                        GetFileSurface = numRow.ToString & "行目のサーフェイスデータの" & kwd(j - 2) & "をチェックして下さい。" & Chr(10) & "最初の" & kwd(j - 2) & "は入力して下さい。"
                                        Exit Function
                                    End If
                                End If
                            Case 105
                                ' Kind 105 requires columns 3 and 4, the first section curve and
                                ' the cell after it.
                                If j >= 3 AndAlso j <= 4 Then
                                    GetFileSurface = numRow.ToString & "行目のサーフェイスデータの" & kwd(j - 2) & "をチェックして下さい。" & Chr(10) & "最初の" & kwd(j - 2) & "は入力して下さい。"
                                    Exit Function
                                End If
                            Case 106
                                ' Until a row of the same kind exists, every named column from 3
                                ' up to the last kwd entry must be filled. For 106, kwd5 has six
                                ' entries, which covers width, height and the first point.
                                If j >= 3 AndAlso j <= kwd.Length - 1 AndAlso flagSurfaceCylinder = 0 Then
                                    GetFileSurface = numRow.ToString & "行目のサーフェイスデータの" & kwd(j - 2) & "をチェックして下さい。" & Chr(10) & "最初の" & kwd(j - 2) & "は入力して下さい。"
                                    Exit Function
                                End If
                            Case 107
                                ' kwd6 has 16 names, so columns 3 to 15 must be filled until a 107
                                ' row has been stored. The coordinate-system column, column 5, is
                                ' exempt once flagCurveLine is set.
                                If j >= 3 AndAlso j <= kwd.Length - 1 AndAlso flagSurfaceSweptPl = 0 Then
                                    If flagCurveLine = 0 OrElse kwd(j - 2) <> "座標系" Then
                                        GetFileSurface = numRow.ToString & "行目のサーフェイスデータの" & kwd(j - 2) & "をチェックして下さい。" & Chr(10) & "最初の" & kwd(j - 2) & "は入力して下さい。"
                                        Exit Function
                                    End If
                                End If
                            Case 108
                                ' kwd7 has 12 names, so columns 3 to 11 must be filled until a 108
                                ' row has been stored. For this kind the coordinate-system column
                                ' gets no exemption.
                                If j >= 3 AndAlso j <= kwd.Length - 1 AndAlso flagSurfaceSphere = 0 Then
                                    GetFileSurface = numRow.ToString & "行目のサーフェイスデータの" & kwd(j - 2) & "をチェックして下さい。" & Chr(10) & "最初の" & kwd(j - 2) & "は入力して下さい。"
                                    Exit Function
                                End If
                            Case 92, 93, 94, 95, 96, 97, 98, 99
                        End Select
                        ' A blank pid copies the pid of the entry stored just before this one,
                        ' whatever kind that entry is.
                        If j = 2 Then
                            ' For the first entry stored, num.Geometry - 1 is 0, so the pid is
                            ' read from index 0.
                            .pid = Gm(num.Geometry - 1).pid
                        Else

                            ' Kinds not listed here, such as 81, 91, 100, 101, 102 and 105, skip a
                            ' blank cell and go on reading.
                            Select Case .iType
                                ' For these kinds, a blank cell before END ends reading the row.
                                ' After END, blank cells are skipped.
                                Case 80, 82, 83
                                    ' This Exit For skips the rest of the row but not the closing
                                    ' checks. For example, ids in columns 3 and 4 followed by a
                                    ' blank store a kind-80 entry with two ids.
                                    If flagLid = 0 Then
                                        Exit For
                                    Else

                                    End If
                                Case 103
                                    ' Blank fields are inherited. The coordinate system comes from
                                    ' the last row that set flagCurveLine, and the coordinates
                                    ' come from the last 103 row.
                                    Select Case j
                                        Case 3
                                            ' flagCurveLine is nonzero whenever this line runs.
                                            ' Either the check above exempted the column because
                                            ' it was set, or an earlier 103 row set
                                            ' flagSurfaceEdge, and those rows set flagCurveLine
                                            ' too.
                                            .iRota = Gm(flagCurveLine).iRota
                                        Case 4, 5, 6
                                            ' Reached only when flagSurfaceEdge is nonzero,
                                            ' because blank columns 4 to 9 are refused until then.
                                            ' Column 7, for example, copies the X of C2 from that
                                            ' row.
                                            C1(j - 4) = Gm(flagSurfaceEdge).c1(j - 4)
                                        Case 7, 8, 9
                                            C2(j - 7) = Gm(flagSurfaceEdge).c2(j - 7)
                                    End Select
                                Case 104
                                    Select Case j
                                        Case 3
                                            ' The angle and the coordinates come from the last 104
                                            ' row. The coordinate system comes from the last row
                                            ' that set flagCurveLine.
                                            .Ang = Gm(flagSurfaceAngle).Ang
                                        Case 4
                                            .iRota = Gm(flagCurveLine).iRota
                                        Case 5, 6, 7
                                            ' The angle comes through flagSurfaceAngle and the
                                            ' coordinates through flagSurfaceRuled. Both are set
                                            ' and reset together, so they point at the same 104
                                            ' entry.
                                            C1(j - 5) = Gm(flagSurfaceRuled).c1(j - 5)
                                        Case 8, 9, 10
                                            C2(j - 8) = Gm(flagSurfaceRuled).c2(j - 8)
                                    End Select
                                ' Both 106 and 126 set flagSurfaceCylinder, so width and height
                                ' can be inherited across the two kinds.
                                Case 106, 126
                                    Select Case j
                                        Case 3
                                            ' For kind 106 this runs only once flagSurfaceCylinder
                                            ' is nonzero. Kind 126 has no blank check, so a blank
                                            ' width before any 106 or 126 row is copied from index
                                            ' 0.
                                            .Width = Gm(flagSurfaceCylinder).Width
                                        Case 4
                                            .Hei = Gm(flagSurfaceCylinder).Hei
                                    End Select
                                Case 107
                                    ' The radii come from the last 107 row through
                                    ' flagSurfacePipe, and the coordinates through
                                    ' flagSurfaceSweptPl, which only 107 sets.
                                    Select Case j
                                        Case 3
                                            ' flagSurfacePipe and flagSurfaceSweptPl are set and
                                            ' reset together, so radii and coordinates come from
                                            ' the same 107 entry.
                                            .Rad = Gm(flagSurfacePipe).Rad
                                        Case 4
                                            .RadT = Gm(flagSurfacePipe).RadT
                                        Case 5
                                            .iRota = Gm(flagCurveLine).iRota
                                        Case 6, 7, 8
                                            C1(j - 6) = Gm(flagSurfaceSweptPl).c1(j - 6)
                                        Case 9, 10, 11
                                            C2(j - 9) = Gm(flagSurfaceSweptPl).c2(j - 9)
                                        Case 12, 13, 14
                                            C3(j - 12) = Gm(flagSurfaceSweptPl).c3(j - 12)
                                        Case 15, 16, 17
                                            C4(j - 15) = Gm(flagSurfaceSweptPl).c4(j - 15)
                                    End Select
                                Case 108
                                    ' The radius and the coordinates come from the last 108 row.
                                    Select Case j
                                        Case 3
                                            ' flagSurfaceSpherePt and flagSurfaceSphere are set
                                            ' and reset together, so the radius and the points
                                            ' come from the same 108 entry.
                                            .Rad = Gm(flagSurfaceSpherePt).Rad
                                        Case 4
                                            .iRota = Gm(flagCurveLine).iRota
                                        Case 5, 6, 7
                                            C1(j - 5) = Gm(flagSurfaceSphere).c1(j - 5)
                                        Case 8, 9, 10
                                            C2(j - 8) = Gm(flagSurfaceSphere).c2(j - 8)
                                        Case 11, 12, 13
                                            C3(j - 11) = Gm(flagSurfaceSphere).c3(j - 11)
                                        Case 14, 15, 16
                                            C4(j - 14) = Gm(flagSurfaceSphere).c4(j - 14)
                                    End Select
                            End Select
                        End If
                    End If
                Next
                ' nId and nDv are the counts actually read. The stored arrays can be longer;
                ' dvsAry keeps one element when nDv is 0.
                .nId = lid
                ' .nDv is the number of counts actually stored. Zeros skipped by kinds 81, 91 and
                ' 100 are not included.
                .nDv = dvs

                ' The last-row indexes change only here, after the whole row has been read without
                ' a message. A row that returns a message is therefore never a source for later
                ' inherited values.
                Select Case .iType
                    Case 80, 82, 83, 101
                        ' Any row with at least one id passes here. The ids are kept in lidAry and
                        ' the division counts in dvsAry.
                        If lid = 0 Then
                            GetFileSurface = numRow.ToString & "行目のサーフェイスデータのカーブIDは1つ以上入力して下さい。"
                            Exit Function
                        Else
                            .lid = lidAry
                            .Dvs = dvsAry

                        End If
                    Case 81, 100
                        If lid >= 3 Then
                            .lid = lidAry
                        Else
                            If .iType = 81 Then
                                GetFileSurface = numRow.ToString & "行目のサーフェイスデータのポイントIDは3つ以上入力して下さい。"
                                Exit Function
                            ElseIf .iType = 100 Then
                                GetFileSurface = numRow.ToString & "行目のサーフェイスデータのカーブIDは3つ以上入力して下さい。"
                                Exit Function
                            End If
                        End If
                        ' Reached only with three or more ids, because both other paths return
                        ' first.
                        .Dvs = dvsAry

                    Case 102
                        ' Exactly two ids are required. Three would have been impossible anyway,
                        ' since only columns 3 and 4 feed the list.
                        If lid = 2 Then
                            .lid = lidAry
                            .Dvs = dvsAry

                            Exit Select
                        Else
                            Select Case .iType
                                Case 102
                                    GetFileSurface = numRow.ToString & "行目のサーフェイスデータのカーブIDは2つ入力して下さい。"
                                    Exit Function
                                Case Else
                                    .Dvs = dvsAry

                            End Select
                        End If
                    Case 103, 104
                        If lid = 0 Then
                            GetFileSurface = numRow.ToString & "行目のサーフェイスデータのカーブIDは1つ以上入力して下さい。"
                            Exit Function
                        Else
                            .lid = lidAry
                            .Dvs = dvsAry
                            ' Only C1 and C2 are assigned for kinds 103 and 104, because their
                            ' coordinate columns cover two triples.
                            .C1 = C1
                            .C2 = C2
                            ' Rows of kind 103 and 104 both become the source for the
                            ' coordinate-system column of later rows.
                            flagCurveLine = num.Geometry
                            Select Case .iType
                                Case 103
                                    flagCurveLine = num.Geometry
                                    flagSurfaceEdge = num.Geometry
                                Case 104
                                    flagCurveLine = num.Geometry
                                    flagSurfaceAngle = num.Geometry
                                    flagSurfaceRuled = num.Geometry
                            End Select
                        End If
                    Case 105
                        If lid = 0 Then
                            GetFileSurface = numRow.ToString & "行目のサーフェイスデータの断面を構成するカーブIDは1つ以上入力して下さい。"
                            Exit Function
                        ElseIf lid2 = 0 Then
                            GetFileSurface = numRow.ToString & "行目のサーフェイスデータのパスカーブIDは1つ以上入力して下さい。"
                            Exit Function
                        Else
                            .lid = lidAry
                            ' The path list gets its own count, nId2, next to .nId for the section
                            ' list.
                            .nId2 = lid2
                            .lid2 = lid2Ary
                            .Dvs = dvsAry

                        End If
                    Case 106
                        ' No count test applies here. Until a 106 or 126 row exists the blank
                        ' check requires only column 5, so a row may store a single point id.
                        .lid = lidAry
                        .Dvs = dvsAry

                        flagSurfaceCylinder = num.Geometry
                    Case 107
                        ' Kind 107 stores no ids, so .nId is 0. Its geometry is the four triples
                        ' plus the radii and iRota written during the loop.
                        .C1 = C1
                        .C2 = C2
                        .C3 = C3
                        .C4 = C4
                        .Dvs = dvsAry

                        flagCurveLine = num.Geometry
                        flagSurfacePipe = num.Geometry
                        flagSurfaceSweptPl = num.Geometry
                    Case 108
                        .C1 = C1
                        .C2 = C2
                        .C3 = C3
                        .C4 = C4
                        .Dvs = dvsAry

                        flagCurveLine = num.Geometry
                        flagSurfaceSpherePt = num.Geometry
                        flagSurfaceSphere = num.Geometry
                    Case 91
                        ' Kind 91 updates no last-row index, so no later blank cell ever copies
                        ' from a 91 entry.
                        .C1 = C1
                        .C2 = C2
                        .C3 = C3
                        .C4 = C4
                        .Dvs = dvsAry

                    ' Kind 126 assigns C1 to C3 only. C4 is not assigned for this kind.
                    Case 126
                        .C1 = C1
                        .C2 = C2
                        .C3 = C3
                        .Dvs = dvsAry

                        flagSurfaceCylinder = num.Geometry
                    Case 92, 93, 94, 95, 96, 97, 98, 99
                    Case Else
                End Select
                ' The empty string is the only result that means the row was accepted. Every other
                ' path returns a message naming the row.
                Return ""
            End With

        Catch ex As Exception
            ' Any exception ends up here, including index errors and failures of late-bound calls
            ' on str, which is typed Object. The message carries the row number, the exception
            ' text and the stack trace, separated by Chr(10) like the other messages.
            Return "｢サーフェイス｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function
End Module
