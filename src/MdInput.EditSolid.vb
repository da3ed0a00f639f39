' Parses one row of solid-edit input, given as the column array str, into a new record in Gm:
' column 0 picks the operation, column 1 is a unique positive ID, column 2 holds a numeric
' parameter or base solid ID, and a list of referenced IDs follows. Each row is checked step by
' step; the first problem returns a Japanese message naming the row, and success returns an empty
' string. The module fields carry indexes of earlier rows between calls, so rows must be passed in
' input order, and the first call of a batch passes FlagCrear as True to reset them.
Partial Module MdInput
    Private dm As Integer
    Private dn As Integer
    Private dp As Integer
    Private dq As Integer
    Private dr As Integer
    Public Function GetFileEditSolid(numRow As Object, str As Object, ByRef FlagCrear As Object) As String
        Try
            Dim Param As Integer
            Dim Tolname As String = ""
            Dim ZzType As String = ""

            ' FlagCrear is ByRef, so setting it False here makes only the first call of a batch
            ' clear the per-type trackers; later calls keep them and can inherit parameters from
            ' earlier rows.
            If FlagCrear Then
                dm = 0
                dn = 0
                dp = 0
                dq = 0
                dr = 0
                FlagCrear = False
            End If

            ' Extends str by 99 empty entries so fixed indexes such as str(3), and the ID loop
            ' reading up to elm+98, never run past the end of a short row.
            Dim ll As Integer = str.Length
            For i As Integer = ll To str.Length + 99 - 1
                ReDim Preserve str(i)
                str(i) = ""
            Next
            If Integer.TryParse(str(1), Param) Then
                ' Checks the count before incrementing, so the record count stops at 99999.
                If 99999 = num.Geometry Then
                    Return numRow.ToString & "行目のソリッド編集データをチェックして下さい。" & vbLf &
                           "ソリッド編集データ数が制限" & 99999 & "を超えています。"
                End If
                If 99999 < Param Then
                    Return numRow.ToString & "行目のソリッド編集データのIDをチェックして下さい。" & vbLf &
                           "idが制限" & 99999 & "を超えています。"
                End If
                If Param <= 0 Then
                    Return numRow.ToString & "行目のソリッド編集データのIDをチェックして下さい。" & vbLf &
                           "idには1以上を入力して下さい。"
                End If
                ' A nonzero entry in InIdx for this ID means an earlier row already registered it,
                ' so IDs must be unique across the batch.
                If InIdx(Param).Gm <> 0 Then
                    Return numRow.ToString & "行目のソリッド編集データのIDをチェックして下さい。" & vbLf &
                           "idが重複しています。"
                End If
                num.Geometry += 1
                With Gm(num.Geometry)
                    .Type = str(0).toUpper.Trim
                    ' Matches only the text after the first three characters of the upper-cased
                    ' keyword; for example a five-character keyword ending in "FI" gives "FI" and
                    ' type 182. A keyword shorter than three characters makes Substring throw,
                    ' which ends in the generic error message below.
                    Select Case .Type.Substring(3, .Type.Length - 3)
                        Case "ST"
                            .iType = 180
                            Tolname = "ギャップ許容誤差"
                        Case "EXPL"
                            .iType = 181
                        Case "FI"
                            .iType = 182
                            Tolname = "フィレットの半径"
                        Case "CH"
                            .iType = 183
                            Tolname = "面取りの長さ"
                        Case "SH"
                            .iType = 184
                            Tolname = "シェルの厚さ"
                        Case "REFA"
                            .iType = 185
                        Case "AD"
                            .iType = 186
                        Case "REMO"
                            .iType = 187
                        Case "CO"    ' コピーソリッドの追加（玉掛用具）
                            .iType = 188
                        Case "EM"
                            .iType = 189
                        Case "IN"
                            .iType = 190
                        Case Else
                            Return numRow.ToString & "行目のソリッド編集データをチェックして下さい。" & vbLf &
                                   "最初の文字の" & str(0) & "は使用出ません。"
                    End Select

                    ' Links the ID to its record index so later rows can detect duplicates.
                    .id = Param
                    InIdx(Param).Gm = num.Geometry
                End With
            Else
                Return numRow.ToString & "行目のソリッド編集データのIDをチェックして下さい。" & vbLf &
                       "idには整数を入力して下さい。"
            End If

            With Gm(num.Geometry)
                Dim elm As Integer
                ' elm is the first column of the referenced-ID list: 2 when column 2 holds nothing
                ' else, 3 when column 2 holds a parameter or base ID, 4 for 184, which also uses
                ' column 3. It is 0 for 188 and 189, which have no list.
                Select Case .iType
                    Case 181, 185, 186, 190
                        elm = 2
                    Case 180, 182, 183, 187
                        elm = 3
                    Case 184
                        elm = 4
                    Case 188, 189
                        elm = 0
                End Select

                ' ZzType names the kind of ID being listed and is used only in the error messages
                ' below.
                Select Case .iType
                    Case 182, 183
                        ZzType = "カーブ"
                    Case 180, 184, 185
                        ZzType = "サーフェス"
                    Case 181, 186, 187, 188, 189, 190
                        ZzType = "ソリッド"
                End Select

                If str(2).Trim.Length <> 0 Then
                    Dim msg As Boolean = False
                    ' Types 187–189 read column 2 as an integer base solid ID. Types 180 and
                    ' 182–184 read it as a positive real parameter. Other types fall into the
                    ' numeric branch with no matching case, so their text only has to parse as a
                    ' number and the value is not stored.
                    Select Case .iType
                        Case 180, 182, 183, 184
                            msg = False
                        Case 187, 188, 189
                            msg = True
                    End Select

                    If msg Then
                        If Integer.TryParse(str(2), Param) Then
                            Select Case .iType
                                Case 187, 188, 189
                                    If Param <= 0 Then
                                        Return numRow.ToString & "行目のソリッド編集データのベースのソリッドIDをチェックして下さい。" & vbLf &
                                               "ベースのソリッドIDには0より大きい値を入力して下さい。"
                                    End If
                                    .p1 = Param
                            End Select
                        Else
                            Return numRow.ToString & "行目のソリッド編集データのベースのソリッドIDをチェックして下さい。" & vbLf &
                                   "ベースのソリッドIDには整数を入力して下さい。"
                        End If
                    Else
                        Dim Val As Double
                        If Double.TryParse(str(2), Val) Then
                            Select Case .iType
                                Case 180
                                    If Val <= 0 Then
                                        Return numRow.ToString & "行目のソリッド編集データの" & Tolname & "をチェックして下さい。" & vbLf &
                                               Tolname & "には0より大きい値を入力して下さい。"
                                    End If
                                    .Tol = Val
                                Case 182
                                    If Val <= 0 Then
                                        Return numRow.ToString & "行目のソリッド編集データの" & Tolname & "をチェックして下さい。" & vbLf &
                                               Tolname & "には0より大きい値を入力して下さい。"
                                    End If
                                    .Rad = Val
                                Case 183
                                    If Val <= 0 Then
                                        Return numRow.ToString & "行目のソリッド編集データの" & Tolname & "をチェックして下さい。" & vbLf &
                                               Tolname & "には0より大きい値を入力して下さい。"
                                    End If
                                    .Leng = Val
                                Case 184
                                    If Val <= 0 Then
                                        Return numRow.ToString & "行目のソリッド編集データの" & Tolname & "をチェックして下さい。" & vbLf &
                                               Tolname & "には0より大きい値を入力して下さい。"
                                    End If
                                    .Thic = Val
                            End Select
                        Else
                            Return numRow.ToString & "行目のソリッド編集データの" & Tolname & "をチェックして下さい。" & vbLf &
                                   Tolname & "には数値を入力して下さい。"
                        End If
                    End If
                Else
                    ' A blank parameter is copied from the latest earlier row of the same type,
                    ' found through dn, dp, dq or dr. For example, a FI row with radius 5 followed
                    ' by a FI row with column 2 blank gives both rows Rad 5. If no earlier row of
                    ' that type exists in this batch, the row is rejected.
                    Select Case .iType
                        Case 180
                            If dn = 0 Then
                                Return numRow.ToString & "行目のソリッド編集データの" & Tolname & "をチェックして下さい。" & vbLf &
                                       "最初の行の" & Tolname & "は必ず入力して下さい。"
                            End If
                            .Tol = Gm(dn).Tol
                        Case 182
                            If dp = 0 Then
                                Return numRow.ToString & "行目のソリッド編集データの" & Tolname & "をチェックして下さい。" & vbLf &
                                       "最初の行の" & Tolname & "は必ず入力して下さい。"
                            End If
                            .Rad = Gm(dp).Rad
                        Case 183
                            If dq = 0 Then
                                Return numRow.ToString & "行目のソリッド編集データの" & Tolname & "をチェックして下さい。" & vbLf &
                                       "最初の行の" & Tolname & "は必ず入力して下さい。"
                            End If
                            .Leng = Gm(dq).Leng
                        Case 184
                            If dr = 0 Then
                                Return numRow.ToString & "行目のソリッド編集データの" & Tolname & "をチェックして下さい。" & vbLf &
                                       "最初の行の" & Tolname & "は必ず入力して下さい。"
                            End If
                            .Thic = Gm(dr).Thic
                    End Select
                End If

                ' Column 3 is required here. For 184 it becomes p1. For 188 and 189 it becomes p2,
                ' with p1 already holding the base ID from column 2.
                Select Case .iType
                    Case 184, 188, 189
                        If str(3).trim.length = 0 Then
                            Return numRow.ToString & "行目のソリッド編集データのソリッドIDをチェックして下さい。" & vbLf &
                                   "ソリッドIDは必ず入力して下さい。"
                        End If
                        If Integer.TryParse(str(3), Param) Then
                            If Param <= 0 Then
                                Return numRow.ToString & "行目のソリッド編集データのソリッドIDをチェックして下さい。" & vbLf &
                                       "ソリッドIDには0より大きい値を入力して下さい。"
                            End If
                            Select Case .iType
                                Case 184
                                    .p1 = Param
                                Case 188, 189
                                    .p2 = Param
                            End Select
                        Else
                            Return numRow.ToString & "行目のソリッド編集データのソリッドIDをチェックして下さい。" & vbLf &
                                   "ソリッドIDには整数を入力して下さい。"
                        End If
                End Select

                ' Collects IDs from column elm until the first blank cell, at most 99 of them,
                ' into a fresh array. Inside this block the local num shadows the shared num, so
                ' the later num.Geometry refers to the shared one again.
                If elm <> 0 Then
                    Dim num As Integer = 0
                    Dim wid() As Integer
                    For i As Integer = elm To elm + 99 - 1
                        If str(i).trim.length = 0 Then Exit For
                        If Integer.TryParse(str(i), Param) Then
                            ' Type 180 accepts negative IDs and rejects only zero; every other
                            ' list must be strictly positive.
                            If .iType = 180 Then
                                If Param = 0 Then
                                    Return numRow.ToString & "行目のソリッド編集データの" & ZzType & "IDをチェックして下さい。" & vbLf &
                                           "IDには0以外の値を入力して下さい。"
                                End If
                            Else
                                If Param <= 0 Then
                                    Return numRow.ToString & "行目のソリッド編集データの" & ZzType & "IDをチェックして下さい。" & vbLf &
                                           "IDには0より大きい値を入力して下さい。"
                                End If
                            End If
                            ReDim Preserve wid(num)
                            wid(num) = Param
                            num += 1
                        Else
                            Return numRow.ToString & "行目のソリッド編集データの" & ZzType & "IDをチェックして下さい。" & vbLf &
                                   "IDには整数を入力して下さい。"
                        End If
                    Next
                    If num = 0 Then
                        Return numRow.ToString & "行目のソリッド編集データの" & ZzType & "IDをチェックして下さい。" & vbLf &
                               "IDは最低1つ入力して下さい。"
                    End If
                    ' Type 180 needs at least two IDs, while the other listed types need at least
                    ' one.
                    If .iType = 180 And num < 2 Then
                        Return numRow.ToString & "行目のソリッド編集データの" & ZzType & "IDをチェックして下さい。" & vbLf &
                               "IDは最低2つ入力して下さい。"
                    End If
                    ' nId and lid are set only for types with a list, so 188 and 189 leave them
                    ' untouched.
                    .nId = num
                    .lid = wid
                End If
                ' Records this row as the latest and, for the four parameter-bearing types, as the
                ' source for later blank parameters of the same type. This happens only after
                ' every check has passed, so a rejected row never becomes a source.
                dm = num.Geometry
                Select Case .iType
                    Case 180
                        dn = dm
                    Case 182
                        dp = dm
                    Case 183
                        dq = dm
                    Case 184
                        dr = dm
                End Select

            End With

            ' An empty string is the success signal; any other return is an error message for the
            ' caller to show.
            Return ""

        Catch ex As Exception
            ' Any unexpected exception, such as a too-short keyword, is turned into a message with
            ' the row number, the exception text and the stack trace, so the caller still receives
            ' a string rather than an exception.
            Return "｢ソリッド編集｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf &
                   ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
End Module
