' Fills the plate, beam and solid property sheets, the point sheet and the line sheet of a
' spreadsheet control from the arrays Sh, Ba, So, Po and Gm. Each function picks its sheet by
' title through MdSprInit.GetSheetIndex and clears that sheet's data model. It then walks InIdx
' from 1 to MAX_INDEX and writes one row for each entry whose index for that kind is nonzero, so
' rows follow InIdx order with no gaps. When the matching vFlag switch is off, a value equal to
' the one on the previous written row is left blank so only changes stand out. Each function
' returns an empty string on success and a message text otherwise.
Option Strict Off
Option Explicit On

Partial Module MdSprSet

    ''' <summary>
    ''' Fills the shell property sheet from Sh, one row per nonzero InIdx(j).Sh. Columns 1 to 6 hold
    ''' id, title, material id, thickness, element shape and mapped level.
    ''' </summary>
    Public Function SprSetPShell(ByVal SprObj As Object) As String

        Try
            Dim j, wRow As Integer
            Dim SIdx, SIdx0 As Integer
            ' wRow starts at -1 so the first increment gives row 0. Because Option Strict is off,
            ' wRow in an AndAlso test is read as a Boolean where zero is False, so the first row
            ' always writes every column.
            wRow = -1
            With SprObj
                ' Dimension 2 selects the axisymmetric sheet and 3 the plate sheet. With any other
                ' value ActiveSheetIndex is left as it was, and the sheet that is already active
                ' is cleared and filled.
                If Main.Dimension = 2 Then
                    .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "軸対称プロパティ")

                ElseIf Main.Dimension = 3 Then
                    .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "板プロパティ")

                End If

                Dim wData As FarPoint.Win.Spread.Model.DefaultSheetDataModel = .ActiveSheet.Models.Data
                ' The whole sheet is blanked first, so a cell skipped by the repeat check below
                ' shows empty rather than a value left over from an earlier fill.
                wData.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)

                '板要素追加
                For j = 1 To MAX_INDEX

                    '状態チェック
                    If InIdx(j).Sh = 0 Then GoTo Panel1_Next_Loop

                    'インデックス取得
                    SIdx = InIdx(j).Sh
                    ' Column 0 is not written on this sheet; the id always goes into column 1,
                    ' even on rows where the other columns are blanked.
                    With Sh(SIdx)

                        '行数・内部番号格納…
                        wRow = wRow + 1
                        wData.SetValue(wRow, 1, .id)

                        'タイトル格納…
                        If (Not vFlag.PShell) AndAlso (wRow) Then
                            ' SIdx0 is the Sh index of the previous written row. For example,
                            ' material ids 5, 5, 7 on rows 0 to 2 show as 5, blank, 7 while
                            ' vFlag.PShell is False, and all three are written when it is True.
                            If (.Title = Sh(SIdx0).Title) Then GoTo QQQ1
                        End If
                        wData.SetValue(wRow, 2, .Title)
QQQ1:

                        '材料ID格納…
                        If (Not vFlag.PShell) AndAlso (wRow) Then
                            If (.mid = Sh(SIdx0).mid) Then GoTo QQQ2
                        End If
                        wData.SetValue(wRow, 3, .mid)
QQQ2:

                        '厚さ格納…
                        If (Not vFlag.PShell) AndAlso (wRow) Then
                            If (.thic = Sh(SIdx0).thic) Then GoTo QQQ3
                        End If
                        wData.SetValue(wRow, 4, .thic)
QQQ3:

                        '要素形状格納…
                        If (Not vFlag.PShell) AndAlso (wRow) Then
                            If (.ElemShape = Sh(SIdx0).ElemShape) Then GoTo QQQ4
                        End If
                        wData.SetValue(wRow, 5, .ElemShape)
QQQ4:

                        '推奨分割数格納…
                        If (Not vFlag.PShell) AndAlso (wRow) Then
                            If (.mappedlevel = Sh(SIdx0).mappedlevel) Then GoTo QQQ5
                        End If
                        wData.SetValue(wRow, 6, .mappedlevel)
QQQ5:

                    End With
                    ' Runs only for rows that were written, because the skip above jumps to the
                    ' loop label past this line. The next comparison is therefore always against
                    ' the last row actually on the sheet.
                    SIdx0 = SIdx
Panel1_Next_Loop:
                Next

            End With

            Return ""

        Catch ex As Exception
            ' Any exception stops the fill partway and is turned into this message with the
            ' exception text and stack trace, so the caller tells success from failure by whether
            ' the string is empty.
            Return "｢板プロパティ｣シートの表示中に予期しないエラーが発生しました。" & vbLf _
                & ex.Message & vbLf & ex.StackTrace

        End Try

    End Function

    ''' <summary>
    ''' Fills the beam property sheet from Ba. The title and type columns are always written, and
    ''' only the material id is blanked when it repeats. Dimension columns are written only when the
    ''' value is nonzero.
    ''' </summary>
    Public Function SprSetPBar(ByVal SprObj As Object) As String

        Dim wStr As String

        Try
            Dim j, wRow As Integer
            Dim SIdx, SIdx0 As Integer
            wRow = -1
            With SprObj
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "梁プロパティ")

                Dim wData As FarPoint.Win.Spread.Model.DefaultSheetDataModel = .ActiveSheet.Models.Data
                wData.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)

                ' 梁要素追加
                For j = 1 To MAX_INDEX

                    ' 状態チェック
                    If InIdx(j).Ba = 0 Then GoTo Panel1_Next_Loop

                    ' インデックス取得
                    SIdx = InIdx(j).Ba
                    ' The beam index comes from InIdx(j).Ba, and 0 there means the entry has no
                    ' beam, so it takes no row.
                    With Ba(SIdx)

                        ' 行数・内部番号格納…
                        wRow = wRow + 1
                        wData.SetValue(wRow, 1, .id)

                        ' タイトル格納…
                        wData.SetValue(wRow, 2, .Title)

                        ' 材料ID格納…
                        If (Not vFlag.PBar) AndAlso (wRow) Then
                            ' This is the only repeat-suppressed column on this sheet, gated by
                            ' vFlag.PBar and compared with the previous written beam Ba(SIdx0).
                            If (.mid = Ba(SIdx0).mid) Then GoTo QQQ2
                        End If
                        wData.SetValue(wRow, 3, .mid)
QQQ2:

                        ' タイプ格納…
                        wData.SetValue(wRow, 4, .Type)
                        ' 形状表示
                        SprObj.Sheets("梁プロパティ").cells(wRow, 4).text = .Type
                        ' SprFormatPBar runs after the type is stored in column 4, both in the
                        ' data model and as cell text on the sheet named 梁プロパティ, so it can format
                        ' the row for that type. A non-empty result ends this function at once and
                        ' leaves the rows filled so far on the sheet.
                        wStr = SprFormatPBar(SprObj, wRow)
                        If (wStr.Length) Then
                            Return wStr
                        End If

                        ' 直接入力
                        If (.Type <> "J") AndAlso (.Type <> "U") Then
                            ' INPUT rows carry section values a through i12 in columns 5 to 20.
                            ' Any other type instead carries the six I-section dimensions di1 to
                            ' di6 in columns 5 to 10.
                            If (.Type = "INPUT") Then
                                If (.a) Then wData.SetValue(wRow, 5, .a)
                                If (.i1) Then wData.SetValue(wRow, 6, .i1)
                                If (.i2) Then wData.SetValue(wRow, 7, .i2)
                                If (.j) Then wData.SetValue(wRow, 8, .j)
                                If (.nsm) Then wData.SetValue(wRow, 9, .nsm)
                                If (.c1) Then wData.SetValue(wRow, 10, .c1)
                                If (.c2) Then wData.SetValue(wRow, 11, .c2)
                                If (.d1) Then wData.SetValue(wRow, 12, .d1)
                                If (.d2) Then wData.SetValue(wRow, 13, .d2)
                                If (.e1) Then wData.SetValue(wRow, 14, .e1)
                                If (.e2) Then wData.SetValue(wRow, 15, .e2)
                                If (.f1) Then wData.SetValue(wRow, 16, .f1)
                                If (.f2) Then wData.SetValue(wRow, 17, .f2)
                                If (.k1) Then wData.SetValue(wRow, 18, .k1)
                                If (.k2) Then wData.SetValue(wRow, 19, .k2)
                                If (.i12) Then wData.SetValue(wRow, 20, .i12)
                            Else

                                ' 標準形鋼格納 I型
                                If (.di1) Then wData.SetValue(wRow, 5, .di1)
                                If (.di2) Then wData.SetValue(wRow, 6, .di2)
                                If (.di3) Then wData.SetValue(wRow, 7, .di3)
                                If (.di4) Then wData.SetValue(wRow, 8, .di4)
                                If (.di5) Then wData.SetValue(wRow, 9, .di5)
                                If (.di6) Then wData.SetValue(wRow, 10, .di6)
                            End If
                        End If
                    End With
                    SIdx0 = SIdx

Panel1_Next_Loop:
                Next
            End With

            Return ""

        Catch ex As Exception
            Return "｢梁プロパティ｣シートの表示中に予期しないエラーが発生しました。" & vbLf _
            & ex.Message & vbLf & ex.StackTrace

        End Try

    End Function

    ''' <summary>
    ''' Fills the solid property sheet from So in the same way as the shell sheet. It has no
    ''' thickness column, so element shape and mapped level sit in columns 4 and 5, and vFlag.PSolid
    ''' turns the repeat blanking on or off.
    ''' </summary>
    Public Function SprSetPSolid(ByVal SprObj As Object) As String

        Try
            Dim j, wRow As Integer
            Dim SIdx, SIdx0 As Integer
            wRow = -1
            With SprObj
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "ソリッドプロパティ")

                Dim wData As FarPoint.Win.Spread.Model.DefaultSheetDataModel = .ActiveSheet.Models.Data
                wData.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)

                'ソリッド要素追加
                For j = 1 To MAX_INDEX

                    '状態チェック
                    If InIdx(j).So = 0 Then GoTo Panel1_Next_Loop

                    'インデックス取得
                    SIdx = InIdx(j).So
                    With So(SIdx)

                        '行数・内部番号格納…
                        wRow = wRow + 1
                        wData.SetValue(wRow, 1, .id)

                        'タイトル格納…
                        If (Not vFlag.PSolid) AndAlso (wRow) Then
                            ' Compares with So(SIdx0), the last solid written. The wRow test skips
                            ' the comparison on row 0, where SIdx0 still holds its initial 0.
                            If (.Title = So(SIdx0).Title) Then GoTo QQQ1
                        End If
                        wData.SetValue(wRow, 2, .Title)
QQQ1:

                        '材料ID格納…
                        If (Not vFlag.PSolid) AndAlso (wRow) Then
                            If (.mid = So(SIdx0).mid) Then GoTo QQQ2
                        End If
                        wData.SetValue(wRow, 3, .mid)
QQQ2:

                        '要素形状格納…
                        If (Not vFlag.PSolid) AndAlso (wRow) Then
                            If (.ElemShape = So(SIdx0).ElemShape) Then GoTo QQQ3
                        End If
                        wData.SetValue(wRow, 4, .ElemShape)
QQQ3:

                        '推奨分割数格納…
                        If (Not vFlag.PSolid) AndAlso (wRow) Then
                            If (.mappedlevel = So(SIdx0).mappedlevel) Then GoTo QQQ4
                        End If
                        wData.SetValue(wRow, 5, .mappedlevel)
QQQ4:

                    End With

                    SIdx0 = SIdx
Panel1_Next_Loop:
                Next

            End With

            Return ""

        Catch ex As Exception
            Return "｢ソリッドプロパティ｣シートの表示中に予期しないエラーが発生しました。" & vbLf _
                & ex.Message & vbLf & ex.StackTrace

        End Try

    End Function

    ''' <summary>
    ''' Fills the point sheet from Po. The id and x, y, z coordinates go in columns 1 to 4, with
    ''' repeats blanked unless vFlag.Point is True, and the cp, cd and ps system numbers go in
    ''' columns 5 to 7.
    ''' </summary>
    Public Function SprSetPoint(ByVal SprObj As Object) As String

        Try
            Dim j, wRow As Integer
            Dim PIdx, PIdx0 As Integer
            wRow = -1
            With SprObj
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "ポイント")

                Dim wData As FarPoint.Win.Spread.Model.DefaultSheetDataModel = .ActiveSheet.Models.Data
                wData.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)

                'ポイント追加
                For j = 1 To MAX_INDEX

                    '状態チェック
                    If InIdx(j).Po = 0 Then GoTo Panel1_Next_Loop

                    'インデックス取得
                    PIdx = InIdx(j).Po
                    With Po(PIdx)

                        '行数・内部番号格納…
                        wRow = wRow + 1
                        wData.SetValue(wRow, 1, .id)

                        'X座標格納…
                        If (Not vFlag.Point) AndAlso (wRow) Then
                            ' The coordinates are compared exactly with the previous written
                            ' point. A point sharing only its x with the one before it therefore
                            ' shows a blank x but its own y and z.
                            If (.x = Po(PIdx0).x) Then GoTo QQQ2
                        End If
                        wData.SetValue(wRow, 2, .x)
QQQ2:

                        'Y座標格納…
                        If (Not vFlag.Point) AndAlso (wRow) Then
                            If (.y = Po(PIdx0).y) Then GoTo QQQ3
                        End If
                        wData.SetValue(wRow, 3, .y)
QQQ3:

                        'Z座標格納…
                        If (Not vFlag.Point) AndAlso (wRow) Then
                            If (.z = Po(PIdx0).z) Then GoTo QQQ4
                        End If
                        wData.SetValue(wRow, 4, .z)
' The cp, cd and ps columns that follow use a different rule. A value is written only when it is
' nonzero and differs from the previous point's value, and vFlag.Point is not consulted. On the
' first row PIdx0 is still 0, so the comparison is made with Po(0).
QQQ4:

                        '座標系格納…
                        If (.cp) AndAlso (.cp <> Po(PIdx0).cp) Then _
                            wData.SetValue(wRow, 5, .cp)

                        '変位系格納…
                        If (.cd) AndAlso (.cd <> Po(PIdx0).cd) Then _
                            wData.SetValue(wRow, 6, .cd)

                        'Pスプリング格納…
                        If (.ps) AndAlso (.ps <> Po(PIdx0).ps) Then _
                            wData.SetValue(wRow, 7, .ps)

                    End With

                    ' PIdx0 tracks the last point written, which is the same point used by both
                    ' the coordinate and the system-number comparisons.
                    PIdx0 = PIdx
Panel1_Next_Loop:
                Next

            End With

            Return ""

        Catch ex As Exception
            Return "｢ポイント｣シートの表示中に予期しないエラーが発生しました。" & vbLf _
                & ex.Message & vbLf & ex.StackTrace

        End Try

    End Function

    ''' <summary>
    ''' Fills the line sheet from Gm. Which attribute columns a row gets depends on iType. Each
    ''' attribute is compared with the last earlier line that also carries it, not simply with the
    ''' previous row.
    ''' </summary>
    Public Function SprSetLine(ByVal SprObj As Object) As String

        Try
            Dim wStr As String = ""

            Dim j, wRow As Integer
            Dim LIdx As Integer
            wRow = -1

            ' 属性値保存
            Dim PreLIdx, PreLIdxP1, PreLIdxP2, PreLIdxX1, PreLIdxX2, PreLIdxLeng, PreLIdxAng, PreLIdxC1, PreLIdxC2 As Integer
            ' Each PreLIdx* holds the Gm index of the most recent written line whose iType carries
            ' that attribute, and 0 means none yet. The checks test these indices rather than
            ' wRow, so the first line carrying an attribute always shows it, even when it is not
            ' on row 0.
            PreLIdx = 0
            PreLIdxP1 = 0
            PreLIdxP2 = 0
            PreLIdxX1 = 0
            PreLIdxX2 = 0
            PreLIdxLeng = 0
            PreLIdxAng = 0
            PreLIdxC1 = 0
            PreLIdxC2 = 0

            With SprObj
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "ライン")

                Dim wData As FarPoint.Win.Spread.Model.DefaultSheetDataModel = .ActiveSheet.Models.Data
                wData.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)

                'ライン追加
                For j = 1 To MAX_INDEX

                    '状態チェック
                    If InIdx(j).Gm = 0 Then GoTo Panel1_Next_Loop

                    'インデックス取得
                    LIdx = InIdx(j).Gm
                    ' A line whose iType is outside 0 to 19 jumps straight to the next entry
                    ' before wRow is advanced, so it takes no row and leaves every PreLIdx*
                    ' unchanged.
                    With Gm(LIdx)

                        ' ラインタイプチェック…
                        If (.iType < 0) OrElse (.iType >= 20) Then GoTo Panel1_Next_Loop

                        ' iType goes into column 0 before SprFormatLine runs, so the formatter can
                        ' read the type of the row it is formatting.
                        wRow = wRow + 1

                        ' ラインタイプ格納…
                        wData.SetValue(wRow, 0, .iType)

                        ' 形状表示
                        wStr = SprFormatLine(SprObj, wRow)
                        ' A non-empty result from the formatter ends the whole fill and is
                        ' returned as it is, with the rows written so far left in place.
                        If (wStr.Length) Then
                            Return wStr
                        End If

                        '行数・内部番号格納…
                        wData.SetValue(wRow, 1, .id)

                        '所属グループ格納Pp…
                        If (Not vFlag.Line) AndAlso (wRow) Then
                            ' The group id and the local-system columns further down compare with
                            ' PreLIdx, the previous written line of any type, and are gated on
                            ' wRow like the property sheets.
                            If (.pid = Gm(PreLIdx).pid) Then GoTo QQQPp
                        End If
                        wData.SetValue(wRow, 2, .pid)
QQQPp:

                        Select Case .iType

                            ' The end A offset t1 goes into column 3 for these types only. For
                            ' other types the cell stays blank from the clear.
                            Case 3, 5, 6, 7, 8, 9, 13, 15, 16, 17, 18

                                ' 端Aオフセット格納t1…
                                If (Not vFlag.Line) AndAlso (PreLIdxX1) Then
                                    If (.t1 = Gm(PreLIdxX1).t1) Then GoTo QQQT1
                                End If
                                wData.SetValue(wRow, 3, .t1)
QQQT1:
                        End Select

                        Select Case .iType

                            ' The end B offset t2 goes into column 4 and applies only to types 8,
                            ' 9 and 18, all of which also carry t1.
                            Case 8, 9, 18

                                ' 端Bオフセット格納t2…
                                If (Not vFlag.Line) AndAlso (PreLIdxX2) Then
                                    If (.t2 = Gm(PreLIdxX2).t2) Then GoTo QQQT2
                                End If
                                wData.SetValue(wRow, 4, .t2)
QQQT2:
                        End Select

                        Select Case .iType

                            ' 0 To 7, 8 covers types 0 through 8. These types write reference
                            ' point p1 into column 5.
                            Case 0 To 7, 8

                                '基準点参照格納 Refp1…
                                If (Not vFlag.Line) AndAlso (PreLIdxP1) Then
                                    If (.p1 = Gm(PreLIdxP1).p1) Then GoTo QQQRP1
                                End If
                                wData.SetValue(wRow, 5, .p1)
QQQRP1:
                        End Select


                        Select Case .iType

                            ' The end point p2 goes into column 6 for types 0, 6 and 7.
                            Case 0, 6, 7

                                '端点Bp2 格納p2…
                                If (Not vFlag.Line) AndAlso (PreLIdxP2) Then
                                    If (.p2 = Gm(PreLIdxP2).p2) Then GoTo QQQP2
                                End If
                                wData.SetValue(wRow, 6, .p2)
QQQP2:
                        End Select

                        Select Case .iType

                            ' Length goes into column 7 for types 1 to 5 and 11 to 15.
                            Case 1 To 5, 11 To 15

                                '長さ格納lac…
                                If (Not vFlag.Line) AndAlso (PreLIdxLeng) Then
                                    If (.Leng = Gm(PreLIdxLeng).Leng) Then GoTo QQQLeng
                                End If
                                wData.SetValue(wRow, 7, .Leng)
QQQLeng:
                        End Select

                        Select Case .iType

                            ' Angle goes into column 8 and applies to a subset of the length
                            ' types.
                            Case 4, 5, 14, 15

                                '角度格納ang…
                                If (Not vFlag.Line) AndAlso (PreLIdxAng) Then
                                    If (.Ang = Gm(PreLIdxAng).Ang) Then GoTo QQQAng
                                End If
                                wData.SetValue(wRow, 8, .Ang)
QQQAng:
                        End Select

                        Select Case .iType

                            ' The three components of c1 go into columns 9 to 11 and are each
                            ' compared separately. A line matching only c1(0) of the last
                            ' c1-bearing line therefore shows a blank first cell and its own
                            ' second and third values.
                            Case 10 To 18

                                '中間点x…
                                Dim i As Integer
                                For i = 0 To 2
                                    If (Not vFlag.Line) AndAlso (PreLIdxC1) Then
                                        If (.c1(i) = Gm(PreLIdxC1).c1(i)) Then GoTo QQQC1_Next
                                    End If
                                    wData.SetValue(wRow, i + 9, .c1(i))
QQQC1_Next:
                                Next i

                                Select Case .iType

                                    ' Types 10, 16 and 17 also carry c2, which goes into columns
                                    ' 12 to 14 and is tracked through PreLIdxC2.
                                    Case 10, 16, 17

                                        Dim k As Integer
                                        For k = 0 To 2
                                            If (Not vFlag.Line) AndAlso (PreLIdxC2) Then
                                                If (.c2(k) = Gm(PreLIdxC2).c2(k)) Then GoTo QQQC2_Next
                                            End If
                                            wData.SetValue(wRow, k + 12, .c2(k))
QQQC2_Next:
                                        Next k
                                End Select
                        End Select

                        'ローカル座標系定義格納…
                        If (Not vFlag.Line) AndAlso (wRow) Then
                            ' dv and the origin x, y, z fill columns 15 to 18 for every type.
                            If (.dv = Gm(PreLIdx).dv) Then GoTo QQQDv
                        End If
                        wData.SetValue(wRow, 15, .dv)
QQQDv:

                        ' 原点Ox格納…
                        If (Not vFlag.Line) AndAlso (wRow) Then
                            If (.x = Gm(PreLIdx).x) Then GoTo QQQX
                        End If
                        wData.SetValue(wRow, 16, .x)
QQQX:

                        '原点Oy格納…
                        If (Not vFlag.Line) AndAlso (wRow) Then
                            If (.y = Gm(PreLIdx).y) Then GoTo QQQY
                        End If
                        wData.SetValue(wRow, 17, .y)
QQQY:

                        '原点Oz格納…
                        If (Not vFlag.Line) AndAlso (wRow) Then
                            If (.z = Gm(PreLIdx).z) Then GoTo QQQZ
                        End If
                        wData.SetValue(wRow, 18, .z)
QQQZ:

                        ' 次ラインへの準備…
                        PreLIdx = LIdx

                        ' 次ラインへの準備（属性値）
                        Select Case .iType

                            ' These case lists must stay identical to the ones used for writing
                            ' above, or an attribute would be compared with a line that does not
                            ' carry it. For example, with types 6, 1, 6 the third line's p2 is
                            ' compared with the first line's, because type 1 has no p2 and leaves
                            ' PreLIdxP2 unchanged.
                            Case 3, 5, 6, 7, 8, 9, 13, 15, 16, 17, 18

                                ' 端Aオフセット
                                PreLIdxX1 = PreLIdx
                        End Select

                        Select Case .iType

                            Case 8, 9, 18

                                ' 端Bオフセット
                                PreLIdxX2 = PreLIdx
                        End Select

                        Select Case .iType

                            Case 0 To 7, 8

                                ' 基準点参照
                                PreLIdxP1 = PreLIdx
                        End Select

                        Select Case .iType

                            Case 0, 6, 7

                                ' 端点B
                                PreLIdxP2 = PreLIdx
                        End Select

                        Select Case .iType

                            Case 1 To 5, 11 To 15

                                ' 長さ
                                PreLIdxLeng = PreLIdx
                        End Select

                        Select Case .iType

                            Case 4, 5, 14, 15

                                ' 角度
                                PreLIdxAng = PreLIdx
                        End Select

                        Select Case .iType

                            Case 10 To 18

                                ' 中間点
                                PreLIdxC1 = PreLIdx
                        End Select

                        Select Case .iType

                            Case 10, 16, 17

                                PreLIdxC2 = PreLIdx
                        End Select

                    End With
Panel1_Next_Loop:
                Next
            End With

            ' An empty string tells the caller that every line row was written without a formatter
            ' message or an exception.
            Return ""

        Catch ex As Exception
            Return "｢ライン｣シートの表示中に予期しないエラーが発生しました。" & vbLf _
                & ex.Message & vbLf & ex.StackTrace

        End Try

    End Function

End Module
