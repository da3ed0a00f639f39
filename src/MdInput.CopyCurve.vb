' Parses one row of copy input, already split into cells, into the next entry of the CopyLi table.
' The first cell picks one of five copy kinds. Cells 1 and 2 give a first and a last ID. The
' remaining cells form repeated groups whose size depends on the kind: 3, 5, 4, 3 or 6 cells. Each
' group adds one element to a set of parallel arrays (repeat count, ID increment, and point,
' coordinate or circle increments), which are then attached to the record; the function returns an
' empty string on success or a message naming the row for the first problem found.
Option Strict Off
Option Explicit On
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports System.Windows.Forms

Partial Module MdInput
    ''' <summary>
    ''' numRow is used only inside messages, while str is late-bound under Option Strict Off and
    ''' indexed as cells, with str(0) as the kind tag. Checks run in cell order and return at the
    ''' first failure, so the caller gets at most one message per row.
    ''' </summary>
    Public Function GetFileCopyCurve(numRow As Object, str As Object) As String
        Dim i As Integer
        Dim J As Integer
        ' V holds the most recent real value and idl the most recent integer; both are reused from
        ' cell to cell, so each store must read the one its position just parsed.
        Dim V As Double

        ' Parallel arrays indexed by group number iLine; only those the chosen kind uses are
        ' filled, and the others stay Nothing and are not copied to the record.
        Dim N() As Integer
        Dim inc() As Integer
        Dim incP() As Integer
        Dim incC() As Integer
        Dim x() As Double
        Dim y() As Double
        Dim z() As Double

        GetFileCopyCurve = ""

        Try
            Dim strLen As Integer
            Dim idl As Integer

            ' Scans backwards for the last non-blank cell so trailing empty cells are not counted,
            ' e.g. 12 cells whose last three are blank give strLen 9. Blank cells before that
            ' point are kept and fail parsing later. If every cell is blank, strLen stays 0 and
            ' the empty tag falls to Case Else.
            For i = str.Length - 1 To 0 Step -1
                If str(i).trim.length <> 0 Then
                    strLen = i + 1
                    Exit For
                End If
            Next

            Dim iType As Integer
            ' Each kind has 3 leading cells (tag, first ID, last ID) plus whole groups of a fixed
            ' size, so the minimum is 3 plus one group. For CPLIP, strLen 9 gives (9 - 3) Mod 3 =
            ' 0, which is two groups, while strLen 8 gives 5 Mod 3 = 2 and is rejected.
            Select Case str(0).trim.toupper
                Case "CPLIP"
                    iType = 0

                    If strLen < 6 Then
                        Return numRow.ToString & "行目のラインのコピーデータをチェックして下さい。" & vbLf &
                            "データ数は最低６つ入力して下さい。"
                    End If
                    If (strLen - 3) Mod 3 <> 0 Then
                        Return numRow.ToString & "行目のラインのコピーデータをチェックして下さい。" & vbLf &
                            "データ数は６＋３×ｎ入力して下さい。"
                    End If
                Case "CPLIN"
                    iType = 1

                    If strLen < 8 Then
                        Return numRow.ToString & "行目のラインのコピーデータをチェックして下さい。" & vbLf &
                            "データ数は最低８つ入力して下さい。"
                    End If
                    If (strLen - 3) Mod 5 <> 0 Then
                        Return numRow.ToString & "行目のラインのコピーデータをチェックして下さい。" & vbLf &
                            "データ数は８＋５×ｎ入力して下さい。"
                    End If
                Case "CPLIPC"
                    iType = 2

                    If strLen < 7 Then
                        Return numRow.ToString & "行目のラインのコピーデータをチェックして下さい。" & vbLf &
                            "データ数は最低７つ入力して下さい。"
                    End If
                    If (strLen - 3) Mod 4 <> 0 Then
                        Return numRow.ToString & "行目のラインのコピーデータをチェックして下さい。" & vbLf &
                            "データ数は７＋４×ｎ入力して下さい。"
                    End If
                Case "CPLIC"
                    iType = 3

                    If strLen < 6 Then
                        Return numRow.ToString & "行目のラインのコピーデータをチェックして下さい。" & vbLf &
                            "データ数は最低６つ入力して下さい。"
                    End If
                    If (strLen - 3) Mod 3 <> 0 Then
                        Return numRow.ToString & "行目のラインのコピーデータをチェックして下さい。" & vbLf &
                            "データ数は６＋３×ｎ入力して下さい。"
                    End If
                Case "CPLINC"
                    iType = 4

                    If strLen < 9 Then
                        Return numRow.ToString & "行目のラインのコピーデータをチェックして下さい。" & vbLf &
                            "データ数は最低９つ入力して下さい。"
                    End If
                    If (strLen - 3) Mod 6 <> 0 Then
                        Return numRow.ToString & "行目のラインのコピーデータをチェックして下さい。" & vbLf &
                            "データ数は９＋６×ｎ入力して下さい。"
                    End If
                ' Unknown tags are rejected here, before any CopyLi slot is claimed.
                Case Else
                    Return numRow.ToString & "行目のラインのコピーデータ" & str(0) & "をチェックして下さい。"
            End Select

            Dim iLine As Integer = 0

            ' The next CopyLi slot is claimed before any field is checked; an error return further
            ' down does not undo this increment or clear fields already written to the record.
            num.CopyLi += 1
            With CopyLi(num.CopyLi)
                .iType = iType

                ' Cells are consumed strictly left to right, because iLine only advances on the
                ' last cell of each group and every array write below indexes by it.
                For J = 1 To strLen - 1
                    Select Case J
                        Case 1 To 2
                            Dim kind As String() = {"最初のラインID", "最後のラインID"}
                            ' Cells 1 and 2 must be integers of at least 1; idl carries the parsed
                            ' value into the following Select.
                            If Integer.TryParse(str(J), idl) Then
                                If idl <= 0 Then
                                    Return numRow.ToString & "行目のカーブのコピーデータをチェックして下さい。" & vbLf &
                                    kind(J - 1) & "には1以上を入力して下さい。"
                                End If
                            Else
                                Return numRow.ToString & "行目のカーブのコピーデータをチェックして下さい。" & vbLf &
                                    kind(J - 1) & "には整数を入力して下さい。"
                            End If
                    End Select

                    Select Case J
                        Case 1
                            .IDF = idl

                        Case 2
                            ' IDF was set from cell 1 on the previous pass, so the last ID must be
                            ' at least the first; equal values are accepted.
                            If idl < .IDF Then
                                Return numRow.ToString & "行目のカーブのコピーデータをチェックして下さい。" & vbLf &
                                "最後のカーブIDが最初のカーブIDより小さい値が入力されています。"
                            Else
                                .IDL = idl
                            End If

                        Case Else
                            ' Within each branch, (J - 3) Mod k is the position inside the current
                            ' group, with k the kind's group size. Position 0 is the repeat count
                            ' and must be 1 or more, while increments at other positions may be
                            ' zero or negative.
                            Select Case .iType
                                Case 0
                                    Dim kind As String() = {"繰り返し数", "カーブIDの増分", "ポイントIDの増分"}
                                    If Integer.TryParse(str(J), idl) Then
                                        If (J - 3) Mod 3 = 0 Then
                                            If idl <= 0 Then
                                                Return numRow.ToString & "行目のカーブのコピーデータをチェックして下さい。" & vbLf &
                                                    kind((J - 3) Mod 3) & "には1以上を入力して下さい。"
                                            End If
                                        End If
                                    Else
                                        Return numRow.ToString & "行目のカーブのコピーデータをチェックして下さい。" & vbLf &
                                            kind((J - 3) Mod 3) & "には整数を入力して下さい。" & str(J)
                                    End If

                                    ' Worked example for CPLIP with cells 3 to 8 = 2,10,1,3,10,1:
                                    ' J=3 sets N(0)=2, J=4 sets inc(0)=10, J=5 sets incP(0)=1 and
                                    ' moves iLine to 1, then J=6 to 8 fill index 1 the same way.
                                    Select Case (J - 3) Mod 3
                                        Case 0
                                            ReDim Preserve N(iLine)
                                            N(iLine) = idl

                                        Case 1
                                            ReDim Preserve inc(iLine)
                                            inc(iLine) = idl

                                        Case 2
                                            ReDim Preserve incP(iLine)
                                            incP(iLine) = idl
                                            iLine += 1
                                    End Select

                                Case 1
                                    Dim kind As String() = {"繰り返し数", "カーブIDの増分", "X座標の増分", "Y座標の増分", "Z座標の増分"}
                                    ' Positions 0 and 1 parse as integers into idl and positions 2
                                    ' to 4 as doubles into V, which is why the store below takes
                                    ' idl for N and inc but V for x, y and z.
                                    Select Case (J - 3) Mod 5
                                        Case 0, 1
                                            If Integer.TryParse(str(J), idl) Then
                                                If (J - 3) Mod 5 = 0 Then
                                                    If idl <= 0 Then
                                                        Return numRow.ToString & "行目のカーブのコピーデータをチェックして下さい。" & vbLf &
                                                            kind((J - 3) Mod 5) & "には1以上を入力して下さい。"
                                                    End If
                                                End If
                                            Else
                                                Return numRow.ToString & "行目のカーブのコピーデータをチェックして下さい。" & vbLf &
                                                    kind((J - 3) Mod 5) & "には整数を入力して下さい。"
                                            End If
                                        Case 2, 3, 4
                                            If Double.TryParse(str(J), V) = False Then
                                                Return numRow.ToString & "行目のカーブのコピーデータをチェックして下さい。" & vbLf &
                                                    kind((J - 3) Mod 5) & "には実数を入力して下さい。"
                                            End If
                                    End Select

                                    Select Case (J - 3) Mod 5
                                        Case 0
                                            ReDim Preserve N(iLine)
                                            N(iLine) = idl

                                        Case 1
                                            ReDim Preserve inc(iLine)
                                            inc(iLine) = idl

                                        Case 2
                                            ' ReDim Preserve grows each array only when its own
                                            ' position is reached, so once a group is complete
                                            ' every array of this kind holds one element per
                                            ' group.
                                            ReDim Preserve x(iLine)
                                            x(iLine) = V

                                        Case 3
                                            ReDim Preserve y(iLine)
                                            y(iLine) = V

                                        Case 4
                                            ReDim Preserve z(iLine)
                                            z(iLine) = V
                                            iLine += 1
                                    End Select
                                Case 2
                                    Dim kind As String() = {"繰り返し数", "サークルIDの増分", "ポイントIDの増分", "接線IDの増分"}
                                    ' All four positions parse with Integer.TryParse, but only
                                    ' position 0 is range-checked; the group ends on position 3,
                                    ' which advances iLine.
                                    If Integer.TryParse(str(J), idl) Then
                                        If (J - 3) Mod 4 = 0 Then
                                            If idl <= 0 Then
                                                Return numRow.ToString & "行目のサークルのコピーデータをチェックして下さい。" & vbLf &
                                                    kind((J - 3) Mod 4) & "には1以上を入力して下さい。"
                                            End If
                                        End If
                                    Else
                                        Return numRow.ToString & "行目のサークルのコピーデータをチェックして下さい。" & vbLf &
                                            kind((J - 3) Mod 4) & "には整数を入力して下さい。"
                                    End If

                                    Select Case (J - 3) Mod 4
                                        Case 0
                                            ReDim Preserve N(iLine)
                                            N(iLine) = idl

                                        Case 1
                                            ReDim Preserve inc(iLine)
                                            inc(iLine) = idl

                                        Case 2
                                            ReDim Preserve incP(iLine)
                                            incP(iLine) = idl

                                        Case 3
                                            ReDim Preserve incC(iLine)
                                            incC(iLine) = idl
                                            iLine += 1
                                    End Select

                                Case 3
                                    Dim kind As String() = {"繰り返し数", "サークルIDの増分", "同心円IDの増分"}
                                    ' Groups of three integers: repeat count, ID increment and an
                                    ' incC value. This kind fills no incP.
                                    If Integer.TryParse(str(J), idl) Then
                                        If (J - 3) Mod 3 = 0 Then
                                            If idl <= 0 Then
                                                Return numRow.ToString & "行目のサークルのコピーデータをチェックして下さい。" & vbLf &
                                                    kind((J - 3) Mod 3) & "には1以上を入力して下さい。"
                                            End If
                                        End If
                                    Else
                                        Return numRow.ToString & "行目のサークルのコピーデータをチェックして下さい。" & vbLf &
                                            kind((J - 3) Mod 3) & "には整数を入力して下さい。"
                                    End If

                                    Select Case (J - 3) Mod 3
                                        Case 0
                                            ReDim Preserve N(iLine)
                                            N(iLine) = idl

                                        Case 1
                                            ReDim Preserve inc(iLine)
                                            inc(iLine) = idl

                                        Case 2
                                            ReDim Preserve incC(iLine)
                                            incC(iLine) = idl
                                            iLine += 1
                                    End Select

                                Case 4
                                    Dim kind As String() = {"繰り返し数", "カーブIDの増分", "X座標の増分", "Y座標の増分", "Z座標の増分", "サークルIDの増分"}
                                    ' Mixed group of six: positions 0, 1 and 5 are integers read
                                    ' into idl, and positions 2 to 4 are doubles read into V. The
                                    ' group ends on position 5, which advances iLine.
                                    Select Case (J - 3) Mod 6
                                        Case 0, 1, 5
                                            If Integer.TryParse(str(J), idl) Then
                                                If (J - 3) Mod 6 = 0 Then
                                                    If idl <= 0 Then
                                                        Return numRow.ToString & "行目のサークルのコピーデータをチェックして下さい。" & vbLf &
                                                            kind((J - 3) Mod 6) & "には1以上を入力して下さい。"
                                                    End If
                                                End If
                                            Else
                                                Return numRow.ToString & "行目のサークルのコピーデータをチェックして下さい。" & vbLf &
                                                    kind((J - 3) Mod 6) & "には整数を入力して下さい。"
                                            End If
                                        Case 2, 3, 4
                                            If Double.TryParse(str(J), V) = False Then
                                                Return numRow.ToString & "行目のサークルのコピーデータをチェックして下さい。" & vbLf &
                                                    kind((J - 3) Mod 6) & "には実数を入力して下さい。"
                                            End If
                                    End Select

                                    Select Case (J - 3) Mod 6
                                        Case 0
                                            ReDim Preserve N(iLine)
                                            N(iLine) = idl

                                        Case 1
                                            ReDim Preserve inc(iLine)
                                            inc(iLine) = idl

                                        Case 2
                                            ReDim Preserve x(iLine)
                                            x(iLine) = V

                                        Case 3
                                            ReDim Preserve y(iLine)
                                            y(iLine) = V

                                        Case 4
                                            ReDim Preserve z(iLine)
                                            z(iLine) = V

                                        Case 5
                                            ReDim Preserve incC(iLine)
                                            incC(iLine) = idl
                                            iLine += 1
                                    End Select
                            End Select
                    End Select
                Next J

                ' Every kind fills N and inc; the other arrays are copied only for the kinds that
                ' filled them, so the record's remaining array fields keep whatever they held
                ' before.
                .n = N
                .inc = inc
                Select Case .iType
                    Case 0
                        .incP = incP
                    Case 1
                        .x = x
                        .y = y
                        .z = z
                    Case 2
                        .incP = incP
                        .incC = incC
                    Case 3
                        .incC = incC
                    Case 4
                        .x = x
                        .y = y
                        .z = z
                        .incC = incC
                End Select
            End With

            ' An empty string tells the caller the row was accepted.
            GetFileCopyCurve = ""

        Catch ex As Exception
            ' Any exception, such as indexing str(0) when str has no elements, is returned as a
            ' message with the row number, exception text and stack trace instead of propagating.
            GetFileCopyCurve = "｢ライン｣のコピーインプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf &
                ex.Message & vbLf &
                ex.StackTrace
        End Try
    End Function
End Module
