' Reads rows of coordinate-system input and coordinate-system-setting input into the shared arrays
' Cs and Ln, and then applies the settings to the other input records. The readers take one row at
' a time, split into cells, and return an empty string when the row is accepted or a Japanese
' error message when it is not. Row counts live in num, and InIdx maps each input ID back to its
' array position. Rows must be read in file order, because a blank cell copies its value from an
' earlier row. SetLocalCsys runs only after all rows are read and the target records are
' registered in InIdx; it checks the referenced coordinate-system IDs against Cs and writes
' defCsys/outCsys into Po, Gm, Ms, Rb, Mp, Bc and Lo.
Partial Module MdInput

#Region "要素解析データ読込"
    '<summary>
    '要素解析データ読込（座標系）
    '</summary>
    Function GetFileCoordSys(numRow, str) As String
        Try

            ' Pads the cell array to at least 10 entries (indices 0 to 9) with empty strings, so
            ' that the loop below can read every column without going out of range. A row of 5
            ' cells gains indices 5 to 9, and a row of 10 or more cells is left as it is.
            For i As Integer = str.Length To 9
                ReDim Preserve str(i)
                str(i) = ""
            Next

            Dim iTmp As Integer
            ' Cell 1 holds the ID. A blank or non-integer ID fails TryParse and reaches the error
            ' in the Else branch, so every accepted row has an ID.
            If Integer.TryParse(str(1), iTmp) Then
                ' The count limit is tested before the counter is raised, so at most 999
                ' coordinate systems can be stored. Accepted IDs must lie in the range 3 to 999.
                If 999 = num.Csys Then
                    Return numRow.ToString & "行目の座標系データをチェックして下さい。座標系データ数が制限" & 999 & "を超えています。"
                ElseIf 999 < iTmp Then
                    Return numRow.ToString & "行目の座標系データのIDをチェックして下さい。idが制限" & 999 & "を超えています。"
                ElseIf iTmp <= 2 Then
                    Return numRow.ToString & "行目の座標系データのIDをチェックして下さい。" & vbLf & "idには3以上を入力して下さい。"
                ElseIf InIdx(iTmp).Cs <> 0 Then
                    Return numRow.ToString & "行目の座標系データのIDをチェックして下さい。" & vbLf & "idが重複しています。"
                End If
                ' Takes the next slot in Cs and records the reverse mapping from ID to slot, which
                ' SetLocalCsys and the duplicate check above rely on.
                num.Csys += 1
                With Cs(num.Csys)
                    .id = iTmp
                    InIdx(iTmp).Cs = num.Csys
                End With
            Else
                Return numRow.ToString & "行目の座標系データのIDをチェックして下さい。" & vbLf & "idには整数を入力して下さい。"
            End If

            Dim n(0), j As Integer
            ' The names are indexed with j - 2, so column 2 maps to title, column 3 to type, and
            ' columns 4 to 9 to x, y, z, rotx, roty and rotz. They are used only to build the
            ' error messages.
            Dim cSysData() As String = {"title", "type", "x", "y", "z", "rotx", "roty", "rotz"}
            With Cs(num.Csys)
                ' Column 0 is never read. Column 1 was already handled as the ID and has no Case
                ' below.
                For j = 1 To 9
                    If str(j).Trim.Length <> 0 Then
                        Select Case j
                            Case 2
                                .Title = str(j).trim
                            Case 3
                                If Integer.TryParse(str(j), iTmp) Then
                                    ' Type is accepted only as an integer from 0 to 2.
                                    If iTmp < 0 Or iTmp > 2 Then
                                        Return numRow.ToString & "行目の座標系データの" & cSysData(j - 2) & "をチェックして下さい。" & vbLf & cSysData(j - 2) & "には0～2を入力して下さい。"
                                    End If
                                    .type = iTmp
                                Else
                                    Return numRow.ToString & "行目の座標系データの" & cSysData(j - 2) & "をチェックして下さい。" & vbLf & cSysData(j - 2) & "には整数を入力して下さい。"
                                End If
                            ' Every numeric field must parse as a Double. One bad cell rejects the
                            ' whole row with a message that names the field.
                            Case 4 To 9
                                Dim dTmp As Double
                                If Double.TryParse(str(j), dTmp) Then
                                    Select Case j
                                        Case 4
                                            .x = dTmp
                                        Case 5
                                            .y = dTmp
                                        Case 6
                                            .z = dTmp
                                        Case 7
                                            .rotx = dTmp
                                        Case 8
                                            .roty = dTmp
                                        Case 9
                                            .rotz = dTmp
                                    End Select
                                Else
                                    Return numRow.ToString & "行目の座標系データの" & cSysData(j - 2) & "をチェックして下さい。" & vbLf & cSysData(j - 2) & "には実数を入力して下さい。"
                                End If
                        End Select
                    Else
                        ' The first coordinate system has no earlier row to copy from, so its type
                        ' and all six numbers must be given. A blank title is allowed on any row.
                        If num.Csys = 1 And (3 <= j And j <= 9) Then
                            Return numRow.ToString & "行目の座標系データの" & cSysData(j - 2) & "をチェックして下さい。" & vbLf & "最初の" & cSysData(j - 2) & "は入力して下さい。"
                        End If
                        ' On later rows a blank type or numeric cell copies the value from the row
                        ' just before. For example, if the previous row had z = 5 and this row
                        ' leaves z blank, this row also gets z = 5. The title is not copied.
                        Select Case j
                            Case 3
                                .type = Cs(num.Csys - 1).type
                            Case 4
                                .x = Cs(num.Csys - 1).x
                            Case 5
                                .y = Cs(num.Csys - 1).y
                            Case 6
                                .z = Cs(num.Csys - 1).z
                            Case 7
                                .rotx = Cs(num.Csys - 1).rotx
                            Case 8
                                .roty = Cs(num.Csys - 1).roty
                            Case 9
                                .rotz = Cs(num.Csys - 1).rotz
                        End Select
                    End If
                Next
            End With
            ' An empty string tells the caller that the row was accepted.
            Return ""
        Catch ex As Exception
            ' Any runtime error, such as a bad cast of an argument, is turned into a message that
            ' carries the row number and the stack trace, instead of being thrown.
            Return "｢座標系｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    '<summary>
    '要素解析データ読込（座標系設定）
    '</summary>
    Function GetFileLocalId(numRow, str) As String
        Try

            ' Keeps the Ln slot of the last accepted node-coordinate row (type 1) across calls. It
            ' is the source for blank coordinates in later type-1 rows, and 0 means no such row
            ' exists yet.
            Static fr As Integer = 0        '前回読込んだ図心位置のカウント数

            ' A LocalId count of 0 marks the first row of a new read, so a value of fr left over
            ' from an earlier read is discarded.
            If num.LocalId = 0 Then fr = 0
            ' Pads the cells to at least indices 0 to 4 (type, id, defCsys, outCsys and the first
            ' data value). Rows can be longer, because type-1 and ID-list rows carry any number of
            ' values.
            For i As Integer = str.Length To 4
                ReDim Preserve str(i)
                str(i) = ""
            Next

            '座標系設定インプットデータ数が設定データ数を超えたらエラー
            If 999 = num.LocalId Then
                Return numRow.ToString & "行目の座標系設定データをチェックして下さい。" & vbLf & "座標系設定データ数が制限" & 999 & "を超えています。"
            Else
                ' The counter is raised before the cells are parsed, so Ln(num.LocalId) below is
                ' this row's slot.
                num.LocalId += 1
            End If

            Dim lData() As String = {"type", "id", "defCsys", "outCsys", "coord"}
            ' n, ni and nc gather the x, y and z values of a type-1 row. nd gathers the ID list of
            ' types 2 to 15. Each grows one element at a time with ReDim Preserve.
            Dim n(), nc(), ni() As Double, nd() As Integer
            With Ln(num.LocalId)
                For i As Integer = 0 To str.Length - 1
                    If str(i).Trim.Length <> 0 Then
                        Select Case i
                            Case 0
                                ' Only the third and fourth characters of the upper-cased, trimmed
                                ' type cell select the type. Negative codes mark the plane types
                                ' that read a single value from column 4. A cell shorter than four
                                ' characters throws, and the Catch turns that into an error
                                ' message.
                                Select Case str(i).Trim.ToUpper.substring(2, 2)
                                    Case "PX"
                                        .iType = -1
                                    Case "PY"
                                        .iType = -2
                                    Case "PZ"
                                        .iType = -3
                                    Case "NO"
                                        .iType = 1
                                    Case "PO"
                                        .iType = 2
                                    Case "CU"
                                        .iType = 3
                                    Case "SU"
                                        .iType = 4
                                    Case "SO"
                                        .iType = 5
                                    Case "ID"
                                        .iType = 6
                                    Case "MA"
                                        .iType = 11
                                    Case "RI"
                                        .iType = 12
                                    Case "MP"
                                        .iType = 13
                                    Case "BC"
                                        .iType = 14
                                    Case "ST"
                                        .iType = 15
                                    Case Else
                                        Return numRow.ToString & "行目の座標系設定データの設定タイプをチェックして下さい。"
                                End Select
                                ' axis keeps the single character at position 3, the second letter
                                ' of that code: X, Y or Z for the plane types.
                                .axis = str(i).Trim.ToUpper.substring(3, 1)
                                ' Continue For skips the remaining checks for column 0 and moves
                                ' on to column 1.
                                Continue For
                            Case 1, 2, 3
                                Dim iTmp As Integer
                                If Integer.TryParse(str(i), iTmp) Then
                                    Select Case i
                                        Case 1
                                            ' The ID must be 1 or greater and must not already be
                                            ' used by another setting row. Once checked, it is
                                            ' registered in InIdx(...).Ln.
                                            If iTmp <= 0 Then Return numRow.ToString & "行目の座標系設定データの" & lData(i) & "をチェックして下さい。" & vbLf & lData(i) & "には1以上を入力して下さい。"
                                            If InIdx(iTmp).Ln <> 0 Then Return numRow.ToString & "行目の座標系設定データのIDをチェックして下さい。" & vbLf & "IDが重複しています。"
                                            InIdx(iTmp).Ln = num.LocalId
                                            .id = iTmp
                                        Case 2
                                            ' defCsys is accepted with either sign. SetLocalCsys
                                            ' compares only its absolute value with the
                                            ' coordinate-system IDs.
                                            .defCsys = iTmp
                                        Case 3
                                            If iTmp < 0 Then
                                                Return numRow.ToString & "行目の座標系設定データ" & lData(i) & "をチェックして下さい。" & vbLf & lData(i) & "には0以上を入力して下さい。"
                                            End If
                                            .outCsys = iTmp
                                    End Select
                                Else
                                    Return numRow.ToString & "行目の座標系設定データ" & lData(i) & "をチェックして下さい。" & vbLf & lData(i) & "には整数を入力して下さい。"
                                End If
                            Case Else
                                Select Case .iType
                                    ' Plane types read only column 4 as the plane coordinate, and
                                    ' Exit For ignores any cells after it.
                                    Case -3 To -1
                                        Dim dTmp As Double
                                        If Double.TryParse(str(4), dTmp) Then
                                            .coord = dTmp
                                            Exit For
                                        Else
                                            Return numRow.ToString & "行目の座標系設定データの面座標値をチェックして下さい。" & vbLf & "面座標値には実数を入力して下さい。"
                                        End If
                                    Case 1
                                        Dim dTmp As Double
                                        If Double.TryParse(str(i), dTmp) Then
                                            ' From column 4 on, the cells form x, y, z triples.
                                            ' The remainder picks the axis and the quotient picks
                                            ' the point. Column 4 goes to n(0), column 5 to ni(0),
                                            ' column 6 to nc(0), and column 7 to n(1).
                                            Select Case (i - 4) Mod 3
                                                Case 0
                                                    ReDim Preserve n(Int((i - 4) / 3))
                                                    n((Int((i - 4) / 3))) = dTmp
                                                Case 1
                                                    ReDim Preserve ni(Int((i - 4) / 3))
                                                    ni((Int((i - 4) / 3))) = dTmp
                                                Case 2
                                                    ReDim Preserve nc(Int((i - 4) / 3))
                                                    nc((Int((i - 4) / 3))) = dTmp
                                            End Select
                                        Else
                                            Return numRow.ToString & "行目の座標系設定データの座標値をチェックして下さい。" & vbLf & "座標値には実数を入力して下さい。"
                                        End If
                                    ' Types 2 to 15 read a list of nonzero integer IDs.
                                    ' SetLocalCsys expands this list into single items and ranges.
                                    Case 2 To 15
                                        Dim iTmp As Integer
                                        Dim id() As String = {"ポイントID", "カーブID", "サーフェイスID", "ソリッドID", "ID", "節点質量", "剛体要素", "多点拘束", "拘束条件", "静荷重"}
                                        If Integer.TryParse(str(i), iTmp) Then
                                            If iTmp = 0 Then
                                                ' The message table is indexed by iType - 2 for
                                                ' types 2 to 6 and by iType - 6 for types 11 to 15.
                                                ' For example, type 2 gives ポイントID and type 15 gives
                                                ' 静荷重.
                                                Return numRow.ToString & "行目の座標系設定データの" & id(If(.iType > 10, .iType - 6, .iType - 2)) & "をチェックして下さい。" & vbLf & "IDには0以外を入力して下さい。"
                                            Else
                                                ' nd(i - 4) follows the column position. If a blank
                                                ' cell comes before a later value, the gap keeps its
                                                ' default of 0.
                                                ReDim Preserve nd(i - 4)
                                                nd(i - 4) = iTmp
                                            End If
                                        Else
                                            Return numRow.ToString & "行目の座標系設定データの" & id(If(.iType > 10, .iType - 6, .iType - 2)) & "をチェックして下さい。" & vbLf & "には整数を入力して下さい。"
                                        End If
                                End Select
                        End Select
                    Else
                        ' The first setting row must give type, id, defCsys and outCsys, because
                        ' it has no earlier row to copy from.
                        If num.LocalId = 1 And i <= 3 Then
                            Return numRow.ToString & "行目の座標系設定データの" & lData(i) & "をチェックして下さい。" & vbLf & "最初の" & lData(i) & "は入力して下さい。"
                        End If
                        Select Case i
                            ' A blank ID on a later row is not copied, and the ID is left unset.
                            Case 1
                            Case 2
                                ' A blank defCsys or outCsys copies the value from the previous
                                ' setting row, whatever that row's type was.
                                .defCsys = Ln(num.LocalId - 1).defCsys
                            Case 3
                                .outCsys = Ln(num.LocalId - 1).outCsys
                            Case Else
                                ' A plane row cannot leave its single coordinate blank.
                                If i = 4 And .iType < 0 Then
                                    Return numRow.ToString & "行目の座標系設定データの面の座標値をチェックして下さい。" & vbLf & "面の座標値は必ず入力して下さい。"
                                ElseIf .iType = 1 Then
                                    Select Case (i - 4) Mod 3
                                        Case 0
                                            ' A triple whose three cells are all empty ends the
                                            ' row here, so any triples after it are ignored. Cells
                                            ' past the end of the array count as empty.
                                            If str(i).length = 0 AndAlso (i + 1 >= str.Length OrElse str(i + 1).length = 0) AndAlso (i + 2 >= str.Length OrElse str(i + 2).length = 0) Then
                                                'わざとブランクな座標系設定データ取り除く
                                                Exit For
                                            Else
                                                ' Each empty cell of a partly blank triple copies
                                                ' the value at the same point index from the last
                                                ' accepted node-coordinate row Ln(fr). The length
                                                ' checks reject a blank when no such row exists or
                                                ' it has fewer points.
                                                ReDim Preserve n(Int((i - 4) / 3))
                                                If fr = 0 OrElse n.Length > Ln(fr).x.Length Then
                                                    Return numRow.ToString & "行目の座標系設定データのブランク座標値をチェックして下さい。"
                                                End If
                                                n((Int((i - 4) / 3))) = Ln(fr).x(Int((i - 4) / 3))
                                            End If
                                        Case 1
                                            ReDim Preserve ni(Int((i - 4) / 3))
                                            ' For example, if the last type-1 row had y = {0, 0}
                                            ' and this row gives "1", "", "3" as its first triple,
                                            ' ni(0) is taken as 0 from that row.
                                            If fr = 0 OrElse ni.Length > Ln(fr).y.Length Then
                                                Return numRow.ToString & "行目の座標系設定データのブランク座標値をチェックして下さい。"
                                            End If
                                            ni((Int((i - 4) / 3))) = Ln(fr).y(Int((i - 4) / 3))
                                        Case 2
                                            ReDim Preserve nc(Int((i - 4) / 3))
                                            If fr = 0 OrElse nc.Length > Ln(fr).z.Length Then
                                                Return numRow.ToString & "行目の座標系設定データのブランク座標値をチェックして下さい。"
                                            End If
                                            nc((Int((i - 4) / 3))) = Ln(fr).z(Int((i - 4) / 3))
                                    End Select
                                End If
                        End Select
                    End If
                Next
                ' The gathered values are stored only once the whole row has passed, so a rejected
                ' row never leaves a partial coordinate list in Ln.
                Select Case .iType
                    Case 1
                        If n Is Nothing Then Return numRow.ToString & "行目の座標系設定データの座標値は1つ以上入力して下さい。"
                        ' This row becomes the source that later type-1 rows use for their blank
                        ' coordinates.
                        .x = n : .y = ni : .z = nc : fr = num.LocalId
                    Case 2 To 15
                        ' A type 2 to 15 row with no usable ID is rejected.
                        If nd Is Nothing OrElse nd.Length = 0 Then Return numRow.ToString & "行目の座標系設定データのIDは1つ以上入力して下さい。"
                        .p = nd
                End Select
            End With
            Return ""
        Catch ex As Exception
            Return "｢座標系設定｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
#End Region

    '<summary>
    '座標系設定データを各データに設定
    '</summary>
    Function SetLocalCsys() As String
        Try
            ' When there are no setting rows, there is nothing to check or apply.
            If num.LocalId = 0 Then Return ""

            Dim idx, iStart, iEnd As Integer

            '入力CID・出力CIDが座標系データにあるかチェック
            For i As Integer = 1 To num.LocalId
                ' This first pass checks every row before any record is changed, so a bad CID
                ' leaves all targets untouched.
                With Ln(i)
                    ' The values 0, 1 and 2 need no lookup. Any other absolute value must match
                    ' the ID of a stored coordinate system, which the reader limits to 3 to 999.
                    If Math.Abs(.defCsys) > 0 AndAlso Math.Abs(.defCsys) <> 1 AndAlso Math.Abs(.defCsys) <> 2 Then
                        If num.Csys = 0 Then
                            Return "座標系設定ID:" & .id.ToString & "の入力CID:" & Math.Abs(.defCsys).ToString & "は座標系データにありません。"
                        End If
                        ' Linear search through the stored coordinate systems. Reaching the last
                        ' entry without a match produces the error.
                        For k As Integer = 1 To num.Csys
                            If Math.Abs(.defCsys) = Cs(k).id Then Exit For
                            If k = num.Csys Then
                                Return "座標系設定ID:" & .id.ToString & "の入力CID:" & Math.Abs(.defCsys).ToString & "は座標系データにありません。"
                            End If
                        Next
                    End If
                    ' outCsys was read as 0 or more, so it is compared as it stands, with no
                    ' absolute value.
                    If .outCsys <> 0 AndAlso .outCsys <> 1 AndAlso .outCsys <> 2 Then
                        If num.Csys = 0 Then
                            Return "座標系設定ID:" & .id.ToString & "の出力CID:" & .outCsys.ToString & "は座標系データにありません。"
                        End If
                        For k As Integer = 1 To num.Csys
                            If .outCsys = Cs(k).id Then Exit For
                            If k = num.Csys Then
                                Return "座標系設定ID:" & .id.ToString & "の出力CID:" & .outCsys.ToString & "は座標系データにありません。"
                            End If
                        Next
                    End If
                End With
            Next

            '各データへ座標系を設定
            idx = 0
            ' Rows are applied in input order, so when two rows name the same item, the later
            ' row's values are the ones kept.
            For i As Integer = 1 To num.LocalId
                With Ln(i)
                    Select Case .iType
                        Case 2 To 15
                            ' Types 1 and -1 to -3 carry coordinates, not an ID list, so this pass
                            ' does not apply them.
                            For k As Integer = 0 To .p.Length - 1
                                ' A positive entry stands for one item.
                                If 0 < .p(k) Then
                                    iStart = Math.Abs(.p(k))
                                    iEnd = iStart
                                Else
                                    If k <> 0 Then
                                        ' A non-positive entry closes a range that starts one past
                                        ' the previous entry. p = {3, -6} assigns 3 and then 4 to
                                        ' 6, and {3, -6, -9} then assigns 7 to 9.
                                        iStart = Math.Abs(.p(k - 1)) + 1
                                    Else
                                        ' A non-positive first entry has no previous entry to
                                        ' start from, so it stands for the single item at its
                                        ' absolute value.
                                        iStart = Math.Abs(.p(k))
                                    End If
                                    ' When the previous value is not smaller than this end, the
                                    ' range is empty. For {8, -4}, the loop runs from 9 to 4 and
                                    ' does nothing, and a gap value of 0 after a positive entry is
                                    ' skipped the same way.
                                    iEnd = Math.Abs(.p(k))
                                End If
                                Select Case .iType
                                    Case 2
                                        For m As Integer = iStart To iEnd
                                            ' InIdx returns 0 for an ID that has no point record,
                                            ' and such IDs are skipped without an error.
                                            idx = InIdx(m).Po
                                            If idx <> 0 Then
                                                Po(idx).cp = .defCsys
                                                Po(idx).cd = .outCsys
                                            End If
                                        Next
                                    ' Types 3, 4, 5 and 6 all look up and update the Gm records
                                    ' the same way.
                                    Case 3
                                        For m As Integer = iStart To iEnd
                                            idx = InIdx(m).Gm
                                            If idx <> 0 Then
                                                Gm(idx).cp = .defCsys
                                                Gm(idx).cd = .outCsys
                                            End If
                                        Next
                                    Case 4
                                        For m As Integer = iStart To iEnd
                                            idx = InIdx(m).Gm
                                            If idx <> 0 Then
                                                Gm(idx).cp = .defCsys
                                                Gm(idx).cd = .outCsys
                                            End If
                                        Next
                                    Case 5
                                        For m As Integer = iStart To iEnd
                                            idx = InIdx(m).Gm
                                            If idx <> 0 Then
                                                Gm(idx).cp = .defCsys
                                                Gm(idx).cd = .outCsys
                                            End If
                                        Next
                                    Case 6
                                        For m As Integer = iStart To iEnd
                                            idx = InIdx(m).Gm
                                            If idx <> 0 Then
                                                Gm(idx).cp = .defCsys
                                                Gm(idx).cd = .outCsys
                                            End If
                                        Next
                                    ' Types 11 to 15 update the Ms, Rb, Mp, Bc and Lo records in
                                    ' turn, each through its own InIdx field.
                                    Case 11
                                        For m As Integer = iStart To iEnd
                                            idx = InIdx(m).Ms
                                            If idx <> 0 Then
                                                Ms(idx).cp = .defCsys
                                                Ms(idx).cd = .outCsys
                                            End If
                                        Next
                                    Case 12
                                        For m As Integer = iStart To iEnd
                                            idx = InIdx(m).Rb
                                            If idx <> 0 Then
                                                Rb(idx).cp = .defCsys
                                                Rb(idx).cd = .outCsys
                                            End If
                                        Next
                                    Case 13
                                        For m As Integer = iStart To iEnd
                                            idx = InIdx(m).Mp
                                            If idx <> 0 Then
                                                Mp(idx).cp = .defCsys
                                                Mp(idx).cd = .outCsys
                                            End If
                                        Next
                                    Case 14
                                        For m As Integer = iStart To iEnd
                                            idx = InIdx(m).Bc
                                            If idx <> 0 Then
                                                Bc(idx).cp = .defCsys
                                                Bc(idx).cd = .outCsys
                                            End If
                                        Next
                                    Case 15
                                        For m As Integer = iStart To iEnd
                                            idx = InIdx(m).Lo
                                            If idx <> 0 Then
                                                Lo(idx).cp = .defCsys
                                                Lo(idx).cd = .outCsys
                                            End If
                                        Next
                                End Select
                            Next
                    End Select
                End With
            Next
            ' An empty string means every setting row passed its checks and was applied.
            Return ""
        Catch ex As Exception
            Return "インプットデータの座標系設定データの設定中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
End Module
