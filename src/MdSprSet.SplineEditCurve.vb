' Fills the ｢スプライン｣ and ｢カーブ編集｣ Spread sheets from the shared figure tables. Each function walks
' InIdx from 1 to MAX_INDEX, follows each non-zero entry to its Gm element, and keeps only
' elements whose iType is in that sheet's range, writing one row per kept element in InIdx order.
' After iType goes into column 0, the row is passed to the sheet's own format function, and any
' non-empty text it returns stops the fill and is handed back to the caller. Many cells are left
' blank when their value equals that of an earlier related element, unless the matching vFlag
' switch asks for every value to be shown. Each function clears its sheet first and returns an
' empty string on success, or an error text with the exception message and stack trace.
Option Strict Off
Option Explicit On

Partial Module MdSprSet
    ''' <summary>
    ''' ｢スプライン｣シートへのデータ表示
    ''' </summary>
    ''' <param name="SprObj">｢Spread｣オブジェクト</param>
    ''' <returns>empty 成功 / empty以外 失敗(エラーメッセージ)</returns>
    Public Function SprSetSpline(ByVal SprObj As Object) As String

        ' Rows may be compared against the Gm element of an earlier row, so every tracker below is
        ' declared outside the loop and persists across all iterations.
        Try

            Dim buf As String = "" ' テキストバッファ
            Dim i As Integer ' ループカウンタ
            Dim pidx As Integer ' 現在の配列インデックス
            Dim j As Integer ' 行位置
            Dim rmaxl As Integer ' 最大列数
            ' prdv is the Gm index of the previous written row of any type, and it drives the
            ' blanking of pid and of the trailing dv, x, y, z cells.
            Dim prdv As Integer = 0 '一つ前の行の配列インデックス
            ' Each of these trackers holds the Gm index of the last row written for its group, and
            ' 0 means none yet, which forces the next value to be written. prAng, prRad, prSpl and
            ' prcurv1 are each updated by two types (64/74, 65/75, 66/76, 62/72), so values are
            ' compared across those type pairs too.
            Dim prRad As Integer = 0 '一つ前の円弧
            Dim prAng As Integer = 0 '一つ前の角度
            Dim pridx As Integer = 0 '一つ前の演算式[媒介変数,フーリエ級数]
            Dim prcurv1 As Integer = 0 '一つ前の演算式[関数による高次元曲線]
            Dim prcurv2 As Integer = 0 '一つ前の演算式[曲面上曲線]
            Dim prSpl As Integer = 0 '一つ前の３次式スプライン
            Dim prType73 As Integer = 0 '一つ前の種別73の曲線
            Dim prType74 As Integer = 0 '一つ前の種別74の曲線
            Dim prType75 As Integer = 0 '一つ前の種別75の曲線
            Dim prCrv As Integer = 0 '一つ前の(ｶｰﾌﾞによる)曲線表現

            Dim SprDatMod As FarPoint.Win.Spread.Model.DefaultSheetDataModel

            ' SprObj is typed Object, so these member accesses are late-bound, which Option Strict
            ' Off permits.
            SprObj.ActiveSheetIndex = GetSheetIndex(SprObj, "スプライン")

            ' Cells are written through the data model by (row, column). The whole sheet is
            ' cleared next, so cells the loop leaves blank show no stale values.
            SprDatMod = SprObj.ActiveSheet.Models.Data

            '図形要素数をクリアする()
            SprDatMod.ClearData(0,
                                0,
                                SprObj.ActiveSheet.RowCount,
                                SprObj.ActiveSheet.ColumnCount)

            ' The last four columns hold dv, x, y and z and are placed from the sheet's column
            ' count rather than fixed indexes; for example, 20 columns gives columns 16 to 19.
            rmaxl = SprObj.ActiveSheet.ColumnCount

            ' j starts at -1 and is incremented only for kept elements, so the first row is 0 and
            ' rows stay contiguous even when InIdx has gaps or holds other types.
            j = -1
            For i = 1 To MAX_INDEX

                ' A Gm index of 0 is skipped here, and the trackers use the same value 0 to mean
                ' no earlier element.
                If InIdx(i).Gm = 0 Then Continue For
                pidx = InIdx(i).Gm

                ' Only iType 60 through 79 belongs on this sheet; for example, 59 or 80 is skipped
                ' without using up a row.
                If Gm(pidx).iType < 60 OrElse
                    80 <= Gm(pidx).iType Then Continue For

                j = j + 1

                '===行No.

                'データ書き込みループ開始----------

                '単位系
                SprDatMod.SetValue(j, 0, Gm(pidx).iType)

                'データの正当性をチェックする
                buf = SprFormatSpline(SprObj, j)

                ' The format check runs after iType is in place. Returning here keeps the rows
                ' already written and leaves every later row empty.
                If buf.Length <> 0 Then Return buf

                'ID
                SprDatMod.SetValue(j, 1, Gm(pidx).id)

                '元形状(は外;半径,は内;半角)
                If vFlag.Spline OrElse
                    j = 0 OrElse
                    Gm(pidx).pid <> Gm(prdv).pid Then
                    ' pid is blanked against the previous row of any type, not of the same type.
                    ' The j = 0 test makes the first row always show it, since prdv is still 0
                    ' then.
                    SprDatMod.SetValue(j, 2, Gm(pidx).pid)
                End If

                '演算式[媒介変数,フーリエ級数]
                Select Case Gm(pidx).iType

                ' Types 60 and 61 copy every sPoi entry into consecutive columns from 6 with no
                ' blanking, so a longer array runs into the center and later columns.
                Case 60, 61

                    For k As Integer = 0 To Gm(pidx).sPoi.Length - 1
                        SprDatMod.SetValue(j, 6 + k, Gm(pidx).sPoi(k))
                    Next

                Case 62 '関数による高次元曲線(半径)

                    ' Type 62 always writes p1. Its center, Rad, RadE and DradL are blanked
                    ' against prcurv1, which type 72 also sets.
                    SprDatMod.SetValue(j, 6, Gm(pidx).p1)

                    For k As Integer = 0 To 2
                        '中心座標
                        If vFlag.Spline OrElse
                            prcurv1 = 0 OrElse
                            Gm(pidx).sVe1(k) <> Gm(prcurv1).sVe1(k) Then
                            ' The three center components go to columns 9 to 11 and are compared
                            ' one by one, so only the differing components are shown.
                            SprDatMod.SetValue(j, 9 + k, Gm(pidx).sVe1(k))
                        End If
                    Next

                    '半径
                    If vFlag.Spline OrElse
                        prcurv1 = 0 OrElse
                        Gm(pidx).Rad <> Gm(prcurv1).Rad Then
                        ' Rad, RadE and DradL take columns 3, 4 and 5; each is blanked on its own,
                        ' so a row can show RadE while Rad stays empty.
                        SprDatMod.SetValue(j, 3, Gm(pidx).Rad)
                    End If

                    '始点
                    If vFlag.Spline OrElse
                        prcurv1 = 0 OrElse
                        Gm(pidx).RadE <> Gm(prcurv1).RadE Then
                        SprDatMod.SetValue(j, 4, Gm(pidx).RadE)
                    End If

                    '終点
                    If vFlag.Spline OrElse
                        prcurv1 = 0 OrElse
                        Gm(pidx).DradL <> Gm(prcurv1).DradL Then
                        SprDatMod.SetValue(j, 5, Gm(pidx).DradL)
                    End If


                    'ADD START 2000.11.15 -------------------------------------
                    prcurv1 = pidx
                    '関数による高次元曲線(半径)
                    'ADD E N D  2000.11.15 -------------------------------------


                Case 63 '関数による高次元曲線(点)

                    ' Type 63 writes p1, p2 and p3 to columns 6 to 8 unconditionally and updates
                    ' no tracker.
                    SprDatMod.SetValue(j, 6, Gm(pidx).p1)

                    SprDatMod.SetValue(j, 7, Gm(pidx).p2)

                    SprDatMod.SetValue(j, 8, Gm(pidx).p3)


                ' Type 64 shares prAng with type 74. For example, a 64 row with Ang 30 after a 74
                ' row with Ang 30 leaves column 3 blank.
                Case 64  '円弧(角度)

                    '角度
                    If vFlag.Spline OrElse
                        prAng = 0 OrElse
                        Gm(pidx).Ang <> Gm(prAng).Ang Then
                        'セルに書き込み()
                        SprDatMod.SetValue(j, 3, Gm(pidx).Ang)
                    End If
                    '高度
                    If vFlag.Spline OrElse
                        prAng = 0 OrElse
                        Gm(pidx).Hei <> Gm(prAng).Hei Then
                        'セルに書き込み()
                        SprDatMod.SetValue(j, 4, Gm(pidx).Hei)
                    End If

                    '開始座標
                    SprDatMod.SetValue(j, 6, Gm(pidx).p1)

                    '弦座標
                    SprDatMod.SetValue(j, 7, Gm(pidx).p2)

                    '中心座標
                    For k As Integer = 0 To 2
                        ' The center goes to columns 9 to 11, compared against the same prAng
                        ' element as Ang and Hei.
                        If vFlag.Spline OrElse
                            prAng = 0 OrElse
                            Gm(pidx).sVe1(k) <> Gm(prAng).sVe1(k) Then
                            SprDatMod.SetValue(j, 9 + k, Gm(pidx).sVe1(k))
                        End If
                    Next


                    'ADD START 2000.11.15 -------------------------------------
                    prAng = pidx

                    '円弧(角度)
                    'ADD E N D  2000.11.15 -------------------------------------

                Case 65           '円弧

                    ' Type 65 always writes p1 and p2. Its center and middle coordinates are
                    ' blanked against prRad, which type 75 also sets.
                    SprDatMod.SetValue(j, 6, Gm(pidx).p1)

                    SprDatMod.SetValue(j, 7, Gm(pidx).p2)

                    '中心座標
                    For k As Integer = 0 To 2
                        If vFlag.Spline OrElse
                            prRad = 0 OrElse
                            Gm(pidx).sVe1(k) <> Gm(prRad).sVe1(k) Then
                            SprDatMod.SetValue(j, 9 + k, Gm(pidx).sVe1(k))
                        End If
                    Next

                    '中間座標
                    For k As Integer = 0 To 2
                        If vFlag.Spline OrElse
                            prRad = 0 OrElse
                            Gm(pidx).sVe2(k) <> Gm(prRad).sVe2(k) Then
                            ' Middle coordinates go to columns 15 to 17, three columns past where
                            ' c2 and c3 of other types start.
                            SprDatMod.SetValue(j, 15 + k, Gm(pidx).sVe2(k))
                        End If
                    Next


                    'ADD START 2000.11.15 -------------------------------------
                    prRad = pidx

                    '円弧
                    'ADD E N D  2000.11.15 -------------------------------------

                Case 66        '３次式スプライン

                    ' Type 66 always writes t1 and t2. Only Fact is blanked, against prSpl, which
                    ' type 76 also sets.
                    SprDatMod.SetValue(j, 3, Gm(pidx).t1)

                    SprDatMod.SetValue(j, 4, Gm(pidx).t2)

                    If vFlag.Spline OrElse
                        prSpl = 0 OrElse
                        Gm(pidx).Fact <> Gm(prSpl).Fact Then
                        SprDatMod.SetValue(j, 5, Gm(pidx).Fact)
                    End If

                    SprDatMod.SetValue(j, 6, Gm(pidx).p1)

                    SprDatMod.SetValue(j, 7, Gm(pidx).p2)


                    'ADD START 2000.11.15 -------------------------------------
                    prSpl = pidx

                    '３次式スプライン
                    'ADD E N D  2000.11.15 -------------------------------------

                Case 70, 71

                    ' The x, y and z lists are interleaved three columns per point: point k goes
                    ' to columns 6+3k to 8+3k, so k = 1 lands in 9, 10 and 11.
                    For k As Integer = 0 To Gm(pidx).sPox.Length - 1
                        If vFlag.Spline OrElse
                            pridx = 0 OrElse
                            Gm(pidx).sPox(k) <> Gm(pridx).sPox(k) Then
                            SprDatMod.SetValue(j, 6 + k * 3, Gm(pidx).sPox(k))
                        End If

                        If vFlag.Spline OrElse
                            pridx = 0 OrElse
                            Gm(pidx).sPoy(k) <> Gm(pridx).sPoy(k) Then
                            SprDatMod.SetValue(j, 7 + k * 3, Gm(pidx).sPoy(k))
                        End If

                        If vFlag.Spline OrElse
                            pridx = 0 OrElse
                            Gm(pidx).sPoz(k) <> Gm(pridx).sPoz(k) Then
                            SprDatMod.SetValue(j, 8 + k * 3, Gm(pidx).sPoz(k))
                        End If

                    Next

                    'ADD START 2000.11.15 -------------------------------------
                    pridx = pidx
                    '演算式[媒介変数,フーリエ級数]
                    'ADD E N D  2000.11.15 -------------------------------------

                Case 72          '曲面上曲線(半径)

                    ' Type 72 compares c1 with the last 72 row (prcurv2), but its center, Rad,
                    ' RadE and DradL with the last 62 or 72 row (prcurv1).
                    For k As Integer = 0 To Gm(pidx).c1.Length - 1
                        If vFlag.Spline OrElse
                            prcurv2 = 0 OrElse
                            Gm(pidx).c1(k) <> Gm(prcurv2).c1(k) Then
                            SprDatMod.SetValue(j, 6 + k, Gm(pidx).c1(k))
                        End If
                    Next

                    For k As Integer = 0 To 2
                        If vFlag.Spline OrElse
                            prcurv1 = 0 OrElse
                            Gm(pidx).sVe1(k) <> Gm(prcurv1).sVe1(k) Then
                            SprDatMod.SetValue(j, 9 + k, Gm(pidx).sVe1(k))
                        End If
                    Next

                    '半径
                    '==追加rbv==
                    If vFlag.Spline OrElse
                        prcurv1 = 0 OrElse
                        Gm(pidx).Rad <> Gm(prcurv1).Rad Then
                        SprDatMod.SetValue(j, 3, Gm(pidx).Rad)
                    End If
                    '==追加rbv==

                    '始点
                    If vFlag.Spline OrElse
                        prcurv1 = 0 OrElse
                        Gm(pidx).RadE <> Gm(prcurv1).RadE Then
                        SprDatMod.SetValue(j, 4, Gm(pidx).RadE)
                    End If

                    '終点
                    If vFlag.Spline OrElse
                        prcurv1 = 0 OrElse
                        Gm(pidx).DradL <> Gm(prcurv1).DradL Then
                        SprDatMod.SetValue(j, 5, Gm(pidx).DradL)
                    End If

                    'ADD START 2000.11.15 -------------------------------------
                    prcurv1 = pidx
                    ' Setting both trackers means a following 62 row compares its center and
                    ' radius values with this 72 row.
                    prcurv2 = pidx
                    '曲面上曲線(半径)
                    'ADD E N D  2000.11.15 -------------------------------------

                Case 73

                    ' Type 73 writes c1, c2 and c3 from columns 6, 9 and 12, each blanked only
                    ' against the last type-73 row.
                    For k As Integer = 0 To Gm(pidx).c1.Length - 1
                        If vFlag.Spline OrElse
                            prType73 = 0 OrElse
                            Gm(pidx).c1(k) <> Gm(prType73).c1(k) Then
                            SprDatMod.SetValue(j, 6 + k, Gm(pidx).c1(k))
                        End If
                    Next

                    For k As Integer = 0 To Gm(pidx).c2.Length - 1
                        If vFlag.Spline OrElse
                            prType73 = 0 OrElse
                            Gm(pidx).c2(k) <> Gm(prType73).c2(k) Then
                            SprDatMod.SetValue(j, 9 + k, Gm(pidx).c2(k))
                        End If
                    Next

                    For k As Integer = 0 To Gm(pidx).c3.Length - 1
                        If vFlag.Spline OrElse
                            prType73 = 0 OrElse
                            Gm(pidx).c3(k) <> Gm(prType73).c3(k) Then
                            SprDatMod.SetValue(j, 12 + k, Gm(pidx).c3(k))
                        End If
                    Next

                    prType73 = pidx

                Case 74

                    '角度
                    If vFlag.Spline OrElse
                        prAng = 0 OrElse
                        Gm(pidx).Ang <> Gm(prAng).Ang Then
                        ' Type 74 blanks Ang, Hei and the center against prAng, shared with type
                        ' 64, while c1 and c2 use the last type-74 row.
                        SprDatMod.SetValue(j, 3, Gm(pidx).Ang)
                    End If
                    '高度
                    If vFlag.Spline OrElse
                        prAng = 0 OrElse
                        Gm(pidx).Hei <> Gm(prAng).Hei Then
                        SprDatMod.SetValue(j, 4, Gm(pidx).Hei)
                    End If

                    For k As Integer = 0 To Gm(pidx).c1.Length - 1
                        If vFlag.Spline OrElse
                            prType74 = 0 OrElse
                            Gm(pidx).c1(k) <> Gm(prType74).c1(k) Then
                            SprDatMod.SetValue(j, 6 + k, Gm(pidx).c1(k))
                        End If
                    Next

                    '中心座標
                    For k As Integer = 0 To 2
                        If vFlag.Spline OrElse
                            prAng = 0 OrElse
                            Gm(pidx).sVe1(k) <> Gm(prAng).sVe1(k) Then
                            SprDatMod.SetValue(j, 9 + k, Gm(pidx).sVe1(k))
                        End If
                    Next

                    For k As Integer = 0 To Gm(pidx).c2.Length - 1
                        If vFlag.Spline OrElse
                            prType74 = 0 OrElse
                            Gm(pidx).c2(k) <> Gm(prType74).c2(k) Then
                            SprDatMod.SetValue(j, 12 + k, Gm(pidx).c2(k))
                        End If
                    Next

                    ' Both trackers move here, so a later 64 row compares with this row and a
                    ' later 74 row compares with it in every column.
                    prAng = pidx
                    prType74 = pidx

                Case 75

                    ' Type 75 blanks c1 and c2 against the last type-75 row, but its center and
                    ' middle coordinates against prRad, shared with type 65.
                    For k As Integer = 0 To Gm(pidx).c1.Length - 1
                        If vFlag.Spline OrElse
                            prType75 = 0 OrElse
                            Gm(pidx).c1(k) <> Gm(prType75).c1(k) Then
                            SprDatMod.SetValue(j, 6 + k, Gm(pidx).c1(k))
                        End If
                    Next

                    For k As Integer = 0 To 2
                        If vFlag.Spline OrElse
                            prRad = 0 OrElse
                            Gm(pidx).sVe1(k) <> Gm(prRad).sVe1(k) Then
                            SprDatMod.SetValue(j, 9 + k, Gm(pidx).sVe1(k))
                        End If
                    Next

                    For k As Integer = 0 To Gm(pidx).c1.Length - 1
                        If vFlag.Spline OrElse
                            prType75 = 0 OrElse
                            Gm(pidx).c2(k) <> Gm(prType75).c2(k) Then
                            ' c2 entries take columns 12 onward, compared element by element with
                            ' the same prType75 row.
                            SprDatMod.SetValue(j, 12 + k, Gm(pidx).c2(k))
                        End If
                    Next

                    For k As Integer = 0 To 2
                        If vFlag.Spline OrElse
                            prRad = 0 OrElse
                            Gm(pidx).sVe2(k) <> Gm(prRad).sVe2(k) Then
                            SprDatMod.SetValue(j, 15 + k, Gm(pidx).sVe2(k))
                        End If
                    Next

                    ' Updating prRad lets a following 65 row compare its center and middle
                    ' coordinates with this 75 row.
                    prRad = pidx
                    prType75 = pidx

                Case 76         '(ｶｰﾌﾞによる)曲線表現

                    ' Type 76 always writes t1 and t2, and blanks Fact against prSpl, shared with
                    ' type 66.
                    SprDatMod.SetValue(j, 3, Gm(pidx).t1)

                    SprDatMod.SetValue(j, 4, Gm(pidx).t2)

                    If vFlag.Spline OrElse
                        prSpl = 0 OrElse
                        Gm(pidx).Fact <> Gm(prSpl).Fact Then
                        SprDatMod.SetValue(j, 5, Gm(pidx).Fact)
                    End If

                    For k As Integer = 0 To Gm(pidx).c1.Length - 1
                        If vFlag.Spline OrElse
                            prCrv = 0 OrElse
                            Gm(pidx).c1(k) <> Gm(prCrv).c1(k) Then
                            ' c1 goes to columns 6 onward and c2 to columns 9 onward, both blanked
                            ' against the last type-76 row.
                            SprDatMod.SetValue(j, 6 + k, Gm(pidx).c1(k))
                        End If
                    Next

                    For k As Integer = 0 To Gm(pidx).c2.Length - 1
                        If vFlag.Spline OrElse
                            prCrv = 0 OrElse
                            Gm(pidx).c2(k) <> Gm(prCrv).c2(k) Then
                            SprDatMod.SetValue(j, 9 + k, Gm(pidx).c2(k))
                        End If
                    Next

                    'ADD START 2000.11.15 -------------------------------------
                    prSpl = pidx
                    ' prSpl and prCrv both move, so later 66 and 76 rows compare Fact with this
                    ' row.
                    prCrv = pidx

                    '(ｶｰﾌﾞによる)曲線表現
                    'ADD E N D  2000.11.15 -------------------------------------

                End Select


                '法線ベクトル
                If vFlag.Line OrElse
                    j = 0 OrElse
                    Gm(pidx).dv <> Gm(prdv).dv Then
                    ' The trailing four columns are governed by vFlag.Line, not vFlag.Spline, and
                    ' are compared with the previous row of any type.
                    SprDatMod.SetValue(j, rmaxl - 4, Gm(pidx).dv)
                End If

                '重心座標
                If vFlag.Line OrElse
                    j = 0 OrElse
                    Gm(pidx).x <> Gm(prdv).x Then
                    SprDatMod.SetValue(j, rmaxl - 3, Gm(pidx).x)
                End If

                If vFlag.Line OrElse
                    j = 0 OrElse
                    Gm(pidx).y <> Gm(prdv).y Then
                    SprDatMod.SetValue(j, rmaxl - 2, Gm(pidx).y)
                End If

                If vFlag.Line OrElse
                    j = 0 OrElse
                    Gm(pidx).z <> Gm(prdv).z Then
                    SprDatMod.SetValue(j, rmaxl - 1, Gm(pidx).z)
                End If

                ' prdv is updated for every written row, unlike the group trackers, which move
                ' only for their own types.
                prdv = pidx
                'データ書き込みループ終了----------

            Next i

            ' SprObj is a ByVal parameter, so this clears only the local reference, not the
            ' caller's object.
            SprObj = Nothing

            ' An empty string means every kept element was written and passed its format check.
            Return ""

        Catch ex As Exception

            ' Any exception, including one from a late-bound call, is turned into a message with
            ' the text and stack trace on separate lines instead of being thrown.
            Return "｢スプライン｣シートの表示中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace

        End Try

    End Function

    ''' <summary>
    ''' ｢カーブ編集｣シートへのデータ表示
    ''' </summary>
    ''' <param name="SprObj">｢Spread｣オブジェクト</param>
    ''' <returns>empty 成功 / empty以外 失敗(エラーメッセージ)</returns>
    Public Function SprSetEditCurve(ByVal SprObj As Object) As String

        ' Same walk as the spline sheet, but every column here is at a fixed index, and each group
        ' of columns is written only for the types that use it.
        Try

            Dim buf As String = "" ' テキストバッファ
            Dim i As Integer ' ループカウンタ
            Dim pidx As Integer ' 現在の配列インデックス
            Dim j As Integer ' 行位置
            ' prRow follows every written row, while the other trackers move only for the types
            ' listed at the end of the loop, and 0 means none yet.
            Dim prRow As Integer = 0 '一つ前の行の配列インデックス
            Dim prRad As Integer = 0 '一つ前の半径
            Dim prLeng As Integer = 0 '一つ前の距離
            Dim prTrim As Integer = 0 '一つ前のｼｪｲﾌﾟﾄﾘﾑ情報
            Dim prDv As Integer = 0 '一つ前の法線ベクトル・重心座標
            Dim SprDatMod As FarPoint.Win.Spread.Model.DefaultSheetDataModel

            ' The sheet is found by name, and its whole data area is cleared before rows are
            ' written.
            SprObj.ActiveSheetIndex = GetSheetIndex(SprObj, "カーブ編集")

            SprDatMod = SprObj.ActiveSheet.Models.Data

            '図形要素数をクリアする()
            SprDatMod.ClearData(0,
                                0,
                                SprObj.ActiveSheet.RowCount,
                                SprObj.ActiveSheet.ColumnCount)

            ' j starts at -1 and increases only for kept elements, so rows begin at 0 with no
            ' gaps.
            j = -1
            For i = 1 To MAX_INDEX

                If InIdx(i).Gm = 0 Then Continue For
                pidx = InIdx(i).Gm

                ' iType 140 to 155 inclusive is kept. Types 146 to 149 pass this test but match no
                ' later case, so they get only iType, id, t1 and t2.
                If Gm(pidx).iType < 140 OrElse
                    155 < Gm(pidx).iType Then Continue For

                j = j + 1

                '===行No.


                'データ書き込みループ開始----------

                '単位系
                SprDatMod.SetValue(j, 0, Gm(pidx).iType)

                'データの正当性をチェックする
                buf = SprFormatEditCurve(SprObj, j)

                ' A non-empty format result returns at once, leaving earlier rows in place and no
                ' more rows written.
                If buf.Length <> 0 Then Return buf

                'ID
                SprDatMod.SetValue(j, 1, Gm(pidx).id)

                '元形状(は外;半径,は内;半角)
                Select Case Gm(pidx).iType
                    ' pid is shown only for 143 to 145 and 153 to 155, and it is compared with the
                    ' previous row of any type. For example, in 143 (pid 5), then 140, then 143
                    ' (pid 5), the second 143 compares with the 140 row.
                    Case 143 To 145, 153 To 155
                    If vFlag.EditCurve OrElse
                        j = 0 OrElse
                        Gm(pidx).pid <> Gm(prRow).pid Then
                        SprDatMod.SetValue(j, 2, Gm(pidx).pid)
                    End If
                End Select

                ' t1 is written for every kept type, with no blanking.
                SprDatMod.SetValue(j, 3, Gm(pidx).t1)

                Select Case Gm(pidx).iType
                    ' Types 141, 145, 151 and 155 leave column 4 empty, and every other kept type
                    ' writes t2 there.
                    Case 141, 145, 151, 155
                        '処理無し
                    Case Else
                        SprDatMod.SetValue(j, 4, Gm(pidx).t2)
                End Select

                Select Case Gm(pidx).iType
                    Case 140 To 145

                        ' Types 140 to 145 put p1 in column 5. Types 150 to 155 instead put the
                        ' first three c1 entries in columns 8 to 10.
                        SprDatMod.SetValue(j, 5, Gm(pidx).p1)

                    Case 150 To 155

                        For k As Integer = 0 To 2
                            SprDatMod.SetValue(j, 8 + k, Gm(pidx).c1(k))
                        Next

                End Select

                Select Case Gm(pidx).iType
                    Case 143, 153
                        '半径
                        '==追加rbv==
                        If vFlag.EditCurve OrElse
                            prRad = 0 OrElse
                            Gm(pidx).Rad <> Gm(prRad).Rad Then
                            ' Column 6 holds Rad for 143 and 153 but Leng for 144 and 154, so what
                            ' the column means depends on the row's type.
                            SprDatMod.SetValue(j, 6, Gm(pidx).Rad)
                        End If
                        '==追加rbv==
                    Case 144, 154
                        '距離１,2
                        If vFlag.EditCurve OrElse
                            prLeng = 0 OrElse
                            Gm(pidx).Leng <> Gm(prLeng).Leng Then
                            ' Leng and Leng2 are blanked separately against the last 144 or 154
                            ' row, so one can show while the other stays empty.
                            SprDatMod.SetValue(j, 6, Gm(pidx).Leng)
                        End If
                        If vFlag.EditCurve OrElse
                            prLeng = 0 OrElse
                            Gm(pidx).Leng2 <> Gm(prLeng).Leng2 Then
                            SprDatMod.SetValue(j, 7, Gm(pidx).Leng2)
                        End If
                End Select

                Select Case Gm(pidx).iType
                    Case 142 To 145, 152 To 155
                        '==追加dxb==
                        'シェイプトリム情報
                        If vFlag.EditCurve OrElse
                            prTrim = 0 OrElse
                            Gm(pidx).iTrim <> Gm(prTrim).iTrim Then
                            ' iTrim goes to column 11 for 142 to 145 and 152 to 155, compared with
                            ' the last row of those types.
                            SprDatMod.SetValue(j, 11, Gm(pidx).iTrim)
                        End If
                        '==追加dxb==
                End Select


                Select Case Gm(pidx).iType
                    Case 143 To 145, 153 To 155
                        '法線ベクトル
                        If vFlag.EditCurve OrElse
                            prDv = 0 OrElse
                            Gm(pidx).dv <> Gm(prDv).dv Then
                            ' dv, x, y and z go to columns 12 to 15, only for the types that also
                            ' show pid.
                            SprDatMod.SetValue(j, 12, Gm(pidx).dv)
                        End If

                        '重心座標
                        If vFlag.EditCurve OrElse
                            prDv = 0 OrElse
                            Gm(pidx).x <> Gm(prDv).x Then
                            SprDatMod.SetValue(j, 13, Gm(pidx).x)
                        End If

                        If vFlag.EditCurve OrElse
                            prDv = 0 OrElse
                            Gm(pidx).y <> Gm(prDv).y Then
                            SprDatMod.SetValue(j, 14, Gm(pidx).y)
                        End If
                        If vFlag.EditCurve OrElse
                            prDv = 0 OrElse
                            Gm(pidx).z <> Gm(prDv).z Then
                            SprDatMod.SetValue(j, 15, Gm(pidx).z)
                        End If
                End Select


                'ADD START 2000.11.15 -------------------------------------
                prRow = pidx

                '2004-04-01
                Select Case Gm(pidx).iType
                    ' Trackers move only for the types that write the matching columns, so rows of
                    ' 140, 141, 150, 151 and 146 to 149 never break a blanking chain.
                    Case 142, 152
                        prTrim = pidx
                    Case 143, 153
                        prRad = pidx
                        prTrim = pidx
                        prDv = pidx
                    Case 144, 154
                        prLeng = pidx
                        prTrim = pidx
                        prDv = pidx
                    Case 145, 155
                        prTrim = pidx
                        prDv = pidx
                End Select
                'END 2004-04-01

                'ADD E N D  2000.11.15 -------------------------------------

                'データ書き込みループ終了----------

            Next i

            ' Clearing the ByVal parameter affects only this local reference.
            SprObj = Nothing

            ' An empty string tells the caller the sheet was filled fully.
            Return ""

        Catch ex As Exception

            ' Any exception is returned as text naming this sheet, followed by the exception
            ' message and stack trace.
            Return "｢カーブ編集｣シートの表示中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace

        End Try

    End Function

End Module
