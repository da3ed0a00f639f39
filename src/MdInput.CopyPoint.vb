' Checks one input row that describes a point copy. If the row is valid, it is stored as a new
' entry in MdMain.CopyPo, and the function returns an empty string; otherwise it returns an error
' message. The first token of str picks the form: a four-character keyword means repeated groups
' of count, ID increment and X, Y, Z values, while CPPOX, CPPOY or CPPOZ stores one axis letter
' followed by a flat list of coordinate values. Each token is checked and stored in one
' left-to-right pass. MdMain.num.CopyPo is raised and then used as the index of the new entry.
Imports System.Runtime.InteropServices
Imports System
Imports femap
Imports BELVOZA.MdPoint.mod_BELVOZAComUtil
Imports FarPoint.Win.Spread.CellType

Partial Module MdInput

    '''========================================================================================
    '''　機能：　｢コピー｣のインプットデータ読込み関数（エラーチェック）
    '''     
    '''  戻り値：　エラーメッセージ（エラーがない場合、""）
    '''========================================================================================
    Public Function GetFileCopyPoint(numRow, str) As String
        Dim iTmp As Integer
        Dim dTmp As Double
        Dim ij As Integer
        ' These arrays start as Nothing and grow one slot at a time with ReDim Preserve; nData,
        ' incData, xData, yData and zData share the index iCnt, so slot k of each belongs to the
        ' same five-token group.
        Dim nData() As Integer      '繰返し数
        Dim incData() As Integer    'ポイントIDの増分
        Dim xData() As Double       'X座標値
        Dim yData() As Double       'Y座標値
        Dim zData() As Double       'Z座標値
        Dim cData() As Double       '座標値

        Try
            'データ数をチェック
            '末尾からトークンがある行を探す
            ' MatchData.inputData変数を使わず、str引数を使うように修正しました
            Dim pointOriginIndex As Integer
            ' Scans from the end for the last non-blank token, so ij becomes the token count up to
            ' it and trailing blank cells are ignored; if every token is blank, ij stays 0.
            For pointOriginIndex = str.Length - 1 To 0 Step -1

                If str(pointOriginIndex).trim.length <> 0 Then
                    ij = pointOriginIndex + 1
                    Exit For
                End If
            Next

            '第1データが4の時：　繰り返し
            If str(0).trim.length = 4 Then

                '少なくとも８つはあるか（"CPPOx"１つ、"1", "1", "1", "0", "0", "1", "0.0", "1", "1", "0.0",...　で８つ）
                If ij < 8 Then
                    ' The repeat form needs the keyword, first ID, last ID and at least one
                    ' five-token group, so 1 + 2 + 5 = 8 tokens.
                    Return (numRow.ToString & _
                            "行目のポイントのコピーデータをチェックして下さい。" & vbLf & _
                            "データ数は最低８つ入力して下さい。")
                End If

                '８+５×ｎ個でないといけない
                If ((ij - 3) Mod 5) <> 0 Then
                    ' After the keyword and two IDs the rest must split into whole groups of five:
                    ' ij = 8 gives (8 - 3) Mod 5 = 0 and passes, while ij = 10 gives 2 and is
                    ' rejected.
                    Return (numRow.ToString & _
                            "行目のポイントのコピーデータをチェックして下さい。" & vbLf & _
                            "データ数は８＋５×ｎ入力して下さい。")
                End If

            Else
                ' Only the first five characters are compared, upper-cased, so "cppox" also
                ' matches; a keyword shorter than five characters, blank included, makes Substring
                ' throw and ends in the Catch message.
                Select Case (str(0).Trim.ToUpper.Substring(0, 5))
                    Case "CPPOX", "CPPOY", "CPPOZ"
                        ' Keyword, first ID, last ID, ID increment and at least one coordinate
                        ' value make five tokens.
                        If ij < 5 Then
                            Return (numRow.ToString & _
                                    "行目のポイントのコピーデータをチェックして下さい。" & vbLf & _
                                    "データ数は最低５つ入力して下さい。")
                        End If
                    Case Else
                        Return (numRow.ToString & _
                        "行目のポイントのコピーデータ" & str(0) & "をチェックして下さい。")
                End Select
            End If

            '第1データが4の時：　繰り返し
            If str(0).trim.length = 4 Then
                Dim iC As Integer
                Dim iCnt As Integer = 0

                ' The counter is raised first and then used as the index of the entry filled
                ' below, so each call that gets this far takes the next slot of MdMain.CopyPo.
                MdMain.num.CopyPo += 1
                With MdMain.CopyPo(MdMain.num.CopyPo)

                    '座標軸
                    .axis = ""

                    ' Token 0 is the keyword, so the loop reads tokens 1 to ij - 1; for tokens 1
                    ' and 2, iTmp already holds the parsed ID when the Select below runs.
                    For iC = 1 To ij - 1
                        '数値チェック...最初・最後のポイントID
                        If ((iC >= 1) And (iC <= 2)) Then
                            Dim idName As String() = New String() {"最初のポイントID", _
                                                                   "最後のポイントID"}
                            If (Integer.TryParse(str(iC), iTmp)) Then
                                If (iTmp <= 0) Then
                                    Return (numRow.ToString & _
                                            "行目のポイントのコピーデータをチェックして下さい。" & vbLf & _
                                            idName((iC - 1)) + "には1以上を入力して下さい。")
                                End If
                            Else
                                Return (numRow.ToString & _
                                        "行目のポイントのコピーデータをチェックして下さい。" & vbLf & _
                                        idName((iC - 1)) + "には整数を入力して下さい。")
                            End If
                        End If

                        Select Case iC
                            Case 1
                                .idf = iTmp
                                ' Continue For skips the group checks below, where tokens 1 and 2
                                ' would give negative remainders (-2 and -1) from (iC - 3) Mod 5.
                                Continue For
                            ' The last ID may equal the first but must not be smaller, so a copy
                            ' of the single point 5 to 5 is accepted.
                            Case 2
                                '数値チェック...最後のポイントID
                                If iTmp < .idf Then
                                    Return (numRow.ToString & _
                                            "行目のポイントのコピーデータをチェックして下さい。" & vbLf & _
                                            "最後のポイントIDが最初のポイントIDより小さい値が入力されています。")
                                Else
                                    .idl = iTmp
                                End If
                                Continue For
                        End Select

                        Dim data As String() = New String() {"繰り返し数", _
                                                             "ポイントIDの増分", _
                                                             "X座標値", _
                                                             "Y座標値", _
                                                             "Z座標値"}
                        ' (iC - 3) Mod 5 gives the token's place in its group: 0 is the repeat
                        ' count and 1 the ID increment, both positive integers, while 2 to 4 are
                        ' X, Y and Z, any real number; token 9 gives 1, the increment of the
                        ' second group.
                        If ((((iC - 3) Mod 5) >= 0) And (((iC - 3) Mod 5) <= 1)) Then
                            If (Integer.TryParse(str(iC), iTmp)) Then
                                If (iTmp <= 0) Then
                                    Return (numRow.ToString & _
                                            "行目のポイントのコピーデータをチェックして下さい。" & vbLf & _
                                            data((iC - 3) Mod 5) + "には1以上を入力して下さい。")
                                End If
                            Else
                                Return (numRow.ToString & _
                                        "行目のポイントのコピーデータをチェックして下さい。" & vbLf & _
                                        data((iC - 3) Mod 5) + "には整数を入力して下さい。")
                            End If
                        Else
                            ' The data array is indexed by the same remainder, so the message
                            ' names the field that failed.
                            If (Double.TryParse(str(iC), dTmp) = False) Then
                                Return (numRow.ToString & _
                                        "行目のポイントのコピーデータをチェックして下さい。" & vbLf & _
                                        data((iC - 3) Mod 5) + "には実数を入力して下さい。")

                            End If
                        End If

                        ' Each value goes into the array for its place in the group; iTmp or dTmp
                        ' holds the value just parsed for this token.
                        Select Case ((iC - 3) Mod 5)
                            Case 0
                                ReDim Preserve nData(iCnt)
                                nData(iCnt) = iTmp
                            Case 1
                                ReDim Preserve incData(iCnt)
                                incData(iCnt) = iTmp
                            Case 2
                                ReDim Preserve xData(iCnt)
                                xData(iCnt) = dTmp
                            Case 3
                                ReDim Preserve yData(iCnt)
                                yData(iCnt) = dTmp
                            Case 4
                                ReDim Preserve zData(iCnt)
                                zData(iCnt) = dTmp
                                ' iCnt advances only after the Z value, so the five arrays grow
                                ' together; with ij = 13, tokens 3 to 7 fill index 0 and tokens 8
                                ' to 12 fill index 1.
                                iCnt += 1
                        End Select
                    Next

                    ' The arrays are assigned only after every token has passed its check.
                    .n = nData
                    .inc = incData
                    .x = xData
                    .y = yData
                    .z = zData
                End With

            Else
                Dim iCnt As Integer = 0
                Dim iC As Integer

                MdMain.num.CopyPo += 1
                With MdMain.CopyPo(MdMain.num.CopyPo)
                    ' The fifth character of the keyword, X, Y or Z, is stored as the axis; the
                    ' repeat branch stores an empty string instead.
                    .axis = str(0).Trim.ToUpper.Substring(4, 1)
                    Dim data As String() = New String() {"最初のポイントID", _
                                                         "最後のポイントID", _
                                                         "ポイントIDの増分"}

                    ' Tokens 1 to 3 are the first ID, last ID and ID increment, each a positive
                    ' integer; every token from 4 onward is a coordinate value.
                    For iC = 1 To ij - 1
                        '数値チェック...最初・最後のポイントID、増分
                        If ((iC >= 1) And (iC <= 3)) Then
                            If (Integer.TryParse(str(iC), iTmp)) Then
                                If (iTmp <= 0) Then
                                    Return (numRow.ToString & _
                                            "行目のポイントのコピーデータをチェックして下さい。" & vbLf & _
                                            data((iC - 1)) + "には1以上を入力して下さい。")
                                End If
                            Else
                                Return (numRow.ToString & _
                                        "行目のポイントのコピーデータをチェックして下さい。" & vbLf & _
                                        data((iC - 1)) + "には整数を入力して下さい。")
                            End If
                        End If

                        ' No Continue For is needed here, because the Case Else below is reached
                        ' only for tokens after the third.
                        Select Case iC
                            Case 1
                                .idf = iTmp
                            Case 2 '数値チェック...最後のポイントID
                                If iTmp < .idf Then
                                    Return (numRow.ToString & _
                                            "行目のポイントのコピーデータをチェックして下さい。" & vbLf & _
                                            "最後のポイントIDが最初のポイントIDより小さい値が入力されています。")
                                Else
                                    .idl = iTmp
                                End If
                            Case 3
                                .incP = iTmp
                            ' Coordinate values go into cData in input order; with ij = 5 it holds
                            ' exactly one value, token 4.
                            Case Else '数値チェック...座標値
                                If Double.TryParse(str(iC), dTmp) = False Then
                                    Return (numRow.ToString & _
                                            "行目のポイントのコピーデータをチェックして下さい。" & vbLf & _
                                            "座標値には実数をを入力して下さい。")
                                Else
                                    ReDim Preserve cData(iCnt)
                                    cData(iCnt) = dTmp
                                    iCnt += 1
                                End If
                        End Select
                    Next

                    .c = cData
                End With
            End If


            ' An empty string tells the caller the row was accepted and stored.
            Return ""

        Catch ex As Exception
            ' Any exception, such as the Substring or index error from a short or empty row, is
            ' turned into a message with the row number, the exception message and its stack
            ' trace.
            Return ("｢ポイント｣のコピーインプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace)
        End Try

    End Function

End Module
