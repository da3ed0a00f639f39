' Reads one whitespace-split input row that describes a repeated copy of solids, solid edits or
' solid slices, checks it field by field, and stores the parsed values in the matching shared
' table. Each of the three functions follows the same path. It finds the last non-blank field and
' checks the keyword in field 0 and the field count. It then advances the shared counter for its
' table and fills that slot: first and last IDs from fields 1 and 2, then fixed-size groups of
' repeat counts and increments. Every function returns an empty string on success or a Japanese
' message naming the row on the first bad field.
Partial Module MdInput

    ''' <summary>
    ''' ファイル読込みより、コピーのデータを取得する（ｿﾘｯﾄﾞ）
    ''' </summary>
    ''' <param name="numRow">行数</param>
    ''' <param name="str">全データ</param>
    ''' <returns></returns>
    Public Function GetFileCopySolid(numRow As Object, str As Object) As String
        ' Parses one solid-copy row: the keyword sets the copy type, fields 1–2 give an ID range,
        ' and the remaining fields form groups of four (type 0) or five (type 1) values. They are
        ' collected into parallel arrays that are handed to the slot at CopySo(num.CopySo). numRow
        ' and str are Object, so their members are resolved at run time, and a value of the wrong
        ' shape raises an exception that is caught below and returned as text.
        Try
            Dim cLen As Integer
            ' Scans from the end for the last non-blank field, so trailing empty cells are ignored
            ' while blank cells in the middle still count. For example
            ' {"CPSOE","1","3","2","10","5","0","",""} gives cLen = 7. If every field is blank,
            ' cLen stays 0, and the empty keyword then falls to Case Else.
            For i As Integer = str.Length - 1 To 0 Step -1
                '最終を求める
                If Not str(i).trim.length = 0 Then
                    cLen = i + 1
                    Exit For
                End If
            Next
            Dim iType As Integer '0:拡張押し出し、1:回転体
            ' The keyword decides the group size. CPSOE needs 3 + 4n fields with n ≥ 1: 7 and 11
            ' pass, while 9 fails because (9 − 3) Mod 4 = 2. CPSOP needs 3 + 5n, so 8 and 13 pass.
            Select Case str(0).trim.toupper
                Case "CPSOE"
                    iType = 0
                    If cLen < 7 Then
                        Return numRow.ToString + "行目のソリッドのコピーデータをチェックして下さい。" + vbLf +
                               "データ数は最低７つ入力して下さい。"
                    ElseIf ((cLen - 3) Mod 4) <> 0 Then
                        Return numRow.ToString + "行目のソリッドのコピーデータをチェックして下さい。" + vbLf +
                            "データ数は７＋４×ｎ入力して下さい。"
                    End If
                Case "CPSOP"
                    iType = 1
                    If cLen < 8 Then
                        Return numRow.ToString + "行目のソリッドのコピーデータをチェックして下さい。" + vbLf +
                           "データ数は最低８つ入力して下さい。"
                    ElseIf ((cLen - 3) Mod 5) <> 0 Then
                        Return numRow.ToString + "行目のソリッドのコピーデータをチェックして下さい。" + vbLf +
                            "データ数は８＋５×ｎ入力して下さい。"
                    End If
                ' Any other keyword is rejected, and the message echoes field 0 as it was read,
                ' untrimmed.
                Case Else
                    Return numRow.ToString + "行目のソリッドのコピーデータ" & str(0) & "をチェックして下さい。"
            End Select
            '２．ソリッドのコピーの格納
            Dim nCnt As Integer = 0
            '現在引数
            num.CopySo += 1
            ' The counter is advanced before any field is checked, so an error return after this
            ' point leaves the new slot counted, with only the fields assigned so far.
            With CopySo(num.CopySo)
                .iType = iType '0:拡張押し出し、1:回転体
                Dim nTitle() As String '文字列のタイトル
                Dim nata As Integer '計算用（int)
                Dim bata As Double '計算用（dbl)
                Dim aryN() As Integer '繰返し数
                Dim aryInc() As Integer 'ソリッドIDの増分
                Dim aryIncSu() As Integer 'サーフェイスIDの増分
                Dim aryIncSo() As Integer 'アクティブソリッドIDの増分
                Dim aryX() As Double 'X座標の増分
                Dim aryY() As Double 'Y座標の増分
                ' Walks fields 1 to cLen − 1. Fields 1 and 2 are the ID range, and each later
                ' field i belongs to group (i − 3) \ the group size, at position (i − 3) Mod the
                ' group size.
                For i As Integer = 1 To cLen - 1
                    ' Both IDs must parse as integers of at least 1. The parsed value stays in
                    ' nata, and the Select below reads it from there.
                    If i = 1 Or i = 2 Then
                        nTitle = {"最初のソリッドID", "最後のソリッドID"}
                        If Integer.TryParse(str(i), nata) Then
                            If nata <= 0 Then
                                Return numRow.ToString + "行目のソリッドのコピーデータをチェックして下さい。" + vbLf +
                                     nTitle(i - 1) + "には1以上を入力して下さい。"
                            End If

                        Else
                            Return numRow.ToString + "行目のソリッドのコピーデータをチェックして下さい。" + vbLf +
                                     nTitle(i - 1) + "には整数を入力して下さい。"
                        End If
                    End If
                    Select Case i
                        Case 1
                            .idf = nata
                        Case 2
                            ' The last ID may equal the first, but it may not be smaller. For
                            ' example, 5 then 3 is rejected.
                            If nata < .idf Then
                                Return numRow.ToString + "行目のソリッドのコピーデータをチェックして下さい。" + vbLf +
                                       "最後のソリッドIDが最初のソリッドIDより小さい値が入力されています。"
                            End If
                            .idl = nata
                        Case Else
                            Select Case .iType
                                Case 0 '0:拡張押し出し
                                    ' The titles are indexed by the position in the group, so the
                                    ' order here must match the order in which the Select below
                                    ' stores the fields: repeat count, solid ID increment, surface
                                    ' ID increment, active solid ID increment.
                                    nTitle = {"繰り返し数", "ソリッドIDの増分", "サーフェイスIDの増分", "アクティブソリッドIDの増分"}
                                    If Integer.TryParse(str(i), nata) Then
                                        ' Only the repeat count has a lower bound of 1. Increments
                                        ' may be zero or negative, provided they are integers.
                                        If ((i - 3) Mod 4) = 0 Then
                                            '繰返し数
                                            If nata <= 0 Then
                                                Return numRow.ToString + "行目のソリッドのコピーデータをチェックして下さい。" + vbLf +
                                                       nTitle((i - 3) Mod 4) + "には1以上を入力して下さい。"
                                            End If
                                        End If
                                    Else
                                        Return numRow.ToString + "行目のソリッドのコピーデータをチェックして下さい。" + vbLf +
                                                   nTitle((i - 3) Mod 4) + "には整数を入力して下さい。"
                                    End If
                                    ' Each array is resized to nCnt + 1 when its field arrives,
                                    ' and nCnt advances only after the fourth field of a group.
                                    ' All four arrays therefore end with one entry per group. For
                                    ' example, cLen = 11 fills index 0 from fields 3–6 and index 1
                                    ' from fields 7–10.
                                    Select Case ((i - 3) Mod 4)
                                        Case 0
                                            ReDim Preserve aryN(nCnt)
                                            aryN(nCnt) = nata
                                        Case 1
                                            ReDim Preserve aryInc(nCnt)
                                            aryInc(nCnt) = nata
                                        Case 2
                                            ReDim Preserve aryIncSu(nCnt)
                                            aryIncSu(nCnt) = nata
                                        Case 3
                                            ReDim Preserve aryIncSo(nCnt)
                                            aryIncSo(nCnt) = nata
                                            nCnt += 1
                                    End Select
                                ' For type 1, positions 2 and 3 are real numbers parsed into bata,
                                ' and positions 0, 1 and 4 are integers parsed into nata.
                                Case 1 '1:回転体
                                    nTitle = {"繰り返し数", "ソリッドIDの増分", "X座標の増分", "Y座標の増分", "アクティブソリッドIDの増分"}
                                    ' Only position 0, the repeat count, must be at least 1. A
                                    ' real field that fails to parse returns the message that asks
                                    ' for a real number.
                                    Select Case (i - 3) Mod 5
                                        Case 0, 1, 4
                                            If Integer.TryParse(str(i), nata) Then
                                                If ((i - 3) Mod 5) = 0 Then
                                                    '繰返し数
                                                    If nata <= 0 Then
                                                        Return numRow.ToString + "行目のソリッドのコピーデータをチェックして下さい。" + vbLf +
                                                               nTitle((i - 3) Mod 5) + "には1以上を入力して下さい。"
                                                    End If
                                                End If
                                            Else
                                                Return numRow.ToString + "行目のソリッドのコピーデータをチェックして下さい。" + vbLf +
                                                           nTitle((i - 3) Mod 5) + "には整数を入力して下さい。"
                                            End If
                                        Case 2, 3
                                            If Double.TryParse(str(i), bata) = False Then
                                                Return numRow.ToString + "行目のソリッドのコピーデータをチェックして下さい。" + vbLf +
                                   nTitle((i - 3) Mod 5) + "には実数を入力して下さい。"
                                            End If
                                    End Select
                                    ' Storage follows the same lockstep rule as type 0, with nCnt
                                    ' advancing after position 4. For example, cLen = 13 gives two
                                    ' entries in each of aryN, aryInc, aryX, aryY and aryIncSo.
                                    Select Case (i - 3) Mod 5
                                        Case 0
                                            ReDim Preserve aryN(nCnt)
                                            aryN(nCnt) = nata
                                        Case 1
                                            ReDim Preserve aryInc(nCnt)
                                            aryInc(nCnt) = nata
                                        Case 2
                                            ReDim Preserve aryX(nCnt)
                                            aryX(nCnt) = bata
                                        Case 3
                                            ReDim Preserve aryY(nCnt)
                                            aryY(nCnt) = bata
                                        Case 4
                                            ReDim Preserve aryIncSo(nCnt)
                                            aryIncSo(nCnt) = nata
                                            nCnt += 1
                                    End Select
                            End Select
                    End Select
                Next
                ' Arrays that the chosen type never resizes stay Nothing: aryX and aryY for type
                ' 0, and aryIncSu for type 1. Those slot members are set to Nothing.
                .n = aryN
                .inc = aryInc
                .incSu = aryIncSu
                .incSo = aryIncSo
                .x = aryX
                .y = aryY
            End With
            ' An empty string tells the caller that the row was read and stored.
            Return ""

        Catch ex As Exception
            ' Any run-time failure, such as late-bound member access on an unexpected object, is
            ' reported with the row number, the exception message and the stack trace instead of
            ' being propagated.
            Return "｢ソリッド｣のコピーインプットデータの読込み中に予期しないエラーが発生しました。" + numRow.ToString + "行目をチェックして下さい。" + vbLf +
                                   ex.Message + vbLf +
                                   ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' ファイル読込みより、編集コピーのデータを取得する（ｿﾘｯﾄﾞ）
    ''' </summary>
    ''' <param name="numRow">行数</param>
    ''' <param name="str">全データ</param>
    ''' <returns></returns>
    Public Function GetFileCopyEditSolid(numRow As Object, str As Object) As String
        ' Parses one solid-edit copy row into the slot at CopyEso(num.CopyEso). Types 0–2 use
        ' groups of three: repeat count, edit ID increment, and one source increment (curve,
        ' surface or solid). Type 3 uses groups of four that carry both a solid increment and a
        ' surface increment.
        Try
            Dim cLen As Integer
            ' Uses the same trailing-blank scan as the solid copy, so cLen is the index of the
            ' last non-blank field plus one.
            For i As Integer = str.Length - 1 To 0 Step -1
                '最終を求める
                If Not str(i).trim.length = 0 Then
                    cLen = i + 1
                    Exit For
                End If
            Next
            Dim iType As Integer '0:ｶｰﾌﾞから 1:ｻｰﾌｪｽから 2:ｿﾘｯﾄﾞから 3:ｻｰﾌｪｽｿﾘｯﾄﾞから
            Select Case str(0).trim.toupper
                ' The three single-source keywords share one count rule, 3 + 3n with n ≥ 1. For
                ' example, 6 and 9 pass, while 7 fails because (7 − 3) Mod 3 = 1.
                Case "CPESOCU", "CPESOSU", "CPESOSO"
                    Select Case str(0).trim.toupper
                        Case "CPESOCU"
                            iType = 0
                        Case "CPESOSU"
                            iType = 1
                        Case "CPESOSO"
                            iType = 2
                    End Select
                    If cLen < 6 Then
                        Return numRow.ToString + "行目のソリッド編集のコピーデータをチェックして下さい。" + vbLf +
                               "データ数は最低６つ入力して下さい。"
                    ElseIf ((cLen - 3) Mod 3) <> 0 Then
                        Return numRow.ToString + "行目のソリッド編集のコピーデータをチェックして下さい。" + vbLf +
                            "データ数は６＋３×ｎ入力して下さい。"
                    End If
                ' CPESOSOSU has four values per group, so it needs 3 + 4n fields: 7, 11 and so on.
                Case "CPESOSOSU"
                    iType = 3
                    If cLen < 7 Then
                        Return numRow.ToString + "行目のソリッド編集のコピーデータをチェックして下さい。" + vbLf +
                               "データ数は最低７つ入力して下さい。"
                    ElseIf ((cLen - 3) Mod 4) <> 0 Then
                        Return numRow.ToString + "行目のソリッド編集のコピーデータをチェックして下さい。" + vbLf +
                            "データ数は７＋４×ｎ入力して下さい。"
                    End If
                Case Else
                    Return numRow.ToString + "行目のソリッド編集のコピーデータ" & str(0) & "をチェックして下さい。"
            End Select

            '２．ソリッド編集のコピーの格納
            Dim nCnt As Integer = 0

            '現在引数
            num.CopyEso += 1
            ' As in the solid copy, the slot is counted before its fields are checked.
            With CopyEso(num.CopyEso)
                .iType = iType '0:ｶｰﾌﾞから 1:ｻｰﾌｪｽから 2:ｿﾘｯﾄﾞから 3:ｻｰﾌｪｽｿﾘｯﾄﾞから
                Dim nTitle() As String '文字列のタイトル
                Dim nata As Integer '計算用（int)
                Dim aryN() As Integer '繰返し数
                Dim aryInc() As Integer 'ソリッド編集IDの増分
                Dim aryIncCu() As Integer 'カーブIDの増分
                Dim aryIncSu() As Integer 'サーフェイスIDの増分
                Dim aryIncSo() As Integer 'ソリッドIDの増分
                ' Field 1 sets idf and field 2 sets idl. Every later field is placed by (i − 3)
                ' Mod the group size.
                For i As Integer = 1 To cLen - 1
                    If i = 1 Or i = 2 Then
                        nTitle = {"最初のソリッド編集ID", "最後のソリッド編集ID"}
                        If Integer.TryParse(str(i), nata) Then
                            If nata <= 0 Then
                                Return numRow.ToString + "行目のソリッド編集のコピーデータをチェックして下さい。" + vbLf +
                                     nTitle(i - 1) + "には1以上を入力して下さい。"
                            End If

                        Else
                            Return numRow.ToString + "行目のソリッド編集のコピーデータをチェックして下さい。" + vbLf +
                                     nTitle(i - 1) + "には整数を入力して下さい。"
                        End If
                    End If
                    Select Case i
                        Case 1
                            .idf = nata
                        Case 2
                            ' The edit-ID range must not run backwards. Equal first and last IDs
                            ' are accepted.
                            If nata < .idf Then
                                Return numRow.ToString + "行目のソリッド編集のコピーデータをチェックして下さい。" + vbLf +
                                       "最後のソリッド編集IDが最初のソリッド編集IDより小さい値が入力されています。"
                            End If
                            .idl = nata
                        Case Else
                            Dim cTitle() As String '文字列のタイトル
                            Select Case .iType
                                ' The third title is chosen to match the type, so that an error
                                ' message names the increment that this keyword actually carries.
                                Case 0, 1, 2
                                    Dim ctitleA As String() = {"繰り返し数", "ソリッド編集IDの増分", "カーブIDの増分"}
                                    Dim ctitleB As String() = {"繰り返し数", "ソリッド編集IDの増分", "サーフェイスIDの増分"}
                                    Dim ctitleC As String() = {"繰り返し数", "ソリッド編集IDの増分", "ソリッドIDの増分"}
                                    Select Case .iType
                                        Case 0 '0:ｶｰﾌﾞから
                                            cTitle = ctitleA
                                        Case 1 '1:ｻｰﾌｪｽから
                                            cTitle = ctitleB
                                        Case 2 '2:ｿﾘｯﾄﾞから
                                            cTitle = ctitleC
                                    End Select
                                    If Integer.TryParse(str(i), nata) Then
                                        ' Only the repeat count must be at least 1. The other two
                                        ' fields need only be integers.
                                        If ((i - 3) Mod 3) = 0 Then
                                            '繰返し数
                                            If nata <= 0 Then
                                                Return numRow.ToString + "行目のソリッド編集のコピーデータをチェックして下さい。" + vbLf +
                                                       cTitle((i - 3) Mod 3) + "には1以上を入力して下さい。"
                                            End If
                                        End If
                                    Else
                                        Return numRow.ToString + "行目のソリッド編集のコピーデータをチェックして下さい。" + vbLf +
                                                   cTitle((i - 3) Mod 3) + "には整数を入力して下さい。"
                                    End If
                                    ' nCnt advances after the third field of each group. aryN,
                                    ' aryInc and the single source array chosen by iType therefore
                                    ' all end with one entry per group.
                                    Select Case ((i - 3) Mod 3)
                                        Case 0
                                            ReDim Preserve aryN(nCnt)
                                            aryN(nCnt) = nata
                                        Case 1
                                            ReDim Preserve aryInc(nCnt)
                                            aryInc(nCnt) = nata
                                        Case 2
                                            ' Only one of aryIncCu, aryIncSu and aryIncSo is
                                            ' filled for types 0–2, and the other two remain
                                            ' Nothing.
                                            Select Case .iType
                                                Case 0 '0:ｶｰﾌﾞから
                                                    ReDim Preserve aryIncCu(nCnt)
                                                    aryIncCu(nCnt) = nata
                                                Case 1 '1:ｻｰﾌｪｽから
                                                    ReDim Preserve aryIncSu(nCnt)
                                                    aryIncSu(nCnt) = nata
                                                Case 2 '2:ｿﾘｯﾄﾞから
                                                    ReDim Preserve aryIncSo(nCnt)
                                                    aryIncSo(nCnt) = nata
                                            End Select
                                            nCnt += 1
                                    End Select
                                ' For type 3, the group order is repeat count, edit ID increment,
                                ' solid ID increment, then surface ID increment. Solid comes
                                ' before surface here, and the Select below relies on that order.
                                Case 3
                                    '3:ｻｰﾌｪｽｿﾘｯﾄﾞから
                                    cTitle = {"繰り返し数", "ソリッド編集IDの増分", "ソリッドIの増分", "サーフェイスIDの増分"}
                                    If Integer.TryParse(str(i), nata) Then
                                        If ((i - 3) Mod 4) = 0 Then
                                            '繰返し数
                                            If nata <= 0 Then
                                                Return numRow.ToString + "行目のソリッド編集のコピーデータをチェックして下さい。" + vbLf +
                                                       cTitle((i - 3) Mod 4) + "には1以上を入力して下さい。"
                                            End If
                                        End If
                                    Else
                                        Return numRow.ToString + "行目のソリッド編集のコピーデータをチェックして下さい。" + vbLf +
                                                   cTitle((i - 3) Mod 4) + "には整数を入力して下さい。"
                                    End If
                                    ' With four fields per group, nCnt advances after position 3.
                                    ' For example, cLen = 11 gives two entries each in aryN,
                                    ' aryInc, aryIncSo and aryIncSu.
                                    Select Case ((i - 3) Mod 4)
                                        Case 0
                                            ReDim Preserve aryN(nCnt)
                                            aryN(nCnt) = nata
                                        Case 1
                                            ReDim Preserve aryInc(nCnt)
                                            aryInc(nCnt) = nata
                                        Case 2
                                            ReDim Preserve aryIncSo(nCnt)
                                            aryIncSo(nCnt) = nata
                                        Case 3
                                            ReDim Preserve aryIncSu(nCnt)
                                            aryIncSu(nCnt) = nata
                                            nCnt += 1
                                    End Select
                            End Select
                    End Select
                Next
                ' Type 3 leaves aryIncCu as Nothing, so incCu is set to Nothing for that type.
                .n = aryN
                .inc = aryInc
                .incCu = aryIncCu
                .incSu = aryIncSu
                .incSo = aryIncSo
            End With
            ' An empty string reports success to the caller.
            Return ""

        Catch ex As Exception
            ' Unexpected exceptions are turned into a message that carries the row number, the
            ' exception message and the stack trace.
            Return "｢ソリッド編集｣のコピーインプットデータの読込み中に予期しないエラーが発生しました。" + numRow.ToString + "行目をチェックして下さい。" + vbLf +
                                   ex.Message + vbLf +
                                   ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' ファイル読込みより、失敗時のソリッド分割コピーデータを取得する
    ''' </summary>
    ''' <param name="numRow">行数</param>
    ''' <param name="str">全データ</param>
    ''' <returns></returns>
    Public Function GetFileCopySliceSolid(numRow As Object, str As Object) As String
        ' Parses one solid-slice copy row into the slot at CopySso(num.CopySso). Both keywords use
        ' groups of three: repeat count, slice ID increment, and either a surface increment (type
        ' 0) or a solid increment (type 1). Unlike the other two functions, it stores the data and
        ' returns success from inside the keyword case.
        Try
            Dim cLen As Integer
            ' Ignores trailing blank fields when counting, so that cLen ends just after the last
            ' non-blank field.
            For i As Integer = str.Length - 1 To 0 Step -1
                '最終を求める
                If Not str(i).trim.length = 0 Then
                    cLen = i + 1
                    Exit For
                End If
            Next
            ' Both accepted keywords need 3 + 3n fields with n ≥ 1: 6 and 9 pass, while 8 fails
            ' because (8 − 3) Mod 3 = 2.
            Select Case str(0).trim.toupper
                Case "CPSSOSU", "CPSSOSO"
                    Dim iType As Integer '0:サーフェイスから 1:ソリッドから
                    Select Case str(0).trim.toupper
                        Case "CPSSOSU"
                            iType = 0
                        Case "CPSSOSO"
                            iType = 1
                    End Select
                    If cLen < 6 Then
                        Return numRow.ToString + "行目のソリッド分割のコピーデータをチェックして下さい。" + vbLf +
                               "データ数は最低６つ入力して下さい。"
                    ElseIf ((cLen - 3) Mod 3) <> 0 Then
                        Return numRow.ToString + "行目のソリッド分割のコピーデータをチェックして下さい。" + vbLf +
                            "データ数は６＋３×ｎ入力して下さい。"
                    End If

                    '２．ソリッド分割のコピーの格納
                    Dim nCnt As Integer = 0

                    '現在引数
                    num.CopySso += 1
                    ' The counter is advanced before field checks, so a later error return still
                    ' leaves this slot counted.
                    With CopySso(num.CopySso)
                        .iType = iType '0:サーフェイスから 1:ソリッドから
                        Dim nTitle() As String '文字列のタイトル
                        Dim nata As Integer '計算用（int)
                        Dim aryN() As Integer '繰返し数
                        Dim aryInc() As Integer 'ソリッド分割IDの増分
                        Dim aryIncSu() As Integer 'サーフェイスIDの増分
                        Dim aryIncSo() As Integer 'ソリッドIDの増分
                        For i As Integer = 1 To cLen - 1
                            ' Fields 1 and 2 must be positive integers, and the parsed value is
                            ' kept in nata for the range assignment that follows.
                            If i = 1 Or i = 2 Then
                                nTitle = {"最初のソリッド分割ID", "最後のソリッド分割ID"}
                                If Integer.TryParse(str(i), nata) Then
                                    If nata <= 0 Then
                                        Return numRow.ToString + "行目のソリッド分割のコピーデータをチェックして下さい。" + vbLf +
                                             nTitle(i - 1) + "には1以上を入力して下さい。"
                                    End If

                                Else
                                    Return numRow.ToString + "行目のソリッド分割のコピーデータをチェックして下さい。" + vbLf +
                                             nTitle(i - 1) + "には整数を入力して下さい。"
                                End If
                            End If
                            Select Case i
                                Case 1
                                    .idf = nata
                                Case 2
                                    ' Equal first and last slice IDs are allowed, but a smaller
                                    ' last ID is rejected.
                                    If nata < .idf Then
                                        Return numRow.ToString + "行目のソリッド分割のコピーデータをチェックして下さい。" + vbLf +
                                               "最後のソリッド分割IDが最初のソリッド分割IDより小さい値が入力されています。"
                                    End If
                                    .idl = nata
                                Case Else
                                    Select Case .iType
                                        ' The third title follows the type, so the error message
                                        ' names the surface increment for type 0 and the solid
                                        ' increment for type 1.
                                        Case 0, 1
                                            Dim ctitleA As String() = {"繰り返し数", "ソリッド分割IDの増分", "サーフェイスIDの増分"}
                                            Dim ctitleB As String() = {"繰り返し数", "ソリッド分割IDの増分", "ソリッドIDの増分"}
                                            Dim cTitle As String()
                                            Select Case .iType
                                                Case 0
                                                    cTitle = ctitleA
                                                Case 1
                                                    cTitle = ctitleB
                                            End Select
                                            '0:サーフェイスから 1:ソリッドから
                                            If Integer.TryParse(str(i), nata) Then
                                                ' Only the repeat count at group position 0 is
                                                ' required to be at least 1.
                                                If ((i - 3) Mod 3) = 0 Then
                                                    '繰返し数
                                                    If nata <= 0 Then
                                                        Return numRow.ToString + "行目のソリッド分割のコピーデータをチェックして下さい。" + vbLf +
                                                               cTitle((i - 3) Mod 3) + "には1以上を入力して下さい。"
                                                    End If
                                                End If
                                            Else
                                                Return numRow.ToString + "行目のソリッド分割のコピーデータをチェックして下さい。" + vbLf +
                                                           cTitle((i - 3) Mod 3) + "には整数を入力して下さい。"
                                            End If
                                            ' The arrays grow together, and nCnt advances after
                                            ' the third field of each group. For example, cLen = 9
                                            ' gives two entries in aryN, aryInc and the source
                                            ' array.
                                            Select Case ((i - 3) Mod 3)
                                                Case 0
                                                    ReDim Preserve aryN(nCnt)
                                                    aryN(nCnt) = nata
                                                Case 1
                                                    ReDim Preserve aryInc(nCnt)
                                                    aryInc(nCnt) = nata
                                                Case 2
                                                    ' The third field goes to aryIncSu for type 0 or to
                                                    ' aryIncSo for type 1, and the array that is not
                                                    ' used stays Nothing.
                                                    Select Case .iType '0:サーフェイスから 1:ソリッドから
                                                        Case 0
                                                            ReDim Preserve aryIncSu(nCnt)
                                                            aryIncSu(nCnt) = nata
                                                        Case 1
                                                            ReDim Preserve aryIncSo(nCnt)
                                                            aryIncSo(nCnt) = nata
                                                    End Select
                                                    nCnt += 1
                                            End Select
                                    End Select
                            End Select
                        Next
                        ' The four arrays are copied into the slot together, including whichever
                        ' source array is still Nothing.
                        .n = aryN
                        .inc = aryInc
                        .incSu = aryIncSu
                        .incSo = aryIncSo
                    End With
                    Return ""
                ' Unrecognised keywords return before any counter or slot is touched, and field 0
                ' is echoed in the message.
                Case Else
                    Return numRow.ToString + "行目のソリッド分割のコピーデータ" & str(0) & "をチェックして下さい。"
            End Select

        Catch ex As Exception
            ' A run-time exception anywhere above is returned as text with the row number, the
            ' message and the stack trace.
            Return "｢ソリッド分割｣のコピーインプットデータの読込み中に予期しないエラーが発生しました。" + numRow.ToString + "行目をチェックして下さい。" + vbLf +
                                   ex.Message + vbLf +
                                   ex.StackTrace
        End Try

    End Function

End Module
