' Parses one input row of beam property data (ID, title, material id, section TYPE and values)
' into the shared Ba table and returns an empty string on success or a row-numbered error message
' otherwise. The ID is checked against InIdx, which is shared with the Sh and So tables, and is
' then registered in the next Ba slot. Later checks read and write that slot. The TYPE then
' selects one of three paths: INPUT reads up to sixteen section constants directly, named section
' types read a fixed number of dimensions and check them for consistency, and J- or U-prefixed
' types are resolved from a lookup table that is loaded once per flag, but only when flagExec is
' set.
Partial Module MdInput
    '-------------------------------------------------------------------------------
    ' 機能      : インデータ取込み　梁プロパティ（種類,寸法,関連要素）
    '-------------------------------------------------------------------------------
    Public Function GetFilePBar(flagExec, numRow, str) As String
        ' Any exception, such as an index past the end of str, is caught at the end and turned
        ' into a message that includes the row, so callers only ever receive a string.
        Try
            ' Holds messages returned by the table loaders and SetBarValue; an empty value means
            ' that call succeeded.
            Dim buf As String = ""
            Dim idx As Integer
            Dim i As Integer
            ' The last value parsed by Double.TryParse; the INPUT loop and the dimension loop both
            ' reuse it, so it can still hold a value from an earlier field.
            Dim a As Double

            ' Pads str to at least five elements (indices 0 to 4) so the ID, title, material id
            ' and TYPE fields can be read even when the row has fewer columns; a longer row is
            ' left as is.
            For i = str.Length To 4
                ReDim Preserve str(i)
                str(i) = ""
            Next

            '梁プロパティid
            If str(1).trim.Length = 0 Then Return numRow.ToString & "行目の梁プロパティデータのIDをチェックして下さい。" & vbLf & "idは必ず入力して下さい。"
            ' Int32.TryParse accepts surrounding whitespace, so " 12 " is read as ID 12; a decimal
            ' such as "1.5" fails and falls through to the integer-required message.
            If Int32.TryParse(str(1), idx) Then
                ' The count is checked before it is incremented, so at most 999 entries can be
                ' stored; the row that would be number 1000 is rejected here.
                If num.Bar = 999 Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "梁プロパティデータ数が制限" & 999 & "を超えています。"
                If 999 < idx Then Return numRow.ToString & "行目の梁プロパティデータのIDをチェックして下さい。" & vbLf & "idが制限" & 999 & "を超えています。"
                If idx <= 0 Then Return numRow.ToString & "行目の梁プロパティデータのIDをチェックして下さい。" & vbLf & "idには1以上を入力して下さい。"
                ' InIdx is keyed by ID across the Ba, Sh and So tables, so an ID already used by
                ' any of those property types counts as a duplicate, not only a repeated beam ID.
                If InIdx(idx).Ba <> 0 Or InIdx(idx).Sh <> 0 Or InIdx(idx).So <> 0 Then Return numRow.ToString & "行目の梁プロパティデータのIDをチェックして下さい。" & vbLf & "idが重複しています。"

                ' Registers the row: it takes the next Ba slot, stores the ID there and maps the
                ' ID back to that slot, and every later assignment in this function writes to this
                ' same slot.
                num.Bar += 1
                Ba(num.Bar).id = idx
                InIdx(idx).Ba = num.Bar
            Else
                Return numRow.ToString & "行目の梁プロパティデータのIDをチェックして下さい。" & vbLf & "idには整数を入力して下さい。"
            End If

            '梁プロパティタイトル
            Ba(num.Bar).Title = str(2).trim

            'マテリアルid
            If str(3).Trim.Length <> 0 Then
                ' A material id only has to be a positive integer here; whether it refers to
                ' existing material data is not checked in this function.
                If Int32.TryParse(str(3), idx) Then
                    If idx <= 0 Then Return numRow.ToString & "行目の梁プロパティデータのmidをチェックして下さい。" & vbLf & "マテリアルデータにmidには1以上を入力して下さい。"
                    Ba(num.Bar).mid = idx
                Else
                    Return numRow.ToString & "行目の梁プロパティデータのmidをチェックして下さい。" & vbLf & "midには整数を入力して下さい。"
                End If
            Else
                ' A blank material id inherits the previous entry's value, so the first entry must
                ' supply one; for example, if entry 1 has mid 3 and entry 2 leaves it blank, entry
                ' 2 gets mid 3.
                If num.Bar = 1 Then
                    Return numRow.ToString & "行目の梁プロパティデータのmidをチェックして下さい。" & vbLf & "最初のmidは入力して下さい。"
                End If
                Ba(num.Bar).mid = Ba(num.Bar - 1).mid
            End If

            'TYPE
            If str(4).Trim.Length = 0 Then Return numRow.ToString & "行目の梁プロパティデータのTYPEをチェックして下さい。" & vbLf & "TYPEは必ず入力して下さい。"
            ' The trimmed TYPE is stored before validation, and the checks below read it back from
            ' Ba.
            Ba(num.Bar).Type = str(4).Trim
            ' A TYPE passes if it equals a PbarType entry exactly (case-sensitive) or starts with
            ' J or U in either case; the error is returned only after the last entry has failed,
            ' and an empty PbarType lets every TYPE pass.
            For i = 0 To PbarType.Length - 1
                If Ba(num.Bar).Type = PbarType(i) OrElse (Ba(num.Bar).Type.ToUpper.Substring(0, 1) = "J" Or Ba(num.Bar).Type.ToUpper.Substring(0, 1) = "U") Then Exit For
                If i = PbarType.Length - 1 Then Return numRow.ToString & "行目の梁プロパティデータのTYPEをチェックして下さい。" & vbLf & "入力された梁タイプが間違っています。"
            Next

            '直接入力の場合、プロパティ数を合わせる
            If Ba(num.Bar).Type.ToUpper = "INPUT" Then
                ' Pads str to at least 19 elements so that fields 5 to 18 exist; str(19) and
                ' str(20) exist only if the row itself supplies them.
                For i = str.Length To 18
                    ReDim Preserve str(i)
                    str(i) = ""
                Next
                ' sKnj(i - 5) gives the label for field i, so field 5 is 断面積 and field 20 is I12.
                Dim sKnj() As String = {"断面積", "断面二次Iz", "断面二次Iy", "ねじり定数", "NSM", "C1", "C2", "D1", "D2", "E1", "E2", "F1", "F2", "K11", "K2", "I12"}
                ' Blank fields are skipped and keep whatever the Ba slot already holds; only
                ' non-blank fields are parsed and stored.
                For i = 5 To str.Length - 1
                    If str(i).Trim.Length = 0 Then
                        If i >= 6 AndAlso i <= 8 Then
                            If a < 0 Then
                                Return numRow.ToString & "行目の梁プロパティデータの" & sKnj(i - 5) & "をチェックして下さい。" & vbLf & sKnj(i - 5) & "は必ず入力して下さい。"
                            End If
                        End If
                    Else
                        If Double.TryParse(str(i), a) Then
                            ' Only fields 6 to 8 (i1, i2 and j) must be non-negative; the area and
                            ' the other coefficients may be negative.
                            If i >= 6 AndAlso i <= 8 Then
                                If a < 0 Then
                                    Return numRow.ToString & "行目の梁プロパティデータの" & sKnj(i - 5) & "をチェックして下さい。" & vbLf & sKnj(i - 5) & "は0以上を入力して下さい。"
                                End If
                            End If
                            ' Maps field position to member: 5 is a, 6 to 8 are i1, i2 and j, 9 is
                            ' nsm, 10 to 17 are the c, d, e and f pairs, 18 and 19 are k1 and k2,
                            ' and 20 is i12.
                            Select Case i
                                Case 5
                                    Ba(num.Bar).a = a
                                Case 6
                                    Ba(num.Bar).i1 = a
                                Case 7
                                    Ba(num.Bar).i2 = a
                                Case 8
                                    Ba(num.Bar).j = a
                                Case 9
                                    Ba(num.Bar).nsm = a
                                Case 10
                                    Ba(num.Bar).c1 = a
                                Case 11
                                    Ba(num.Bar).c2 = a
                                Case 12
                                    Ba(num.Bar).d1 = a
                                Case 13
                                    Ba(num.Bar).d2 = a
                                Case 14
                                    Ba(num.Bar).e1 = a
                                Case 15
                                    Ba(num.Bar).e2 = a
                                Case 16
                                    Ba(num.Bar).f1 = a
                                Case 17
                                    Ba(num.Bar).f2 = a
                                Case 18
                                    Ba(num.Bar).k1 = a
                                Case 19
                                    Ba(num.Bar).k2 = a
                                Case 20
                                    Ba(num.Bar).i12 = a
                            End Select
                        Else
                            Return numRow.ToString & "行目の梁プロパティデータの" & sKnj(i - 5) & "をチェックして下さい。" & vbLf & sKnj(i - 5) & "には実数を入力して下さい。"
                        End If
                    End If
                Next
            ElseIf Ba(num.Bar).Type.ToUpper.Substring(0, 1) <> "J" AndAlso Ba(num.Bar).Type.ToUpper.Substring(0, 1) <> "U" Then
                'タイプに応じてdim数をチェック
                Dim BarDimSt As Integer = 0
                ' Sets how many dimensions the type needs; a type that is not listed gets 0, so no
                ' dimensions are read or checked.
                Select Case Ba(num.Bar).Type.ToUpper
                    Case "ROD"
                        BarDimSt = 1
                    Case "TUBE", "BAR"
                        BarDimSt = 2
                    Case "HEXA"
                        BarDimSt = 3
                    Case "L", "CHAN", "T", "BOX", "CROSS", "H", "T1", "I1", "CHAN1", "Z", "CHAN2", "T2", "HAT"
                        BarDimSt = 4
                    Case "HAT1"
                        BarDimSt = 5
                    Case "I", "BOX1"
                        BarDimSt = 6
                End Select

                ' Pads str to at least nine elements so that DIM1 to DIM4 (str(5) to str(8))
                ' exist.
                For i = str.Length To 8
                    ReDim Preserve str(i)
                    str(i) = ""
                Next

                ' dim99 uses indices 1 to 6 for DIM1 to DIM6 and leaves index 0 unused; dimensions
                ' the type does not need stay 0.
                Dim dim99(6) As Double
                ' DIMn is read from str(4 + n); for example, HEXA needs 3 dimensions, so fields 5
                ' to 7 become DIM1 to DIM3.
                For i = 5 To 4 + BarDimSt
                    ' A blank field fails TryParse, so a missing dimension gets the real-number
                    ' message here before the blank check below is reached.
                    If Double.TryParse(str(i), a) Then
                        If a < 0 Then
                            Return numRow.ToString & "行目の梁プロパティデータのdim" & (i - 4).ToString & "をチェックして下さい。" & vbLf & "Dim" & (i - 4).ToString & "は0以上を入力して下さい。"
                        End If
                    Else
                        Return numRow.ToString & "行目の梁プロパティデータのdim" & (i - 4).ToString & "をチェックして下さい。" & vbLf & "Dim" & (i - 4).ToString & "には実数を入力して下さい。"
                    End If

                    '各寸法のdimをチェック(未定義dimが存在する場合)
                    If str(i).Trim.Length = 0 Then
                        Return numRow.ToString & "行目の梁プロパティデータのdim" & (i - 4).ToString & "をチェックして下さい。" & vbLf & "Dim" & (i - 4).ToString & "は必ず入力して下さい。"
                    Else
                        If Double.TryParse(str(i), a) Then
                            If a < 0 Then
                                Return numRow.ToString & "行目の梁プロパティデータのdim" & (i - 4).ToString & "をチェックして下さい。" & vbLf & "Dim" & (i - 4).ToString & "は0以上を入力して下さい。"
                            End If
                            ' Each dimension goes both into the Ba slot and into dim99, and the
                            ' consistency checks below read dim99.
                            Select Case i
                                Case 5
                                    Ba(num.Bar).di1 = a
                                    dim99(1) = a
                                Case 6
                                    Ba(num.Bar).di2 = a
                                    dim99(2) = a
                                Case 7
                                    Ba(num.Bar).di3 = a
                                    dim99(3) = a
                                Case 8
                                    Ba(num.Bar).di4 = a
                                    dim99(4) = a
                                Case 9
                                    Ba(num.Bar).di5 = a
                                    dim99(5) = a
                                Case 10
                                    Ba(num.Bar).di6 = a
                                    dim99(6) = a
                            End Select
                        End If
                    End If
                Next

                For i = 1 To BarDimSt
                    If dim99(i) < 0 Then
                        Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法は必ず" & BarDimSt.ToString & "つ入力して下さい。"
                    End If
                Next

                'ありえない寸法じゃないかチェック
                Select Case Ba(num.Bar).Type
                    Case "TUBE"
                        If dim99(1) <= dim99(2) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM1がDIM2以下になっています。"
                    Case "L"
                        If dim99(1) <= dim99(3) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM1がDIM3以下になっています。"
                        If dim99(2) <= dim99(4) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM2がDIM4以下になっています。"
                    Case "I"
                        ' For I, DIM1 must exceed DIM5 + DIM6; for example, DIM1 = 100 with DIM5 =
                        ' 10 and DIM6 = 10 passes, because 100 > 20.
                        If dim99(1) <= dim99(5) + dim99(6) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM1がDIM5+DIM6以下になっています。"
                        If dim99(2) <= dim99(4) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM2がDIM4以下になっています。"
                        If dim99(3) <= dim99(4) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM3がDIM4以下になっています。"
                    Case "CHAN"
                        If dim99(1) <= dim99(3) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM1がDIM3以下になっています。"
                        If dim99(2) <= dim99(4) + dim99(4) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM2がDIM4+DIM4以下になっています。"
                    Case "T"
                        If dim99(1) <= dim99(4) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM1がDIM4以下になっています。"
                        If dim99(2) <= dim99(3) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM2がDIM3以下になっています。"
                    Case "BOX"
                        ' For BOX, DIM1 must exceed twice DIM4 and DIM2 must exceed twice DIM3;
                        ' for example, DIM1 = 50 with DIM4 = 25 fails, because 50 is not greater
                        ' than 50.
                        If dim99(1) <= dim99(4) + dim99(4) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM1がDIM4+DIM4以下になっています。"
                        If dim99(2) <= dim99(3) + dim99(3) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM2がDIM3+DIM3以下になっています。"
                    Case "CROSS"
                        If dim99(3) <= dim99(4) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM3がDIM4以下になっています。"
                    Case "H"
                        If dim99(3) <= dim99(4) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM3がDIM4以下になっています。"
                    Case "T1"
                        If dim99(1) <= dim99(4) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM1がDIM4以下になっています。"
                    Case "I1", "CHAN1", "Z"
                        If dim99(4) <= dim99(3) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM4がDIM3以下になっています。"
                    Case "CHAN2"
                        If dim99(3) <= dim99(2) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM3がDIM2以下になっています。"
                        If dim99(4) <= dim99(1) + dim99(1) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM4がDIM1+DIM1以下になっています。"
                    Case "T2"
                        If dim99(1) <= dim99(4) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM1がDIM4以下になっています。"
                        If dim99(2) <= dim99(3) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM2がDIM3以下になっています。"
                    Case "BOX1"
                        If dim99(1) <= dim99(5) + dim99(6) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM1がDIM5+DIM6以下になっています。"
                        If dim99(2) <= dim99(3) + dim99(4) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM2がDIM3+DIM4以下になっています。"
                    Case "HEXA"
                        If dim99(2) <= dim99(1) + dim99(1) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM2がDIM1+DIM1以下になっています。"
                    Case "HAT"
                        If dim99(1) <= dim99(2) + dim99(2) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM1がDIM2+DIM2以下になっています。"
                        If dim99(3) <= dim99(2) + dim99(2) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM3がDIM2+DIM2以下になっています。"
                    Case "HAT1"
                        If dim99(1) <= dim99(3) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM1がDIM3以下になっています。"
                        ' HAT1 checks DIM2 against DIM4 counted twice plus DIM5, which is the only
                        ' three-term sum in this list.
                        If dim99(2) <= dim99(4) + dim99(4) + dim99(5) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM2がDIM4+DIM4+DIM5以下になっています。"
                        If dim99(3) <= dim99(4) + dim99(4) Then Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM3がDIM4+DIM4以下になっています。"
                End Select
            End If

            '実行時の場合 JISの場合 梁を実行する　かつ　梁を実行中のみ有効
            If flagExec Then
                ' Substring(1, 1) needs a TYPE of at least two characters; a one-letter J or U
                ' raises an exception that the Catch turns into the row error message.
                If Ba(num.Bar).Type.Trim.ToUpper.Substring(0, 1) = "J" Then
                    ' Only a second letter of L, I, C or H is resolved; any other J type returns
                    ' success right away without loading the table or calling SetBarValue.
                    Select Case Ba(num.Bar).Type.Trim.ToUpper.Substring(1, 1)
                        Case "L", "I", "C", "H"
                        Case Else
                            Return ""
                    End Select

                    ' flagJisBarData makes the JIS table load only once while the flag stays set,
                    ' so later J rows reuse the data already loaded; the path comes from
                    ' Main.FileBarPropJis when it is non-empty, otherwise from this module's
                    ' FileBarPropJis.
                    If Not flagJisBarData Then
                        Dim file As String = ""
                        If Main.FileBarPropJis.Length <> 0 Then
                            file = Main.FileBarPropJis
                        Else
                            file = FileBarPropJis
                        End If
                        buf = GetFileBarJisData(file)
                        ' A load error is returned as-is, without the row prefix, and the flag
                        ' stays unset, so a later J row would try loading again.
                        If buf.Length <> 0 Then Return buf
                        flagJisBarData = True
                    End If
                    ' SetBarValue is given the slot number, not the ID; any message it returns
                    ' gets the row prefix added.
                    buf = SetBarValue(num.Bar)
                    If buf.Length <> 0 Then
                        Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & buf
                    End If
                ElseIf Ba(num.Bar).Type.Trim.ToUpper.Substring(0, 1) = "U" Then
                    ' Mirrors the J branch, but uses the user table, flagUserBarData and the
                    ' FileBarPropUser paths.
                    Select Case Ba(num.Bar).Type.Trim.ToUpper.Substring(1, 1)
                        Case "L", "I", "C", "H"
                        Case Else
                            Return ""
                    End Select
                    If Not flagUserBarData Then
                        Dim file As String = ""
                        If Main.FileBarPropUser.Length <> 0 Then
                            file = Main.FileBarPropUser
                        Else
                            file = FileBarPropUser
                        End If
                        buf = GetFileBarUserData(file)
                        If buf.Length <> 0 Then Return buf
                        flagUserBarData = True
                    End If
                    buf = SetBarValue(num.Bar)
                    If buf.Length <> 0 Then
                        Return numRow.ToString & "行目の梁プロパティデータをチェックして下さい。" & vbLf & buf
                    End If
                End If
            End If

            ' An empty string tells the caller the row was accepted.
            Return ""

        Catch ex As Exception
            ' Reports any unexpected exception with its message and stack trace; the Ba slot and
            ' count registered earlier in this call are not rolled back.
            Return "｢梁プロパティ｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
