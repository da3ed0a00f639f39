' Checks one row of surface copy input and stores it as the next entry of the shared CopySu array.
' GetFileCopySurface reads the keyword in the first token to choose a copy type and checks how
' many fields there are. It then parses the first and last surface IDs and splits the remaining
' fields into fixed-size groups, one group per copy step. The parsed values are written into the
' CopySu slot that the MdMain.num.CopySu counter points to. The function returns an empty string
' on success and a Japanese error message naming the row on any failure.
Partial Module MdInput

    '========================================================================================
    'インプットデータの読込み
    '   Public Function GetFileCopySurface(ByVal numRow As Object, ByVal str As Object) As String
    '========================================================================================

    '----------------------------------
    '   ｢サーフェイス｣のコピーデータ
    '----------------------------------
    Public Function GetFileCopySurface(ByVal numRow As Object, ByVal str As Object) As String

        ' Any runtime error is caught and turned into a message below. Examples are a zero-length
        ' token array, where str(0) fails, or a counter that runs past the bounds of CopySu.
        Try
            Dim i As Integer
            Dim iType As Integer
            Dim num As Integer
            ' The scan works backwards to find the last non-blank token, so trailing empty cells
            ' are ignored. Blank cells in the middle still count and later fail integer parsing.
            ' If every token is blank, num stays 0 and the keyword check below rejects the row.
            For k As Integer = str.Length - 1 To 0 Step -1
                If str(k).trim.length <> 0 Then
                    num = k + 1
                    Exit For
                End If
            Next

            ' Each keyword sets a type code and a group size k (3, 5, 3, 3 and 4). The field count
            ' must be 3 + k×n with n at least 1. A nonzero Mod result counts as True, so for CPSUP
            ' num = 9 passes because (9-3) Mod 3 = 0, while num = 7 fails because 4 Mod 3 = 1.
            Select Case str(0).trim.toupper
                Case "CPSUP"
                    iType = 0
                    If num < 6 Then Return numRow.ToString & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf & "データ数は最低６つ入力して下さい。"
                    If (num - 3) Mod 3 Then Return numRow.ToString & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf & "データ数は６＋３×ｎ入力して下さい。"
                Case "CPSUN"
                    iType = 1
                    If num < 8 Then Return numRow.ToString & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf & "データ数は最低８つ入力して下さい。"
                    If (num - 3) Mod 5 Then Return numRow.ToString & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf & "データ数は８＋５×ｎ入力して下さい。"
                Case "CPSUC"
                    iType = 2
                    If num < 6 Then Return numRow.ToString & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf & "データ数は最低６つ入力して下さい。"
                    If (num - 3) Mod 3 Then Return numRow.ToString & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf & "データ数は６＋３×ｎ入力して下さい。"
                Case "CPSUS"
                    iType = 3
                    If num < 6 Then Return numRow.ToString & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf & "データ数は最低６つ入力して下さい。"
                    If (num - 3) Mod 3 Then Return numRow.ToString & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf & "データ数は６＋３×ｎ入力して下さい。"
                Case "CPSUCC"
                    iType = 4
                    If num < 7 Then Return numRow.ToString & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf & "データ数は最低７つ入力して下さい。"
                    If (num - 3) Mod 4 Then Return numRow.ToString & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf & "データ数は７＋４×ｎ入力して下さい。"
                ' An unknown keyword, including an empty first token, is echoed back in the
                ' message as it was written.
                Case Else
                    Return numRow.ToString & "行目のサーフェイスのコピーデータ" & str(0) & "をチェックして下さい。"
            End Select
            ' i counts the groups that are complete. It is the next index to fill in every
            ' per-group array.
            i = 0
            ' The shared counter moves to the next slot first, so the With block below writes to
            ' the new entry.
            MdMain.num.CopySu += 1
            With CopySu(MdMain.num.CopySu)
            .iType = iType

            ' idf is reused as the parse target for every integer field, not only for the first
            ' ID. idl, the arrays and ddf are all filled from it.
            Dim idf As Integer      '最初のサーフェイスID
            Dim idl As Integer      'サーフェイスIDの増分   最後のサーフェイスID
            Dim n() As Integer      '繰り返し数
            Dim inc() As Integer    'サーフェイスIDの増分
            Dim incP() As Integer   'ポイントIDの増分
            Dim incL() As Integer   'カーブIDの増分(XYZ)
            Dim incS() As Integer   'サーフェイスIDの増分 
            Dim x() As Double       'X座標の増分
            Dim y() As Double       'Y座標の増分
            Dim z() As Double       'Z座標の増分

                ' Field 0 is the keyword, fields 1–2 are the surface ID range, and field 3 onward
                ' are the repeated groups. A field's position in its group is (j - 3) Mod k.
                For j As Integer = 1 To num - 1
                    If j >= 1 AndAlso j <= 2 Then
                        Dim msg() As String = {"最初のサーフェイスID", "最後のサーフェイスID"}
                        ' Both surface IDs must parse as integers of 1 or more. msg(j - 1) chooses
                        ' the first or last ID label.
                        If Integer.TryParse(str(j), idf) Then
                            If idf <= 0 Then
                                Return numRow.ToString & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf & _
                                    msg(j - 1) & "には1以上を入力して下さい。"
                            End If
                        Else
                            Return numRow.ToString & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf & _
                            msg(j - 1) & "には整数を入力して下さい。"
                        End If
                    End If
                    Select Case j
                        Case 1
                            .idf = idf
                            Continue For
                        Case 2
                            ' idf still holds field 2 here and .idf holds field 1. Equal values
                            ' are accepted, so a range covering one surface is allowed.
                            If idf < .idf Then
                                Return numRow.ToString & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf & _
                                    "最後のサーフェイスIDが最初のサーフェイスIDより小さい値が入力されています。"
                            End If
                            .idl = idf
                            Continue For
                    End Select

                    ' Each type parses a group into its own set of arrays. Every array grows by
                    ' one through ReDim Preserve at its own position. i advances only on the last
                    ' field of a group, so the arrays of one type end up the same length.
                    Select Case .iType
                        Case 0  '均等
                            Dim msg() As String = {"繰り返し数", "ポイントIDの増分", "ポイントIDの増分"}
                            If Integer.TryParse(str(j), idf) Then
                                ' Only the repetition count must be positive. Increments may be
                                ' zero or negative.
                                If (j - 3) Mod 3 = 0 Then
                                    If idf <= 0 Then
                                        Return numRow.ToString & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf & _
                                            msg((j - 3) Mod 3) & "には1以上を入力して下さい。"
                                    End If
                                End If
                            Else
                                Return numRow.ToString & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf & _
                                    msg((j - 3) Mod 3) & "には整数を入力して下さい。"
                            End If
                            ' For CPSUP with 9 fields, j = 3..8 fill n(0), inc(0), incP(0), then
                            ' n(1), inc(1), incP(1), and i ends at 2.
                            Select Case (j - 3) Mod 3
                                Case 0
                                    ReDim Preserve n(i)
                                    n(i) = idf
                                Case 1
                                    ReDim Preserve inc(i)
                                    inc(i) = idf
                                Case 2
                                    ReDim Preserve incP(i)
                                    incP(i) = idf
                                    i += 1
                            End Select
                        ' The first two fields of a group are integers. The X, Y and Z offsets are
                        ' parsed as reals with Double.TryParse, which follows the current
                        ' culture's number format.
                        Case 1  'フリーカーブ
                            Dim msg() As String = {"繰り返し数", "カーブIDの増分", "X座標の増分", "Y座標の増分", "Z座標の増分"}
                            Dim ddf As Double       '実数用
                            Select Case (j - 3) Mod 5
                                Case 0, 1   '繰り返し数、カーブIDの増分
                                    If Integer.TryParse(str(j), idf) Then
                                        If (j - 3) Mod 5 = 0 Then
                                            If idf <= 0 Then
                                                Return numRow.ToString & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf & _
                                                    msg((j - 3) Mod 5) & "には1以上を入力して下さい。"
                                            End If
                                        End If
                                    Else
                                        Return numRow.ToString & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf & _
                                            msg((j - 3) Mod 5) & "には整数を入力して下さい。"
                                    End If
                                Case 2, 3, 4   'X座標の増分、Y座標の増分、Z座標の増分
                                    If Not Double.TryParse(str(j), ddf) Then
                                        Return numRow.ToString & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf & _
                                            msg((j - 3) Mod 5) & "には実数を入力して下さい。"
                                    End If
                            End Select
                            ' ddf is set by TryParse just before it is stored in x, y or z, so no
                            ' value carries over from an earlier loop pass.
                            Select Case (j - 3) Mod 5
                                Case 0
                                    ReDim Preserve n(i)
                                    n(i) = idf
                                Case 1
                                    ReDim Preserve inc(i)
                                    inc(i) = idf
                                Case 2
                                    ReDim Preserve x(i)
                                    x(i) = ddf
                                Case 3
                                    ReDim Preserve y(i)
                                    y(i) = ddf
                                Case 4
                                    ReDim Preserve z(i)
                                    z(i) = ddf
                                    i += 1
                            End Select

                        ' Same layout as type 0, except that the third value of each group goes to
                        ' incL instead of incP.
                        Case 2  '円筒
                            Dim msg() As String = {"繰り返し数", "カーブIDの増分", "カーブIDの増分"}
                            If Integer.TryParse(str(j), idf) Then
                                If (j - 3) Mod 3 = 0 Then
                                    If idf <= 0 Then
                                        Return numRow.ToString & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf & _
                                            msg((j - 3) Mod 3) & "には1以上を入力して下さい。"
                                    End If
                                End If
                            Else
                                Return numRow.ToString & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf & _
                                msg((j - 3) Mod 3) & "には整数を入力して下さい。"
                            End If
                            Select Case (j - 3) Mod 3
                                Case 0
                                    ReDim Preserve n(i)
                                    n(i) = idf
                                Case 1
                                    ReDim Preserve inc(i)
                                    inc(i) = idf
                                Case 2
                                    ReDim Preserve incL(i)
                                    incL(i) = idf
                                    i += 1
                            End Select

                        ' Unlike the other types, this one does not check the repetition count for
                        ' a minimum. Any integer, including 0 or a negative number, is stored in
                        ' n.
                        Case 3  '対称
                            Dim msg() As String = {"繰り返し数", "サーフェイスIDの増分(ID)", "サーフェイスIDの増分(IDn)"}
                            If Integer.TryParse(str(j), idf) Then
                                Select Case (j - 3) Mod 3
                                    Case 0
                                        ReDim Preserve n(i)
                                        n(i) = idf
                                    Case 1
                                        ReDim Preserve inc(i)
                                        inc(i) = idf
                                    Case 2
                                        ReDim Preserve incS(i)
                                        incS(i) = idf
                                        i += 1
                                End Select
                            Else
                                Return numRow.ToString & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf & _
                                    msg((j - 3) Mod 3) & "には整数を入力して下さい。"
                            End If
                        ' Groups have four fields. The section curve increment goes to inc, the
                        ' path curve increment to incL and the tangent increment to incS.
                        Case 4
                            Dim msg() As String = {"繰り返し数", "断面を構成するカーブIDの増分", "パスカーブIDの増分", "接線IDの増分"}
                            If Integer.TryParse(str(j), idf) Then
                                If (j - 3) Mod 4 = 0 Then
                                    If idf <= 0 Then
                                        Return numRow.ToString & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf & _
                                            msg((j - 3) Mod 4) & "には1以上を入力して下さい。"
                                    End If
                                End If
                            Else
                                Return numRow.ToString & "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf & _
                                    msg((j - 3) Mod 4) & "には整数を入力して下さい。"
                            End If
                            ' With 11 fields, j = 3..10 make two groups, and n, inc, incL and incS
                            ' each end with two elements.
                            Select Case (j - 3) Mod 4
                                Case 0
                                    ReDim Preserve n(i)
                                    n(i) = idf
                                Case 1
                                    ReDim Preserve inc(i)
                                    inc(i) = idf
                                Case 2
                                    ReDim Preserve incL(i)
                                    incL(i) = idf
                                Case 3
                                    ReDim Preserve incS(i)
                                    incS(i) = idf
                                    i += 1
                            End Select
                    End Select
                Next
                ' Every array field is assigned, including the ones this type never filled. Those
                ' are set to Nothing, so any earlier content of the slot is replaced.
                .n = n
                .inc = inc
                .incP = incP
                .incL = incL
                .incS = incS
                .x = x
                .y = y
                .z = z
            End With
            ' An empty string tells the caller the row was read without errors.
            Return ""
        Catch ex As Exception
            ' The message gives the row number, the exception message and the stack trace.
            Return "｢サーフェイス｣のコピーインプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
