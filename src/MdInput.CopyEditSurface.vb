Option Strict Off
Option Explicit On

Partial Module MdInput

    '========================================================================================
    '   機　能：｢サーフェイスコピー」のロードするデータの読込を行う
    '      引　数：       ARG1(I/ )：行番号
    '               ARG2(I/ )：データ内容
    '      戻り値：エラーメッセージ
    '
    '
    '========================================================================================
    Public Function GetFileCopyEditSurface(ByVal numRow, ByVal str) As String

        ' iLast ends up as the number of fields up to and including the last non-blank one; it
        ' stays 0 when every field is blank.
        Dim iLast As Integer 'データの最後の行

        Try
            'データの最後の行を取得する(ブランクを最終とする)
            For cn As Integer = str.Length - 1 To 0 Step -1
                ' A field counts as blank when it is empty or only whitespace after Trim, so
                ' trailing blank fields are ignored; for example, fields
                ' "CPESUS","1","5","2","0","0","0","","" give iLast 7. The Trim and Length calls
                ' are late bound because str is untyped under Option Strict Off.
                If (str(cn).trim.length <> 0) Then
                    iLast = cn + 1
                    ' Exit For stops at the first non-blank field from the end, so a blank field
                    ' earlier in the row stays inside the counted range and fails the numeric
                    ' parsing later.
                    Exit For
                End If
            Next

            'データ数のチェック
            Dim iType As Integer

            '------------------------------------------------------------
            'タイトル行のチェック
            '------------------------------------------------------------
            Select Case str(0).trim.toupper
                '形状の設定
                Case "CPESUS"
                    ' iType records which row layout was recognised; it is written into the entry
                    ' and later chooses the parsing branch and which temporary arrays get filled.
                    iType = 0
                    ' Seven is the smallest count of the form 3 + 4n with at least one group.
                    If iLast < 7 Then
                        ' The count is checked before any field is parsed, so a short row is
                        ' reported by its size alone even if its fields are also malformed.
                        GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                                 "データ数は最低７つ入力して下さい。"
                        Exit Function
                    ElseIf (iLast - 3) Mod 4 Then
                        ' The Mod result is used directly as the condition, and any nonzero
                        ' remainder is treated as True. For example, iLast 9 gives (9 - 3) Mod 4 =
                        ' 2 and is rejected, while iLast 11 gives 0 and passes with two groups.
                        GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                                 "データ数は７＋４×ｎ入力して下さい。"
                        Exit Function
                    End If
                ' CPESUC has the same four-field group layout and counts as CPESUS; only the
                ' stored iType differs, which later sends the fourth field of each group to
                ' arrIncL instead of arrIncS2.
                Case "CPESUC"
                    iType = 1
                    If iLast < 7 Then
                        GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                                 "データ数は最低７つ入力して下さい。"
                        Exit Function
                    ElseIf (iLast - 3) Mod 4 Then
                        GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                                 "データ数は７＋４×ｎ入力して下さい。"
                        Exit Function
                    End If
                ' CPESUP also uses four-field groups, but its fourth field goes to arrIncP.
                Case "CPESUP"
                    iType = 2
                    If iLast < 7 Then
                        GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                                 "データ数は最低７つ入力して下さい。"
                        Exit Function
                    ElseIf (iLast - 3) Mod 4 Then
                        GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                                 "データ数は７＋４×ｎ入力して下さい。"
                        Exit Function
                    End If
                ' CPESUPC uses five-field groups after the same three header fields, so the
                ' minimum is 3 + 5 = 8; iLast 13 gives (13 - 3) Mod 5 = 0 and two groups, while
                ' iLast 12 gives 4 and is rejected.
                Case "CPESUPC"
                    iType = 3
                    If iLast < 8 Then
                        GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                                 "データ数は最低８つ入力して下さい。"
                        Exit Function
                    ElseIf (iLast - 3) Mod 5 Then
                        GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                                 "データ数は８＋５×ｎ入力して下さい。"
                        Exit Function
                    End If
                ' CPESUN uses six-field groups that include three coordinate offsets, so the
                ' minimum is 3 + 6 = 9 and iLast 15 is the next valid count.
                Case "CPESUN"
                    iType = 4
                    If iLast < 9 Then
                        GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                                 "データ数は最低９つ入力して下さい。"
                        Exit Function
                    ElseIf (iLast - 3) Mod 6 Then
                        GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                                 "データ数は９＋６×ｎ入力して下さい。"
                        Exit Function
                    End If
                ' CPESUNC uses seven-field groups, so the minimum is 3 + 7 = 10; iLast 17 gives
                ' (17 - 3) Mod 7 = 0 and two groups.
                Case "CPESUNC"
                    iType = 5
                    If iLast < 10 Then
                        GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                                 "データ数は最低１０つ入力して下さい。"
                        Exit Function
                    ElseIf (iLast - 3) Mod 7 Then
                        GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                                 "データ数は１０＋７×ｎ入力して下さい。"
                        Exit Function
                    End If
                ' The message here quotes str(0) as it was read, untrimmed, so the user sees the
                ' unrecognised keyword exactly.
                Case Else
                    ' Any other keyword, including a blank first field, is rejected before the
                    ' entry counter is touched.
                    GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータ" & str(0) & "をチェックして下さい。"
                    Exit Function
            End Select

            ' iCnt counts the groups completed so far and is the array index for the group being
            ' read.
            Dim iCnt As Integer 'データの個数
            ' iVal and dVal are reused for every field; after a successful parse they hold that
            ' field's value, and the storing Select blocks below read them instead of parsing
            ' again.
            Dim iVal As Integer
            Dim dVal As Double

            '読込んだ値の一時配列
            Dim arrN() As Integer
            ' The temporary arrays start as Nothing and are grown one element at a time with ReDim
            ' Preserve, each to iCnt + 1 elements when its position in the current group is
            ' reached.
            Dim arrInc() As Integer
            Dim arrIncP() As Integer
            Dim arrIncL() As Integer
            Dim arrIncS() As Integer
            Dim arrIncS2() As Integer
            Dim arrX() As Double
            Dim arrY() As Double
            Dim arrZ() As Double

            ' Starting at zero puts the first group at index 0 of every array.
            iCnt = 0
            ' The entry after the last counted one is filled through the With block below, and the
            ' counter is advanced only after the whole row has been read.
            With CopyEsu(num.CopyEsu + 1)
                ' iType is written before any field is parsed, so an early return leaves this
                ' value, and possibly .idf and .idl, in the slot past num.CopyEsu; that slot is
                ' not counted, and the next successful call into it writes all of these fields
                ' again.
                .iType = iType

                'データ数分チェック
                For cn As Integer = 1 To iLast - 1
                    ' Fields 1 and 2 are the first and last surface IDs, and both must parse as
                    ' integers of at least 1. The Continue For in the next block keeps these two
                    ' fields out of the group parsing.
                    Select Case cn
                        Case 1, 2
                            ' mArr is indexed by cn - 1, so field 1 gets the first-ID label and
                            ' field 2 the last-ID label in the messages.
                            Dim mArr() As String = {"最初のサーフェイスID",
                                                    "最後のサーフェイスID"
                                                   }
                            ' Integer.TryParse with its default styles accepts surrounding
                            ' whitespace and a leading sign but not a decimal point, so a value
                            ' such as 1.5 is rejected here.
                            If Not Integer.TryParse(str(cn), iVal) Then
                                GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                    mArr(cn - 1) & "には整数を入力して下さい。"
                                Exit Function
                            Else
                                ' Zero and negative IDs are rejected here; values beyond the
                                ' Integer range have already failed TryParse.
                                If iVal <= 0 Then
                                    GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                        mArr(cn - 1) & "には1以上を入力して下さい。"
                                    Exit Function
                                End If
                            End If
                    End Select

                    ' This second Select runs only after the ID checks have passed, so iVal holds
                    ' the parsed ID for fields 1 and 2; for fields 3 onward neither case matches
                    ' and control falls through to the group parsing.
                    Select Case cn
                        Case 1
                            ' The first ID is stored at once because the next pass compares the
                            ' last ID against it.
                            .idf = iVal : Continue For
                        Case 2
                            ' The last ID may equal the first but may not be smaller, so a single
                            ' surface is allowed. This check relies on .idf having been set on the
                            ' previous pass.
                            If iVal < .idf Then
                                GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                "最後のサーフェイスIDが最初のサーフェイスIDより小さい値が入力されています。"
                                Exit Function
                            Else
                                ' For example, IDs 5 and 5 are accepted, while 5 followed by 3 is
                                ' rejected above.
                                .idl = iVal : Continue For
                            End If
                    End Select

                    ' .iType was set from iType just before the loop, so this reads the same value
                    ' that the title check chose.
                    Select Case .iType
                        Case 0
                            ' The labels follow the order of fields in a group, so (cn - 3) Mod 4
                            ' picks the label of the field that failed.
                            Dim mArr() As String = {"繰り返し数",
                                                    "カーブIDの増分",
                                                    "サーフェイス1IDの増分",
                                                    "サーフェイス2IDの増分"
                                                   }
                            ' For example, a bad value at cn 8 gives (8 - 3) Mod 4 = 1, and the
                            ' message names the curve ID increment.
                            If Not Integer.TryParse(str(cn), iVal) Then
                                GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                    mArr((cn - 3) Mod 4) & "には整数を入力して下さい。"
                                Exit Function
                            Else
                                ' Only the repeat count, the first field of each group, must be at
                                ' least 1; the ID increments may be zero or negative.
                                If (cn - 3) Mod 4 = 0 Then
                                    If iVal <= 0 Then
                                        GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                        mArr((cn - 3) Mod 4) & "には1以上を入力して下さい。"
                                        Exit Function
                                    End If
                                End If
                            End If

                            ' (cn - 3) Mod 4 is the field's position within its group. With 11
                            ' fields, cn 3 to 6 fill index 0 and cn 7 to 10 fill index 1.
                            Select Case (cn - 3) Mod 4
                                ' ReDim Preserve keeps the values of earlier groups while
                                ' extending the array; at cn 3 with iCnt 0, arrN becomes one
                                ' element long.
                                Case 0 : ReDim Preserve arrN(iCnt) : arrN(iCnt) = iVal : Continue For
                                Case 1 : ReDim Preserve arrInc(iCnt) : arrInc(iCnt) = iVal : Continue For
                                Case 2 : ReDim Preserve arrIncS(iCnt) : arrIncS(iCnt) = iVal : Continue For
                                ' iCnt moves on only after a group's last field, so every array
                                ' holds one element per group and a given index refers to the same
                                ' group in all arrays.
                                Case 3 : ReDim Preserve arrIncS2(iCnt) : arrIncS2(iCnt) = iVal : iCnt += 1 : Continue For
                            End Select

                        ' CPESUC groups are validated like CPESUS groups, and the positive check
                        ' still applies only to the repeat count at position 0.
                        Case 1
                            Dim mArr() As String = {"繰り返し数",
                                                    "カーブIDの増分",
                                                    "サーフェイスIDの増分",
                                                    "カーブIDの増分"
                                                   }
                            If Not Integer.TryParse(str(cn), iVal) Then
                                GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                    mArr((cn - 3) Mod 4) & "には整数を入力して下さい。"
                                Exit Function
                            Else
                                If (cn - 3) Mod 4 = 0 Then
                                    If iVal <= 0 Then
                                        GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                        mArr((cn - 3) Mod 4) & "には1以上を入力して下さい。"
                                        Exit Function
                                    End If
                                End If
                            End If

                            Select Case (cn - 3) Mod 4
                                Case 0 : ReDim Preserve arrN(iCnt) : arrN(iCnt) = iVal : Continue For
                                Case 1 : ReDim Preserve arrInc(iCnt) : arrInc(iCnt) = iVal : Continue For
                                Case 2 : ReDim Preserve arrIncS(iCnt) : arrIncS(iCnt) = iVal : Continue For
                                ' The fourth field lands in arrIncL here, so a CPESUC entry leaves
                                ' arrIncS2 as Nothing.
                                Case 3 : ReDim Preserve arrIncL(iCnt) : arrIncL(iCnt) = iVal : iCnt += 1 : Continue For
                            End Select

                        ' CPESUP groups follow the same four-field pattern, with the point ID
                        ' increment in the fourth position.
                        Case 2
                            Dim mArr() As String = {"繰り返し数",
                                                    "カーブIDの増分",
                                                    "サーフェイスIDの増分",
                                                    "ポイントIDの増分"
                                                   }
                            If Not Integer.TryParse(str(cn), iVal) Then
                                GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                    mArr((cn - 3) Mod 4) & "には整数を入力して下さい。"
                                Exit Function
                            Else
                                If (cn - 3) Mod 4 = 0 Then
                                    If iVal <= 0 Then
                                        GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                        mArr((cn - 3) Mod 4) & "には1以上を入力して下さい。"
                                        Exit Function
                                    End If
                                End If
                            End If

                            Select Case (cn - 3) Mod 4
                                Case 0 : ReDim Preserve arrN(iCnt) : arrN(iCnt) = iVal : Continue For
                                Case 1 : ReDim Preserve arrInc(iCnt) : arrInc(iCnt) = iVal : Continue For
                                Case 2 : ReDim Preserve arrIncS(iCnt) : arrIncS(iCnt) = iVal : Continue For
                                ' The fourth field goes to arrIncP, and advancing iCnt closes the
                                ' group.
                                Case 3 : ReDim Preserve arrIncP(iCnt) : arrIncP(iCnt) = iVal : iCnt += 1 : Continue For
                            End Select

                        ' CPESUPC groups add a fifth field, so each position is computed with Mod
                        ' 5 instead of Mod 4.
                        Case 3
                            Dim mArr() As String = {"繰り返し数",
                                                    "カーブIDの増分",
                                                    "サーフェイスIDの増分",
                                                    "ポイントIDの増分",
                                                    "カーブIDの増分"
                                                   }
                            ' For example, cn 9 gives (9 - 3) Mod 5 = 1, the curve ID increment of
                            ' the second group, because cn 8 to 12 form that group.
                            If Not Integer.TryParse(str(cn), iVal) Then
                                GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                    mArr((cn - 3) Mod 5) & "には整数を入力して下さい。"
                                Exit Function
                            Else
                                If (cn - 3) Mod 5 = 0 Then
                                    If iVal <= 0 Then
                                        GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                        mArr((cn - 3) Mod 5) & "には1以上を入力して下さい。"
                                        Exit Function
                                    End If
                                End If
                            End If

                            ' The fifth field of each group is stored in arrIncL, and iCnt
                            ' advances after it.
                            Select Case (cn - 3) Mod 5
                                ' Positions 0 to 2 fill the same arrays as in the four-field
                                ' layouts, and position 3 fills the same arrIncP as in CPESUP.
                                Case 0 : ReDim Preserve arrN(iCnt) : arrN(iCnt) = iVal : Continue For
                                Case 1 : ReDim Preserve arrInc(iCnt) : arrInc(iCnt) = iVal : Continue For
                                Case 2 : ReDim Preserve arrIncS(iCnt) : arrIncS(iCnt) = iVal : Continue For
                                Case 3 : ReDim Preserve arrIncP(iCnt) : arrIncP(iCnt) = iVal : Continue For
                                Case 4 : ReDim Preserve arrIncL(iCnt) : arrIncL(iCnt) = iVal : iCnt += 1 : Continue For
                            End Select

                        ' CPESUN groups have six fields: three integers followed by three
                        ' coordinate offsets.
                        Case 4
                            Dim mArr() As String = {"繰り返し数",
                                                    "カーブIDの増分",
                                                    "サーフェイスIDの増分",
                                                    "X座標の増分",
                                                    "Y座標の増分",
                                                    "Z座標の増分"
                                                   }
                            ' The repeat count and the ID increments are integers, while the three
                            ' coordinate offsets are parsed as Double.
                            Select Case (cn - 3) Mod 6
                                Case 0, 1, 2
                                    ' A failing integer field is reported with the label chosen by
                                    ' (cn - 3) Mod 6; for example, cn 10 gives 1, the curve ID
                                    ' increment of the second group.
                                    If Not Integer.TryParse(str(cn), iVal) Then
                                        GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                        mArr((cn - 3) Mod 6) & "には整数を入力して下さい。"
                                        Exit Function
                                    Else
                                        If (cn - 3) Mod 6 = 0 Then
                                            If iVal <= 0 Then
                                                GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                                mArr((cn - 3) Mod 6) & "には1以上を入力して下さい。"
                                                Exit Function
                                            End If
                                        End If
                                    End If
                                Case 3, 4, 5
                                    ' Double.TryParse without a format provider reads the text
                                    ' using the current culture's number format.
                                    If Not Double.TryParse(str(cn), dVal) Then
                                        ' A coordinate that fails to parse is reported as needing
                                        ' a real number; coordinates get no range check, so zero
                                        ' and negative offsets pass.
                                        GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                        mArr((cn - 3) Mod 6) & "には実数を入力して下さい。"
                                        Exit Function
                                    End If
                            End Select

                            ' The position is computed again here to send the value that was just
                            ' validated into its array.
                            Select Case (cn - 3) Mod 6
                                Case 0 : ReDim Preserve arrN(iCnt) : arrN(iCnt) = iVal : Continue For
                                Case 1 : ReDim Preserve arrInc(iCnt) : arrInc(iCnt) = iVal : Continue For
                                Case 2 : ReDim Preserve arrIncS(iCnt) : arrIncS(iCnt) = iVal : Continue For
                                ' Coordinate positions store dVal; iVal still holds an earlier
                                ' integer field and is not used here.
                                Case 3 : ReDim Preserve arrX(iCnt) : arrX(iCnt) = dVal : Continue For
                                Case 4 : ReDim Preserve arrY(iCnt) : arrY(iCnt) = dVal : Continue For
                                ' For example, with 15 fields the Z offsets sit at cn 8 and cn 14,
                                ' and each of them closes one group.
                                Case 5 : ReDim Preserve arrZ(iCnt) : arrZ(iCnt) = dVal : iCnt += 1 : Continue For
                            End Select

                        ' CPESUNC groups have seven fields: the CPESUN layout followed by one more
                        ' integer field.
                        Case 5
                            Dim mArr() As String = {"繰り返し数",
                                                    "カーブIDの増分",
                                                    "サーフェイスIDの増分",
                                                    "X座標の増分",
                                                    "Y座標の増分",
                                                    "Z座標の増分",
                                                    "カーブIDの増分"
                                                   }
                            ' Integer and real positions are validated separately, so text such as
                            ' 1.5 is accepted at positions 3 to 5 but rejected at positions 0, 1,
                            ' 2 and 6.
                            Select Case (cn - 3) Mod 7
                                ' The seventh field of each group is an integer again, even though
                                ' it comes after the coordinates.
                                Case 0, 1, 2, 6
                                    If Not Integer.TryParse(str(cn), iVal) Then
                                        GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                        mArr((cn - 3) Mod 7) & "には整数を入力して下さい。"
                                        Exit Function
                                    Else
                                        If (cn - 3) Mod 7 = 0 Then
                                            If iVal <= 0 Then
                                                GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                                mArr((cn - 3) Mod 7) & "には1以上を入力して下さい。"
                                                Exit Function
                                            End If
                                        End If
                                    End If
                                Case 3, 4, 5
                                    If Not Double.TryParse(str(cn), dVal) Then
                                        GetFileCopyEditSurface = numRow.ToString() & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                        mArr((cn - 3) Mod 7) & "には実数を入力して下さい。"
                                        Exit Function
                                    End If
                            End Select

                            Select Case (cn - 3) Mod 7
                                Case 0 : ReDim Preserve arrN(iCnt) : arrN(iCnt) = iVal : Continue For
                                Case 1 : ReDim Preserve arrInc(iCnt) : arrInc(iCnt) = iVal : Continue For
                                Case 2 : ReDim Preserve arrIncS(iCnt) : arrIncS(iCnt) = iVal : Continue For
                                Case 3 : ReDim Preserve arrX(iCnt) : arrX(iCnt) = dVal : Continue For
                                Case 4 : ReDim Preserve arrY(iCnt) : arrY(iCnt) = dVal : Continue For
                                Case 5 : ReDim Preserve arrZ(iCnt) : arrZ(iCnt) = dVal : Continue For
                                ' Position 6 reads iVal, which the integer parse above has just
                                ' set, and closes the group; with 17 fields it closes groups at cn
                                ' 9 and cn 16.
                                Case 6 : ReDim Preserve arrIncL(iCnt) : arrIncL(iCnt) = iVal : iCnt += 1 : Continue For
                            End Select

                        ' This branch is not reached, because iType is always 0 to 5 by this
                        ' point.
                        Case Else
                            Continue For
                    End Select
                Next cn

                ' Arrays that the row type never fills stay Nothing. An entry from CPESUS has no
                ' incP, incL, x, y or z data, and an entry from CPESUN has no incP, incL or incS2
                ' data.
                .n = arrN
                ' After the loop, iCnt equals (iLast - 3) divided by the group size, and each
                ' array this row type fills has exactly iCnt elements; for example, an 11-field
                ' CPESUS row gives two elements each in arrN, arrInc, arrIncS and arrIncS2.
                .inc = arrInc
                .incP = arrIncP
                .incL = arrIncL
                .incS = arrIncS
                .incS2 = arrIncS2
                ' Arrays are reference types, so these assignments give the entry the local arrays
                ' themselves without copying their elements.
                .x = arrX
                .y = arrY
                .z = arrZ
            End With
            ' Incrementing makes the slot just filled the last counted entry, so the next call
            ' writes into the following slot.
            num.CopyEsu += 1

            ' An empty string is the success value, and it is set only after the whole row has
            ' been parsed and stored.
            GetFileCopyEditSurface = ""
        Catch ex As Exception
            ' Any exception, including an empty field array where str(0) does not exist, is
            ' returned as a message with the stack trace instead of being thrown to the caller.
            GetFileCopyEditSurface = "｢サーフェイス編集｣のコピーインプットデータの読込み中に予期しないエラーが発生しました。" &
                                     numRow.ToString() & "行目をチェックして下さい。" & vbLf &
                                     ex.Message & vbLf &
                                     ex.StackTrace
        End Try

    End Function

End Module
