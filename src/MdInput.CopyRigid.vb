' Parses and validates one row of rigid-element copy input, appending a record to CopyRe when the
' row is valid. The row's first cell holds a five- or six-letter command: its first five letters
' set MainType and an optional sixth letter sets SubType. Cells 1 and 2 give the first and last
' rigid element IDs, and the remaining cells repeat in fixed-size groups whose layout depends on
' the command. The function first checks the count of filled cells against the command's group
' size, then parses each group into arrays stored on the record at index num.CopyRe + 1. It
' returns an empty string on success, otherwise a message beginning with the row number, and
' num.CopyRe grows only on success.
Partial Module MdInput
    ''' <summary>
    ''' numRow and str are Object and used late-bound: str is indexed and its cells are trimmed, so
    ''' callers pass the row's cells with the command at index 0.
    ''' </summary>
    Public Function GetFileCopyRigid(numRow As Object, str As Object) As String
        Try

            Dim kind As String
            Dim colNum As Integer
            ' Scans from the end for the last non-blank cell, so trailing blanks don't count; e.g.
            ' cells "CPREN,1,4,2,1,0,0,5,,," give colNum 8. If every cell is blank, colNum stays 0
            ' and the empty command falls to Case Else.
            For i As Integer = str.Length - 1 To 0 Step -1
                If str(i).trim.length <> 0 Then
                    colNum = i + 1
                    Exit For
                End If
            Next
            kind = str(0).trim.toupper
            If kind.Length < 5 AndAlso kind.Length > 6 Then
                Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & "最初の文字は６文字または６文字です。"
            End If
            ' Each branch accepts colNum = 3 + k × group size with k ≥ 1: five for CPREN, four for
            ' CPREP/CPREC/CPRES and CPREPC/CPREPS, and six for the other six-letter forms. Valid
            ' counts jump to ContinueErr, while short rows and rows with a partial group return
            ' distinct messages.
            Select Case kind
                Case "CPREN"
                    If colNum >= 8 Then
                        ' e.g. colNum 13 gives (13 - 3) Mod 5 = 0, which is two groups; colNum 11
                        ' leaves a remainder and is rejected.
                        If (colNum - 3) Mod 5 = 0 Then
                            GoTo ContinueErr
                        End If
                    Else
                        Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & "データ数は最低８つ入力して下さい。"
                    End If
                    Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & "データ数は８＋５×ｎ入力して下さい。"
                Case "CPREP", "CPREC", "CPRES"
                    If colNum >= 7 Then
                        If (colNum - 3) Mod 4 = 0 Then
                            GoTo ContinueErr
                        End If
                    Else
                        Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & "データ数は最低＋７つ入力して下さい。"
                    End If
                    Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & "データ数は３＋４×ｎ入力して下さい。"
                Case "CPRENP", "CPRENC", "CPRENS", "CPREPN"
                    If colNum >= 9 Then
                        If (colNum - 3) Mod 6 = 0 Then
                            GoTo ContinueErr
                        End If
                    Else
                        Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & "データ数は最低９つ入力して下さい。"
                    End If
                    Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & "データ数は９＋６×ｎ入力して下さい。"
                Case "CPREPC", "CPREPS"
                    If colNum >= 7 Then
                        If (colNum - 3) Mod 4 = 0 Then
                            GoTo ContinueErr
                        End If
                    Else
                        Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & "データ数は最低７つ入力して下さい。"
                    End If
                    Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & "データ数は７＋４×ｎ入力して下さい。"
                Case Else
                    Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & str(0) & "は使用できません。"

            End Select
ContinueErr:
            ' ints counts completed groups and is the index that each field of the current group
            ' is written to; every array is grown one slot at a time as its field arrives.
            Dim ints As Integer
            Dim dbs As Double
            Dim idt As Integer
            Dim ns2() As Integer
            Dim incR2() As Integer
            Dim incP2() As Integer
            Dim incC2() As Integer
            Dim x2() As Double
            Dim y2() As Double
            Dim z2() As Double

            ints = 0
            ' The record is filled at the slot after the current count. Because num.CopyRe is
            ' raised only at the end, a row that returns an error partway leaves its slot
            ' uncounted, and the next valid row writes over it.
            With CopyRe(num.CopyRe + 1)
                ' Example: "CPRENP" has prefix CPREN, giving MainType 1, and sixth letter P,
                ' giving SubType 2. A five-letter "CPRES" gives MainType 4 and SubType 4.
                Select Case kind.Substring(0, 5)
                    Case "CPREN"
                        .MainType = 1
                    Case "CPREP"
                        .MainType = 2
                    Case "CPREC"
                        .MainType = 3
                    Case "CPRES"
                        .MainType = 4
                End Select
                Select Case kind.Length
                    Case 5
                        .SubType = .MainType
                    Case 6
                        Select Case kind.Substring(5, 1)
                            Case "N"
                                .SubType = 1
                            Case "P"
                                .SubType = 2
                            Case "C"
                                .SubType = 3
                            Case "S"
                                .SubType = 4
                        End Select
                End Select
                ' Cells 1 and 2 must both be integers ≥ 1, and the last ID must not be below the
                ' first; e.g. 10 then 5 is rejected, while equal IDs such as 5 then 5 are
                ' accepted.
                For c As Integer = 1 To 2
                    Select Case c
                        Case 1, 2
                            Dim valname() As String
                            valname = {"最初の剛体要素ID", "最後の剛体要素ID"}
                            If Integer.TryParse(str(c), idt) Then
                                If idt <= 0 Then
                                    Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & valname(c - 1) & "には1以上を入力して下さい。"
                                End If
                            Else
                                Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & valname(c - 1) & "には整数を入力して下さい。"
                            End If
                    End Select

                    Select Case c
                        Case 1
                            .idf = idt
                        Case 2
                            If idt < .idf Then
                                Return numRow.ToString & "行目のポイントのコピーデータをチェックして下さい。" & vbLf & "最後の剛体要素IDが最初の剛体要素IDより小さい値が入力されています。"
                            Else
                                .idl = idt
                            End If
                    End Select
                Next c

                ' Dispatches on the full command again to pick the group layout; each branch
                ' assigns its arrays to the record only after the whole row has parsed.
                Select Case str(0).trim.toupper
                    Case "CPREN"
                        Dim valname() As String
                        valname = {"繰り返し数", "剛体要素IDの増分", "X座標値の増分", "Y座標値の増分", "Z座標値の増分"}
                        ' A field's position within its group is (i - 3) Mod 5: repeat count,
                        ' element ID increment, then X, Y and Z increments. Only the repeat count
                        ' must be positive; the ID increment may be zero or negative.
                        For i As Integer = 3 To colNum - 1
                            Select Case (i - 3) Mod 5
                                Case 0, 1
                                    If Integer.TryParse(str(i), idt) Then
                                        If (i - 3) Mod 5 = 0 AndAlso idt <= 0 Then
                                            Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & valname((i - 3) Mod 5) & "には1以上を入力して下さい。"
                                        End If
                                    Else
                                        Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & valname((i - 3) Mod 5) & "には整数を入力して下さい。"
                                    End If
                                Case 2, 3, 4
                                    If Not (Double.TryParse(str(i), dbs)) Then
                                        Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & valname((i - 3) Mod 5) & "には実数を入力して下さい。"
                                    End If
                            End Select

                            ' idt or dbs still holds the value just parsed from this cell, so the
                            ' second Select copies it into the array for its position; ints
                            ' advances on the Z field, which closes the group.
                            Select Case (i - 3) Mod 5
                                Case 0
                                    ReDim Preserve ns2(ints)
                                    ns2(ints) = idt
                                Case 1
                                    ReDim Preserve incR2(ints)
                                    incR2(ints) = idt
                                Case 2
                                    ReDim Preserve x2(ints)
                                    x2(ints) = dbs
                                Case 3
                                    ReDim Preserve y2(ints)
                                    y2(ints) = dbs
                                Case 4
                                    ReDim Preserve z2(ints)
                                    z2(ints) = dbs
                                    ints += 1
                            End Select
                        Next i
                        ' Because colNum - 3 is a multiple of five, all five arrays end with ints
                        ' entries, one per group.
                        .n = ns2
                        .incR = incR2
                        .x = x2
                        .y = y2
                        .z = z2
                    Case "CPREP", "CPREC", "CPRES"
                        Dim valname() As String
                        valname = {"繰り返し数", "剛体要素IDの増分", "メインポイント、ライン及びカーブ又はサーフェイスIDの増分", "追従ポイント、ライン及びカーブ又はサーフェイスIDの増分"}

                        ' Each group has four integer fields: repeat count, element ID increment,
                        ' and two further ID increments.
                        For i As Integer = 3 To colNum - 1
                            If Integer.TryParse(str(i), idt) Then
                                If (i - 3) Mod 4 = 0 AndAlso idt <= 0 Then
                                    Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & valname((i - 3) Mod 4) & "には1以上を入力して下さい。"
                                End If
                            Else
                                ' A non-integer fourth field is not an error: it takes the third
                                ' field's increment from the same group, so "2,1,10,-" stores 10
                                ' for both, and Continue For skips the store below. The last
                                ' group's fourth cell still has to be non-blank, since a trailing
                                ' blank shrinks colNum and fails the count check.
                                If (i - 3) Mod 4 = 3 Then
                                    ReDim Preserve incC2(ints)
                                    incC2(ints) = incP2(ints)
                                    ints += 1
                                    Continue For
                                Else
                                    Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & valname((i - 3) Mod 4) & "には整数を入力して下さい。"
                                End If
                            End If

                            Select Case (i - 3) Mod 4
                                Case 0
                                    ReDim Preserve ns2(ints)
                                    ns2(ints) = idt
                                Case 1
                                    ReDim Preserve incR2(ints)
                                    incR2(ints) = idt
                                Case 2
                                    ReDim Preserve incP2(ints)
                                    incP2(ints) = idt
                                Case 3
                                    ReDim Preserve incC2(ints)
                                    incC2(ints) = idt
                                    ints += 1
                            End Select
                        Next i
                        .n = ns2
                        .incR = incR2
                        .incP = incP2
                        .incC = incC2
                    Case "CPRENP", "CPRENP", "CPRENC", "CPRENS"
                        Dim valname() As String
                        valname = {"繰り返し数", "剛体要素IDの増分", "X座標値の増分", "Y座標値の増分", "Z座標値の増分", "IDの増分"}

                        ' Six-field groups: repeat count, element ID increment, X, Y and Z
                        ' increments, then an ID increment. Unlike CPREN, all three integer fields
                        ' here must be ≥ 1.
                        For i As Integer = 3 To colNum - 1
                            Select Case (i - 3) Mod 6
                                Case 0, 1, 5
                                    If Integer.TryParse(str(i), idt) Then
                                        If idt <= 0 Then
                                            Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & valname((i - 3) Mod 6) & "には1以上を入力して下さい。"
                                        End If
                                    Else
                                        Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & valname((i - 3) Mod 6) & "には整数を入力して下さい。"
                                    End If
                                Case 2, 3, 4
                                    If Not Double.TryParse(str(i), dbs) Then
                                        ' Unlike the other messages, this one also appends the
                                        ' offending cell text.
                                        Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & valname((i - 3) Mod 6) & "には実数を入力して下さい。" & str(i)
                                    End If
                            End Select

                            Select Case (i - 3) Mod 6
                                Case 0
                                    ReDim Preserve ns2(ints)
                                    ns2(ints) = idt
                                Case 1
                                    ReDim Preserve incR2(ints)
                                    incR2(ints) = idt
                                Case 2
                                    ReDim Preserve x2(ints)
                                    x2(ints) = dbs
                                Case 3
                                    ReDim Preserve y2(ints)
                                    y2(ints) = dbs
                                Case 4
                                    ReDim Preserve z2(ints)
                                    z2(ints) = dbs
                                Case 5
                                    ReDim Preserve incP2(ints)
                                    incP2(ints) = idt
                                    ints += 1
                            End Select
                        Next i
                        .n = ns2
                        .incR = incR2
                        .x = x2
                        .y = y2
                        .z = z2
                        .incP = incP2
                    Case "CPREPN"
                        Dim valname() As String
                        valname = {"繰り返し数", "剛体要素IDの増分", "ポイントIDの増分", "X座標値の増分", "Y座標値の増分", "Z座標値の増分"}

                        ' CPREPN puts the three integers first in each group (repeat count,
                        ' element ID increment, point ID increment), all required to be ≥ 1,
                        ' followed by the X, Y and Z increments.
                        For i As Integer = 3 To colNum - 1
                            Select Case (i - 3) Mod 6
                                Case 0, 1, 2
                                    If Integer.TryParse(str(i), idt) Then
                                        If idt <= 0 Then
                                            Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & valname((i - 3) Mod 6) & "には1以上を入力して下さい。"
                                        End If
                                    Else
                                        Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & valname((i - 3) Mod 6) & "には整数を入力して下さい。"
                                    End If
                                Case 3, 4, 5
                                    If Not (Double.TryParse(str(i), dbs)) Then
                                        Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & valname((i - 3) Mod 6) & "には実数を入力して下さい。"
                                    End If
                            End Select

                            Select Case (i - 3) Mod 6
                                Case 0
                                    ReDim Preserve ns2(ints)
                                    ns2(ints) = idt
                                Case 1
                                    ReDim Preserve incR2(ints)
                                    incR2(ints) = idt
                                Case 2
                                    ReDim Preserve incP2(ints)
                                    incP2(ints) = idt
                                Case 3
                                    ReDim Preserve x2(ints)
                                    x2(ints) = dbs
                                Case 4
                                    ReDim Preserve y2(ints)
                                    y2(ints) = dbs
                                Case 5
                                    ReDim Preserve z2(ints)
                                    z2(ints) = dbs
                                    ints += 1
                            End Select

                        Next i
                        .n = ns2
                        .incR = incR2
                        .x = x2
                        .y = y2
                        .z = z2
                        .incP = incP2
                    Case "CPREPC", "CPREPS"
                        Dim valname() As String
                        valname = {"繰り返し数", "剛体要素IDの増分", "ポイントIDの増分", "ライン及びカーブ又はサーフェイスIDの増分"}
                        ' Four integer fields per group as in CPREP, but with no fallback: every
                        ' field must parse as an integer, and only the repeat count must be
                        ' positive.
                        For i As Integer = 3 To colNum - 1
                            If Integer.TryParse(str(i), idt) Then
                                If (i - 3) Mod 4 = 0 AndAlso idt <= 0 Then
                                    Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & valname((i - 3) Mod 4) & "には1以上を入力して下さい。"
                                End If
                            Else
                                Return numRow.ToString & "行目の剛体要素のコピーデータをチェックして下さい。" & vbLf & valname((i - 3) Mod 4) & "には整数を入力して下さい。"
                            End If

                            Select Case (i - 3) Mod 4
                                Case 0
                                    ReDim Preserve ns2(ints)
                                    ns2(ints) = idt
                                Case 1
                                    ReDim Preserve incR2(ints)
                                    incR2(ints) = idt
                                Case 2
                                    ReDim Preserve incP2(ints)
                                    incP2(ints) = idt
                                Case 3
                                    ReDim Preserve incC2(ints)
                                    incC2(ints) = idt
                                    ints += 1
                            End Select
                        Next i
                        .n = ns2
                        .incR = incR2
                        .incP = incP2
                        .incC = incC2
                End Select
            End With
            ' Commits the record by raising the count; the empty return string tells the caller
            ' that the row was accepted.
            num.CopyRe += 1
            Return ""
        Catch ex As Exception
            ' Any runtime error, such as a failed late-bound call or an index outside CopyRe, is
            ' turned into a message with the row number, the exception text and the stack trace
            ' instead of propagating.
            Return "｢剛体要素｣のコピーインプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
End Module
