' Parses and validates one rigid element input row (an ELAS, RBE2 or RBE3 keyword with main and
' dependent type letters), registers it in the MdMain rigid table and id index, and returns an
' error message or an empty string. Rows are meant to be fed in order through repeated calls.
' Static locals carry the previous row's degrees of freedom, factor, main coordinates or main id,
' and dependent coordinates, so blank fields after the first row of a kind inherit those values.
' The statics are cleared whenever MdMain.num.Rigid is 0. Fields are positional: 1 is the id, 2 to
' 4 are dof 1, factor and dof 2, and the main data and then the dependent data start at 5.
Option Strict Off
Option Explicit On

Partial Module MdInput
    '================================================================================
    '   機      能:  剛体要素インプット文字列チェック・登録
    '   返      値:  エラーメッセージ(チェックOKの場合は長さ0の文字列)
    '================================================================================
    Public Function GetFileRigid(ByVal numRow As Object, ByVal str As Object) As String
        ' Any exception thrown while parsing is turned into a returned message, so callers always
        ' receive a string.
        Try
            Dim i As Integer
            Dim strKeyword As String, strSubKeyword As String
            Dim log As String = ""
            Dim dblVal As Double
            ' indid is the index of the last dependent coordinate group opened. A value of -1
            ' means no group has been opened, and the empty check after the coordinate loop relies
            ' on that.
            Dim indid As Integer = -1
            ' These arrays grow by one slot per coordinate group through ReDim Preserve, then
            ' become the record's x, y and z arrays.
            Dim mainValuex(), mainValuey(), mainValuez() As Double

            ' Upper-casing makes the keyword case-insensitive. str is late bound because Option
            ' Strict is off.
            strKeyword = str(0).Trim().ToUpper()
            'キーワード類チェック
            If (Left(strKeyword, 4) <> "ELAS") AndAlso (Left(strKeyword, 4) <> "RBE2") AndAlso (Left(strKeyword, 4) <> "RBE3") Then
                Return numRow.ToString() & "行目の剛体要素データの最初の４文字をチェックして下さい。"
            ElseIf (strKeyword.Length < 5) Or (strKeyword.Length > 6) Then
                Return numRow.ToString() & "行目の剛体要素データの最初文字は５文字又は６文字で入力して下さい。"
            End If

            ' Mid is one-based, so this reads the fifth character, the main type letter: N for
            ' node coordinates, P for point, C for line or curve, S for surface.
            strSubKeyword = Mid(strKeyword, 5, 1)
            If (strSubKeyword <> "N") AndAlso (strSubKeyword <> "P") AndAlso (strSubKeyword <> "C") AndAlso (strSubKeyword <> "S") Then
                Return numRow.ToString() & "行目の剛体要素データの最初文字の５文字目をチェックして下さい。"
            End If
            ' A six-character keyword adds a dependent type letter. Only pairs starting with N or
            ' P are accepted, so RBE2NS passes but RBE2CS is rejected. In a five-character keyword
            ' the fifth letter is also the dependent type.
            If (strKeyword.Length = 6) Then
                strSubKeyword = Mid(strKeyword, 5, 2)
                If (strSubKeyword <> "NP") AndAlso (strSubKeyword <> "NC") AndAlso (strSubKeyword <> "NS") AndAlso (strSubKeyword <> "PN") AndAlso (strSubKeyword <> "PC") AndAlso (strSubKeyword <> "PS") Then
                    Return numRow.ToString() & "行目の剛体要素データの最初文字の６文字目をチェックして下さい。" & Mid(strKeyword, 5, 2)
                End If
            End If

            Dim intVal As Integer
            Dim count As Integer = str.Length
            ' These Static locals survive between calls and hold the values that blank fields
            ' default to. The *Count and PN_* counters show whether the current row is the first
            ' of its kind, in which case blanks are rejected instead of inherited.
            Static comp1 As Integer = 0
            Static factor As Double = 0
            Static comp2 As Integer = 0
            Static mainid As Integer = 0
            Static mainx As Double = 0
            Static mainy As Double = 0
            Static mainz As Double = 0
            Static start_numRow As Integer = 0
            Static arrayLenSub As Integer = 0
            Static elasCount As Integer = 0
            Static rb2Count As Integer = 0
            Static rb3Count As Integer = 0
            Static PN_C_S As Integer = 0
            Static PN_PN As Integer = 0
            Static PN_Sub As Integer = 0

            ' A counter of zero means no rigid row is registered yet, so all carried-over state is
            ' cleared before the first row.
            If MdMain.num.Rigid = 0 Then
                comp1 = 0
                factor = 0
                comp2 = 0
                mainid = 0
                mainx = 0
                mainy = 0
                mainz = 0
                start_numRow = 0
                arrayLenSub = 0
                elasCount = 0
                rb2Count = 0
                rb3Count = 0
                PN_C_S = 0
                PN_PN = 0
                PN_Sub = 0
            End If

            ' Pads the field array to indices 0..15 with empty strings so that later positional
            ' reads stay in range. A longer row is left as it is.
            For i = count To 15
                ReDim Preserve str(i)
                str(i) = ""
            Next i
            ' The capacity test comes before the id checks, so once 99999 records exist every row
            ' fails with the capacity message.
            If Integer.TryParse(str(1), intVal) Then
                If 99999 = MdMain.num.Rigid Then
                    Return numRow.ToString() & "行目の剛体要素データをチェックして下さい。" & vbLf & "剛体要素データ数が制限" & 99999 & "を超えています。"
                End If
                If 99999 < intVal Then
                    Return numRow.ToString() & "行目の剛体要素データのIDをチェックして下さい。" & vbLf & "idが制限" & 99999 & "を超えています。"
                ElseIf intVal <= 0 Then
                    Return numRow.ToString() & "行目の剛体要素データのIDをチェックして下さい。" & vbLf & "idには1以上を入力して下さい。"
                ElseIf MdMain.InIdx(intVal).Rb <> 0 Then
                    Return numRow.ToString() & "行目の剛体要素データのIDをチェックして下さい。" & vbLf & "idが重複しています。"
                End If
                ' The record is counted and indexed here, before the remaining fields are checked.
                ' If a later check returns an error, this entry stays registered with only the
                ' fields assigned up to that point.
                MdMain.num.Rigid += 1
                MdMain.Rb(MdMain.num.Rigid).id = intVal
                MdMain.InIdx(intVal).Rb = MdMain.num.Rigid
            Else
                Return numRow.ToString() & "行目の剛体要素データのIDをチェックして下さい。" & vbLf & "idには整数を入力して下さい。"
            End If

            With MdMain.Rb(MdMain.num.Rigid)

                ' The ones digit of Type holds the element kind: 1 for ELAS, 2 for RBE2, 3 for
                ' RBE3. Later checks use Type Mod 10, so the tens digit added below does not
                ' affect them.
                If strKeyword.Substring(0, 4) = "ELAS" Then
                    elasCount += 1
                    .Type = 1
                ElseIf strKeyword.Substring(0, 4) = "RBE2" Then
                    rb2Count += 1
                    .Type = 2
                ElseIf strKeyword.Substring(0, 4) = "RBE3" Then
                    rb3Count += 1
                    .Type = 3
                End If

                ' A six-character keyword adds 10 for an N main or 20 for a P main, so RBE3PN
                ' gives Type 23. For a P main, the MainId set here is overwritten later by the
                ' main id field.
                If strKeyword.Length = 6 Then
                    strSubKeyword = strKeyword.Substring(0, 5)
                    Select Case strSubKeyword
                        Case "ELASN"
                            .Type += 10
                            .MainId = 1
                        Case "ELASP"
                            .Type += 20
                            .MainId = 2
                        Case "RBE2N"
                            .Type += 10
                            .MainId = 1
                        Case "RBE2P"
                            .Type += 20
                            .MainId = 2
                        Case "RBE3N"
                            .Type += 10
                            .MainId = 1
                        Case "RBE3P"
                            .Type += 20
                            .MainId = 2
                    End Select
                End If

                strSubKeyword = strKeyword.Substring(4, 1)
                Select Case strSubKeyword
                    Case "N"
                        .MainType = 1
                    Case "P"
                        .MainType = 2
                    Case "C"
                        .MainType = 3
                    Case "S"
                        .MainType = 4
                End Select

                ' Right takes the last letter. So RBE2C gets SubType 3 from the same letter as its
                ' main type, while ELASNP gets SubType 2.
                strSubKeyword = Right(strKeyword, 1)
                Select Case strSubKeyword
                    Case "N"
                        .SubType = 1
                    Case "P"
                        .SubType = 2
                    Case "C"
                        .SubType = 3
                    Case "S"
                        .SubType = 4
                End Select

                ' Columns 2, 3 and 4 hold dof 1, the factor and dof 2, and numcol - 2 indexes
                ' strName for the messages.
                Dim strName As String() = {"自由度1", "係数", "自由度2"}
                For numcol As Integer = 2 To 4
                    ' A blank field is rejected only on the first row of its element kind. ELAS
                    ' and RBE3 need all three values, while RBE2 needs only dof 1. On later rows,
                    ' the value from the last row that supplied it is reused.
                    If str(numcol).Trim().Length = 0 Then
                        If elasCount = 1 AndAlso .Type Mod 10 = 1 AndAlso numcol <= 4 Then
                            Return numRow.ToString() & "行目の剛体要素データの" & strName(numcol - 2) & "をチェックして下さい。" & vbLf & _
                               "最初の" & strName(numcol - 2) & "は必ず入力して下さい。"
                        ElseIf rb2Count = 1 AndAlso .Type Mod 10 = 2 AndAlso numcol <= 2 Then
                            Return numRow.ToString() & "行目の剛体要素データの" & strName(numcol - 2) & "をチェックして下さい。" & vbLf & _
                               "最初の" & strName(numcol - 2) & "は必ず入力して下さい。"
                        ElseIf rb3Count = 1 AndAlso .Type Mod 10 = 3 AndAlso numcol <= 4 Then
                            Return numRow.ToString() & "行目の剛体要素データの" & strName(numcol - 2) & "をチェックして下さい。" & vbLf & _
                               "最初の" & strName(numcol - 2) & "は必ず入力して下さい。"
                        End If
                        Select Case numcol
                            Case 2
                                .comp1 = comp1
                            Case 3
                                ' A blank factor or dof 2 is inherited only for ELAS and RBE3. For
                                ' RBE2 those members are not assigned.
                                If (.Type Mod 10 = 1) Or (.Type Mod 10 = 3) Then
                                    .Factor = factor
                                End If
                            Case 4
                                If (.Type Mod 10 = 1) Or (.Type Mod 10 = 3) Then
                                    .comp2 = comp2
                                End If
                        End Select

                    ElseIf numcol = 2 Or numcol = 4 Or numcol = 5 Then
                        If Integer.TryParse(str(numcol), intVal) Then
                            Select Case numcol
                                Case 2
                                    ' A non-empty result from CheckComp is treated as the reason
                                    ' for rejection and is appended to the row message.
                                    log = CheckComp(intVal)
                                    If log.Length <> 0 Then
                                        Return numRow.ToString() & "行目の剛体要素データの自由度をチェックして下さい。" & log
                                    End If
                                    ' Storing the value in the Static makes it the default for
                                    ' later rows that leave this column blank.
                                    comp1 = intVal
                                    .comp1 = intVal
                                Case 4
                                    log = CheckComp(intVal)
                                    If log.Length <> 0 Then
                                        Return numRow.ToString() & "行目の剛体要素データの自由度をチェックして下さい。" & log
                                    End If
                                    comp2 = intVal
                                    .comp2 = intVal
                            End Select
                        Else
                            Return numRow.ToString() & "行目の剛体要素データの" & strName(numcol - 2) & "をチェックして下さい。" & vbLf & _
                               strName(numcol - 2) & "には整数を入力して下さい。"
                        End If
                    Else
                        If Double.TryParse(str(numcol), dblVal) Then
                            factor = dblVal
                            .Factor = dblVal
                        Else
                            Return numRow.ToString() & "行目の剛体要素データの" & strName(numcol - 2) & "をチェックして下さい。" & vbLf & _
                               "係数には実数を入力して下さい。"
                        End If
                    End If
                Next

                ' For ELAS and RBE3 both dof fields must have the same number of digits, compared
                ' as decimal text. For example, 123 with 456 passes, but 12 with 456 is rejected.
                If ((.Type Mod 10 = 1) Or (.Type Mod 10 = 3)) _
                        AndAlso (.comp1.ToString().Length <> .comp2.ToString().Length) Then
                    Return numRow.ToString() & "行目の剛体要素データの自由度1と自由度2をチェックして下さい。" & vbLf & "自由度1と自由度2には同じ数の自由度を入力して下さい。"
                End If

                ' cnt_main tracks the next unread column. It starts at 5 and advances by 3 after
                ' node coordinates or by 1 after a main id, so dependent data begins at column 8
                ' or 6.
                Dim cnt_main As Integer = 5

                If .MainType = 1 Then
                    PN_PN += 1
                    ' Only the first node-main row, counted across all element kinds, must give
                    ' all three coordinates. Later rows may leave X, Y or Z blank to reuse the
                    ' previous main point's value.
                    If PN_PN = 1 Then
                        For x As Integer = cnt_main To cnt_main + 2
                            If str(x).Trim().Length = 0 Then
                                Return numRow.ToString() & "行目の剛体要素データのメイン座標値をチェックして下さい。" & vbLf & _
                                       "最初のメイン座標値は必ず入力して下さい。"
                            End If
                        Next
                    End If
                    If str(cnt_main).Trim().Length = 0 Then
                        .MainX = mainx
                    ElseIf Double.TryParse(str(cnt_main), dblVal) Then
                        .MainX = dblVal
                    Else
                        Return numRow.ToString() & "行目の剛体要素データのメインX座標値をチェックして下さい。" & vbLf & _
                               "メインX座標値には実数を入力して下さい。"
                    End If

                    If str(cnt_main + 1).Trim().Length = 0 Then
                        .MainY = mainy
                    ElseIf Double.TryParse(str(cnt_main + 1), dblVal) Then
                        .MainY = dblVal
                    Else
                        Return numRow.ToString() & "行目の剛体要素データのメインY座標値をチェックして下さい。" & vbLf & _
                               "メインY座標値には実数を入力して下さい。"
                    End If

                    If str(cnt_main + 2).Trim().Length = 0 Then
                        .MainZ = mainz
                    ElseIf Double.TryParse(str(cnt_main + 2), dblVal) Then
                        .MainZ = dblVal
                    Else
                        Return numRow.ToString() & "行目の剛体要素データのメインZ座標値をチェックして下さい。" & vbLf & _
                               "メインZ座標値には実数を入力して下さい。"
                    End If
                    ' The resolved coordinates, including inherited ones, become the defaults for
                    ' the next node-main row.
                    mainx = .MainX
                    mainy = .MainY
                    mainz = .MainZ
                    cnt_main += 3
                Else
                    ' PN_C_S counts point, line or curve, and surface main rows together. Only the
                    ' first of these rows overall must give a main id, and all of them share one
                    ' inherited mainid.
                    PN_C_S += 1
                    If str(cnt_main).Trim().Length = 0 Then
                        If PN_C_S = 1 Then
                            Select Case .MainType
                                Case 2
                                    Return numRow.ToString() & "行目の剛体要素データのメインポイントidをチェックして下さい。" & vbLf & _
                    "最初のメインポイントidは必ず入力して下さい。"
                                Case 3
                                    Return numRow.ToString() & "行目の剛体要素データのメインライン又カーブidをチェックして下さい。" & vbLf & _
                    "最初のメインライン又カーブidは必ず入力して下さい。"
                                Case 4
                                    Return numRow.ToString() & "行目の剛体要素データのメインサーフェイスidをチェックして下さい。" & vbLf & _
                    "最初のメインサーフェイスidは必ず入力して下さい。"
                            End Select
                        Else
                            .MainId = mainid
                        End If
                    ElseIf Integer.TryParse(str(cnt_main), intVal) Then
                        ' Zero and negative ids are rejected. In this branch MainType can only be
                        ' 2, 3 or 4, because the keyword letters were already checked.
                        If intVal <= 0 Then
                            Select Case .MainType
                                Case 2
                                    Return numRow.ToString() & "行目の剛体要素データのメインポイントをチェックして下さい。" & vbLf & _
                    "メインポイントには1以上を入力して下さい。"
                                Case 3
                                    Return numRow.ToString() & "行目の剛体要素データのメインライン又はカーブをチェックして下さい。" & vbLf & _
                    "メインポライン又はカーブには1以上を入力して下さい。"
                                Case 4
                                    Return numRow.ToString() & "行目の剛体要素データのメインサーフェイスをチェックして下さい。" & vbLf & _
                    "メインサーフェイスには1以上を入力して下さい。"
                            End Select
                        End If
                        .MainId = intVal
                        mainid = .MainId
                    Else
                        Return numRow.ToString() & "行目の剛体要素データのメインIDをチェックして下さい。" & vbLf & _
                               "メインIDには整数を入力して下さい。"
                    End If
                    cnt_main += 1
                End If

                ' Dependent node coordinates are read in groups of three, from cnt_main to the end
                ' of the field array. The first group whose fields are all blank ends the list,
                ' and later groups are ignored.
                If .SubType = 1 Then
                    For x As Integer = cnt_main To str.length - 1
                        '追従座標値、フェイス数を求める。
                        If (((x - cnt_main) Mod 3 = 0)) Then
                            ' The bounds keep x + 1 and x + 2 inside the array. A group cut short
                            ' by the end of the fields is the end marker when its fields are blank.
                            If (str(x).Trim().Length = 0) AndAlso _
                            ((x + 1 > str.length - 1) OrElse (str(x + 1).Trim().Length = 0)) AndAlso _
                            ((x + 2 > str.length - 1) OrElse (str(x + 2).Trim().Length = 0)) Then
                                Exit For
                            Else
                                ' A group with any non-blank field opens a new point: indid
                                ' advances and all three arrays grow to indid + 1 elements.
                                indid += 1

                                ReDim Preserve mainValuex(indid), mainValuey(indid), mainValuez(indid)
                            End If
                        End If

                        If str(x).Trim().Length <> 0 Then
                            If Not Double.TryParse(str(x), dblVal) Then
                                Return numRow.ToString() & "行目の剛体要素データの座標値をチェックして下さい。実数ではありません。"
                            End If
                            Select Case (x - cnt_main) Mod 3
                                Case 0
                                    mainValuex(indid) = dblVal
                                Case 1
                                    mainValuey(indid) = dblVal
                                Case 2
                                    mainValuez(indid) = dblVal
                            End Select
                        ElseIf arrayLenSub - 1 >= indid Then
                            Select Case (x - cnt_main) Mod 3
                                Case 0
                                    mainValuex(indid) = MdMain.Rb(start_numRow).x(indid)
                                Case 1
                                    mainValuey(indid) = MdMain.Rb(start_numRow).y(indid)
                                Case 2
                                    mainValuez(indid) = MdMain.Rb(start_numRow).z(indid)
                            End Select
                        End If
                    Next

                    ' If indid is still -1, the first group was entirely blank and no dependent
                    ' point was given.
                    If indid = -1 Then
                        Return numRow.ToString() & "行目の剛体要素データの座標値をチェックして下さい。" & vbLf & _
                               "従属の座標値は１以上入力して下さい。"
                    End If

                    .x = mainValuex
                    .y = mainValuey
                    .z = mainValuez
                    ' This row becomes the source for inherited dependent coordinates, and its
                    ' point count limits which points can be inherited.
                    start_numRow = MdMain.num.Rigid
                    arrayLenSub = mainValuex.Length

                ElseIf .SubType = 2 Or .SubType = 3 Or .SubType = 4 Then
                    ' Dependent ids are read from cnt_main up to the first blank field, and the
                    ' first id is required.
                    If str(cnt_main).Trim().Length = 0 Then
                        Return numRow.ToString() & "行目の剛体要素データの追従ポイント、ライン又はカーブ及びサーフェイスIDは必ず入力して下さい。"
                    End If

                    Dim listFaceId(0) As Integer
                    For x As Integer = cnt_main To str.length - 1
                        If str(x).trim().length = 0 Then
                            Exit For
                        End If
                        If Integer.TryParse(str(x), intVal) Then
                            If intVal <= 0 Then
                                Return numRow.ToString() & "行目の剛体要素データの追従ポイント、ライン又はカーブ及びサーフェイスIDをチェックして下さい。" & vbLf & _
                                         "追従ライン又はカーブ及びサーフェイスIDには1以上を入力して下さい。"
                            End If
                            ' Each id is stored at offset x - cnt_main, so ids keep their input
                            ' order without gaps. For example, fields 6 to 8 holding 4, 9 and 12
                            ' give {4, 9, 12}.
                            ReDim Preserve listFaceId(x - cnt_main)
                            listFaceId(x - cnt_main) = intVal
                        Else
                            Return numRow.ToString() & "行目の剛体要素データの追従ライン又はカーブ及びサーフェイスIDをチェックして下さい。" & vbLf & _
                                        "整数ではありません。"
                        End If
                    Next
                    If listFaceId.Length < 1 Then
                        Return numRow.ToString() & "行目の剛体要素データの追従のポイント、ライン又はカーブ及びサーフェイスIDは必ず入力して下さい。"
                    End If
                    .Subp = listFaceId
                End If
            End With

            ' An empty string tells the caller the row was accepted.
            Return ""

        Catch ex As Exception
            ' The message carries the row number, the exception text and the stack trace.
            Return "｢剛体要素｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString() & "行目をチェックして下さい。" _
                   & vbLf & ex.Message() & vbLf & ex.StackTrace()
        End Try
    End Function
End Module
