' Both functions rebuild one sheet of the Spread control from the shared shape records in Gm,
' visiting them in InIdx order and writing one row per record whose iType falls in that sheet's
' range: 20–39 for the curve sheet, 40–59 for the circle sheet. Each row holds, in fixed columns,
' the type, the id, the parent id, type-specific coordinates or centres, a size, and the base
' point, and the row is formatted by SprFormatCurve or SprFormatCircle before the values are
' filled. Unless vFlag.Curve or vFlag.Circle is True, a value is left blank when it equals the
' same value on the last row that showed it. Local "previous Gm index" variables track that last
' row, so no state survives between calls. Each function returns an empty string on success and a
' message otherwise.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread.Model
Partial Module MdSprSet

    '################################################################################
    'シートへの表示（｢カーブ｣シート）
    '
    '形式：Public Function SprSetCurve(ByVal SprObj As Object) As String
    '戻値：エラーメッセージ (空=正常終了)
    '################################################################################
    Public Function SprSetCurve(ByVal SprObj As Object) As String

        ' The Try covers the whole fill, so any exception (for example a failed DirectCast of the
        ' data model) reaches the Catch and comes back as a message instead of being raised to the
        ' caller.
        Try
            ''''''''''''''''''''''''''''''''''''''''
            '定義  
            ''''''''''''''''''''''''''''''''''''''''
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '変数
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            Dim ErrMsg As String = ""                   'ｴﾗｰﾒｯｾｰｼﾞ
            ' Ln starts at -1 so that the first matching record's increment lands on row 0. If
            ' nothing matches it stays -1 and the cleared sheet is left empty.
            Dim Ln As Integer = -1                      '行ｶｳﾝﾀ
            Dim V1 As Double                            'ｻｲﾄﾞ1
            Dim V2 As Double                            'ｻｲﾄﾞ2
            Dim V3 As Double                            'ｻｲﾄﾞ3
            Dim P1 As Double                            'ﾎﾟｲﾝﾄ1
            Dim P2 As Double                            'ﾎﾟｲﾝﾄ2
            Dim P3 As Double                            'ﾎﾟｲﾝﾄ3
            Dim Ids As Integer                          'ﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ
            ' PIds is the Gm index of the last written row of any curve type. 0 means no row yet,
            ' because InIdx entries whose Gm is 0 are skipped, so no written row can have Gm index
            ' 0.
            Dim PIds As Integer                         '前回のﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ(親・補助線)
            ' PIdsX is set by types 20–25, and the next such row compares its p1 and p2 (columns 3
            ' and 4) against it.
            Dim PIdsX As Integer                        '前回のﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ(XY座標)
            ' PIdsY is set only by types 20 and 21 and is used only for the p3 comparison in
            ' column 5.
            Dim PIdsY As Integer                        '前回のﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ(Z座標)
            ' PIdsR is set by types 30–35 and guards centre 1 and centre 2 (columns 6–11).
            Dim PIdsR As Integer                        '前回のﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ(中心1・2)
            ' PIdsC is set only by types 30 and 31 and guards centre 3 (columns 12–14).
            Dim PIdsC As Integer                        '前回のﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ(中心3)
            ' In the code, PIdsP is set by types 23, 24, 33 and 34 and is compared on Ang.
            Dim PIdsP As Integer                        '前回のﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ(角度)
            ' In the code, PIdsA is set by types 22 and 32 and is compared on Rad.
            Dim PIdsA As Integer                        '前回のﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ(半径)
            ' PIdsL is set by types 25 and 35 and is compared on Leng.
            Dim PIdsL As Integer                        '前回のﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ(長さ)
            Dim HMsg As String = ""                     '見出しﾒｯｾｰｼﾞ
            Dim WCnt As Integer                         'ｶｳﾝﾀ
            ' With Option Strict Off, members reached through SprObj (declared Object) are
            ' resolved late at run time, so SprObj must expose ActiveSheetIndex and ActiveSheet at
            ' run time.
            With SprObj '2022/03/31 X = 0.0# --> If 文直前へ移動
                Dim X As Double                             'X座標
                Dim Y As Double                             'Y座標
                Dim Z As Double                             'X座標
                Dim C1(2) As Double                         '中心1
                Dim C2(2) As Double                         '中心2
                Dim C3(2) As Double                         '中心3
                Dim RepCnt As Integer                       '繰返し数
                Dim RepDis1 As Double                       '繰返し間隔1
                Dim RepDis2 As Double                       '繰返し間隔2
                Dim RepAng As Double                        '繰返し角度
                Dim RotAxs As Integer                       '軸
                Dim RotAng As Double                        '角度
                Dim ModelLine As ModelLine                  'ﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ作成用
                Dim ModelLine_Rad As ModelLine              '半径用ﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ作成用
                Dim ModelLine_Ang As ModelLine              '角度用ﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ作成用
                Dim ModelLine_Leng As ModelLine             '長さ用ﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ作成用

                ' iGmIndex keeps the current record's Gm index so it can be stored into the
                ' trackers once the row is complete.
                Dim iGmIndex As Integer                     'Gmインデックス

                '2022/03/31 Addend -->
                X = 0.0#
                '2022/03/31 Addend <--
                ''''''''''''''''''''''''''''''''''''''''
                'ｼｰﾄｱｸﾃｨﾌﾞ
                ''''''''''''''''''''''''''''''''''''''''
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "カーブ")
                ''''''''''''''''''''''''''''''''''''''''
                'ｸﾘｱ
                ''''''''''''''''''''''''''''''''''''''''
                Dim ds As DefaultSheetDataModel = DirectCast(.ActiveSheet.Models.Data, DefaultSheetDataModel)
                ' Every cell of the active sheet is cleared over its full row and column count, so
                ' rows from an earlier, longer fill do not survive; the loop then writes from row
                ' 0.
                ds.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)
                ''''''''''''''''''''''''''''''''''''''''
                'ｲﾝﾃﾞｯｸｽを順に処理
                ''''''''''''''''''''''''''''''''''''''''
                '中でのﾓｰﾄﾞﾚｽの時、読み飛ばす(行インクリメントしない)
                '形状でない時、読み飛ばす(行インクリメントしない)
                For Idx = 1 To MAX_INDEX
                    ' An InIdx entry with Gm = 0 has no shape record and is skipped without using
                    ' a row.
                    If InIdx(Idx).Gm <> 0 Then
                        iGmIndex = InIdx(Idx).Gm
                        With Gm(iGmIndex)
                            ' Records outside iType 20–39 are skipped without advancing Ln, so the
                            ' written rows stay contiguous.
                            If .iType >= 20 AndAlso .iType < 40 Then
                                ''''''''''''''''''''''''''''''''''''''''
                                '行設定
                                ''''''''''''''''''''''''''''''''''''''''
                                Ln += 1
                                ' Each row is filled in this order: type, formatting, id, parent,
                                ' geometry, size, base point.
                                ds.SetValue(Ln, 0, .iType)
                                ''''''''''''''''''''''''''''''''''''''''
                                '書式設定
                                ''''''''''''''''''''''''''''''''''''''''
                                HMsg = MdSprChange.SprFormatCurve(SprObj, Ln)
                                ' A non-empty message from the formatter stops the fill at once
                                ' and is returned. Rows already written stay on the sheet, and
                                ' later records are not shown.
                                If HMsg.Length <> 0 Then
                                    SprSetCurve = HMsg
                                    Exit Function
                                End If
                                ''''''''''''''''''''''''''''''''''''''''
                                'モデルインデックス
                                ''''''''''''''''''''''''''''''''''''''''
                                ds.SetValue(Ln, 1, .id)
                                ''''''''''''''''''''''''''''''''''''''''
                                '親インデックス
                                ''''''''''''''''''''''''''''''''''''''''
                                If vFlag.Curve = True OrElse Ln = 0 OrElse .pid <> Gm(PIds).pid Then
                                    ' The parent id shows on the first row and whenever it differs
                                    ' from the previous row's, whatever that row's type. Because
                                    ' OrElse short-circuits and Ln = 0 is tested first, the first
                                    ' row never reads Gm(PIds).
                                    ds.SetValue(Ln, 2, .pid)
                                End If
                                ''''''''''''''''''''''''''''''''''''''''
                                Select Case .iType
                                    ' Types 20–25 carry a point, with p1 and p2 compared against
                                    ' the last row of types 20–25. Example: a type-20 row with p1
                                    ' = 10 followed by a type-22 row with p1 = 10 leaves column 3
                                    ' blank on the second row.
                                    Case 20 To 25
                                        'XY座標
                                        '採用元X座標
                                        If vFlag.Curve = True OrElse PIdsX = 0 OrElse .p1 <> Gm(PIdsX).p1 Then
                                            ds.SetValue(Ln, 3, .p1)
                                        End If
                                        '採用元Y座標
                                        If vFlag.Curve = True OrElse PIdsX = 0 OrElse .p2 <> Gm(PIdsX).p2 Then
                                            ds.SetValue(Ln, 4, .p2)
                                        End If
                                        '前回のﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ
                                        PIdsX = iGmIndex
                                        Select Case .iType
                                            ' Only types 20 and 21 put p3 in column 5, because
                                            ' types 22–25 use column 5 for their size.
                                            Case 20, 21
                                                '採用元Z座標
                                                If vFlag.Curve = True OrElse PIdsY = 0 OrElse .p3 <> Gm(PIdsY).p3 Then
                                                    ' p3 is compared with the last type-20/21 row rather
                                                    ' than with PIdsX, so a type-22 to 25 row in between
                                                    ' does not disturb it.
                                                    ds.SetValue(Ln, 5, .p3)
                                                End If
                                        End Select
                                    ' Types 30–35 carry centres, and each coordinate is compared
                                    ' on its own against the last row of types 30–35. Example: a
                                    ' previous c1 of (0, 0, 5) and a current c1 of (0, 0, 7) put
                                    ' only 7 in column 8.
                                    Case 30 To 35
                                        '中心
                                        '1
                                        For I = 0 To 2
                                            If vFlag.Curve = True OrElse PIdsR = 0 OrElse .c1(I) <> Gm(PIdsR).c1(I) Then
                                                ds.SetValue(Ln, 6 + I, .c1(I))
                                            End If
                                        Next I
                                        '2
                                        For I = 0 To 2
                                            If vFlag.Curve = True OrElse PIdsR = 0 OrElse .c2(I) <> Gm(PIdsR).c2(I) Then
                                                ds.SetValue(Ln, 9 + I, .c2(I))
                                            End If
                                        Next I
                                        Select Case .iType
                                            ' Only types 30 and 31 have a third centre, written to
                                            ' columns 12–14 and compared against the last
                                            ' type-30/31 row.
                                            Case 30, 31
                                                '3
                                                For I = 0 To 2
                                                    If vFlag.Curve = True OrElse PIdsC = 0 OrElse .c3(I) <> Gm(PIdsC).c3(I) Then
                                                        ds.SetValue(Ln, 12 + I, .c3(I))
                                                    End If
                                                Next I
                                        End Select
                                End Select
                                ''''''''''''''''''''''''''''''''''''''''
                                'サイズ
                                ''''''''''''''''''''''''''''''''''''''''
                                Select Case .iType
                                    ' Column 5 holds one kind of size per type, and each kind is
                                    ' compared only with the last row holding the same kind, so a
                                    ' radius row looks past any angle rows between. Types 26–29
                                    ' and 36–39 get no geometry or size cells.
                                    Case 22, 32
                                        If vFlag.Curve = True OrElse PIdsA = 0 OrElse .Rad <> Gm(PIdsA).Rad Then
                                            ds.SetValue(Ln, 5, .Rad)
                                        End If
                                    Case 23, 24, 33, 34
                                        If vFlag.Curve = True OrElse PIdsP = 0 OrElse .Ang <> Gm(PIdsP).Ang Then
                                            ds.SetValue(Ln, 5, .Ang)
                                        End If
                                    Case 25, 35
                                        If vFlag.Curve = True OrElse PIdsL = 0 OrElse .Leng <> Gm(PIdsL).Leng Then
                                            ds.SetValue(Ln, 5, .Leng)
                                        End If
                                End Select
                                ''''''''''''''''''''''''''''''''''''''''
                                '基点
                                ''''''''''''''''''''''''''''''''''''''''
                                '補助線
                                If vFlag.Curve = True OrElse PIds = 0 OrElse .dv <> Gm(PIds).dv Then
                                    ' The base point (dv, x, y, z in columns 15–18) is written for
                                    ' every type and compared with the immediately preceding row
                                    ' on this sheet.
                                    ds.SetValue(Ln, 15, .dv)
                                End If
                                If vFlag.Curve = True OrElse PIds = 0 OrElse .x <> Gm(PIds).x Then
                                    ds.SetValue(Ln, 16, .x)
                                End If
                                If vFlag.Curve = True OrElse PIds = 0 OrElse .y <> Gm(PIds).y Then
                                    ds.SetValue(Ln, 17, .y)
                                End If
                                If vFlag.Curve = True OrElse PIds = 0 OrElse .z <> Gm(PIds).z Then
                                    ds.SetValue(Ln, 18, .z)
                                End If
                                ' The trackers are updated only after all cells of the row are
                                ' written, because every comparison above must see the previous
                                ' row, not this one.
                                PIds = iGmIndex
                                Select Case .iType
                                    ' Each tracker moves only on the types that write the value it
                                    ' guards, so it keeps pointing at the last row that actually
                                    ' showed that value.
                                    Case 20 To 21
                                        PIdsY = iGmIndex
                                        PIdsX = iGmIndex
                                    Case 22 To 25
                                        PIdsX = iGmIndex
                                    Case 30 To 31
                                        PIdsC = iGmIndex
                                        PIdsR = iGmIndex
                                    Case 32 To 35
                                        PIdsR = iGmIndex
                                End Select
                                ' The size trackers follow the same rule: PIdsA for radius types,
                                ' PIdsP for angle types, and PIdsL for length types.
                                Select Case .iType
                                    Case 22, 32
                                        PIdsA = iGmIndex
                                    Case 23, 24, 33, 34
                                        PIdsP = iGmIndex
                                    Case 25, 35
                                        PIdsL = iGmIndex
                                End Select
                            End If
                        End With
                    End If
                Next Idx
            End With
            ' Reaching here means every InIdx entry was visited; the empty string tells the caller
            ' the fill succeeded.
            SprSetCurve = ""
            Exit Function
        Catch ex As Exception
            ' The fixed text, the exception message and the stack trace are joined with line
            ' feeds. Rows written before the failure remain on the sheet.
            SprSetCurve = "｢カーブ｣シートの表示中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    '################################################################################
    'シートへの表示（｢サークル｣シート）
    '
    '形式：Public Function SprSetCircle(ByVal SprObj As Object) As String
    '戻値：エラーメッセージ (空=正常終了)
    '################################################################################
    Public Function SprSetCircle(ByVal SprObj As Object) As String

        ' The same Try structure is used as in SprSetCurve: every exception becomes a returned
        ' message.
        Try
            ''''''''''''''''''''''''''''''''''''''''
            '定義  
            ''''''''''''''''''''''''''''''''''''''''
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '変数
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            Dim ErrMsg As String = ""                   'ｴﾗｰﾒｯｾｰｼﾞ
            ' Ln starts at -1 so the first matching record lands on row 0.
            Dim Ln As Integer = -1                      '行ｶｳﾝﾀ
            Dim V1 As Double                            'ｻｲﾄﾞ1
            Dim V2 As Double                            'ｻｲﾄﾞ2
            Dim V3 As Double                            'ｻｲﾄﾞ3
            Dim P1 As Double                            'ﾎﾟｲﾝﾄ1
            Dim P2 As Double                            'ﾎﾟｲﾝﾄ2
            Dim P3 As Double                            'ﾎﾟｲﾝﾄ3
            Dim Ids As Integer                          'ﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ
            ' PIds is the last written row of any circle type and guards the parent id and the
            ' base point; 0 means no row yet.
            Dim PIds As Integer                         '前回のﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ
            ' PIdsX is set by types 40–46 and guards p1 in column 3.
            Dim PIdsX As Integer                        '前回のﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ
            ' PIdsD is set by types 40, 41, 42 and 45 and guards p2 in column 4.
            Dim PIdsD As Integer                        '前回のﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ
            ' PIdsT is set by types 47 and 48 and guards t1 in column 3.
            Dim PIdsT As Integer                        '前回のﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ
            ' PIdsR is set by types 50–56 and guards c1 in columns 6–8.
            Dim PIdsR As Integer                        '前回のﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ
            ' PIdsC is set only by type 40 and guards p3 in column 5.
            Dim PIdsC As Integer                        '前回のﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ
            ' PIdsA is set by types 46, 47 and 56 and guards t2 in column 4.
            Dim PIdsA As Integer                        '前回のﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ
            ' PIdsG is set by types 43 and 53 and guards Dia in column 5.
            Dim PIdsG As Integer                        '前回のﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ
            ' PIdsE is set by types 50, 51, 52 and 55 and guards c2 in columns 9–11.
            Dim PIdsE As Integer                        '前回のﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ
            ' PIdsO is set only by type 50 and guards c3 in columns 12–14.
            Dim PIdsO As Integer                        '前回のﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ
            ' PIdsS is set by types 44, 45, 47, 48, 54 and 55 and guards Rad in column 5.
            Dim PIdsS As Integer                        '前回のﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ
            Dim HMsg As String = ""                     '見出しﾒｯｾｰｼﾞ
            Dim WCnt As Integer                         'ｶｳﾝﾀ
            With SprObj
                Dim X As Double                             'X座標
                Dim Y As Double                             'Y座標
                Dim Z As Double                             'X座標
                Dim C1(2) As Double                         '中心1
                Dim C2(2) As Double                         '中心2
                Dim C3(2) As Double                         '中心3
                Dim RepCnt As Integer                       '繰返し数
                Dim RepDis1 As Double                       '繰返し間隔1
                Dim RepDis2 As Double                       '繰返し間隔2
                Dim RepAng As Double                        '繰返し角度
                Dim RotAxs As Integer                       '軸
                Dim RotAng As Double                        '角度
                Dim ModelLine As ModelLine                  'ﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ作成用
                Dim ModelLine_Circle As ModelLine           '円用ﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ作成用
                Dim ModelLine_Rad As ModelLine              '半径用ﾓﾃﾞﾙｲﾝﾃﾞｯｸｽ作成用

                Dim iGmIndex As Integer                     'Gmインデックス

                ''''''''''''''''''''''''''''''''''''''''
                'ｼｰﾄｱｸﾃｨﾌﾞ
                ''''''''''''''''''''''''''''''''''''''''
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "サークル")
                ''''''''''''''''''''''''''''''''''''''''
                'ｸﾘｱ
                ''''''''''''''''''''''''''''''''''''''''
                Dim ds As DefaultSheetDataModel = DirectCast(.ActiveSheet.Models.Data, DefaultSheetDataModel)
                ' The whole active sheet is cleared first, so only rows from this call remain.
                ds.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)
                ''''''''''''''''''''''''''''''''''''''''
                'ｲﾝﾃﾞｯｸｽを順に処理
                ''''''''''''''''''''''''''''''''''''''''
                '中でのﾓｰﾄﾞﾚｽの時、読み飛ばす(行インクリメントしない)
                '形状でない時、読み飛ばす(行インクリメントしない)
                For Idx = 1 To MAX_INDEX
                    ' Entries without a Gm record are skipped without using a row.
                    If InIdx(Idx).Gm <> 0 Then
                        iGmIndex = InIdx(Idx).Gm
                        With Gm(iGmIndex)
                            ' Only iType 40–59 belongs here; skipped records do not advance Ln.
                            If .iType >= 40 AndAlso .iType < 60 Then
                                ''''''''''''''''''''''''''''''''''''''''
                                '行設定
                                ''''''''''''''''''''''''''''''''''''''''
                                Ln += 1
                                ds.SetValue(Ln, 0, .iType)
                                ''''''''''''''''''''''''''''''''''''''''
                                '書式設定
                                ''''''''''''''''''''''''''''''''''''''''
                                HMsg = MdSprChange.SprFormatCircle(SprObj, Ln)
                                ' A formatter message ends the fill at once, leaving earlier rows
                                ' in place.
                                If HMsg.Length <> 0 Then
                                    SprSetCircle = HMsg
                                    Exit Function
                                End If
                                ''''''''''''''''''''''''''''''''''''''''
                                'モデルインデックス
                                ''''''''''''''''''''''''''''''''''''''''
                                ds.SetValue(Ln, 1, .id)
                                ''''''''''''''''''''''''''''''''''''''''
                                '親インデックス
                                ''''''''''''''''''''''''''''''''''''''''
                                If vFlag.Circle = True OrElse Ln = 0 OrElse .pid <> Gm(PIds).pid Then
                                    ' The parent id shows on the first row and whenever it changes
                                    ' from the previous row; short-circuiting keeps Gm(PIds)
                                    ' unread on row 0.
                                    ds.SetValue(Ln, 2, .pid)
                                End If
                                ''''''''''''''''''''''''''''''''''''''''
                                Select Case .iType
                                    ' For types 40–48, column 3 holds p1 for 40–46 and t1 for
                                    ' 47–48. Each value has its own tracker, so a t1 is never
                                    ' compared with a p1.
                                    Case 40 To 48        '円
                                        Select Case .iType
                                            Case 40 To 46
                                                'XY座標
                                                '採用元X座標
                                                If vFlag.Circle = True OrElse PIdsX = 0 OrElse .p1 <> Gm(PIdsX).p1 Then
                                                    ds.SetValue(Ln, 3, .p1)
                                                End If
                                            Case 47 To 48
                                                'T座標
                                                If vFlag.Circle = True OrElse PIdsT = 0 OrElse .t1 <> Gm(PIdsT).t1 Then
                                                    ds.SetValue(Ln, 3, .t1)
                                                End If
                                        End Select
                                        Select Case .iType
                                            ' Column 4 gets p2 for types 40–42 and 45, and t2 for
                                            ' types 46 and 47; types 43, 44 and 48 leave it empty
                                            ' here.
                                            Case 40 To 42, 45
                                                '採用元Y座標
                                                If vFlag.Circle = True OrElse PIdsD = 0 OrElse .p2 <> Gm(PIdsD).p2 Then
                                                    ds.SetValue(Ln, 4, .p2)
                                                End If
                                            Case 46 To 47
                                                'A座標
                                                If vFlag.Circle = True OrElse PIdsA = 0 OrElse .t2 <> Gm(PIdsA).t2 Then
                                                    ds.SetValue(Ln, 4, .t2)
                                                End If
                                        End Select
                                        Select Case .iType
                                            ' Only type 40 writes p3 to column 5, because types
                                            ' 43–45, 47 and 48 fill column 5 with a size below.
                                            Case 40
                                                '採用元Z座標
                                                If vFlag.Circle = True OrElse PIdsC = 0 OrElse .p3 <> Gm(PIdsC).p3 Then
                                                    ds.SetValue(Ln, 5, .p3)
                                                End If
                                        End Select
                                    ' Arc types 50–56 all write c1, and each coordinate is
                                    ' compared against the last row of types 50–56.
                                    Case 50 To 56  '円弧
                                        Select Case .iType
                                            Case 50 To 56
                                                '中心
                                                '1
                                                For I = 0 To 2
                                                    If vFlag.Circle = True OrElse PIdsR = 0 OrElse .c1(I) <> Gm(PIdsR).c1(I) Then
                                                        ds.SetValue(Ln, 6 + I, .c1(I))
                                                    End If
                                                Next I
                                        End Select
                                        Select Case .iType
                                            ' c2 is written only for types 50–52 and 55 and is
                                            ' compared against PIdsE. Example: a type-51 row with
                                            ' c2 of (1, 2, 3), then a type-53 row, then a type-52
                                            ' row with c2 of (1, 2, 4): only column 11 shows 4 on
                                            ' the type-52 row.
                                            Case 50 To 52, 55
                                                '2
                                                For I = 0 To 2
                                                    If vFlag.Circle = True OrElse PIdsE = 0 OrElse .c2(I) <> Gm(PIdsE).c2(I) Then
                                                        ds.SetValue(Ln, 9 + I, .c2(I))
                                                    End If
                                                Next I
                                        End Select
                                        Select Case .iType
                                            ' Only type 50 has a third centre, compared against
                                            ' the last type-50 row.
                                            Case 50
                                                '3
                                                For I = 0 To 2
                                                    If vFlag.Circle = True OrElse PIdsO = 0 OrElse .c3(I) <> Gm(PIdsO).c3(I) Then
                                                        ds.SetValue(Ln, 12 + I, .c3(I))
                                                    End If
                                                Next I
                                        End Select
                                End Select
                                ''''''''''''''''''''''''''''''''''''''''
                                'サイズ
                                ''''''''''''''''''''''''''''''''''''''''
                                Select Case .iType
                                    ' Diameter types 43 and 53 use PIdsG, and radius types use
                                    ' PIdsS, so types 45 and 47 fill both column 4 and column 5 on
                                    ' one row.
                                    Case 43, 53
                                        If vFlag.Circle = True OrElse PIdsG = 0 OrElse .Dia <> Gm(PIdsG).Dia Then
                                            ds.SetValue(Ln, 5, .Dia)
                                        End If
                                    Case 44, 45, 47, 48, 54, 55
                                        If vFlag.Circle = True OrElse PIdsS = 0 OrElse .Rad <> Gm(PIdsS).Rad Then
                                            ds.SetValue(Ln, 5, .Rad)
                                        End If
                                    ' Type 56 has no column-5 size; it writes t2 to column 4 and
                                    ' shares PIdsA with types 46 and 47, so its t2 is compared
                                    ' with whichever of those three came last.
                                    Case 56
                                        If vFlag.Circle = True OrElse PIdsA = 0 OrElse .t2 <> Gm(PIdsA).t2 Then
                                            ds.SetValue(Ln, 4, .t2)
                                        End If
                                End Select
                                ''''''''''''''''''''''''''''''''''''''''
                                '基点
                                ''''''''''''''''''''''''''''''''''''''''
                                '補助線
                                If vFlag.Circle = True OrElse PIds = 0 OrElse .dv <> Gm(PIds).dv Then
                                    ' The base point in columns 15–18 is written for every type
                                    ' and compared with the immediately preceding row.
                                    ds.SetValue(Ln, 15, .dv)
                                End If
                                If vFlag.Circle = True OrElse PIds = 0 OrElse .x <> Gm(PIds).x Then
                                    ds.SetValue(Ln, 16, .x)
                                End If
                                If vFlag.Circle = True OrElse PIds = 0 OrElse .y <> Gm(PIds).y Then
                                    ds.SetValue(Ln, 17, .y)
                                End If
                                If vFlag.Circle = True OrElse PIds = 0 OrElse .z <> Gm(PIds).z Then
                                    ds.SetValue(Ln, 18, .z)
                                End If
                                ' The trackers move only after the row is complete, so every
                                ' comparison above sees the previous row.
                                PIds = iGmIndex
                                ' Each type moves exactly the trackers for the values it wrote;
                                ' types 49 and 57–59 move only PIds.
                                Select Case .iType
                                    Case 40
                                        PIdsC = iGmIndex
                                        PIdsD = iGmIndex
                                        PIdsX = iGmIndex
                                    Case 41, 42, 45
                                        PIdsD = iGmIndex
                                        PIdsX = iGmIndex
                                    Case 43, 44
                                        PIdsX = iGmIndex
                                    Case 46
                                        PIdsX = iGmIndex
                                        PIdsA = iGmIndex
                                    Case 47
                                        PIdsA = iGmIndex
                                        PIdsT = iGmIndex
                                    Case 48
                                        PIdsT = iGmIndex
                                    Case 50
                                        PIdsO = iGmIndex
                                        PIdsE = iGmIndex
                                        PIdsR = iGmIndex
                                    Case 51, 52, 55
                                        PIdsE = iGmIndex
                                        PIdsR = iGmIndex
                                    Case 53, 54
                                        PIdsR = iGmIndex
                                    Case 56
                                        PIdsR = iGmIndex
                                        PIdsA = iGmIndex
                                End Select
                                ' The size trackers move only on rows that wrote Dia or Rad into
                                ' column 5.
                                Select Case .iType
                                    Case 43, 53
                                        PIdsG = iGmIndex
                                    Case 44, 45, 47, 48, 54, 55
                                        PIdsS = iGmIndex
                                End Select
                            End If
                        End With
                    End If
                Next Idx
            End With
            ' Every InIdx entry has been visited, and the empty string signals success.
            SprSetCircle = ""
            Exit Function
        Catch ex As Exception
            ' The message joins the fixed text, the exception message and the stack trace with
            ' line feeds.
            SprSetCircle = "｢サークル｣シートの表示中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
