' Parses one copy-command row of input data, where str holds the row's fields and numRow is the
' row number used in messages. GetFileCopy trims and upper-cases the first field, then uses a
' four- or five-character prefix of it to choose a command family. For each family it passes the
' full keyword and that family's list of allowed keywords to KeyCheck, then hands the whole row to
' a matching GetFileCopy* reader. Every outcome comes back as a string: an empty result means the
' row was accepted, and anything else is a Japanese error message for the caller to show.
Partial Module MdInput

    Public Function GetFileCopy(numRow As Object, str As Object) As String

        Try
            ' strErr starts empty and stays empty only while no check has reported a problem;
            ' every branch below tests its Length rather than comparing it to a value.
            Dim strErr As String = ""

            ' 文字数チェック
            Dim strLine As String
            Dim i As Integer
            For i = str.Length - 1 To 0 Step -1
                If str(i).trim.length <> 0 Then
                    i = i + 1
                    Exit For
                End If
            Next

            ' strLine keeps the normalized keyword for prefix matching, while str(0) is
            ' overwritten with the same normalized text. This means KeyCheck and each reader see
            ' the keyword without surrounding spaces and in upper case, so " cpsup" is handled
            ' like "CPSUP".
            strLine = str(0).trim.toupper
            str(0) = str(0).trim.toupper

            ' Five characters are needed for these three families because their first four letters
            ' clash or match nothing: "CPESUS" and "CPESOCU" both start "CPES", and "CPSSOSU"
            ' would cut to "CPSS", which has no case. For example, "CPESUS" gives "CPESU", while
            ' "CPSUP" falls to the Else branch and gives "CPSU".
            If Left(strLine, 5) = "CPESU" Or Left(strLine, 5) = "CPESO" Or Left(strLine, 5) = "CPSSO" Then
                strLine = Left(strLine, 5)
            Else
                strLine = Left(strLine, 4)
            End If

            ' Each case follows the same order. It first builds the allowed full keywords, then
            ' calls KeyCheck with a descriptive label, and returns at once if that yields a
            ' message. Only then does it call the reader, whose message, empty or not, becomes the
            ' function's result at the final Return.
            Select Case strLine

                Case "CPLN"
                    Dim w座標 = {"CPLNPX", "CPLNPY", "CPLNPZ", "CPLNNO", "CPLNPO",
                                "CPLNCU", "CPLNSU", "CPLNSO", "CPLNID", "CPLNMA", "CPLNRI",
                                "CPLNMA", "CPLNRI", "CPLNMP", "CPLNBU", "CPLNST"}
                    strErr = KeyCheck(numRow, "座標系設定コピー", str(0), w座標)
                    If strErr.Length <> 0 Then Return strErr
                    strErr = GetFileCopyLocalId(numRow, str)

                Case "CPWS"
                    Dim w座標 = {"CPWSX", "CPWSY", "CPWSZ", "CPWSN", "CPWSP"}
                    strErr = KeyCheck(numRow, "ワークプレーンコピー", str(0), w座標)
                    If strErr.Length <> 0 Then Return strErr
                    strErr = GetFileCopyWorkSys(numRow, str)

                Case "CPWP"
                    Dim w座標 = {"CPWPC", "CPWPS"}
                    strErr = KeyCheck(numRow, "ワークプレーン設定コピー", str(0), w座標)
                    If strErr.Length <> 0 Then Return strErr
                    strErr = GetFileCopyWorkId(numRow, str)

                Case "CPLY"
                    Dim w座標 = {"CPLYP", "CPLYC", "CPLYS"}
                    strErr = KeyCheck(numRow, "レイヤ設定コピー", str(0), w座標)
                    If strErr.Length <> 0 Then Return strErr
                    strErr = GetFileCopyLayerId(numRow, str)

                Case "CPPO"
                    Dim w座標 = {"CPPO", "CPPOX", "CPPOY", "CPPOZ"}
                    strErr = KeyCheck(numRow, "ポイントコピー", str(0), w座標)
                    If strErr.Length <> 0 Then Return strErr
                    strErr = GetFileCopyPoint(numRow, str)

                Case "CPLI"
                    Dim w座標 = {"CPLIP", "CPLIN", "CPLIPC", "CPLIC", "CPLINC"}
                    strErr = KeyCheck(numRow, "カーブコピー", str(0), w座標)
                    If strErr.Length <> 0 Then Return strErr
                    strErr = GetFileCopyCurve(numRow, str)

                Case "CPSU"
                    Dim w座標 = {"CPSUP", "CPSUN", "CPSUC", "CPSUS", "CPSUCC"}
                    strErr = KeyCheck(numRow, "サーフェイスコピー", str(0), w座標)
                    If strErr.Length <> 0 Then Return strErr
                    strErr = GetFileCopySurface(numRow, str)

                Case "CPESU"
                    Dim w座標 = {"CPESUS", "CPESUC", "CPESUP", "CPESUPC", "CPESUN", "CPESUNC"}
                    strErr = KeyCheck(numRow, "サーフェイス編集コピー", str(0), w座標)
                    If strErr.Length <> 0 Then Return strErr
                    strErr = GetFileCopyEditSurface(numRow, str)

                Case "CPSO"
                    Dim w座標 = {"CPSOE", "CPSOP"}
                    strErr = KeyCheck(numRow, "ソリッドコピー", str(0), w座標)
                    If strErr.Length <> 0 Then Return strErr
                    strErr = GetFileCopySolid(numRow, str)

                Case "CPESO"
                    Dim w座標 = {"CPESOCU", "CPESOSU", "CPESOSO", "CPESOSOSU"}
                    strErr = KeyCheck(numRow, "ソリッド編集コピー", str(0), w座標)
                    If strErr.Length <> 0 Then Return strErr
                    strErr = GetFileCopyEditSolid(numRow, str)

                Case "CPSSO"
                    Dim w座標 = {"CPSSOSU", "CPSSOSO"}
                    strErr = KeyCheck(numRow, "ソリッド分割コピー", str(0), w座標)
                    If strErr.Length <> 0 Then Return strErr
                    strErr = GetFileCopySliceSolid(numRow, str)

                Case "CPID"
                    Dim w座標 = {"CPIDN", "CPIDP", "CPIDCU", "CPIDSU", "CPIDCUN", "CPIDSUN",
                                 "CPIDSON", "CPIDSUP", "CPIDSOP", "CPIDSUC", "CPIDSOC", "CPIDSA"}
                    strErr = KeyCheck(numRow, "ID設定コピー", str(0), w座標)
                    If strErr.Length <> 0 Then Return strErr
                    strErr = GetFileCopyIdSet(numRow, str)

                Case "CPMC"
                    Dim w座標 = {"CPMCUSI"}
                    strErr = KeyCheck(numRow, "カーブメッシュコピー", str(0), w座標)
                    If strErr.Length <> 0 Then Return strErr
                    strErr = GetFileCopyCurveMesh(numRow, str)
                    If strErr.Length <> 0 Then
                        Return strErr
                    Else
                        Return strErr
                    End If

                Case "CPMS"
                    ' Characters 3 and 4 of the keyword split mesh copies into surface and solid
                    ' kinds. For example, "CPMSUAP".Substring(3, 2) is "SU" and "CPMSOSI" gives
                    ' "SO". A bare "CPMS" is too short for Substring(3, 2), so the exception it
                    ' throws is turned into the message in the Catch block.
                    Select Case str(0).Substring(3, 2)

                        Case "SU"
                            Dim w座標 = {"CPMSUAP", "CPMSUSI", "CPMSUAU"}
                            strErr = KeyCheck(numRow, "サーフェイスメッシュコピー", str(0), w座標)
                            If strErr.Length <> 0 Then Return strErr
                            strErr = GetFileCopySurfaceMesh(numRow, str)

                        Case "SO"
                            Dim w座標 = {"CPMSOSI", "CPMSOAU"}
                            strErr = KeyCheck(numRow, "ソリッドメッシュコピー", str(0), w座標)
                            If strErr.Length <> 0 Then Return strErr
                            strErr = GetFileCopySolidMesh(numRow, str)

                        Case Else
                            ' The message quotes strLine, which is only the four-letter prefix
                            ' "CPMS", not the full keyword that failed to match.
                            strErr = numRow.ToString + "行目のラインデータをチェックして下さい。" + vbLf + "最初の文字の" + strLine + "は使用できません。"

                    End Select

                Case "CPNM"
                    Dim w座標 = {"CPNMP", "CPNMN"}
                    strErr = KeyCheck(numRow, "節点質量コピー", str(0), w座標)
                    If strErr.Length <> 0 Then Return strErr
                    strErr = GetFileCopyMass(numRow, str)

                Case "CPRE"
                    Dim w座標 = {"CPREN", "CPREP", "CPREC", "CPRES", "CPRENP", "CPRENC", "CPRENS", "CPREPN", "CPREPC", "CPREPS"}
                    strErr = KeyCheck(numRow, "剛体要素コピー", str(0), w座標)
                    If strErr.Length <> 0 Then Return strErr
                    strErr = GetFileCopyRigid(numRow, str)

                Case "CPMP"
                    Dim w座標 = {"CPMPN", "CPMPP", "CPMPC", "CPMPS", "CPMPB"}
                    strErr = KeyCheck(numRow, "多点拘束コピー", str(0), w座標)
                    If strErr.Length <> 0 Then Return strErr
                    strErr = GetFileCopyCupling(numRow, str)

                Case "CPBC"
                    Dim w座標 = {"CPBCP", "CPBCC", "CPBCS", "CPBCN", "CPBCX", "CPBCY",
                                 "CPBCZ"}
                    strErr = KeyCheck(numRow, "拘束条件コピー", str(0), w座標)
                    If strErr.Length <> 0 Then Return strErr
                    strErr = GetFileCopyBoundary(numRow, str)

                Case "CPLO"
                    Dim w座標 = {"CPLOB", "CPLON", "CPLOP", "CPLOC", "CPLOS"}
                    strErr = KeyCheck(numRow, "荷重条件コピー", str(0), w座標)
                    If strErr.Length <> 0 Then Return strErr
                    strErr = GetFileCopyLoad(numRow, str)

                Case Else
                    ' Any first field whose chosen prefix matches no family reaches this case. For
                    ' example, "CPXX1" is cut to "CPXX", and that prefix is what the message
                    ' names.
                    strErr = numRow.ToString + "行目のラインデータをチェックして下さい。" + vbLf + "最初の文字の" + strLine + "は使用できません。"

            End Select

            Return strErr


        Catch ex As Exception
            ' Runtime failures end up here instead of propagating to the caller, including an
            ' empty str array or a late-bound member missing on a field. The message carries the
            ' row number, the exception text and the stack trace, so callers get the same
            ' string-based error contract as for validation failures.
            Return "インプットデータのコピーデータの読込み中に予期しないエラーが発生しました。" +
                    numRow.ToString + "行目をチェックして下さい。" + vbLf +
                    ex.Message + vbLf + ex.StackTrace
        End Try

    End Function

End Module
