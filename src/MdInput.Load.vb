' Parses one row of static-load input into the next record of Lo, checking each cell and returning
' a Japanese error message, or an empty string when the row is accepted. The type code in cell 4
' decides three things: how many cells are visited, how cells 6 onward are read (a direction
' vector, an ID list or x/y/z coordinate triples), and the numeric .iType stored with the record.
' Blank cells inherit values from earlier rows. LID, type and cell 5 come from the record just
' before, while vectors and coordinates come from the latest record of the same group, tracked by
' Static indices that persist between calls. Rows must therefore be passed in order, and a call
' made while num.Load is 0 restarts that tracking.
Option Strict Off
Option Explicit On
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports FarPoint.CalcEngine
Imports BELVOZA.MdMain
Partial Module MdInput
    '''=========================================================================
    '''<summary>行データから要素情報設定</summary>
    '''<param name="numRow">(INP)行数（表示用）</param>
    '''<param name="str">(INP)行データ</param>
    '''<returns>エラーメッセージ（正常時はブランク）</returns>
    '''=========================================================================
    Public Function GetFileLoad(ByVal numRow As Object, ByVal str As Object) As String
        Dim intVal As Integer
        Dim dblVal As Double
        Dim cntP As Integer
        ' cntT starts at -1, meaning nothing collected yet. For ID types it ends as the last index
        ' used in wP, and for coordinate types as the index of the last x/y/z triple touched; the
        ' final checks read it in both senses.
        Dim cntT As Integer = -1
        ' These indices survive between calls and point at the latest row of each group, so a
        ' blank cell can be filled from that row. lIdx_f1 is set by GRAV, FOR, MOM, DIS and ROT
        ' rows. lIdx_f2 is set by PC and PB rows, and lIdx_p2 by PREB, PB and the FOR, MOM,
        ' DIS and ROT rows ending in N or B.
        Static lIdx_f1 As Integer = 0
        Static lIdx_p2 As Integer = -1
        Static lIdx_f2 As Integer = 0
        ' wP gathers integer IDs and wX, wY, wZ gather coordinate triples for this row only; they
        ' are copied into the record after the loop.
        Dim wP() As Integer
        Dim wX() As Double
        Dim wY() As Double
        Dim wZ() As Double
        Dim arId As Integer
        Dim iType As Integer
        Try
            ' 初期処理
            Dim lStr() As String
            ' With no records loaded yet, the group indices go back to their start values, so the
            ' first row cannot inherit vectors or coordinates from an earlier input.
            If num.Load = 0 Then
                lIdx_f1 = 0
                lIdx_p2 = -1
                lIdx_f2 = 0
            End If

            ' 行データから要素情報設定
            cntP = str.Length
            ' A blank type cell takes the type of the latest record (num.Load is not yet
            ' incremented here), so the padding and label choice below know the row's layout.
            ' Because the cell is now filled, the loop later treats it as given and rebuilds
            ' .iType from it.
            If num.Load <> 0 AndAlso str(4).trim.length = 0 Then
                str(4) = Lo(num.Load).Type
            End If
            ' This local iType is the highest cell index the layout needs minus one, and is
            ' unrelated to the record's .iType. GRAV reaches cell 8 (vector 6–8), PRES cell 6 (one
            ' surface ID), P/C/S vector types and PC cell 9, PREB cell 11 (two triples from 6), N
            ' types cell 11 (one triple from 9), B types cell 14 (two triples from 9) and PB cell
            ' 13 (two triples from 8).
            Select Case str(4).trim.toupper
                Case "GRAV"
                    iType = 7
                Case "PRES"
                    iType = 5
                Case "PREB", "FORN", "MOMN", "DISN", "ROTN"
                    iType = 10
                Case "FORP", "FORC", "FORS", "MOMP", "MOMC", "MOMS", "DISP", "DISC", "DISS", "ROTP", "ROTC", "ROTS",
                     "PCFX", "PCFY", "PCFZ", "PCXE", "PCYE", "PCZE"
                    iType = 8
                Case "FORB", "MOMB", "DISB", "ROTB"
                    iType = 13
                Case "PBFX", "PBFY", "PBFZ", "PBXE", "PBYE", "PBZE"
                    iType = 12
            End Select
            ' Padding example: a GRAV row with cells 0–4 has cntP = 5 <= 7, so i runs 5 to 8 and
            ' indices 0–8 exist, with blanks appended. Its empty vector cells are then visited and
            ' inherited instead of skipped. Rows already long enough are not shortened, so extra
            ' cells are still read.
            If cntP <= iType Then
                For i As Integer = cntP To iType + 1
                    ReDim Preserve str(i)
                    str(i) = ""
                Next i
            End If

            ' 静荷重id
            If Integer.TryParse(str(1), intVal) Then
                If num.Load = 999 Then
                    GetFileLoad = numRow.ToString & "行目の静荷重データをチェックして下さい。" & vbLf &
                                  "静荷重データ数が制限" & 999 & "を超えています。"
                    Exit Function
                End If
                If intVal <= 0 Then
                    GetFileLoad = numRow.ToString & "行目の静荷重データのIDをチェックして下さい。" & vbLf &
                                  "idには1以上を入力して下さい。"
                    Exit Function
                End If
                ' The duplicate check compares against every record loaded so far, from 1 to
                ' num.Load.
                If num.Load <> 0 Then
                    For i As Integer = 1 To num.Load
                        If intVal = Lo(i).id Then
                            GetFileLoad = numRow.ToString & "行目の静荷重データのidが重複しています。" & vbLf &
                                          "同じidは使用しないで下さい。"
                            Exit Function
                        End If
                    Next i
                End If
                ' Lo is filled from index 1, and InIdx maps the id back to the new slot; every
                ' later step writes into this slot.
                num.Load += 1
                Lo(num.Load).id = intVal
                InIdx(intVal).Lo = num.Load
            Else
                GetFileLoad = numRow.ToString & "行目の静荷重件データのIDをチェックして下さい。" & vbLf &
                              "idには整数を入力して下さい。"
                Exit Function
            End If

            ' H29.11.09
            Dim strLoad As String() = {"LID", "タイトル", "荷重タイプ", "荷重", "荷重方向ベクトルX", "荷重方向ベクトルY", "荷重方向ベクトルZ"}
            Dim strMoment As String() = {"LID", "タイトル", "モーメントタイプ", "モーメント", "モーメント方向ベクトルX", "モーメント方向ベクトルY", "モーメント方向ベクトルZ"}
            Dim strTrans As String() = {"LID", "タイトル", "変位タイプ", "変位", "変位方向ベクトルX", "変位方向ベクトルY", "変位方向ベクトルZ"}
            Dim strRotate As String() = {"LID", "タイトル", "変位-回転タイプ", "変位-回転", "変位-回転方向ベクトルX", "変位-回転方向ベクトルY", "変位-回転方向ベクトルZ"}
            Dim strPresB As String() = {"LID", "タイトル", "荷重タイプ", "荷重", "端点1の荷重係数", "端点2の荷重係数"}
            ' The label set is chosen from the first two letters of the type, so GRAV, FOR* and
            ' PRES/PREB share the load labels.
            Select Case str(4).trim.toupper.substring(0, 2)
                Case "GR", "FO", "PR"
                    lStr = strLoad
                Case "MO"
                    lStr = strMoment
                Case "DI"
                    lStr = strTrans
                Case "RO"
                    lStr = strRotate
                Case "PC", "PB"
                    lStr = strPresB
            End Select

            ' 要素情報設定
            With Lo(num.Load)
                ' Cells are visited in ascending order, and that order matters. Cell 4 sets .Type
                ' before cells 6 onward are interpreted by it. The x cell of a triple resizes the
                ' arrays before its y and z cells write into them. The group indices stay
                ' unchanged until after the loop.
                For j As Integer = 2 To str.Length - 1
                    If str(j).Trim.Length <> 0 Then
                        Select Case j
                            Case 2
                                If Integer.TryParse(str(j), intVal) Then
                                    .Lid = intVal
                                Else
                                    GetFileLoad = numRow.ToString & "行目の静荷重データの" & lStr(j - 2) & "をチェックして下さい。" & vbLf &
                                                  lStr(j - 2) & "には整数を入力して下さい。"
                                    Exit Function
                                End If
                            Case 3
                                .Title = str(j).Trim
                            ' The type is stored upper-case, and .iType is built from a base for
                            ' the prefix plus an offset for the last letter (N 1, P 2, C 3, S 4, B
                            ' 6). For example, FORB is 30 + 6 = 36, PREB is 20 + 6 = 26 and PRES
                            ' is 20 + 4 = 24; GRAV ends in V, which has no offset, so it stays 11.
                            Case 4
                                .Type = str(j).Trim.ToUpper
                                Select Case .Type
                                    Case "GRAV", "PRES", "PREB", "FORN", "FORP", "FORC", "FORS", "FORB", "MOMN", "MOMP", "MOMC", "MOMS", "MOMB",
                                         "DISN", "DISP", "DISC", "DISS", "DISB", "ROTN", "ROTP", "ROTC", "ROTS", "ROTB"
                                        Select Case Microsoft.VisualBasic.Left(.Type, 3)
                                            Case "GRA"
                                                .iType = 11
                                            Case "PRE"
                                                .iType = 20
                                            Case "FOR"
                                                .iType = 30
                                            Case "MOM"
                                                .iType = 40
                                            Case "DIS"
                                                .iType = 50
                                            Case "ROT"
                                                .iType = 60
                                        End Select
                                        Select Case Microsoft.VisualBasic.Right(.Type, 1)
                                            Case "N"
                                                .iType += 1
                                            Case "P"
                                                .iType += 2
                                            Case "C"
                                                .iType += 3
                                            Case "S"
                                                .iType += 4
                                            Case "B"
                                                .iType += 6
                                        End Select
                                    ' PC types get base 70 and PB types 80, plus 1–6 for FX, FY,
                                    ' FZ, XE, YE, ZE, so PBYE is 85.
                                    Case "PCFX", "PCFY", "PCFZ", "PCXE", "PCYE", "PCZE", "PBFX", "PBFY", "PBFZ", "PBXE", "PBYE", "PBZE"
                                        Select Case Microsoft.VisualBasic.Left(.Type, 2)
                                            Case "PC"
                                                .iType = 70
                                            Case "PB"
                                                .iType = 80
                                        End Select
                                        Select Case Microsoft.VisualBasic.Right(.Type, 2)
                                            Case "FX"
                                                .iType += 1
                                            Case "FY"
                                                .iType += 2
                                            Case "FZ"
                                                .iType += 3
                                            Case "XE"
                                                .iType += 4
                                            Case "YE"
                                                .iType += 5
                                            Case "ZE"
                                                .iType += 6
                                        End Select
                                    ' Any other type code rejects the row, naming the type column.
                                    Case Else
                                        GetFileLoad = numRow.ToString & "行目の静荷重データの" & lStr(j - 2) & "をチェックして下さい。"
                                        Exit Function
                                End Select
                            Case 5
                                If Double.TryParse(str(j), dblVal) Then
                                    .sc = dblVal
                                Else
                                    GetFileLoad = numRow.ToString & "行目の静荷重データの" & lStr(j - 2) & "をチェックして下さい。" & vbLf &
                                                  lStr(j - 2) & "には実数を入力して下さい。"
                                    Exit Function
                                End If
                            ' From cell 6 on, a cell's meaning depends on the record type already
                            ' set from cell 4.
                            Case Else
                                Select Case .Type
                                    ' PRES rows list surface IDs from cell 6 onward, each appended
                                    ' to wP in order.
                                    Case "PRES"
                                        If Integer.TryParse(str(j), intVal) Then
                                            cntT += 1
                                            ReDim Preserve wP(cntT)
                                            wP(cntT) = intVal
                                        Else
                                            GetFileLoad = numRow.ToString & "行目の静荷重データのサーフェイスIDをチェックして下さい。" & vbLf &
                                                          "サーフェイスIDには整数を入力して下さい。" & str(j)
                                            Exit Function
                                        End If
                                    Case "PREB"
                                        If Double.TryParse(str(j), dblVal) Then
                                            ' PREB coordinates start at cell 6 in x, y, z triples.
                                            ' cntT is the triple index and the remainder picks the
                                            ' axis. For example, cell 10 gives 4, so triple 1 with
                                            ' remainder 1, the second point's y. Only the x cell
                                            ' resizes all three arrays, keeping them the same
                                            ' length.
                                            cntT = Int((j - 6) / 3)
                                            Select Case (j - 6) Mod 3
                                                Case 0
                                                    ReDim Preserve wX(cntT)
                                                    ReDim Preserve wY(cntT)
                                                    ReDim Preserve wZ(cntT)
                                                    wX(cntT) = dblVal
                                                Case 1
                                                    wY(cntT) = dblVal
                                                Case 2
                                                    wZ(cntT) = dblVal
                                            End Select
                                        Else
                                            GetFileLoad = numRow.ToString & "行目の静荷重データの座標値をチェックして下さい。" & vbLf &
                                                          "座標値には整実数を入力して下さい。"
                                            Exit Function
                                        End If
                                    Case "GRAV", "FORN", "FORP", "FORC", "FORS", "FORB", "MOMN", "MOMP", "MOMC", "MOMS", "MOMB",
                                         "DISN", "DISP", "DISC", "DISS", "DISB", "ROTN", "ROTP", "ROTC", "ROTS", "ROTB"
                                        ' Vector types hold the direction in cells 6–8; what
                                        ' follows cell 8 depends on the last letter of the type.
                                        Select Case j
                                            Case 6
                                                If Double.TryParse(str(j), dblVal) Then
                                                    .Loadx = dblVal
                                                Else
                                                    GetFileLoad = numRow.ToString & "行目の静荷重データの" & lStr(j - 2) & "をチェックして下さい。" & vbLf &
                                                                  lStr(j - 2) & "には実数を入力して下さい。"
                                                    Exit Function
                                                End If
                                            Case 7
                                                If Double.TryParse(str(j), dblVal) Then
                                                    .Loady = dblVal
                                                Else
                                                    GetFileLoad = numRow.ToString & "行目の静荷重データの" & lStr(j - 2) & "をチェックして下さい。" & vbLf &
                                                                   lStr(j - 2) & "には実数を入力して下さい。"
                                                    Exit Function
                                                End If
                                            Case 8
                                                If Double.TryParse(str(j), dblVal) Then
                                                    .Loadz = dblVal
                                                Else
                                                    GetFileLoad = numRow.ToString & "行目の静荷重データの" & lStr(j - 2) & "をチェックして下さい。" & vbLf &
                                                                   lStr(j - 2) & "には実数を入力して下さい。"
                                                    Exit Function
                                                End If
                                            Case Else
                                                Select Case .Type
                                                    ' P, C and S types list point, line or curve, and
                                                    ' surface IDs respectively from cell 9 onward,
                                                    ' appended to wP; a non-integer ID gets the message
                                                    ' matching its kind.
                                                    Case "FORP", "FORC", "FORS", "MOMP", "MOMC", "MOMS", "DISP", "DISC", "DISS", "ROTP", "ROTC", "ROTS"
                                                        If Integer.TryParse(str(j), intVal) Then
                                                            cntT += 1
                                                            ReDim Preserve wP(cntT)
                                                            wP(cntT) = intVal
                                                        Else
                                                            Select Case .Type
                                                                Case "FORP", "MOMP", "DISP", "ROTP"
                                                                    GetFileLoad = numRow.ToString & "行目の静荷重データのポイントIDをチェックして下さい。" & vbLf &
                                                                          "ポイントIDには整数を入力して下さい。" & str(j)
                                                                    Exit Function
                                                                Case "FORC", "MOMC", "DISC", "ROTC"
                                                                    GetFileLoad = numRow.ToString & "行目の静荷重データのラインまたはカーブIDをチェックして下さい。" & vbLf &
                                                                              "ラインまたはカーブIDには整数を入力して下さい。"
                                                                    Exit Function
                                                                Case "FORS", "MOMS", "DISS", "ROTS"
                                                                    GetFileLoad = numRow.ToString & "行目の静荷重データのサーフェイスIDをチェックして下さい。" & vbLf &
                                                                              "サーフェイスIDには整数を入力して下さい。"
                                                                    Exit Function
                                                            End Select
                                                        End If
                                                    Case "FORN", "FORB", "MOMN", "MOMB", "DISN", "DISB", "ROTN", "ROTB"
                                                        If Double.TryParse(str(j), dblVal) Then
                                                            ' N and B types hold coordinate triples from cell 9,
                                                            ' indexed as for PREB but offset by 9. For example,
                                                            ' cell 14 gives 5, so triple 1, z.
                                                            cntT = Int((j - 9) / 3)
                                                            Select Case (j - 9) Mod 3
                                                                Case 0
                                                                    ReDim Preserve wX(cntT)
                                                                    ReDim Preserve wY(cntT)
                                                                    ReDim Preserve wZ(cntT)
                                                                    wX(cntT) = dblVal
                                                                Case 1
                                                                    wY(cntT) = dblVal
                                                                Case 2
                                                                    wZ(cntT) = dblVal
                                                            End Select
                                                        Else
                                                            GetFileLoad = numRow.ToString & "行目の静荷重データの座標値をチェックして下さい。" & vbLf &
                                                                          "座標値には整実数を入力して下さい。"
                                                            Exit Function
                                                        End If
                                                End Select
                                        End Select
                                    Case "PCFX", "PCFY", "PCFZ", "PCXE", "PCYE", "PCZE", "PBFX", "PBFY", "PBFZ", "PBXE", "PBYE", "PBZE"
                                        ' PC and PB rows have only two values, in cells 6 and 7
                                        ' (the end-point factors in the labels), so their lists
                                        ' begin at cell 8.
                                        Select Case j
                                            Case 6
                                                If Double.TryParse(str(j), dblVal) Then
                                                    .Loadx = dblVal
                                                Else
                                                    GetFileLoad = numRow.ToString & "行目の静荷重データの" & lStr(j - 2) & "をチェックして下さい。" & vbLf &
                                                                  lStr(j - 2) & "には実数を入力して下さい。"
                                                    Exit Function
                                                End If
                                            Case 7
                                                If Double.TryParse(str(j), dblVal) Then
                                                    .Loady = dblVal
                                                Else
                                                    GetFileLoad = numRow.ToString & "行目の静荷重データの" & lStr(j - 2) & "をチェックして下さい。" & vbLf &
                                                                   lStr(j - 2) & "には実数を入力して下さい。"
                                                    Exit Function
                                                End If
                                            Case Else
                                                Select Case .Type
                                                    Case "PCFX", "PCFY", "PCFZ", "PCXE", "PCYE", "PCZE"
                                                        ' PC rows list line or curve IDs from cell 8 onward.
                                                        If Integer.TryParse(str(j), intVal) Then
                                                            cntT += 1
                                                            ReDim Preserve wP(cntT)
                                                            wP(cntT) = intVal
                                                        Else
                                                            GetFileLoad = numRow.ToString & "行目の静荷重データのラインまたはカーブIDをチェックして下さい。" & vbLf &
                                                                          "ラインまたはカーブIDには整数を入力して下さい。" & str(j)
                                                            Exit Function
                                                        End If
                                                    Case "PBFX", "PBFY", "PBFZ", "PBXE", "PBYE", "PBZE"
                                                        If Double.TryParse(str(j), dblVal) Then
                                                            ' PB coordinate triples start at cell 8. For
                                                            ' example, cell 13 gives 5, so triple 1, z.
                                                            cntT = Int((j - 8) / 3)
                                                            Select Case (j - 8) Mod 3
                                                                Case 0
                                                                    ReDim Preserve wX(cntT)
                                                                    ReDim Preserve wY(cntT)
                                                                    ReDim Preserve wZ(cntT)
                                                                    wX(cntT) = dblVal
                                                                Case 1
                                                                    wY(cntT) = dblVal
                                                                Case 2
                                                                    wZ(cntT) = dblVal
                                                            End Select
                                                        Else
                                                            GetFileLoad = numRow.ToString & "行目の静荷重データの座標値をチェックして下さい。" & vbLf &
                                                                  "座標値には整実数を入力して下さい。"
                                                            Exit Function
                                                        End If
                                                End Select
                                        End Select
                                End Select
                        End Select
                    Else
                        ' 一行目は前回（一つ前の行）データel[n-1]を代入
                        If num.Load = 1 AndAlso j <= 4 Then
                            GetFileLoad = numRow.ToString & "行目の静荷重データの" & lStr(j - 2) & "をチェックして下さい。" & vbLf &
                                          "最初の" & lStr(j - 2) & "は入力して下さい。"
                            Exit Function
                        Else
                            Dim idx As Integer
                            ' LID, the type with its code, and cell 5 come from the record
                            ' directly before this one, not from a group index.
                            Select Case j
                                Case 2
                                    .Lid = Lo(num.Load - 1).Lid
                                Case 4
                                    .Type = Lo(num.Load - 1).Type
                                    .iType = Lo(num.Load - 1).iType
                                Case 5
                                    .sc = Lo(num.Load - 1).sc
                            End Select
                            Select Case .Type
                                Case "PREB", "FORN", "FORB", "MOMN", "MOMB", "DISN", "DISB", "ROTN", "ROTB",
                                     "PBFX", "PBFY", "PBFZ", "PBXE", "PBYE", "PBZE"
                                    ' A blank coordinate is copied from the same position in the
                                    ' latest coordinate record (lIdx_p2), whichever coordinate
                                    ' type it had. idx counts from where this type's triples
                                    ' begin, so blank cells before that start are negative and
                                    ' skipped.
                                    arId = lIdx_p2
                                    Select Case .Type
                                        Case "PREB"
                                            idx = j - 6
                                        Case "FORN", "FORB", "MOMN", "MOMB", "DISN", "DISB", "ROTN", "ROTB"
                                            idx = j - 9
                                        Case "PBFX", "PBFY", "PBFZ", "PBXE", "PBYE", "PBZE"
                                            idx = j - 8
                                    End Select
                                    If idx >= 0 Then
                                        If arId < 0 Then
                                            GetFileLoad = numRow.ToString & "行目の静荷重データの座標値をチェックして下さい。" & vbLf &
                                                                  "前の行より座標値数が多くなっています。ブランクには出来ません。"
                                            Exit Function
                                        End If
                                        ' cntT and the axis come from idx the same way as for
                                        ' filled cells. For example, a blank cell 11 on an FORN
                                        ' row gives idx 2, so triple 0, z.
                                        cntT = Int(idx / 3)
                                        Select Case idx Mod 3
                                            Case 0
                                                ' A blank x beyond the earlier record's point count
                                                ' is rejected, so a row can have more points than
                                                ' the previous one only by filling them in. The x
                                                ' step resizes the arrays, and the y and z steps
                                                ' then write into that slot.
                                                If cntT >= Lo(arId).x.Length Then
                                                    GetFileLoad = numRow.ToString & "行目の静荷重データの座標値をチェックして下さい。" & vbLf &
                                                                          "前の行より座標値数が多くなっています。ブランクには出来ません。"
                                                    Exit Function
                                                End If
                                                ReDim Preserve wX(cntT)
                                                ReDim Preserve wY(cntT)
                                                ReDim Preserve wZ(cntT)
                                                wX(cntT) = Lo(arId).x(cntT)
                                            Case 1
                                                wY(cntT) = Lo(arId).y(cntT)
                                            Case 2
                                                wZ(cntT) = Lo(arId).z(cntT)
                                        End Select
                                    End If
                            End Select
                            ' Vector types copy blank direction components from the latest vector
                            ' record, lIdx_f1. On the first record that index is still 0, so the
                            ' values come from Lo(0).
                            Select Case .Type
                                Case "GRAV", "FORN", "FORP", "FORC", "FORS", "FORB", "MOMN", "MOMP", "MOMC", "MOMS", "MOMB",
                                     "DISN", "DISP", "DISC", "DISS", "DISB", "ROTN", "ROTP", "ROTC", "ROTS", "ROTB"
                                    Select Case j
                                        Case 6
                                            .Loadx = Lo(lIdx_f1).Loadx
                                        Case 7
                                            .Loady = Lo(lIdx_f1).Loady
                                        Case 8
                                            .Loadz = Lo(lIdx_f1).Loadz
                                            ' When the z cell of the first record is blank and the
                                            ' resulting vector is all zero, the row is rejected,
                                            ' since at least one component must be non-zero.
                                            If num.Load = 1 AndAlso .Loadx = 0 AndAlso .Loady = 0 AndAlso .Loadz = 0 Then
                                                GetFileLoad = numRow.ToString & "行目の静荷重データのベクトルをチェックして下さい。" & vbLf &
                                                              "最初のベクトルX,Y,Zには１つは0.0以外を入力して下さい。"
                                                Exit Function
                                            End If
                                    End Select
                                ' PC and PB copy blank cells 6 and 7 from the latest PC/PB record,
                                ' lIdx_f2.
                                Case "PCFX", "PCFY", "PCFZ", "PCXE", "PCYE", "PCZE", "PBFX", "PBFY", "PBFZ", "PBXE", "PBYE", "PBZE"
                                    Select Case j
                                        Case 6
                                            .Loadx = Lo(lIdx_f2).Loadx
                                        Case 7
                                            .Loady = Lo(lIdx_f2).Loady
                                    End Select
                            End Select
                        End If
                    End If
                Next

                ' IDX_FX1,2 設定
                Select Case .Type
                    ' The group indices move to this record only after all its cells are read, so
                    ' its own blanks were filled from earlier records, and rows after it will
                    ' inherit from it.
                    Case "PREB", "FORN", "FORB", "MOMN", "MOMB", "DISN", "DISB", "ROTN", "ROTB",
                         "PBFX", "PBFY", "PBFZ", "PBXE", "PBYE", "PBZE"
                        lIdx_p2 = num.Load
                End Select
                Select Case .Type
                    Case "GRAV", "FORN", "FORP", "FORC", "FORS", "FORB", "MOMN", "MOMP", "MOMC", "MOMS", "MOMB",
                         "DISN", "DISP", "DISC", "DISS", "DISB", "ROTN", "ROTP", "ROTC", "ROTS", "ROTB"
                        lIdx_f1 = num.Load
                    Case "PCFX", "PCFY", "PCFZ", "PCXE", "PCYE", "PCZE", "PBFX", "PBFY", "PBFZ", "PBXE", "PBYE", "PBZE"
                        lIdx_f2 = num.Load
                End Select

                ' 要素チェック
                Select Case .Type
                    ' For two-point types, cntT must end at 1, meaning the last coordinate cell
                    ' read belonged to the second triple. A row stopping at one point, or running
                    ' on into a third, is rejected. N types are not limited to two points.
                    Case "PREB", "FORN", "FORB", "MOMN", "MOMB", "DISN", "DISB", "ROTN", "ROTB",
                         "PBFX", "PBFY", "PBFZ", "PBXE", "PBYE", "PBZE"
                        Select Case .Type
                            Case "PREB", "FORB", "MOMB", "DISB", "ROTB", "PBFX", "PBFY", "PBFZ", "PBXE", "PBYE", "PBZE"
                                If cntT <> 1 Then
                                    GetFileLoad = numRow.ToString & "行目の静荷重データの範囲座標値をチェックして下さい。" & vbLf &
                                                  "座標値は必ず２点のX,Y,Zを入力して下さい。"
                                    Exit Function
                                End If
                        End Select
                        ' The triple arrays become the record's x, y, z, which later rows read
                        ' when inheriting coordinates.
                        .x = wX
                        .y = wY
                        .z = wZ
                    Case "PRES", "FORP", "FORC", "FORS", "MOMP", "MOMC", "MOMS", "DISP", "DISC", "DISS", "ROTP", "ROTC", "ROTS",
                         "PCFX", "PCFY", "PCFZ", "PCXE", "PCYE", "PCZE"
                        ' cntT still at -1 means no ID cell parsed, because blank ID cells are
                        ' never inherited; each ID type needs at least one ID, and the message
                        ' names its kind.
                        If cntT = -1 Then
                            Select Case .Type
                                Case "PRES", "FORS", "MOMS", "DISS", "ROTS"
                                    GetFileLoad = numRow.ToString & "行目の静荷重データのサーフェイスIDをチェックして下さい。" & vbLf &
                                                  "サーフェイスIDは１つ以上入力して下さい。"
                                    Exit Function
                                Case "FORP", "MOMP", "DISP", "ROTP"
                                    GetFileLoad = numRow.ToString & "行目の静荷重データのポイントIDをチェックして下さい。" & vbLf &
                                                  "ポイントIDは１つ以上入力して下さい。"
                                    Exit Function
                                Case "FORC", "MOMC", "DISC", "ROTC", "PCFX", "PCFY", "PCFZ", "PCXE", "PCYE", "PCZE"
                                    GetFileLoad = numRow.ToString & "行目の静荷重データのラインまたはカーブIDをチェックして下さい。" & vbLf &
                                                  "ラインまたはカーブIDは１つ以上入力して下さい。"
                                    Exit Function
                            End Select
                        End If
                        .p = wP
                End Select
            End With
            ' An empty string tells the caller the row was accepted.
            GetFileLoad = ""

        Catch ex As Exception
            ' Any unexpected exception becomes a message with the row number, the exception text
            ' and the stack trace instead of propagating to the caller.
            GetFileLoad = "｢静解析｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace

        End Try
    End Function
End Module
