' Parses one split input row at a time into the support table Vs and the boundary-condition table
' Bc. Each call returns an empty string on success or a row-numbered Japanese error message, and
' any exception is caught and turned into such a message. Both parsers pad the row to a fixed
' column count, enforce a 999-entry limit through the counters in num, and record each positive ID
' in InIdx so that a repeated ID is rejected. Blank cells mostly take their value from the
' previous entry of the same table, so rows must arrive in file order. GetFileBoundary also keeps
' Static indexes of the last plane row and the last coordinate row between calls, and resets them
' while num.Boundary is zero.
Partial Module MdInput

    ''' <summary>
    ''' インプットデータ(サポート条件)の取得
    ''' </summary>
    ''' <param name="numRow">取得データの行数</param>
    ''' <param name="str">取得データ</param>
    ''' <returns>エラーメッセージ</returns>
    Public Function GetFileSupport(ByVal numRow As Object, ByVal str As Object) As String

        Try
            Dim N As Integer
            Dim msg As String = ""

            ' Pads the row to at least three cells so that str(1) and str(2) can be read safely.
            ' For example, a one-cell row runs i=1 and i=2 and ends with length 3, while a row of
            ' three or more cells skips the loop.
            For i = str.Length() To 2
                ReDim Preserve str(i)
                str(i) = ""
            Next

            ' Column 1 holds the support ID, which must be an integer. A non-numeric or blank cell
            ' falls through to the integer-input error.
            If Integer.TryParse(str(1), N) Then
                ' The limit is tested before incrementing, so at most 999 supports are accepted
                ' and the 1000th row is refused.
                If 999 = num.Support Then
                    Return numRow.ToString & "行目のサポートデータの仮想支持点をチェックして下さい。" & vbLf &
                           "サポートデータ数が制限" & 999 & "を超えています。"
                Else
                    If N <= 0 Then
                        Return numRow.ToString & "行目のサポートデータデータの仮想支持点をチェックして下さい。" & vbLf &
                               "仮想支持点には1以上を入力して下さい。"
                    Else
                        ' A non-zero InIdx(N).Vs means ID N already owns a support slot, so the
                        ' same ID on a second row is rejected.
                        If InIdx(N).Vs <> 0 Then
                            Return numRow.ToString & "行目のポイントデータのIDをチェックして下さい。" & vbLf &
                                   "idが重複しています。"
                        End If
                        ' Allocates the next 1-based slot and links it both ways: InIdx maps the
                        ' ID to the slot, and Vs maps the slot back to the ID.
                        num.Support += 1
                        InIdx(N).Vs = num.Support
                        Vs(num.Support).id = N
                    End If
                End If
            Else
                Return numRow.ToString & "行目のサポートデータの仮想支持点をチェックして下さい。" & vbLf &
                       "仮想支持点には整数を入力して下さい。"
            End If
            ' Works on the slot just allocated above, so this block is reached only after a valid,
            ' new ID.
            With Vs(num.Support)
                ' Only column 2 (the degree of freedom) is stored. Any further non-blank cell must
                ' still parse as an integer or the row fails, but its value is discarded.
                For i = 2 To str.Length() - 1
                    If str(i).Trim.Length() <> 0 Then
                        If Integer.TryParse(str(i), N) Then
                            If i = 2 Then
                                ' CheckComp returns an empty string for an acceptable value; any
                                ' other text is appended to the row message and returned.
                                msg = CheckComp(N)
                                If msg.Length() <> 0 Then Return numRow.ToString & "行目のサポートデータの自由度をチェックして下さい。" & msg
                                .comp = N
                            End If
                        Else
                            Return numRow.ToString & "行目のサポートデータの自由度をチェックして下さい。" & vbLf &
                                   "自由度には整数を入力して下さい。"
                        End If
                    Else
                        ' The first support row must give the degree of freedom. A blank cell on a
                        ' later row takes the comp of the previous support.
                        If num.Support = 1 Then
                            Return numRow.ToString & "行目のサポートデータの自由度をチェックして下さい。" & vbLf &
                                   "最初の自由度は入力して下さい。"
                        Else
                            If i = 2 Then .comp = Vs(num.Support - 1).comp
                        End If
                    End If
                Next
            End With


            Return ""
        Catch ex As Exception
            ' Turns any runtime failure into a message holding the row number, the exception text
            ' and the stack trace, so the caller always receives a string and nothing is thrown.
            Dim strMessage As String
            strMessage = "｢サポート｣" & "インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString() & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace
            Return strMessage
        End Try

    End Function

    ''' <summary>
    ''' インプットデータ(拘束条件)の取得
    ''' </summary>
    ''' <param name="numRow">取得データの行数</param>
    ''' <param name="str">取得データ</param>
    ''' <returns>エラーメッセージ</returns>
    Public Function GetFileBoundary(ByVal numRow As Object, ByVal str As Object) As String

        Try
            ' The boundary type is read from the third character of column 0, so that trimmed cell
            ' needs at least three characters; this test runs before padding, so str(0) must
            ' already exist.
            If str(0).Trim.length() <= 2 Then
                Return numRow.ToString & "行目の拘束条件データの最初の３文字をチェックして下さい。"
            End If
            Dim N As Integer
            Dim msg As String = ""
            ' Static locals survive between calls. num_X is the Bc index of the last plane-type
            ' row, and num_Xn is the index of the last node-coordinate row; -1 means none yet.
            Static num_X As Integer = -1
            Static num_Xn As Integer = -1
            Static _Px As Double = 0
            Static _Py As Double = 0
            Static _Pz As Double = 0
            Static _Cx As Double = 0
            Static _Cy As Double = 0
            Static _Cz As Double = 0

            ' A zero boundary count marks the first row of a read, so the carried values are
            ' cleared and nothing inherits from an earlier run.
            If num.Boundary = 0 Then
                _Px = 0
                _Py = 0
                _Pz = 0
                _Cx = 0
                _Cy = 0
                _Cz = 0
                num_X = -1
                num_Xn = -1
            End If

            ' j counts completed x,y,z points for type 1, or collected IDs for types 2 to 4. The
            ' final check tests it for zero.
            Dim j As Integer = 0
            Dim _Xn(), _Yn(), _Zn() As Double
            ' Pads the row to 14 cells (indices 0 to 13): four fixed columns plus up to ten data
            ' columns.
            For i = str.Length() To 13
                ReDim Preserve str(i)
                str(i) = ""
            Next
            If 999 = num.Boundary Then Return numRow.ToString & "行目の拘束条件データをチェックして下さい。" & vbLf &
                                             "拘束条件データ数が制限" & 999 & "を超えています。"
            ' The new slot index is taken before any column is parsed, so the With block below and
            ' the inheritance from Bc(num.Boundary - 1) both refer to it.
            num.Boundary += 1
            Dim d() As Integer = {0}
            ' Column captions used in messages, indexed by column number; entries 5 to 7 also name
            ' the x, y and z of a coordinate triple.
            Dim e() As String = {"TYPE", "ID", "SID", "自由度", "面座標値", "X座標1", "Y座標1", "Z座標1"}
            With Bc(num.Boundary)
                For i = 0 To str.length() - 1
                    If str(i).Trim.Length() <> 0 Then
                        Select Case i
                            Case 0
                                ' The third character picks the type. X, Y or Z give iType -1, -2
                                ' or -3 and keep the axis letter; N, P, C and S give 1 to 4. For
                                ' example, a third character of Z yields iType -3 and axis "Z".
                                Select Case str(i).Trim.ToUpper.substring(2, 1)
                                    Case "X"
                                        .iType = -1
                                        .axis = str(i).Trim.ToUpper.substring(2, 1)
                                    Case "Y"
                                        .iType = -2
                                        .axis = str(i).Trim.ToUpper.substring(2, 1)
                                    Case "Z"
                                        .iType = -3
                                        .axis = str(i).Trim.ToUpper.substring(2, 1)
                                    Case "N"
                                        .iType = 1
                                    Case "P"
                                        .iType = 2
                                    Case "C"
                                        .iType = 3
                                    Case "S"
                                        .iType = 4
                                    Case Else
                                        Return numRow.ToString & "行目の拘束条件データの拘束タイプをチェックして下さい。"
                                End Select
                            Case 1
                                If Integer.TryParse(str(i), N) Then
                                    If N <= 0 Then
                                        Return numRow.ToString & "行目の拘束条件データの" & e(i) & "をチェックして下さい。" & msg
                                    Else
                                        ' A non-zero InIdx(N).Bc means the ID is already
                                        ' registered to another boundary row.
                                        If InIdx(N).Bc <> 0 Then
                                            Return numRow.ToString & "行目の拘束条件データの" & e(i) & "をチェックして下さい。" & vbLf &
                                                   e(i) & "が重複しています。"
                                        End If
                                        ' Both following assignments target the same element,
                                        ' because the With block is Bc(num.Boundary).
                                        InIdx(N).Bc = num.Boundary
                                        Bc(num.Boundary).id = N
                                        .id = N
                                    End If
                                Else
                                    Return numRow.ToString & "行目の拘束条件データの" & e(i) & "をチェックして下さい。" & vbLf &
                                           e(i) & "には整数を入力して下さい。"
                                End If
                            Case 2
                                If Integer.TryParse(str(i), N) Then
                                    If N <= 0 Then
                                        Return numRow.ToString & "行目の拘束条件データの" & e(i) & "をチェックして下さい。" & msg
                                    Else
                                        .sid = N
                                    End If
                                Else
                                    Return numRow.ToString & "行目の拘束条件データの" & e(i) & "をチェックして下さい。" & vbLf &
                                           e(i) & "Dには整数を入力して下さい。"
                                End If
                            Case 3
                                If Integer.TryParse(str(i), N) Then
                                    msg = CheckComp(N)
                                    If msg.Length() <> 0 Then Return numRow.ToString & "行目の拘束条件データの" & e(i) & "をチェックして下さい。" & msg
                                    .comp = N
                                Else
                                    Return numRow.ToString & "行目の拘束条件データの" & e(i) & "をチェックして下さい。" & vbLf &
                                           e(i) & "には整数を入力して下さい。"
                                End If
                            ' Columns 4 onward are interpreted by the iType already set from
                            ' column 0 or inherited from the previous row.
                            Case Else
                                Select Case .iType
                                    Case -1, -2, -3
                                        Dim v As Double
                                        ' Plane types read only column 4 as the plane coordinate,
                                        ' whatever column triggered this branch, then leave the
                                        ' loop, so any later columns are ignored.
                                        If Double.TryParse(str(4), v) Then
                                            .coord = v
                                        Else
                                            Return numRow.ToString & "行目の拘束条件データの面座標値をチェックして下さい。" & vbLf &
                                                   "面座標値には実数を入力して下さい。"
                                        End If
                                        num_X = num.Boundary
                                        Exit For
                                    Case 1
                                        Dim v As Double
                                        If Double.TryParse(str(i), v) Then
                                            ' Data columns form x,y,z triples from column 4.
                                            ' Columns 4, 5 and 6 fill point 0 and then j becomes
                                            ' 1; columns 7 to 9 fill point 1; column 13 is the x
                                            ' of point 3.
                                            Select Case ((i - 4) Mod 3)
                                                Case 0
                                                    ReDim Preserve _Xn(j), _Yn(j), _Zn(j)
                                                    _Xn(j) = v
                                                    .x = _Xn
                                                Case 1
                                                    _Yn(j) = v
                                                    .y = _Yn
                                                Case 2
                                                    _Zn(j) = v
                                                    .z = _Zn
                                                    j = j + 1
                                            End Select
                                        Else
                                            Return numRow.ToString & "行目の拘束条件データの座標値をチェックして下さい。" & vbLf &
                                                   "座標値には実数を入力して下さい。"
                                        End If
                                    ' For point, line or surface types, each non-blank data column
                                    ' is a positive ID appended to d. The label index s(.iType -
                                    ' 2) maps 2, 3 and 4 to point, line and surface.
                                    Case 2, 3, 4
                                        If str(i).Trim.Length() <> 0 Then
                                            Dim s() As String = {"ポイントID", "ラインID", "サーフェイスID"}
                                            If Integer.TryParse(str(i), N) Then
                                                If N <= 0 Then
                                                    Return numRow.ToString & "行目の拘束条件データの" & s(.iType - 2) & "をチェックして下さい。" & vbLf &
                                                           "IDには1以上を入力して下さい。"
                                                Else
                                                    ' d starts as {0}, so the first ReDim to index 0
                                                    ' keeps one slot and overwrites that placeholder.
                                                    ReDim Preserve d(j)
                                                    d(j) = N
                                                    j = j + 1
                                                End If
                                            Else
                                                Return numRow.ToString & "行目の拘束条件データの" & s(.iType - 2) & "をチェックして下さい。" & vbLf &
                                                       "には整数を入力して下さい。"
                                            End If
                                        End If
                                End Select
                        End Select
                    Else
                        ' On the first boundary row there is nothing to inherit, so type, ID and
                        ' SID must be given.
                        If num.Boundary = 1 AndAlso i < 3 Then
                            Return numRow.ToString & "行目の拘束条件データの" & e(i) & "をチェックして下さい。" & vbLf &
                                   "最初の" & e(i) & "は入力して下さい。"
                        Else
                            Select Case i
                                Case 0
                                    ' A blank type cell repeats the previous row's type and axis;
                                    ' a blank SID or degree of freedom repeats the previous value
                                    ' as well.
                                    .iType = Bc(num.Boundary - 1).iType
                                    .axis = Bc(num.Boundary - 1).axis
                                Case 1
                                    Return numRow.ToString & "行目の拘束条件データの" & e(i) & "をチェックして下さい。" & vbLf &
                                           e(i) & "は必ず入力して下さい。"
                                Case 2
                                    .sid = Bc(num.Boundary - 1).sid
                                Case 3
                                    .comp = Bc(num.Boundary - 1).comp
                                Case Else
                                    Select Case .iType
                                        Case -4 To -1
                                            ' A blank plane coordinate copies the coordinate of
                                            ' the last plane row, and that row then becomes the
                                            ' current one. It is an error if no plane row has been
                                            ' read yet.
                                            If num_X <= 0 Then
                                                Return numRow.ToString & "行目の拘束条件データの" & e(i - 1) & "をチェックして下さい。" & vbLf &
                                                               "最初の" & e(i - 1) & "は入力して下さい。"
                                            Else
                                                .coord = Bc(num_X).coord
                                                num_X = num.Boundary
                                            End If
                                        Case 1
                                            ' A blank coordinate needs a previous coordinate row
                                            ' to copy from, unless this row has already read a
                                            ' complete point itself.
                                            If num_Xn <= 0 And j = 0 Then
                                                Return numRow.ToString & "行目の拘束条件データの" & e(i - 1) & "をチェックして下さい。" & vbLf &
                                                       "最初の" & e(i - 1) & "は入力して下さい。"
                                            Else
                                                Select Case (i - 4) Mod 3
                                                    Case 0
                                                        ' Three blank cells at the start of a triple end the
                                                        ' point list. For example, if the previous row had
                                                        ' points (1,2,3) and (4,5,6), the row "7,,," gives
                                                        ' point (7,2,3) and then stops at column 7.
                                                        If (Str(i).length() = 0 AndAlso (i + 1 >= Str.Length OrElse Str(i + 1).length() = 0) AndAlso (i + 2 >= Str.Length OrElse Str(i + 2).length = 0)) Then
                                                            Exit For
                                                        Else
                                                            ReDim Preserve _Xn(j), _Yn(j), _Zn(j)
                                                        End If
                                                        ' The copy reads position j of the previous
                                                        ' coordinate row, so this row cannot list more
                                                        ' points than that row has.
                                                        If _Xn.length > Bc(num_Xn).x.length Then
                                                            Return numRow.ToString & "行目の拘束条件データの" & e(i - 1) & "をチェックして下さい。" & vbLf &
                                                                   e((i - 4) Mod 3 + 5) & "を入力して下さい。"
                                                        End If
                                                        _Xn(j) = Bc(num_Xn).x(j)
                                                    Case 1
                                                        If _Yn.length > Bc(num_Xn).y.length Then
                                                            Return numRow.ToString & "行目の拘束条件データの" & e(i - 1) & "をチェックして下さい。" & vbLf &
                                                                   e((i - 4) Mod 3 + 5) & "を入力して下さい。"
                                                        End If
                                                        _Yn(j) = Bc(num_Xn).y(j)
                                                    Case 2
                                                        If _Zn.length > Bc(num_Xn).z.length Then
                                                            Return numRow.ToString & "行目の拘束条件データの" & e(i - 1) & "をチェックして下さい。" & vbLf &
                                                                   e((i - 4) Mod 3 + 5) & "を入力して下さい。"
                                                        End If
                                                        _Zn(j) = Bc(num_Xn).z(j)
                                                        j = j + 1
                                                End Select
                                            End If
                                        Case 2 To 4
                                            ' For point, line or surface types, only the first
                                            ' boundary row must give its first ID; later blank ID
                                            ' cells are skipped.
                                            If num.Boundary = 1 AndAlso i < 5 Then
                                                Return numRow.ToString & "行目の拘束条件データのID1をチェックして下さい。" & vbLf &
                                                       "最初のIDは入力して下さい。"
                                            End If
                                    End Select
                            End Select
                        End If
                    End If
                Next
                ' After the loop, a coordinate row must hold at least one completed triple and
                ' becomes the source for later blank cells. An ID row must hold at least one ID.
                ' Plane rows need no further step.
                Select Case .iType
                    Case 1
                        If j = 0 Then
                            Return numRow.ToString & "行目の拘束条件データの座標値は1つ以上入力して下さい。"
                        End If
                        .x = _Xn
                        .y = _Yn
                        .z = _Zn
                        num_Xn = num.Boundary
                    Case 2 To 4
                        If j = 0 Then
                            Return numRow.ToString & "行目の拘束条件データのIDは1つ以上入力して下さい。"
                        End If
                        .p = d
                End Select

            End With

            Return ""
        Catch ex As Exception
            ' Same catch-all as in GetFileSupport, labelled for boundary data, so the caller gets
            ' a message instead of an exception.
            Dim strMessage As String
            strMessage = "｢拘束条件｣" & "インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString() & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace
            Return strMessage
        End Try

    End Function

End Module
