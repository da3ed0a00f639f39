' Reads one copy record for boundary conditions from an input-sheet row, checks it, and appends it
' as a new entry in MdMain.CopyBc after raising the shared counter MdMain.num.CopyBc. The keyword
' in the first field picks the layout. CPBCP, CPBCC and CPBCS take repeating triples of repeat
' count, condition-ID increment and entity-ID increment. CPBCN takes groups of five that add X, Y
' and Z values. CPBCX, CPBCY and CPBCZ take triples that end in a plane coordinate and also store
' an axis letter. The function returns an empty string on success, or a Japanese message naming
' the row on any check failure or exception.
Option Strict Off
Option Explicit On
Imports System.Data.Odbc
Imports FarPoint.Win.Spread.CellType

Partial Module MdInput
    ''' <summary>
    ''' The parameters are untyped, so under Option Strict Off str is used through late binding as
    ''' an indexable list of strings, and numRow is used only to print the row number in messages.
    ''' </summary>
    Public Function GetFileCopyBoundary(numRow, str) As String

        '-------------------------------------------------------------------------------
        '　機能：インプットシートのデータを取得し変数へ設定する
        '　引数：numRow() - I - セットする配列インデックス
        '　　　：str - I - インプットシートの該当レコード
        '　戻値：エラーの場合エラーメッセージ
        '-------------------------------------------------------------------------------
        Try

            ' lngVal and dblVal keep the last value parsed, so later steps must read only the one
            ' just set by the current field's check.
            Dim lngVal As Integer
            Dim dblVal As Double
            ' iCount first scans for the last filled field, then is reset and reused as the index
            ' of the current repeat group.
            Dim iCount As Integer
            ' iNext ends up as the number of fields up to and including the last non-blank one,
            ' and stays 0 if every field is blank.
            Dim iNext As Integer
            ' These arrays are local and unallocated (Nothing) at the start of each call; each one
            ' grows by one slot per repeat group that uses it.
            Dim intN() As Integer
            Dim intIncB() As Integer
            Dim intIncP() As Integer
            Dim dblX() As Double
            Dim dblY() As Double
            Dim dblZ() As Double
            Dim dblC() As Double
            Dim strErrMsg As String

            'レコード数取得(FILL延長のデータを考慮)
            For iCount = str.Length - 1 To 0 Step -1
                'データがある場合
                If (str(iCount).trim.length <> 0) Then
                    ' Trailing blank fields are ignored, but blanks before the last filled field
                    ' are counted and then fail the numeric checks. Example: ten fields with the
                    ' last text at index 5 give iNext = 6.
                    iNext = iCount + 1
                    Exit For
                End If
            Next iCount

            'ID種別
            Select Case str(0).trim.ToUpper
                'CPBCP、CPBCC、CPBCS形式の場合
                Case "CPBCP", "CPBCC", "CPBCS"
                    '１）データ数が最低６個あることをチェック
                    If (iNext < 6) Then
                        ' Six is the keyword plus the first and last IDs plus one complete triple.
                        strErrMsg = numRow.ToString + "行目の拘束条件のコピーデータをチェックして下さい。" & vbLf & _
                                    "データ数は最低６つ入力して下さい。"
                        Return strErrMsg
                    End If
                    '２）データ数が3+3*nであることをチェック
                    If (iNext - 3) Mod 3 <> 0 Then
                        ' Example: 9 fields pass because (9-3) Mod 3 = 0, while 8 fields fail.
                        strErrMsg = numRow.ToString + "行目の拘束条件のコピーデータをチェックして下さい。" & vbLf & _
                                    "データ数は３＋３×ｎ入力して下さい。"
                        Return strErrMsg
                    End If

                    'CPBCN形式の場合
                Case "CPBCN"
                    '１）データ数が最低8個あることをチェック
                    If (iNext < 8) Then
                        ' Eight is the keyword plus two IDs plus one group of five.
                        strErrMsg = numRow.ToString + "行目の拘束条件のコピーデータをチェックして下さい。" & vbLf & _
                            "データ数は最低８つ入力して下さい。"
                        Return strErrMsg
                    End If
                    '２）データ数が3+5*ｎであることをチェック
                    If (iNext - 3) Mod 5 <> 0 Then
                        ' Example: 13 fields pass because (13-3) Mod 5 = 0, while 10 fields fail.
                        strErrMsg = numRow.ToString + "行目の拘束条件のコピーデータをチェックして下さい。" & vbLf & _
                            "データ数は３＋５×ｎ入力して下さい。"
                        Return strErrMsg
                    End If

                    'CPBCX、CPBCY、CPBCZ形式の場合
                Case "CPBCX", "CPBCY", "CPBCZ"
                    '１）データ数が最低5個あることをチェック
                    If (iNext < 5) Then
                        ' The minimum of 5 covers only the keyword, two IDs, a repeat count and an
                        ' ID increment. The group-size check below completes each group.
                        strErrMsg = numRow.ToString + "行目の拘束条件のコピーデータをチェックして下さい。" & vbLf & _
                            "データ数は最低５つ入力して下さい。"
                        Return strErrMsg
                    End If
                    '２）データ数が3+3*nであることをチェック
                    If (iNext - 3) Mod 3 <> 0 Then
                        ' Five fields fail here, since (5-3) Mod 3 = 2, so in practice fewer than
                        ' six fields never get past this branch.
                        strErrMsg = numRow.ToString + "行目の拘束条件のコピーデータをチェックして下さい。" & vbLf & _
                                    "データ数は３＋３×ｎ入力して下さい。"
                        Return strErrMsg
                    End If

                ' The keyword is matched after trimming and upper-casing. An all-blank row also
                ' lands here, and the message echoes str(0) as entered.
                Case Else
                    strErrMsg = numRow.ToString + "行目の拘束条件のコピーデータをチェックして下さい。" & vbLf & _
                                str(0) & "は使用できません。"
                    Return strErrMsg
            End Select

            'オフセットをクリア
            iCount = 0

            'CopyBcを1行追加
            MdMain.num.CopyBc += 1
            ' The entry written is the one at the newly raised counter value, so the counter must
            ' be raised before this With block.
            With MdMain.CopyBc(MdMain.num.CopyBc)

                'XXXXXX,拘束条件ID,最初,拘束条件ID,最後,拘束条件ID,増分,繰り返し数,繰り返し,…,繰り返し数, 拘束条件IDの増分, ポイント、ライン又はサーフェイス IDの増分, 繰り返し数, 拘束条件IDの増分, ポイント、ラインまたはサーフェイス IDの増分,... 
                For i As Integer = 1 To 2

                    'データが入力されている場合
                    If (i >= 1) And (i <= 2) Then

                        'コピーID
                        Dim str1 As String() =
                            {"最初の拘束条件ID", _
                              "最後の拘束条件ID"}

                        '数値チェック
                        If Integer.TryParse(str(i), lngVal) = False Then
                            strErrMsg = numRow.ToString + "行目の拘束条件のコピーデータをチェックして下さい。" & vbLf & _
                                        str1(i - 1) & "には整数を入力して下さい。"
                            Return strErrMsg
                        End If
                        '値チェック(0以上)
                        If (lngVal <= 0) Then
                            strErrMsg = numRow.ToString + "行目の拘束条件のコピーデータをチェックして下さい。" & vbLf & _
                                        str1(i - 1) & "には1以上を入力して下さい。"
                            Return strErrMsg
                        End If
                    End If

                    ' The second pass compares against .idf, which the first pass has already
                    ' stored, so the loop order matters.
                    Select Case i
                        '拘束条件ID
                        Case 1
                            .idf = lngVal
                        Case 2
                            ' Equal IDs are accepted, which gives a range that holds a single
                            ' condition.
                            If lngVal < .idf Then
                                strErrMsg = numRow.ToString + "行目の拘束条件のコピーデータをチェックして下さい。" & vbLf & _
                                      "最後の拘束条件IDが最初の拘束条件IDより小さい値が入力されています。"
                                Return strErrMsg
                            End If
                            .idl = lngVal
                    End Select
                Next

                Select Case str(0).trim.ToUpper
                    'CPBCP、CPBCC、CPBCS形式の場合
                    Case "CPBCP", "CPBCC", "CPBCS"
                        '繰り返し条件
                        Dim str2 As String() =
                            {"繰り返し数", _
                                "拘束条件IDの増分", _
                                "ポイント、ライン及びカーブ又はサーフェイスIDの増分"}

                        ' (i - 3) Mod 3 gives each field's role in its triple. Example:
                        ' "CPBCP,1,5,2,10,100,3,0,-1" gives n = {2,3}, incB = {10,0} and incP =
                        ' {100,-1}.
                        For i As Integer = 3 To iNext - 1

                            '数値チェック
                            If (Integer.TryParse(str(i), lngVal) = False) Then
                                strErrMsg = numRow.ToString + "行目の拘束条件のコピーデータをチェックして下さい。" & vbLf & _
                                            str2((i - 3) Mod 3) & "には整数を入力して下さい。"
                                Return strErrMsg
                            End If
                            '値チェック(0以上)
                            If (((i - 3) Mod 3 = 0) AndAlso (lngVal <= 0)) Then
                                ' Only the repeat count must be at least 1. The two increments may
                                ' be zero or negative.
                                strErrMsg = numRow.ToString + "行目の拘束条件のコピーデータをチェックして下さい。" & vbLf & _
                                            str2((i - 3) Mod 3) & "には1以上を入力して下さい。"
                                Return strErrMsg

                            End If
                            ' ReDim Preserve grows an array to iCount+1 and keeps earlier groups.
                            ' iCount advances only after a group's last member, so every array
                            ' ends with one slot per group.
                            Select Case (i - 3) Mod 3
                                Case 0
                                    'N()に値をセット
                                    ReDim Preserve intN(iCount)
                                    intN(iCount) = lngVal
                                Case 1
                                    'INCB()に値をセット
                                    ReDim Preserve intIncB(iCount)
                                    intIncB(iCount) = lngVal
                                Case 2
                                    'INCP()に値をセット
                                    ReDim Preserve intIncP(iCount)
                                    intIncP(iCount) = lngVal
                                    iCount += 1
                            End Select
                        Next i

                        'IDタイプ
                        Select Case str(0).trim.ToUpper
                            ' Entity type codes: 2 for points, 3 for lines/curves, 4 for surfaces.
                            ' CPBCN uses 1 and the plane forms use negative values.
                            Case "CPBCP"
                                .iType = 2
                            Case "CPBCC"
                                .iType = 3
                            Case "CPBCS"
                                .iType = 4
                        End Select
                        ' The local arrays are assigned to the entry directly. They are created
                        ' fresh in each call, so earlier entries are not affected.
                        .n = intN
                        .incB = intIncB
                        .incP = intIncP

                        'CPBCN形式の場合
                    Case "CPBCN"

                        '繰り返し条件
                        Dim str3 As String() =
                            {"繰り返し数", _
                              "拘束条件IDの増分", _
                              "X座標値", _
                              "Y座標値", _
                              "Z座標値"}

                        ' In each group of five, offsets 0 and 1 are integers (repeat count, ID
                        ' increment) and offsets 2 to 4 are reals (X, Y, Z).
                        For i As Integer = 3 To iNext - 1
                            ' The lower bound always holds because i starts at 3, so only the
                            ' upper bound picks the integer branch.
                            If ((i - 3) Mod 5 >= 0) AndAlso ((i - 3) Mod 5 <= 1) Then
                                '数値
                                '数値チェック
                                If Integer.TryParse(str(i), lngVal) = False Then
                                    strErrMsg = numRow.ToString + "行目の拘束条件のコピーデータをチェックして下さい。" & vbLf & _
                                                str3((i - 3) Mod 5) & "には整数を入力して下さい。"
                                    Return strErrMsg
                                End If
                                '値チェック(0以上)
                                If (((i - 3) Mod 5 = 0) AndAlso (lngVal <= 0)) Then
                                    strErrMsg = numRow.ToString + "行目の拘束条件のコピーデータをチェックして下さい。" & vbLf & _
                                                str3((i - 3) Mod 5) & "には1以上を入力して下さい。"
                                    Return strErrMsg
                                End If
                            Else
                                '実数
                                '数値チェック
                                If Double.TryParse(str(i), dblVal) = False Then
                                    ' Double.TryParse with no culture argument uses the current
                                    ' culture's decimal separator, and it allows surrounding
                                    ' spaces.
                                    strErrMsg = numRow.ToString + "行目の拘束条件のコピーデータをチェックして下さい。" & vbLf & _
                                                str3((i - 3) Mod 5) & "には実数を入力して下さい。"
                                    Return strErrMsg
                                End If
                            End If
                            ' Offsets 0 and 1 read lngVal and offsets 2 to 4 read dblVal, each of
                            ' which was just set by the matching branch above.
                            Select Case (i - 3) Mod 5
                                Case 0
                                    'N()に値をセット
                                    ReDim Preserve intN(iCount)
                                    intN(iCount) = lngVal
                                Case 1
                                    'INCB()に値をセット
                                    ReDim Preserve intIncB(iCount)
                                    intIncB(iCount) = lngVal
                                Case 2
                                    'X()に値をセット
                                    ReDim Preserve dblX(iCount)
                                    dblX(iCount) = dblVal
                                Case 3
                                    'Y()に値をセット
                                    ReDim Preserve dblY(iCount)
                                    dblY(iCount) = dblVal
                                Case 4
                                    'Z()に値をセット
                                    ReDim Preserve dblZ(iCount)
                                    dblZ(iCount) = dblVal
                                    iCount += 1
                            End Select
                        Next i

                        ' This is the point-coordinate form. Only n, incB, x, y and z are filled.
                        .iType = 1
                        .n = intN
                        .incB = intIncB
                        ' intIncP is never filled on this path, so .incP receives an unallocated
                        ' array.
                        .incP = intIncP
                        .x = dblX
                        .y = dblY
                        .z = dblZ

                        'CPBCX、CPBCY、CPBCZ形式の場合
                    Case "CPBCX", "CPBCY", "CPBCZ"
                        '繰り返し条件
                        Dim str4 As String() =
                            {"繰り返し数", _
                              "拘束条件IDの増分", _
                              "面座標値"}

                        ' Example: "CPBCZ,1,4,3,1,2.5" gives n = {3}, incB = {1} and c = {2.5}.
                        For i As Integer = 3 To iNext - 1

                            If ((i - 3) Mod 3 >= 0) AndAlso ((i - 3) Mod 3 <= 1) Then
                                '数値
                                '数値チェック
                                If Integer.TryParse(str(i), lngVal) = False Then
                                    strErrMsg = numRow.ToString + "行目の拘束条件のコピーデータをチェックして下さい。" & vbLf & _
                                                str4((i - 3) Mod 3) & "には整数を入力して下さい。"
                                    Return strErrMsg
                                End If
                                '値チェック(0以上)
                                If (((i - 3) Mod 3 = 0) AndAlso (lngVal <= 0)) Then
                                    strErrMsg = numRow.ToString + "行目の拘束条件のコピーデータをチェックして下さい。" & vbLf & _
                                                str4((i - 3) Mod 3) & "には1以上を入力して下さい。"
                                    Return strErrMsg
                                End If
                            Else
                                '数値チェック
                                If Double.TryParse(str(i), dblVal) = False Then
                                    strErrMsg = numRow.ToString + "行目の拘束条件のコピーデータをチェックして下さい。。" & vbLf & _
                                                str4((i - 3) Mod 3) & "には実数を入力して下さい。"
                                    Return strErrMsg
                                End If
                            End If
                            Select Case (i - 3) Mod 3
                                Case 0
                                    'N()に値をセット
                                    ReDim Preserve intN(iCount)
                                    intN(iCount) = lngVal
                                Case 1
                                    'INCB()に値をセット
                                    ReDim Preserve intIncB(iCount)
                                    intIncB(iCount) = lngVal
                                Case 2
                                    'C()に値をセット
                                    ReDim Preserve dblC(iCount)
                                    dblC(iCount) = dblVal
                                    iCount += 1
                            End Select
                            ' These are reassigned on every pass, so after the loop they hold the
                            ' arrays with all groups.
                            .n = intN
                            .incB = intIncB
                            .c = dblC
                        Next i

                        Select Case str(0).trim.ToUpper
                            Case "CPBCX"
                                ' -1, -2 and -3 mark planes normal to X, Y and Z.
                                .iType = -1
                            Case "CPBCY"
                                .iType = -2
                            Case "CPBCZ"
                                .iType = -3
                        End Select
                        '軸
                        .axis = str(0).trim.ToUpper.substring(4, 1)
                        ' These lines store the same arrays that were already set inside the loop.
                        .incB = intIncB
                        .c = dblC
                End Select

            End With

            '終了処理
            GetFileCopyBoundary = ""

            ' Reaching this point means every check passed and the entry is fully written.
            Exit Function
        Catch ex As Exception
            ' Also catches late-bound failures, such as an empty str (str(0) out of range) or a
            ' Nothing element whose Trim call fails. The message adds the exception text and stack
            ' trace to the row number.
            GetFileCopyBoundary = "｢拘束条件｣のコピーインプットデータの読込み中に予期しないエラーが発生しました。" & _
                                                                        numRow.ToString + "行目をチェックして下さい。" & vbLf & _
                                                                        ex.Message & vbLf & _
                                                                        ex.StackTrace
            Exit Function
        End Try
    End Function
End Module
