Option Strict Off
Option Explicit On
Imports System.Drawing
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Partial Module MdInput

    ''' <summary>
    ''' These hold Gm indices that persist across calls. Each one names the latest curve that
    ''' supplied a given field, so blank fields in later rows can copy from it. A value of 0 means
    ''' no such curve has been read since the last clear.
    ''' </summary>
    Private LastCurve As Integer                                            '最後に入力されたカーブ
    ''' <summary>
    ''' Set to the row just stored whenever its type is 143, 144, 145, 153, 154 or 155, whether that
    ''' row typed its pid or inherited it. A run of blank pid columns therefore keeps copying the
    ''' same value forward.
    ''' </summary>
    Private LastPidCurve As Integer                                         'pidを持つ最後のカーブ
    ''' <summary>
    ''' Only types 143 and 153 update this. A blank radius is therefore always filled from one of
    ''' those rows, never from a 144 or 145 row read in between.
    ''' </summary>
    Private LastRadCurve As Integer                                         '半径を持つ最後のカーブ
    ''' <summary>
    ''' Updated by 144 and 154. Both Leng and Leng2 are copied from the record it names, so the two
    ''' inherited lengths come from the same earlier row.
    ''' </summary>
    Private LastLengCurve As Integer                                        '長さを持つ最後のカーブ
    ''' <summary>
    ''' Updated by 142 to 145 and 152 to 155, the types that have a trim column. This happens even
    ''' when that row's own trim was itself inherited.
    ''' </summary>
    Private LastTrimCurve As Integer                                        'トリムを持つ最後のカーブ
    ''' <summary>
    ''' Updated by the types that carry ライン分割数 and x, y, z (143 to 145 and 153 to 155). It is read
    ''' for those same four fields when they are blank.
    ''' </summary>
    Private LastPointCurve As Integer                                       '座標を持つ最後のカーブ

    '''<summary>
    '''カーブ編集シートデータの設定
    '''</summary>
    ''' <param name="numRow">エラー表示用行数</param>
    ''' <param name="str">ファイルの１行のデータ</param>
    ''' <param name="FlagCrear">フラグクリア指定（TRUE:クリア）</param>
    ''' <returns>エラーメッセージ（空の時は処理正常終了）</returns>
    ''' <remarks>データチェックを行い、エラーがある場合にはメッセージを戻します。</remarks>
    Public Function GetFileEditCurve(ByVal numRow As Object, ByVal str As Object, ByRef FlagCrear As Object) As String

        ' Any exception is turned into the returned message together with its stack trace, so the
        ' caller always receives a string.
        Try
            ' Chosen from the type code below. Its length fixes how many columns the loop reads,
            ' from str(2) to str(vaName.Length + 1), so a wrong choice shifts every field.
            Dim vaName() As String                                          'フィールド名称
            ' vaName1 to vaName6 serve types 140 to 145 in that order, each with a ポイント column.
            ' vaName11 to vaName16 serve 150 to 155, where X座標, Y座標 and Z座標 replace ポイント. The
            ' names also appear in the error messages.
            Dim vaName1() As String = {"カーブ1", "カーブ2", "ポイント"}
            Dim vaName2() As String = {"カーブ", "ポイント"}
            Dim vaName3() As String = {"カーブ1", "カーブ2", "ポイント", "トリム"}
            ' For example, vaName4 has 10 names, so a 143 row is read from str(2) to str(11).
            Dim vaName4() As String = {"pid", "カーブ1", "カーブ2", "ポイント", "半径", "トリム", "ライン分割数", "x", "y", "z"}
            Dim vaName5() As String = {"pid", "カーブ1", "カーブ2", "ポイント", "長さ1", "長さ2", "トリム", "ライン分割数", "x", "y", "z"}
            Dim vaName6() As String = {"pid", "カーブ", "ポイント", "トリム", "ライン分割数", "x", "y", "z"}
            Dim vaName11() As String = {"カーブ1", "カーブ2", "X座標", "Y座標", "Z座標"}
            Dim vaName12() As String = {"カーブ", "X座標", "Y座標", "Z座標"}
            Dim vaName13() As String = {"カーブ1", "カーブ2", "X座標", "Y座標", "Z座標", "トリム"}
            Dim vaName14() As String = {"pid", "カーブ1", "カーブ2", "X座標", "Y座標", "Z座標", "半径", "トリム", "ライン分割数", "x", "y", "z"}
            ' This is the longest list, at 13 names, so a 154 row reads up to str(14).
            Dim vaName15() As String = {"pid", "カーブ1", "カーブ2", "X座標", "Y座標", "Z座標", "長さ1", "長さ2", "トリム", "ライン分割数", "x", "y", "z"}
            Dim vaName16() As String = {"pid", "カーブ", "X座標", "Y座標", "Z座標", "トリム", "ライン分割数", "x", "y", "z"}
            Dim idCurve As Integer                                          'カーブId
            ' Filled only for types 150 to 155, then copied to the record after the loop.
            Dim Coords(2) As Double                                         'カーブの座標
            ' dValue and iValue keep the result of the latest parse of any column. Each column's
            ' store must follow its own parse in the same pass, or it would pick up a previous
            ' column's value.
            Dim dValue As Double                                            '小数点有数への変換用変数
            Dim iValue As Integer                                           '整数への変換用変数
            ' Stays 0 for types 140 to 142 and 150 to 152, because the Select Case that sets it
            ' lists only the six types with a ライン分割数 column.
            Dim point As Integer                                            '座標のデータ先頭位置

            ' The caller passes True for the first row of a file. The flag is reset to False
            ' through ByRef so later rows keep inheriting from earlier ones.
            If FlagCrear Then
                ' Every inheritance check below treats 0 as "no source". Clearing all of them
                ' makes the first blank pid, radius, length or trim after a clear an error again.
                LastCurve = 0                                               '最後のカーブ
                LastPidCurve = 0
                LastRadCurve = 0
                LastLengCurve = 0
                LastTrimCurve = 0
                LastPointCurve = 0
                FlagCrear = False
            End If

            'インプットデータ数の確認
            For i As Integer = str.Length To 15
                ' Pads the row to 16 fields so every str(i) read below exists. The widest layout,
                ' vaName15, reads up to str(14). For example, a row of 5 fields gets indices 5 to
                ' 15 set to "".
                ReDim Preserve str(i)
                ' Slots added by ReDim Preserve start as Nothing. Assigning "" lets the later Trim
                ' and Length calls work on every padded column.
                str(i) = ""
            Next

            ' str(1) must parse as an Integer. A blank or padded id column ("") fails here and
            ' gets the integer message. The default Integer.TryParse style accepts surrounding
            ' spaces and a sign, so " -3" parses and is then refused by the id <= 0 rule.
            If Integer.TryParse(CStr(str(1)), idCurve) Then
                ' The capacity check runs before num.Geometry is incremented, so the stored count
                ' never goes past 99999.
                If 99999 = num.Geometry Then
                    ' The checks run in this order: capacity, then upper limit, then lower limit,
                    ' then duplicate. A full table therefore reports the capacity message even for
                    ' a row whose id is also bad.
                    GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データをチェックして下さい。" & vbLf & "カーブ編集データ数が制限" & CStr(99999) & "を超えています。"
                    Exit Function
                ElseIf idCurve > 99999 Then
                    ' The range checks come before InIdx is read, so InIdx is only indexed with
                    ' ids from 1 to 99999.
                    GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データのIDをチェックして下さい。" & vbLf & "idが制限" & CStr(99999) & "を超えています。"
                    Exit Function
                ElseIf idCurve <= 0 Then
                    ' Together with the previous branch, this limits accepted ids to 1 through
                    ' 99999.
                    GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データのIDをチェックして下さい。" & vbLf & "idには1以上を入力して下さい。"
                    Exit Function
                ElseIf InIdx(idCurve).Gm <> 0 Then
                    GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データのIDをチェックして下さい。" & vbLf & "idが重複しています。"
                    Exit Function

                Else
                    'データ数の確認
                    num.Geometry += 1
                    ' num.Geometry has just been incremented, so this is the new record's slot.
                    ' Its id is registered in InIdx only after the type has been recognized.
                    With Gm(num.Geometry)
                        'カーブ種類設定
                        .Type = CStr(str(0).toUpper.Trim)
                        ' Only the text from the fourth character on is matched, so a code is
                        ' accepted only when that remainder is exactly one of these two-letter
                        ' suffixes. This means the trimmed code is five characters long. A code
                        ' shorter than three characters makes Substring throw, and the Catch block
                        ' reports that row.
                        Select Case .Type.Substring(3, .Type.Length - 3)
                            ' Type was upper-cased before trimming, so lower-case codes match too.
                            ' For example, " abcfi " becomes "ABCFI", whose remainder "FI" gives
                            ' 143.
                            Case "TR"
                                .iType = 140
                                vaName = vaName1
                            Case "EX"
                                .iType = 141
                                vaName = vaName2
                            Case "JO"
                                .iType = 142
                                vaName = vaName3
                            Case "FI"
                                .iType = 143
                                vaName = vaName4
                            Case "CH"
                                .iType = 144
                                vaName = vaName5
                            Case "BR"
                                .iType = 145
                                vaName = vaName6
                            Case Else
                                ' The message quotes str(0) as read, before upper-casing and
                                ' trimming.
                                GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データをチェックして下さい。" & vbLf & "最初の文字の" & str(0) & "は使用出ません。"
                                Exit Function
                        End Select
                        ' A third character of "N" adds 10, turning 140–145 into 150–155. These
                        ' variants take X/Y/Z coordinate columns in place of the point column, so
                        ' the field-name list is swapped to match.
                        If (.Type.Substring(2, 1) = "N") Then
                            ' Only the third character is tested, and any other letter there keeps
                            ' the 140–145 value. For example, "ABNFI" gives 143 + 10 = 153 and
                            ' switches to vaName14.
                            .iType += 10
                            ' iType was 140 to 145 just before the +10, so this Select Case always
                            ' finds a match. An N code therefore never keeps a point-based name
                            ' list.
                            Select Case .iType
                                Case 150
                                    vaName = vaName11
                                Case 151
                                    vaName = vaName12
                                Case 152
                                    vaName = vaName13
                                Case 153
                                    vaName = vaName14
                                Case 154
                                    vaName = vaName15
                                Case 155
                                    vaName = vaName16
                            End Select
                        End If
                        .id = idCurve
                        'カーブ座標位置
                        Select Case .iType
                            ' point is the str index of the ライン分割数 column, and point+1 to point+3
                            ' are x, y and z. For example, in 143 ライン分割数 is vaName4(6), read from
                            ' str(6 + 2) = str(8). For the other types point stays 0.
                            Case 143
                                point = 8
                            Case 144
                                point = 9
                            Case 145
                                ' For 145, ライン分割数 is vaName6(4), so point = 4 + 2 = 6, with x, y,
                                ' z at str(7) to str(9).
                                point = 6
                            Case 153
                                ' For 153, ライン分割数 is vaName14(8), read from str(10), with x, y, z
                                ' at str(11) to str(13).
                                point = 10
                            Case 154
                                ' For 154 this is vaName15(9) at str(11). Its x, y, z end at
                                ' str(14), the highest column any type reads.
                                point = 11
                            Case 155
                                ' 155 reads ライン分割数 from vaName16(6), which is str(8), the same
                                ' column as 143.
                                point = 8
                        End Select
                        'ID登録
                        InIdx(idCurve).Gm = num.Geometry
                    End With
                End If
            Else
                ' A non-integer id is rejected before any Gm slot is taken.
                GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データのIDをチェックして下さい。" & vbLf _
                                         & vbLf & "idには整数を入力して下さい。"
                ' Both this branch and the unknown-type branch exit. The loop below therefore runs
                ' only when the type code was recognized and the id registered.
                Exit Function
            End If


            'データの取込み
            With Gm(num.Geometry)

                ' Column i holds the field named vaName(i - 2), because str(0) is the type code
                ' and str(1) is the id. The index cases below must stay aligned with the vaName
                ' arrays.
                For i As Integer = 2 To vaName.Length + 1
                    ' A field that is only whitespace counts as blank. It goes to the
                    ' mandatory-column check and then to inheritance from earlier curves.
                    If str(i).Trim.Length <> 0 Then
                        '座標部の条件
                        Dim index As Integer = .iType
                        ' The outer split chooses between point-based rules (140–145) and
                        ' coordinate-based rules (150–155). Each half decides whether column i is
                        ' an integer or a real field, applies range rules, then stores the value.
                        Select Case index
                            Case 140 To 145

                                '座標部
                                If (i <= 5) Or (.iType = 143 AndAlso (i <= 5 Or i = 7 Or i = 8)) Or (.iType = 144 AndAlso (i <= 5 Or i = 8 Or i = 9)) Or (.iType = 145 AndAlso i <= 6) Then
                                    ' A real value such as "2.5" fails Integer.TryParse here. The
                                    ' message names the field but gives no further detail.
                                    If Integer.TryParse(CStr(str(i)), iValue) = False Then
                                        GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。"
                                        Exit Function
                                    End If
                                    ' These columns may be 0 or more: the pid, curve and point
                                    ' references of every type, plus the trim of 142, 143 and 144.
                                    ' For example, str(3) = "0" passes in 143, while the 145 trim
                                    ' at str(5) is not listed and goes to the digit rule.
                                    If (((.iType = 143 Or .iType = 144) AndAlso i = 2) Or ((.iType = 140 Or .iType = 142) And i <= 4) Or (.iType = 141 And i <= 3) Or _
                                        ((.iType = 143 Or .iType = 144) And i <= 5) Or (.iType = 142 And i = 5) Or (.iType = 143 And i = 7) Or (.iType = 144 And i = 8) Or (.iType = 145 And i <= 4)) Then
                                        If iValue < 0 Then
                                            GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & vaName(i - 2) & "には0以上を入力して下さい。"
                                            Exit Function
                                        End If
                                    ElseIf (i = 5 AndAlso .iType = 145) Then
                                        If Integer.TryParse(CStr(str(i)), iValue) = False Then
                                            GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。"
                                            Exit Function
                                        End If
                                        ' Trim is read as two decimal digits of its absolute value.
                                        ' For example, 21 and -21 pass (ones 1, tens 2). 13 fails on
                                        ' the ones digit, and 42 fails because Int(42 / 10) = 4.
                                        If Math.Abs(iValue) Mod 10 > 2 Then
                                            GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & vaName(i - 2) & "の1桁目は0～2を入力して下さい。"
                                            Exit Function
                                        ElseIf Int(Math.Abs(iValue) / 10) > 3 Then
                                            GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & vaName(i - 2) & "の2桁は1～3を入力して下さい。"
                                            Exit Function
                                        End If
                                    ElseIf i = point Then
                                        ' ライン分割数 may be 0, unlike the integer columns that fall
                                        ' through to the > 0 rule.
                                        If iValue < 0 Then
                                            GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & vaName(i - 2) & "には0以上を入力して下さい。"
                                            Exit Function
                                        End If
                                    Else
                                        If iValue <= 0 Then
                                            GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & vaName(i - 2) & "には0より大きい値を入力して下さい。"
                                            Exit Function
                                        End If
                                    End If

                                Else
                                    ' Double.TryParse uses the current culture, so the accepted
                                    ' decimal separator depends on the machine's regional
                                    ' settings.
                                    If Double.TryParse(CStr(str(i)), dValue) = False Then
                                        GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & vaName(i - 2) & "には実数を入力して下さい。"
                                        Exit Function
                                    End If
                                    ' The positive check depends on the field-name strings.
                                    ' Renaming 半径, 長さ1 or 長さ2 in a vaName array would silently
                                    ' drop the check.
                                    If (vaName(i - 2) = "半径" Or vaName(i - 2) = "長さ1" Or vaName(i - 2) = "長さ2") AndAlso dValue <= 0 Then
                                        GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & vaName(i - 2) & "には0より大きい値を入力して下さい。"
                                        Exit Function
                                    End If
                                End If
                                '座標部の変換
                                Select Case .iType
                                    ' Only references, pid, radius, lengths and trim are stored in
                                    ' this block. ライン分割数 and x, y, z of 143 to 145 are not listed
                                    ' here; the Select Case on point after this block stores them.
                                    Case 140
                                        Select Case i
                                            Case 2
                                                .t1 = iValue
                                            Case 3
                                                .t2 = iValue
                                            Case 4
                                                ' In 140, t1 and t2 take the two curve columns and
                                                ' p1 takes ポイント at str(4).
                                                .p1 = iValue
                                        End Select
                                    Case 141
                                        Select Case i
                                            Case 2
                                                .t1 = iValue
                                            Case 3
                                                ' 141 has one curve column, so p1 comes from str(3).
                                                .p1 = iValue
                                        End Select
                                    Case 142
                                        Select Case i
                                            Case 2
                                                .t1 = iValue
                                            Case 3
                                                .t2 = iValue
                                            Case 4
                                                .p1 = iValue
                                            Case 5
                                                ' 142's trim is stored as given, with no digit rule
                                                ' and no 0-to-1 mapping.
                                                .iTrim = iValue
                                        End Select
                                    Case 143
                                        Select Case i
                                            Case 2
                                                .pid = iValue
                                            Case 3
                                                .t1 = iValue
                                            Case 4
                                                .t2 = iValue
                                            Case 5
                                                .p1 = iValue
                                            Case 6
                                                ' Rad takes dValue because str(6) of 143 is not in
                                                ' the integer list, and it has already been checked
                                                ' to be greater than 0.
                                                .Rad = dValue
                                            Case 7
                                                .iTrim = iValue
                                        End Select
                                    Case 144
                                        Select Case i
                                            Case 2
                                                .pid = iValue
                                            Case 3
                                                .t1 = iValue
                                            Case 4
                                                .t2 = iValue
                                            Case 5
                                                .p1 = iValue
                                            Case 6
                                                ' Leng and Leng2 come from str(6) and str(7) as
                                                ' Doubles, both validated greater than 0 above.
                                                .Leng = dValue
                                            Case 7
                                                .Leng2 = dValue
                                            Case 8
                                                .iTrim = iValue
                                        End Select
                                    Case 145
                                        Select Case i
                                            Case 2
                                                .pid = iValue
                                            Case 3
                                                .t1 = iValue
                                            Case 4
                                                .p1 = iValue
                                            Case 5
                                                ' A trim of 0 is stored as 1 for this type. It has
                                                ' already passed the digit check, since 0 Mod 10 = 0
                                                ' and Int(0 / 10) = 0.
                                                If iValue = 0 Then iValue = 1
                                                .iTrim = iValue
                                        End Select
                                End Select

                            Case 150 To 155
                                '座標部
                                If (.iType = 150 AndAlso i <= 3) Or (.iType = 151 AndAlso i <= 2) Or (.iType = 152 AndAlso (i <= 3 Or i = 7)) Or (.iType = 153 AndAlso (i <= 4 Or i = 9 Or i = 10)) Or (.iType = 154 AndAlso (i <= 4 Or i = 10 Or i = 11)) Or (.iType = 155 AndAlso (i <= 3 Or i = 7 Or i = 8)) Then
                                    If Integer.TryParse(CStr(str(i)), iValue) = False Then
                                        GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。"
                                        Exit Function
                                    End If
                                    ' 155's ライン分割数 at str(8) is listed here with the 0-or-more
                                    ' columns, so it never reaches the point branch. The rule it
                                    ' gets is the same.
                                    If (((.iType = 153 Or .iType = 154) AndAlso i = 2) Or ((.iType = 150 Or .iType = 152) And i <= 4) Or (.iType = 151 And i <= 3) _
                                        Or ((.iType = 153 Or .iType = 154) And i <= 5) Or (.iType = 152 And i = 7) Or (.iType = 153 And i = 9) Or (.iType = 154 And i = 10) Or (.iType = 155 And (i <= 3 Or i = 8))) Then
                                        If iValue < 0 Then
                                            GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & vaName(i - 2) & "には0以上を入力して下さい。"
                                            Exit Function
                                        End If
                                    ElseIf (i = 7 AndAlso .iType = 155) Then
                                        If Integer.TryParse(CStr(str(i)), iValue) = False Then
                                            GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。"
                                            Exit Function
                                        End If
                                        ' Same two-digit trim rule as the point-based variant,
                                        ' applied at column 7 of 155.
                                        If Math.Abs(iValue) Mod 10 > 2 Then
                                            GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & vaName(i - 2) & "の1桁目は0～2を入力して下さい。"
                                            Exit Function
                                        ElseIf Int(Math.Abs(iValue) / 10) > 3 Then
                                            GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & vaName(i - 2) & "の2桁は1～3を入力して下さい。"
                                            Exit Function
                                        End If
                                    ElseIf i = point Then
                                        If iValue < 0 Then
                                            GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & vaName(i - 2) & "には0以上を入力して下さい。"
                                            Exit Function
                                        End If
                                    Else
                                        If iValue <= 0 Then
                                            GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & vaName(i - 2) & "には0より大きい値を入力して下さい。"
                                            Exit Function
                                        End If
                                    End If

                                Else
                                    If Double.TryParse(CStr(str(i)), dValue) = False Then
                                        GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & vaName(i - 2) & "には実数を入力して下さい。"
                                        Exit Function
                                    End If
                                    ' In 153 and 154, 半径 sits at str(8), and 長さ1 and 長さ2 at str(8)
                                    ' and str(9), right after the three coordinates.
                                    If (vaName(i - 2) = "半径" Or vaName(i - 2) = "長さ1" Or vaName(i - 2) = "長さ2") AndAlso dValue <= 0 Then
                                        GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & vaName(i - 2) & "には0より大きい値を入力して下さい。"
                                        Exit Function
                                    End If
                                End If
                                '座標部の変換
                                Select Case .iType
                                    Case 150
                                        Select Case i
                                            Case 2
                                                ' Curve references go to t1 (and t2 for 150 and 152)
                                                ' from iValue, as in the point-based types.
                                                .t1 = iValue
                                            Case 3
                                                .t2 = iValue
                                            Case 4 To 6
                                                ' Coordinates collect in the local Coords and are
                                                ' copied to .c1 only after the loop. For example, in
                                                ' 150 str(4..6) fill Coords(0..2).
                                                Coords(i - 4) = dValue
                                        End Select
                                    Case 151
                                        Select Case i
                                            Case 2
                                                .t1 = iValue
                                            Case 3 To 5
                                                ' In 151 the coordinates start one column earlier,
                                                ' at str(3..5), because it has only one curve
                                                ' column.
                                                Coords(i - 3) = dValue
                                        End Select
                                    Case 152
                                        Select Case i
                                            Case 2
                                                .t1 = iValue
                                            Case 3
                                                .t2 = iValue
                                            Case 4 To 6
                                                Coords(i - 4) = dValue
                                            Case 7
                                                ' 152's trim is stored as given, like 142's.
                                                .iTrim = iValue
                                        End Select
                                    Case 153
                                        Select Case i
                                            Case 2
                                                .pid = iValue
                                            Case 3
                                                .t1 = iValue
                                            Case 4
                                                .t2 = iValue
                                            Case 5 To 7
                                                ' With pid first and two curve columns, 153 and 154
                                                ' read their coordinates from str(5..7).
                                                Coords(i - 5) = dValue
                                            Case 8
                                                .Rad = dValue
                                            Case 9
                                                .iTrim = iValue
                                        End Select
                                    Case 154
                                        Select Case i
                                            Case 2
                                                .pid = iValue
                                            Case 3
                                                .t1 = iValue
                                            Case 4
                                                .t2 = iValue
                                            Case 5 To 7
                                                Coords(i - 5) = dValue
                                            Case 8
                                                .Leng = dValue
                                            Case 9
                                                .Leng2 = dValue
                                            Case 10
                                                .iTrim = iValue
                                        End Select
                                    Case 155
                                        Select Case i
                                            Case 2
                                                .pid = iValue
                                            Case 3
                                                .t1 = iValue
                                            Case 4 To 6
                                                ' 155 has pid and a single curve column, so its
                                                ' coordinates sit at str(4..6).
                                                Coords(i - 4) = dValue
                                            Case 7
                                                ' Uses the same mapping of trim 0 to 1 as 145.
                                                If iValue = 0 Then iValue = 1
                                                .iTrim = iValue
                                        End Select
                                End Select
                        End Select

                        '座標の設定
                        Select Case i
                            ' The Case values are computed from point when the statement runs. For
                            ' example, in 143 column 8 stores ライン分割数 from iValue, and columns 9 to
                            ' 11 store x, y, z from dValue. This runs after the type-specific
                            ' store for the same column.
                            Case point
                                .dv = iValue
                            Case point + 1
                                .x = dValue
                            Case point + 2
                                .y = dValue
                            Case point + 3
                                .z = dValue
                        End Select
                    Else
                        '必ず入力
                        If .iType = 140 Or .iType = 141 Or (.iType = 142 AndAlso i <= 4) Then
                            GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & vaName(i - 2) & "は必ず入力して下さい。"
                            Exit Function
                        ' For 143 only the two curves and the point (str(3..5)) are mandatory.
                        ' pid, 半径, trim, ライン分割数 and x, y, z may be blank.
                        ElseIf .iType = 143 Then
                            If Not (i = 2 Or (i >= 6 AndAlso i <= 11)) Then
                                GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & vaName(i - 2) & "は必ず入力して下さい。"
                                Exit Function
                            End If
                        ' 144 likewise requires only str(3..5). The range up to 12 covers 長さ1,
                        ' 長さ2, trim, ライン分割数 and x, y, z.
                        ElseIf .iType = 144 Then
                            If Not (i = 2 Or (i >= 6 AndAlso i <= 12)) Then
                                GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & vaName(i - 2) & "は必ず入力して下さい。"
                                Exit Function
                            End If
                        ' 145 requires only カーブ and ポイント, at str(3) and str(4).
                        ElseIf .iType = 145 Then
                            If Not (i = 2 Or (i >= 5 AndAlso i <= 9)) Then
                                GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & vaName(i - 2) & "は必ず入力して下さい。"
                                Exit Function
                            End If
                        ElseIf .iType = 150 Or .iType = 151 Then
                            GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & vaName(i - 2) & "は必ず入力して下さい。"
                            Exit Function
                        ElseIf .iType = 152 Then
                            ' 152 requires both curves and all three coordinates. Only trim at
                            ' str(7) may be blank.
                            If i <= 6 Then
                                GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & vaName(i - 2) & "は必ず入力して下さい。"
                                Exit Function
                            End If
                        ElseIf .iType = 153 Or .iType = 154 Then
                            ' 153 and 154 require both curves and X, Y, Z, at str(3..7). pid at
                            ' str(2) and every later column may be blank.
                            If i >= 3 And i <= 7 Then
                                GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & vaName(i - 2) & "は必ず入力して下さい。"
                                Exit Function
                            End If
                        ElseIf .iType = 155 Then
                            ' 155 requires カーブ and X, Y, Z, at str(3..6).
                            If i >= 3 And i <= 6 Then
                                GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & vaName(i - 2) & "は必ず入力して下さい。"
                                Exit Function
                            End If
                        End If

                        'pidが未入力のときは最後に入力されたカーブを設定する
                        If i = 2 AndAlso ((.iType >= 143 AndAlso .iType <= 145) Or (.iType >= 153 AndAlso .iType <= 155)) Then
                            ' A blank pid before any pid-bearing row has been accepted since the
                            ' last clear is an error. Otherwise it copies from the latest such
                            ' row. For example, if a 143 row gave pid 7 and a later 145 row leaves
                            ' pid blank, the 145 row gets 7.
                            If LastPidCurve = 0 Then
                                GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & "最初の" & vaName(i - 2) & "は入力して下さい。"
                                Exit Function
                            Else
                                .pid = Gm(LastPidCurve).pid
                            End If
                        End If

                        'Radが未入力のときは最後に入力されたカーブを設定する
                        If ((.iType = 143 AndAlso i = 6) Or (.iType = 153 AndAlso i = 8)) Then
                            ' A blank 半径 is refused until a 143 or 153 row has been accepted,
                            ' since only those rows set LastRadCurve.
                            If LastRadCurve = 0 Then
                                GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & "最初の" & vaName(i - 2) & "は入力して下さい。"
                                Exit Function
                            Else
                                .Rad = Gm(LastRadCurve).Rad
                            End If
                        End If

                        'Lengが未入力のときは最後に入力されたカーブを設定する
                        If ((.iType = 144 AndAlso i = 6) Or (.iType = 154 AndAlso i = 8)) Then
                            If LastLengCurve = 0 Then
                                GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & "最初の" & vaName(i - 2) & "は入力して下さい。"
                                Exit Function
                            Else
                                .Leng = Gm(LastLengCurve).Leng
                            End If
                        End If

                        'Leng2が未入力のときは最後に入力されたカーブを設定する
                        If ((.iType = 144 AndAlso i = 7) Or (.iType = 154 AndAlso i = 9)) Then
                            ' Leng2 uses the same source as Leng because the types that carry
                            ' lengths update LastLengCurve once for both.
                            If LastLengCurve = 0 Then
                                GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & "最初の" & vaName(i - 2) & "は入力して下さい。"
                                Exit Function
                            Else
                                ' A row can leave 長さ1 blank but give 長さ2. It then takes only Leng
                                ' from the earlier row and keeps its own Leng2.
                                .Leng2 = Gm(LastLengCurve).Leng2
                            End If
                        End If

                        'iTrimが未入力のときは最後に入力されたカーブを設定する
                        If ((.iType = 142 AndAlso i = 5) Or (.iType = 152 AndAlso i = 7) Or (.iType = 143 AndAlso i = 7) Or (.iType = 145 AndAlso i = 5) Or (.iType = 153 AndAlso i = 9) Or (.iType = 144 AndAlso i = 8) Or (.iType = 154 AndAlso i = 10) Or (.iType = 155 AndAlso i = 7)) Then
                            ' The source can be any type with a trim column. The copied value does
                            ' not go through the digit rule again.
                            If LastTrimCurve = 0 Then
                                GetFileEditCurve = numRow.ToString() & "行目のカーブ編集データの" & vaName(i - 2) & "をチェックして下さい。" & vbLf & "最初の" & vaName(i - 2) & "は入力して下さい。"
                                Exit Function
                            Else
                                ' This copies the earlier record's stored iTrim. A 145 trim typed
                                ' as 0 and stored as 1 is therefore inherited as 1.
                                .iTrim = Gm(LastTrimCurve).iTrim
                            End If
                        End If


                        '座標の最後に入力されたカーブを設定する
                        Select Case i
                            ' Unlike the fields above, there is no error here when LastPointCurve
                            ' is 0; a blank ライン分割数 or coordinate then reads Gm(0). Once a 143 to
                            ' 145 or 153 to 155 row has been accepted, each of these four blank
                            ' fields copies from it.
                            Case point
                                .dv = Gm(LastPointCurve).dv
                            Case point + 1
                                .x = Gm(LastPointCurve).x
                            Case point + 2
                                .y = Gm(LastPointCurve).y
                            Case point + 3
                                .z = Gm(LastPointCurve).z
                        End Select
                    End If
                Next

                '最後に入力されたカーブを設定する
                LastCurve = num.Geometry                            '今回入力されたカーブの番号
                ' 140, 141, 150 and 151 update none of the field-specific sources, so their rows
                ' are never copied from by later blank fields.
                Select Case .iType
                    Case 142, 152
                        LastTrimCurve = LastCurve
                    Case 143, 153
                        LastPidCurve = LastCurve
                        LastRadCurve = LastCurve
                        LastTrimCurve = LastCurve
                        LastPointCurve = LastCurve
                    Case 144, 154
                        LastPidCurve = LastCurve
                        LastLengCurve = LastCurve
                        LastTrimCurve = LastCurve
                        LastPointCurve = LastCurve
                    ' 145 and 155 have no radius or lengths, so LastRadCurve and LastLengCurve
                    ' keep naming older rows.
                    Case 145, 155
                        LastPidCurve = LastCurve
                        LastTrimCurve = LastCurve
                        LastPointCurve = LastCurve
                End Select

                '座標の設定
                Select Case .iType
                    ' Every X/Y/Z column of 150–155 is mandatory, so Coords is fully set from this
                    ' row. Coords is also created anew on each call.
                    Case 150 To 155
                        ' Types 140 to 145 do not touch .c1 here.
                        .c1 = Coords
                End Select
            End With
            ' An empty string tells the caller the row was accepted and stored.
            GetFileEditCurve = ""
            Exit Function

        Catch ex As Exception
            '異常終了
            GetFileEditCurve = "｢カーブ編集｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString() & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace

            ' The message gives the row number and then the exception details after vbLf, matching
            ' the layout of the validation messages.
            Exit Function
        End Try


    End Function


End Module
