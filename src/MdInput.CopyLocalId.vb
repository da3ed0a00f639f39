' Checks one spreadsheet row of coordinate-system copy data and, if it passes, stores it as the
' next entry of the shared CopyLn array, indexed by the shared counter num.CopyLn. The first cell
' is a keyword that chooses the layout: plane copies (CPLNPX/PY/PZ), point-coordinate copies
' (CPLNNO) or entity-ID copies (CPLNPO and the others). After it come the first and last
' coordinate-system IDs, then repeating groups of three or five values. The function returns an
' empty string on success, or a Japanese message that names the row and the failed field. Option
' Strict Off lets the untyped parameters and calls like str(col).trim resolve by late binding at
' run time.
Option Explicit On
Option Strict Off

Partial Module MdInput


    ''' <summary>
    ''' 座標系設定 コピーデータ読込み
    ''' </summary>
    Function GetFileCopyLocalId(ByVal numRow, ByVal str) As String
        ' Holds the result: a message on any failure, or "" only when every check passes. Every
        ' exit path sets it before the Return at ExitTry.
        Dim tmpWk As String

        ' Any failing check jumps with GoTo ExitTry, skipping the Catch. Only unexpected run-time
        ' errors reach the Catch.
        Try
            '1)パラメータのチェック
            Dim endColumn As Integer
            ' endColumn becomes one past the last non-blank cell, so trailing empty cells are
            ' ignored. For example, with cells "CPLNPX","1","5","2","1","10.0","","", endColumn is
            ' 6. If every cell is blank, endColumn stays 0 and the blank keyword falls to Case
            ' Else. An empty array makes str(0) throw, and that error goes to the Catch.
            For col As Integer = str.Length - 1 To 0 Step -1
                If str(col).trim.length <> 0 Then
                    endColumn = col + 1
                    Exit For
                End If
            Next


            ' The layout is three header cells (keyword, first ID, last ID) plus whole groups. The
            ' group size is 3 for plane and entity copies and 5 for CPLNNO. These count checks let
            ' the parsing loops below assume complete groups.
            Select Case str(0).trim.toupper
                Case "CPLNPX", "CPLNPY", "CPLNPZ"
                    If endColumn < 6 Then
                        tmpWk = numRow.ToString & "行目の入出力座標系のコピーデータをチェックして下さい。" &
                            ControlChars.Lf & "データ数は最低５つ入力して下さい。"
                        GoTo ExitTry
                    ElseIf (endColumn - 3) Mod 3 <> 0 Then
                        tmpWk = numRow.ToString & "行目の入出力座標系のコピーデータをチェックして下さい。" &
                            ControlChars.Lf & "データ数は３＋３×ｎ入力して下さい。"
                        GoTo ExitTry
                    End If
                Case "CPLNNO"
                    ' A CPLNNO group holds repeat count, ID increment and X, Y, Z. The smallest
                    ' valid row is 3 + 5 = 8 cells, and the next valid size is 13.
                    If endColumn < 8 Then
                        tmpWk = numRow.ToString & "行目の入出力座標系のコピーデータをチェックして下さい。" &
                            ControlChars.Lf & "データ数は最低８つ入力して下さい。"
                        GoTo ExitTry
                    ElseIf (endColumn - 3) Mod 5 <> 0 Then
                        tmpWk = numRow.ToString & "行目の入出力座標系のコピーデータをチェックして下さい。" &
                            ControlChars.Lf & "データ数は３＋５×ｎ入力して下さい。"
                        GoTo ExitTry
                    End If
                Case "CPLNPO", "CPLNCU", "CPLNSU", "CPLNSO", "CPLNID",
                     "CPLNMA", "CPLNRI", "CPLNMP", "CPLNBU", "CPLNST"
                    ' Entity copies use three integers per group: repeat count, coordinate-system
                    ' ID increment and entity ID increment.
                    If endColumn < 6 Then
                        tmpWk = numRow.ToString & "行目の入出力座標系のコピーデータをチェックして下さい。" &
                            ControlChars.Lf & "データ数は最低６つ入力して下さい。"
                        GoTo ExitTry
                    ElseIf (endColumn - 3) Mod 3 <> 0 Then
                        tmpWk = numRow.ToString & "行目の入出力座標系のコピーデータをチェックして下さい。" &
                            ControlChars.Lf & "データ数は３＋３×ｎ入力して下さい。"
                        GoTo ExitTry
                    End If
                ' Any keyword not listed, including a blank first cell, is rejected with its raw
                ' text in the message.
                Case Else
                    tmpWk = numRow.ToString & "行目の入出力座標系のコピーデータをチェックして下さい。" &
                    ControlChars.Lf & str(0) & "は使用できません。"
                    GoTo ExitTry
            End Select


            '2)パラメータ割当て
            Dim iTmp As Integer
            Dim dTmp As Double
            Dim n() As Integer
            Dim incL() As Integer
            Dim incP() As Integer
            Dim c() As Double
            Dim x() As Double
            Dim y() As Double
            Dim z() As Double
            Dim index As Integer = 0

            ' The counter is advanced and the slot chosen before any field is parsed. The With
            ' block then writes directly into that CopyLn element.
            num.CopyLn += 1
            With CopyLn(num.CopyLn)
                ' Reads str(1) and str(2) as the first and last coordinate-system IDs. Both must
                ' be integers of 1 or more. The range check against .idf relies on case 1 running
                ' before case 2.
                For i As Integer = 1 To 2
                    If i >= 1 AndAlso i <= 2 Then
                        Dim fName As String()
                        fName = {
                            "最初の入出力座標系ID",
                            "最後の入出力座標系ID"
                        }


                        If Integer.TryParse(str(i), iTmp) Then
                            If iTmp <= 0 Then
                                tmpWk = numRow.ToString & "行目の入出力座標系のコピーデータをチェックして下さい。" &
                        ControlChars.Lf & fName(i - 1) & "には1以上を入力して下さい。"
                                GoTo ExitTry
                            End If
                        Else
                            tmpWk = numRow.ToString & "行目の入出力座標系のコピーデータをチェックして下さい。" &
                        ControlChars.Lf & fName(i - 1) & "には整数を入力して下さい。"
                            GoTo ExitTry
                        End If
                    End If

                    Select Case i
                        Case 1
                            .idf = iTmp
                        Case 2
                            ' The last ID may equal the first but not be smaller. For example,
                            ' first 3 and last 2 is rejected, while 3 and 3 passes.
                            If iTmp < .idf Then
                                tmpWk = numRow.ToString & "行目の入出力座標系のコピーデータをチェックして下さい。" &
                                    ControlChars.Lf & "最後の入出力座標系IDが最初の入出力座標系IDより小さい値が入力されています。"
                                GoTo ExitTry
                            End If
                            .idl = iTmp
                    End Select
                Next

                Select Case str(0).trim.toupper
                    Case "CPLNPX", "CPLNPY", "CPLNPZ"
                        Dim itmName() As String
                        itmName = {
                            "繰り返し数",
                            "入出力座標系IDの増分",
                            "面座標値"
                        }
                        ' Each cell's position within its group is (i - 3) Mod 3. Position 0 is
                        ' the repeat count, which must be at least 1. Position 1 is the ID
                        ' increment, any integer including zero or negative. Position 2 is the
                        ' plane coordinate, parsed as Double.
                        For i As Integer = 3 To endColumn - 1
                            If (i - 3) Mod 3 >= 0 AndAlso (i - 3) Mod 3 <= 1 Then
                                If Integer.TryParse(str(i), iTmp) Then
                                    If (i - 3) Mod 3 = 0 Then
                                        If iTmp <= 0 Then
                                            tmpWk = numRow.ToString & "行目の入出力座標系のコピーデータをチェックして下さい。" &
                                ControlChars.Lf & itmName((i - 3) Mod 3) & "には1以上を入力して下さい。"
                                            GoTo ExitTry
                                        End If
                                    End If
                                Else
                                    tmpWk = numRow.ToString & "行目の入出力座標系のコピーデータをチェックして下さい。" &
                                ControlChars.Lf & itmName((i - 3) Mod 3) & "には整数を入力して下さい。"
                                    GoTo ExitTry
                                End If
                            Else
                                If Double.TryParse(str(i), dTmp) = False Then
                                    tmpWk = numRow.ToString & "行目の入出力座標系のコピーデータをチェックして下さい。。" &
                        ControlChars.Lf & itmName((i - 3) Mod 3) & "には実数を入力して下さい。"
                                    GoTo ExitTry
                                End If
                            End If

                            ' The arrays grow one slot per group with ReDim Preserve. index moves
                            ' on only after the third value, so n, incL and c stay the same
                            ' length. For endColumn 9, cells 3 to 8 fill entries 0 and 1, and
                            ' index ends at 2.
                            Select Case (i - 3) Mod 3
                                Case = 0
                                    ReDim Preserve n(index)
                                    n(index) = iTmp
                                Case = 1
                                    ReDim Preserve incL(index)
                                    incL(index) = iTmp
                                Case = 2
                                    ReDim Preserve c(index)
                                    c(index) = dTmp
                                    index += 1
                            End Select


                            ' The sixth character of the keyword (X, Y or Z) gives iType -1, -2 or
                            ' -3. The keyword is six characters long, so Substring(5, 1) is always
                            ' in range here.
                            Select Case str(0).trim.toupper.substring(5, 1)
                                Case "X"
                                    .iType = -1
                                Case "Y"
                                    .iType = -2
                                Case "Z"
                                    .iType = -3
                            End Select

                            ' These assignments repeat on every pass. Only the values after the
                            ' last cell matter, when the arrays hold every complete group.
                            .n = n

                            .incL = incL
                            .c = c
                        Next

                        ' Besides the negative iType code, the axis letter is stored as text.
                        .axis = str(0).trim.toupper.substring(5, 1)


                        .incL = incL
                        .c = c
                    Case "CPLNNO"
                        Dim itmName() As String
                        itmName = {
                            "繰り返し数",
                            "入出力座標系IDの増分",
                            "X座標値",
                            "Y座標値",
                            "Z座標値"
                        }
                        ' Same scheme as the plane loop, but with five positions per group.
                        ' Positions 0 and 1 are integers, and 2 to 4 are the X, Y and Z doubles.
                        ' index moves on after Z, so n, incL, x, y and z end with equal length.
                        For i As Integer = 3 To endColumn - 1
                            If (i - 3) Mod 5 >= 0 AndAlso (i - 3) Mod 5 <= 1 Then
                                If Integer.TryParse(str(i), iTmp) Then
                                    If (i - 3) Mod 5 = 0 Then
                                        If iTmp <= 0 Then
                                            tmpWk = numRow.ToString & "行目の入出力座標系のコピーデータをチェックして下さい。" &
                                ControlChars.Lf & itmName((i - 3) Mod 5) & "には1以上を入力して下さい。"
                                            GoTo ExitTry
                                        End If
                                    End If
                                Else
                                    tmpWk = numRow.ToString & "行目の入出力座標系のコピーデータをチェックして下さい。" &
                                ControlChars.Lf & itmName((i - 3) Mod 5) & "には整数を入力して下さい。"
                                    GoTo ExitTry
                                End If
                            Else
                                If Double.TryParse(str(i), dTmp) = False Then
                                    tmpWk = numRow.ToString & "行目の入出力座標系のコピーデータをチェックして下さい。" &
                        ControlChars.Lf & itmName((i - 3) Mod 5) & "には実数を入力して下さい。"
                                    GoTo ExitTry
                                End If
                            End If

                            Select Case (i - 3) Mod 5
                                Case = 0
                                    ReDim Preserve n(index)
                                    n(index) = iTmp
                                Case = 1
                                    ReDim Preserve incL(index)
                                    incL(index) = iTmp
                                Case = 2
                                    ReDim Preserve x(index)
                                    x(index) = dTmp
                                Case = 3
                                    ReDim Preserve y(index)
                                    y(index) = dTmp
                                Case = 4
                                    ReDim Preserve z(index)
                                    z(index) = dTmp
                                    index += 1
                            End Select


                        Next

                        ' Point-coordinate copies are marked with iType 1. The plane copies use -1
                        ' to -3, and entity copies use 2 to 6 and 11 to 15.
                        .iType = 1

                        .n = n

                        .incL = incL
                        ' This branch never fills incP, so the record receives the array as
                        ' declared and never sized.
                        .incP = incP
                        .x = x
                        .y = y
                        .z = z
                    Case "CPLNPO", "CPLNCU", "CPLNSU", "CPLNSO", "CPLNID",
                         "CPLNMA", "CPLNRI", "CPLNMA", "CPLNRI",
                         "CPLNMP", "CPLNBU", "CPLNST"
                        Dim itmName() As String
                        itmName = {
                            "繰り返し数",
                            "入出力座標系IDの増分",
                            ""
                        }
                        ' Each entity keyword sets its own iType code and the label for the third
                        ' field of each group. That label appears only in error messages.
                        Select Case str(0).trim.toupper
                            Case "CPLNPO"
                                .iType = 2
                                itmName(2) = "ポイントIDの増分"
                            Case "CPLNCU"
                                .iType = 3
                                itmName(2) = "カーブIDの増分"
                            Case "CPLNSU"
                                .iType = 4
                                itmName(2) = "サーフェイスIDの増分"
                            Case "CPLNSO"
                                .iType = 5
                                itmName(2) = "ソリッドIDの増分"
                            Case "CPLNID"
                                .iType = 6
                                itmName(2) = "ID設定IDの増分"
                            Case "CPLNMA"
                                .iType = 11
                                itmName(2) = "節点質量IDの増分"
                            Case "CPLNRI"
                                .iType = 12
                                itmName(2) = "剛体要素IDの増分"
                            Case "CPLNMP"
                                .iType = 13
                                itmName(2) = "多点拘束IDの増分"
                            Case "CPLNBU"
                                .iType = 14
                                itmName(2) = "拘束条件IDの増分"
                            Case "CPLNST"
                                .iType = 15
                                itmName(2) = "静荷重IDの増分"
                        End Select

                        For i As Integer = 3 To endColumn - 1
                            ' Every cell here must be an integer. Only position 0, the repeat
                            ' count, has a lower bound of 1. Both increments may be zero or
                            ' negative.
                            If Integer.TryParse(str(i), iTmp) Then
                                If (i - 3) Mod 3 = 0 Then
                                    If iTmp <= 0 Then
                                        tmpWk = numRow.ToString & "行目の入出力座標系のコピーデータをチェックして下さい。" &
                            ControlChars.Lf & itmName((i - 3) Mod 3) & "には1以上を入力して下さい。"
                                        GoTo ExitTry
                                    End If
                                End If
                            Else
                                tmpWk = numRow.ToString & "行目の入出力座標系のコピーデータをチェックして下さい。" &
                                    ControlChars.Lf & itmName((i - 3) Mod 3) & "には整数を入力して下さい。"
                                GoTo ExitTry
                            End If

                            ' Groups become n, incL and incP entries at the same index. index
                            ' moves on after the entity increment, which completes each group.
                            Select Case (i - 3) Mod 3
                                Case = 0
                                    ReDim Preserve n(index)
                                    n(index) = iTmp
                                Case = 1
                                    ReDim Preserve incL(index)
                                    incL(index) = iTmp
                                Case = 2
                                    ReDim Preserve incP(index)
                                    incP(index) = iTmp
                                    index += 1
                            End Select
                        Next

                        .n = n

                        .incL = incL
                        .incP = incP
                End Select

                ' Reaching this line means all header and group cells parsed, so the empty string
                ' signals success to the caller.
                tmpWk = ""
            End With

        Catch ex As Exception
            ' The message includes the row number and the exception's message and stack trace, so
            ' an unexpected failure can be traced to its row.
            tmpWk = "｢座標系設定｣のコピーインプットデータの読込み中に予期しないエラーが発生しました。" &
                numRow.ToString & "行目をチェックして下さい。" &
                ControlChars.Lf & ex.Message & ControlChars.Lf & ex.StackTrace

        End Try
' The validation GoTo statements land here and skip the Catch, so their specific messages are
' returned unchanged.
ExitTry:
        Return tmpWk
    End Function


End Module
