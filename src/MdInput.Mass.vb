' Reads one already split row of nodal mass input into the next entry of Ms. It returns a Japanese
' error message that names the row number, or an empty string when the row is accepted. The
' keyword in field 0 selects the record kind, and field 1 is a unique ID from 1 to 99999. Fields 2
' to 8 hold the mass, three offsets, then either coordinates or a point ID. The shared state is
' num.Mass, the count of stored records, and InIdx, which maps each ID to its record index; rows
' must be read in file order because a blank field copies the record read just before.
Partial Module MdInput
#Region "節点質量データ読込"
    Function GetFileMass(numRow, str) As String
        Try
            Dim Idnm As Integer
            ' The keyword must be longer than two characters after trimming; an empty field array
            ' makes str(0) throw, and the handler at the end turns that into a message.
            If str(0).Trim.length <= 2 Then
                Return numRow.ToString + "行目の節点質量データの最初の３文字をチェックして下さい。"
            Else
                ' Pads the field array to nine entries so that missing trailing fields count as
                ' blank. For example, a line split into 4 fields grows to indices 0 to 8, and
                ' fields 4 to 8 become "".
                For i As Integer = str.Length To 8
                    ReDim Preserve str(i)
                    str(i) = ""
                Next
                If Integer.TryParse(str(1), Idnm) Then
                    ' The count is checked before it is incremented, so at most 99999 records are
                    ' stored; with 99999 already held, the next row is rejected whatever its ID.
                    If 99999 = num.Mass Then
                        Return numRow.ToString + "行目の節点質量データをチェックして下さい。" + vbLf + "節点質量データ数が制限" + CStr(99999) + "を超えています。"
                    ElseIf 99999 < Idnm Then
                        Return numRow.ToString + "行目の節点質量データのIDをチェックして下さい。" + vbLf + "idが制限" + CStr(99999) + "を超えています。"
                    ElseIf Idnm <= 0 Then
                        Return numRow.ToString + "行目の節点質量データのIDをチェックして下さい。" + vbLf + "idには1以上を入力して下さい。"
                    ElseIf InIdx(Idnm).Ms <> 0 Then
                        Return numRow.ToString + "行目の節点質量データのIDをチェックして下さい。" + vbLf + "idが重複しています。"
                    Else
                        ' The record is counted and indexed before fields 2 to 8 are checked, so a
                        ' later error return leaves num.Mass and InIdx already updated.
                        num.Mass += 1
                        With Ms(num.Mass)
                            ' Matching is case-insensitive; a keyword other than NMN or NMP leaves
                            ' iType unassigned here.
                            Select Case str(0).toupper
                                Case Is = "NMN"
                                    .iType = 1
                                Case Is = "NMP"
                                    .iType = 2
                            End Select
                            .Id = Idnm
                        End With
                        InIdx(Idnm).Ms = num.Mass
                    End If
                Else
                    Return numRow.ToString + "行目の節点質量データのIDをチェックして下さい。" + vbLf + "idには整数を入力して下さい。"
                End If

                ' Names used in messages; i - 2 indexes this list for fields 2 to 6, so field 6
                ' gives the point ID name, while x, y and z are reached with i - 1.
                Dim ItemName$() = {"節点質量", "offx", "offy", "offz", "ポイントID", "x", "y", "z"}
                With Ms(num.Mass)
                    For i As Integer = 2 To str.Length - 1
                        If str(i).Trim.Length <> 0 Then
                            ' For NMP rows field 6 is an integer point ID that must be at least 1;
                            ' for NMN rows it is the x coordinate.
                            If i = 6 AndAlso .iType = 2 Then
                                If Integer.TryParse(str(i), Idnm) Then
                                    If Idnm <= 0 Then
                                        Return numRow.ToString + "行目の節点質量データの" + ItemName(i - 2) + "をチェックして下さい。" + vbLf + ItemName(i - 2) + "には1以上を入力して下さい。"
                                    Else
                                        .P = Idnm
                                    End If
                                Else
                                    Return numRow.ToString + "行目の節点質量データの" + ItemName(i - 2) + "をチェックして下さい。" + vbLf + ItemName(i - 2) + "には整数を入力して下さい。"
                                End If
                            Else
                                Dim Rtn As Double
                                If Double.TryParse(str(i), Rtn) Then
                                    Select Case i
                                        Case 2
                                            .Mass = Rtn
                                        Case 3
                                            .Offx = Rtn
                                        Case 4
                                            .Offy = Rtn
                                        Case 5
                                            .Offz = Rtn
                                        Case 6
                                            If .iType = 1 Then
                                                .x = Rtn
                                            End If
                                        Case 7
                                            If .iType = 1 Then
                                                .y = Rtn
                                            End If
                                        Case 8
                                            If .iType = 1 Then
                                                .z = Rtn
                                            End If
                                    End Select
                                Else
                                    ' Shifts the name for coordinate fields, for example i = 7
                                    ' gives ItemName(6), which is y.
                                    Return numRow.ToString + "行目の節点質量データの" + ItemName(If(i >= 6, i - 1, i - 2)) + "をチェックして下さい。" + vbLf + ItemName(If(i >= 6, i - 1, i - 2)) + "には実数を入力して下さい。"
                                End If
                            End If
                        Else
                            ' The first record has no earlier row to copy from, so its mass and
                            ' field 6 must be given.
                            If num.Mass = 1 AndAlso (i = 2 Or i = 6) Then
                                Return numRow.ToString + "行目の節点質量データの" + ItemName(i - 2) + "をチェックして下さい。" + vbLf + "最初の" + ItemName(i - 2) + "は入力して下さい。"
                            Else
                                ' 入力がない場合の初期処理
                                Select Case i
                                    Case Is = 2
                                        ' Blank fields inherit from the record read just before,
                                        ' for example a blank mass on record 5 copies Ms(4).Mass.
                                        .Mass = Ms(num.Mass - 1).Mass
                                    Case Is = 3
                                        .Offx = Ms(num.Mass - 1).Offx
                                    Case Is = 4
                                        .Offy = Ms(num.Mass - 1).Offy
                                    Case Is = 5
                                        .Offz = Ms(num.Mass - 1).Offz
                                    Case Is = 6
                                        If Ms(num.Mass).iType = 2 Then
                                            ' A blank point ID is copied only if the previous
                                            ' record holds a positive P.
                                            If Ms(num.Mass - 1).P <= 0 Then
                                                Return numRow.ToString + "行目の節点質量データの" + ItemName(i - 2) + "をチェックして下さい。" + vbLf + ItemName(i - 2) + "には1以上を入力して下さい。"
                                            End If
                                            .P = Ms(num.Mass - 1).P
                                        ElseIf Ms(num.Mass).iType = 1 Then
                                            .x = Ms(num.Mass - 1).x
                                        End If
                                    Case Is = 7
                                        If .iType = 1 Then
                                            .y = Ms(num.Mass - 1).y
                                        End If
                                    Case Is = 8
                                        If .iType = 1 Then
                                            .z = Ms(num.Mass - 1).z
                                        End If
                                End Select
                            End If
                        End If
                    Next
                End With
            End If
            ' An empty string tells the caller the row was accepted.
            Return ""
        Catch ex As Exception
            ' Any exception is reported with the row number, the exception message and the stack
            ' trace instead of propagating.
            Return "｢節点質量｣インプットデータの読込み中に予期しないエラーが発生しました。" + numRow.ToString + "行目をチェックして下さい。" + vbLf + ex.Message + vbLf + ex.StackTrace
        End Try
    End Function

#End Region

End Module
