' Fills three spreadsheet sheets, ｢ソリッド編集｣, ｢ソリッド分割｣ and ｢ID設定｣, from the shared Gm records, with
' one function per sheet. Each function walks InIdx from 1 to MAX_INDEX in order and writes one
' row for each record whose iType falls in that sheet's range. Each activates its sheet through
' GetSheetIndex and clears the whole data model. For each row it writes the type code and calls
' that sheet's format routine before filling the other cells. Local tracker indices remember the
' last record of related types, so that unless the sheet's vFlag switch is set, a value equal to
' the earlier one is left blank. Each function returns an empty string on success, the format
' routine's message if it reports one, or an error text with message and stack trace if an
' exception occurs.
Partial Module MdSprSet

    ''' <summary>
    '''  ｢ソリッド編集｣シートの表示
    ''' </summary>
    ''' <param name="SprObj"></param>
    ''' <returns></returns>
    ''' <remarks>2014/10/03　リース資産試算対応</remarks>
    Public Function SprSetEditSolid(ByVal SprObj As Object) As String
        ' Any exception is turned into a returned message rather than thrown, so callers must test
        ' the result for a non-empty string.
        Try
            Dim RtnCode As String
            Dim SprMod As FarPoint.Win.Spread.Model.DefaultSheetDataModel

            'スプレッドシート出力処理
            RtnCode = ""
            ' Starts at -1 so the first matching record lands on row 0; the row counter only
            ' advances for records that are actually shown.
            Dim DspRow As Integer = -1
            ' SprObj is typed Object, so the members used through this With block are resolved at
            ' run time and must exist on the passed spread control.
            With SprObj
                .ActiveSheetIndex = GetSheetIndex(SprObj, "ソリッド編集")
                SprMod = .ActiveSheet.Models.Data
                ' Clearing the whole sheet first matters because skipped cells are simply not
                ' written; without it, values from an earlier display would show through where a
                ' repeat is meant to be blank.
                SprMod.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)
                Dim TmpGmIdx As Integer
                Dim Col As Integer
                Dim gmWork As Integer ''20201008

                Dim TmpTolGmIdx As Integer = 0      '公差　ＤＢ行ＩＤＸ取得ワーク 2016/08/25
                Dim TmpRadGmIdx As Integer = 0      '半径　ＤＢ行ＩＤＸ取得ワーク 2016/08/25
                Dim TmpLengGmIdx As Integer = 0      '長さ　ＤＢ行ＩＤＸ取得ワーク 2022/04/25
                Dim TmpThicGmIdx As Integer = 0      '板厚　ＤＢ行ＩＤＸ取得ワーク 2022/04/25

                For Col = 1 To MAX_INDEX

                    If InIdx(Col).Gm <> 0 Then
                        '*プロパティ取得*
                        TmpGmIdx = InIdx(Col).Gm
                        With Gm(TmpGmIdx)

                            Select Case .iType
                                ' Records outside 180 to 190 are skipped without using a row, so
                                ' rows stay contiguous.
                                Case 180 To 190
                                    DspRow = DspRow + 1

                                    ' The type code goes into column 0 before the format routine
                                    ' runs for this row.
                                    SprMod.SetValue(DspRow, 0, .iType)
                                    RtnCode = SprFormatEditSolid(SprObj, DspRow)
                                    If RtnCode.Length Then GoTo PrfEnd

                                    SprMod.SetValue(DspRow, 1, .id)

                                    Select Case .iType
                                        Case 180
                                            ' Exit Select leaves only this inner Select, so the
                                            ' value cell stays empty while the rest of the row is
                                            ' still filled. Example: two type-180 records with Tol
                                            ' 0.5 each and vFlag.EditSolid False; the second row
                                            ' shows no tolerance. Records of other types in
                                            ' between do not reset the comparison.
                                            If Not vFlag.EditSolid AndAlso DspRow <> 0 AndAlso TmpTolGmIdx <> 0 AndAlso .Tol = Gm(TmpTolGmIdx).Tol Then Exit Select
                                            SprMod.SetValue(DspRow, 2, .Tol)

                                        Case 182
                                            If Not vFlag.EditSolid AndAlso DspRow <> 0 AndAlso TmpRadGmIdx <> 0 AndAlso .Rad = Gm(TmpRadGmIdx).Rad Then Exit Select
                                            SprMod.SetValue(DspRow, 2, .Rad)

                                        Case 183
                                            If Not vFlag.EditSolid AndAlso DspRow <> 0 AndAlso TmpLengGmIdx <> 0 AndAlso .Leng = Gm(TmpLengGmIdx).Leng Then Exit Select
                                            SprMod.SetValue(DspRow, 2, .Leng)

                                        Case 184
                                            If Not vFlag.EditSolid AndAlso DspRow <> 0 AndAlso TmpThicGmIdx <> 0 AndAlso .Thic = Gm(TmpThicGmIdx).Thic Then Exit Select
                                            SprMod.SetValue(DspRow, 2, .Thic)

                                    End Select

                                    ' Types 184 and 187 put p1 in column 3; types 188 and 189 put
                                    ' p1 and p2 in columns 3 and 4.
                                    Select Case .iType
                                        Case 184, 187
                                            SprMod.SetValue(DspRow, 3, .p1)
                                        Case 188, 189
                                            SprMod.SetValue(DspRow, 3, .p1)
                                            SprMod.SetValue(DspRow, 4, .p2)
                                    End Select
                                    ' Types 188 and 189 get no lid list because column 4 already
                                    ' holds p2; other types write lid from column 4 on, with
                                    ' nothing written when nId is 0.
                                    Select Case .iType
                                        Case 188, 189
                                        Case Else
                                            For Colno As Integer = 0 To .nId - 1
                                                SprMod.SetValue(DspRow, 4 + Colno, .lid(Colno))
                                            Next
                                    End Select

                                    ''20201008
                                    gmWork = TmpGmIdx

                                    ' The tracker moves to this record even when its value cell
                                    ' was left blank, so the next comparison is against this
                                    ' record's actual value.
                                    Select Case .iType
                                        Case 180
                                            TmpTolGmIdx = gmWork
                                        Case 182
                                            TmpRadGmIdx = gmWork
                                        Case 183
                                            TmpLengGmIdx = gmWork
                                        Case 184
                                            TmpThicGmIdx = gmWork
                                    End Select

                            End Select
                        End With
                    End If
                Next
            End With

            ' Reached only when every row was formatted without a message.
            RtnCode = ""
PrfEnd:
            Return RtnCode
        Catch ex As Exception
            ' The sheet name in the text tells the user which display failed; the stack trace is
            ' appended after the message.
            Return "｢ソリッド編集｣シートの表示中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function


    ''' <summary>
    '''  ｢ソリッド分割｣シートの表示
    ''' </summary>
    ''' <param name="SprObj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SprSetSliceSolid(ByVal SprObj As Object) As String
        Try
            Dim RtnCode As String
            Dim SprMod As FarPoint.Win.Spread.Model.DefaultSheetDataModel

            'スプレッドシート出力処理
            RtnCode = ""
            ' Same row counting as the edit sheet: the first shown record goes to row 0.
            Dim DspRow As Integer = -1
            With SprObj
                .ActiveSheetIndex = GetSheetIndex(SprObj, "ソリッド分割")
                SprMod = .ActiveSheet.Models.Data
                SprMod.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)
                Dim TmpGmIdx As Integer
                Dim Col As Integer

                Dim TmpTolGmIdx As Integer = 0      '直前行　ＤＢ行ＩＤＸ取得ワーク
                Dim TmpOperGmIdx As Integer = 0     '動作選択
                Dim TmpRotaGmIdx As Integer = 0     '移動コピー移動方向

                For Col = 1 To MAX_INDEX

                    If InIdx(Col).Gm <> 0 Then
                        '*プロパティ取得*
                        TmpGmIdx = InIdx(Col).Gm
                        With Gm(TmpGmIdx)

                            Select Case .iType
                                ' Only types 200 to 213 produce rows on this sheet.
                                Case 200 To 213
                                    DspRow = DspRow + 1

                                    ' The sub-kind is folded into the code in thousands; for
                                    ' example, iType 210 with iSub 1 is written as 1210.
                                    SprMod.SetValue(DspRow, 0, .iType + (.iSub * 1000))
                                    RtnCode = SprFormatSliceSolid(SprObj, DspRow)
                                    If RtnCode.Length Then GoTo PrfEnd

                                    SprMod.SetValue(DspRow, 1, .id)

                                    ' Column 2 is shown when the switch is on, on the first row,
                                    ' when no earlier row exists, or when DradL differs from the
                                    ' previous row's value.
                                    If vFlag.SliceSolid OrElse DspRow = 0 OrElse
                                        TmpTolGmIdx = 0 OrElse .DradL <> Gm(TmpTolGmIdx).DradL Then
                                        SprMod.SetValue(DspRow, 2, .DradL)
                                    End If


                                    Select Case .iType
                                        Case 202, 203, 213
                                            SprMod.SetValue(DspRow, 3, .t1)
                                    End Select
                                    '移動コピーの場合
                                    Select Case .iType
                                        Case 203, 213
                                            SprMod.SetValue(DspRow, 4, .iDirMode)
                                            '動作選択
                                            If vFlag.SliceSolid OrElse DspRow = 0 OrElse TmpOperGmIdx = 0 OrElse .iOperation <> Gm(TmpOperGmIdx).iOperation Then
                                                SprMod.SetValue(DspRow, 5, .iOperation)
                                            End If
                                            ' Only direction mode 2 fills the length in column 6.
                                            If .iDirMode = 2 Then
                                                SprMod.SetValue(DspRow, 6, .Leng)
                                            End If
                                            ' This second format call follows the same
                                            ' stop-on-message rule as the first one.
                                            RtnCode = SprFormatSliceSolidDirmode(SprObj, DspRow)
                                            If RtnCode.Length Then GoTo PrfEnd
                                    End Select
                                    '水平状態の場合
                                    Select Case .iType
                                        Case 210, 211, 213
                                            ' Type 213 shows iRota only in direction mode 1; types
                                            ' 210 and 211 always show it. Both need iSub 0.
                                            If .iSub = 0 And (Not (.iType = 213) Or .iDirMode = 1) Then
                                                If vFlag.SliceSolid OrElse DspRow = 0 OrElse TmpRotaGmIdx = 0 OrElse .iRota <> Gm(TmpRotaGmIdx).iRota Then
                                                    SprMod.SetValue(DspRow, 7, .iRota)
                                                End If
                                            End If
                                    End Select
                                    '参照データ区分　０点選択 or 点指定選択の場合
                                    Select Case .iType
                                        Case 200, 201, 210, 211
                                            Select Case .iType
                                                Case 200, 201
                                                    ' Points use three-column slots starting at 8, 11
                                                    ' and 14; with a nonzero iSub only the first slot is
                                                    ' filled.
                                                    SprMod.SetValue(DspRow, 8, .p1)
                                                    If .iSub = 0 Then
                                                        SprMod.SetValue(DspRow, 11, .p2)
                                                        SprMod.SetValue(DspRow, 14, .p3)
                                                    End If
                                                Case 210, 211
                                                    If .iSub = 0 Then
                                                        ' Vector triples fill columns 8 to 16: c1 in columns
                                                        ' 8 to 10, sVe1 in 11 to 13 and sVe2 in 14 to 16.
                                                        SprMod.SetValue(DspRow, 8, .c1(0))
                                                        SprMod.SetValue(DspRow, 9, .c1(1))
                                                        SprMod.SetValue(DspRow, 10, .c1(2))
                                                        SprMod.SetValue(DspRow, 11, .sVe1(0))
                                                        SprMod.SetValue(DspRow, 12, .sVe1(1))
                                                        SprMod.SetValue(DspRow, 13, .sVe1(2))
                                                        SprMod.SetValue(DspRow, 14, .sVe2(0))
                                                        SprMod.SetValue(DspRow, 15, .sVe2(1))
                                                        SprMod.SetValue(DspRow, 16, .sVe2(2))
                                                    Else
                                                        ' With a nonzero iSub these types show only the
                                                        ' length, in the same column 6 used by direction
                                                        ' mode 2.
                                                        SprMod.SetValue(DspRow, 6, .Leng)
                                                    End If
                                            End Select
                                            ' The lid list starts at column 17, after the three
                                            ' triples, and writes nothing when nId is 0.
                                            For Colno As Integer = 0 To .nId - 1
                                                SprMod.SetValue(DspRow, Colno + 17, .lid(Colno))
                                            Next
                                    End Select
                                    '1交点ｵﾝﾘｰ選択　の場合
                                    Select Case .iType
                                        ' In direction mode 1, type 203 uses the first two point
                                        ' slots and type 213 uses the first two vector triples;
                                        ' other direction modes write nothing here.
                                        Case 203
                                            Select Case .iDirMode
                                                Case 1
                                                    SprMod.SetValue(DspRow, 8, .p1)
                                                    SprMod.SetValue(DspRow, 11, .p2)
                                            End Select
                                        Case 213
                                            Select Case .iDirMode
                                                Case 1
                                                    SprMod.SetValue(DspRow, 8, .sVe1(0))
                                                    SprMod.SetValue(DspRow, 9, .sVe1(1))
                                                    SprMod.SetValue(DspRow, 10, .sVe1(2))
                                                    SprMod.SetValue(DspRow, 11, .sVe2(0))
                                                    SprMod.SetValue(DspRow, 12, .sVe2(1))
                                                    SprMod.SetValue(DspRow, 13, .sVe2(2))
                                            End Select
                                    End Select

                                    TmpTolGmIdx = TmpGmIdx
                                    Select Case .iType
                                        Case 203
                                            TmpOperGmIdx = TmpGmIdx
                                        Case 210, 211
                                            ' Only records with iSub 0 move the rotation tracker,
                                            ' matching the rows that actually display iRota.
                                            If .iSub = 0 Then TmpRotaGmIdx = TmpGmIdx
                                        Case 213
                                            TmpOperGmIdx = TmpGmIdx
                                    End Select

                            End Select
                        End With
                    End If
                Next
            End With

            RtnCode = ""
PrfEnd:
            Return RtnCode
        Catch ex As Exception
            Return "｢ソリッド分割｣シートの表示中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    ''' <summary>
    '''  ｢ID設定｣シートの表示
    ''' </summary>
    ''' <param name="SprObj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SprSetIdSet(ByVal SprObj As Object) As String
        Try
            Dim RtnCode As String
            Dim SprMod As FarPoint.Win.Spread.Model.DefaultSheetDataModel

            'スプレッドシート出力処理
            RtnCode = ""
            Dim DspRow As Integer = -1
            With SprObj
                .ActiveSheetIndex = GetSheetIndex(SprObj, "ID設定")
                SprMod = .ActiveSheet.Models.Data
                SprMod.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)
                Dim TmpGmIdx As Integer
                Dim Col As Integer

                ' These trackers are not given a starting value, so they start at the Integer
                ' default of 0, meaning no earlier record.
                Dim TmpGmCompondIDX As Integer     '母ＩＤ比較ＩＤＸ
                Dim TmpGmAttach1IDX As Integer     '貼り付け１ＩＤＸ
                Dim TmpGmAttach2IDX As Integer     '貼り付け２ＩＤＸ
                Dim TmpGmAttach3IDX As Integer     '貼り付け３ＩＤＸ
                Dim TmpGmCirCopy1IDX As Integer    '座標系ＩＤ比較ＩＤＸ
                Dim TmpGmCirCopy2IDX As Integer    '基点ＩＤ比較ＩＤＸ
                Dim TmpGmMSurfIDX As Integer       '自由曲面ＩＤＸ
                Dim TmpGmCoordIDX As Integer       '座標比較ＩＤＸ

                For Col = 1 To MAX_INDEX

                    If InIdx(Col).Gm <> 0 Then
                        '*プロパティ取得*
                        TmpGmIdx = InIdx(Col).Gm
                        With Gm(TmpGmIdx)

                            Select Case .iType
                                ' Only types 600 to 649 produce rows on this sheet.
                                Case 600 To 649
                                    DspRow = DspRow + 1

                                    ' Same code scheme as the split sheet, with iSub counted in
                                    ' thousands.
                                    SprMod.SetValue(DspRow, 0, .iType + (.iSub * 1000))
                                    RtnCode = SprFormatIdSet(SprObj, DspRow)
                                    If RtnCode.Length Then GoTo PrfEnd

                                    SprMod.SetValue(DspRow, 1, .id)
                                    '母ID
                                    Select Case .iType
                                        Case 610 To 634, 641 To 643
                                            ' There is no first-row check here; a tracker of 0
                                            ' alone makes sure the first matching record is shown.
                                            If Not vFlag.IdSet AndAlso TmpGmCompondIDX <> 0 AndAlso .pid = Gm(TmpGmCompondIDX).pid Then Exit Select
                                            SprMod.SetValue(DspRow, 2, .pid)
                                    End Select
                                    '母面ID/母面/始点ID用,面/面or始点ID,面/面Id/頂点ID
                                    Select Case .iType
                                        Case 600
                                            ' Type 600 with iSub 0 is compared with the last
                                            ' type-600 record; with any other iSub, p1 is always
                                            ' written.
                                            If .iSub = 0 Then
                                                If vFlag.IdSet OrElse TmpGmAttach1IDX = 0 OrElse .p1 <> Gm(TmpGmAttach1IDX).p1 Then
                                                    SprMod.SetValue(DspRow, 3, .p1)
                                                End If
                                            Else
                                                SprMod.SetValue(DspRow, 3, .p1)
                                            End If
                                        Case 601, 615, 616, 624 To 626
                                            ' Each group of types in this Select has its own
                                            ' tracker, so p1 is only blanked against the last
                                            ' record of the same group.
                                            If Not vFlag.IdSet AndAlso TmpGmAttach2IDX <> 0 AndAlso .p1 = Gm(TmpGmAttach2IDX).p1 Then Exit Select
                                            SprMod.SetValue(DspRow, 3, .p1)
                                        Case 602, 617, 618, 627 To 629
                                            If Not vFlag.IdSet AndAlso TmpGmAttach3IDX <> 0 AndAlso .p1 = Gm(TmpGmAttach3IDX).p1 Then Exit Select
                                            SprMod.SetValue(DspRow, 3, .p1)
                                        ' These types always show p1 and take part in no repeat
                                        ' check.
                                        Case 611, 613, 621, 623, 631, 633, 634, 640 To 643
                                            SprMod.SetValue(DspRow, 3, .p1)
                                    End Select
                                    '母面/参照面
                                    Select Case .iType
                                        ' Columns 4 and 5 have no repeat check; they are written
                                        ' whenever the type calls for them.
                                        Case 611, 616, 618, 621, 623, 625, 626, 628, 629, 631, 633, 634
                                            SprMod.SetValue(DspRow, 4, .p2)
                                    End Select
                                    '母線/参照線
                                    Select Case .iType
                                        Case 616, 618, 625, 626, 628, 629
                                            SprMod.SetValue(DspRow, 5, .p3)
                                    End Select
                                    '剛体情報 X軸ベース割り当て座標系ID,Y軸ベース割り当て座標系ID,Z軸ベース割り当て座標系ID
                                    Select Case .iType
                                        Case 600
                                            If .iSub <= 1 Then
                                                For idx As Integer = 0 To 2
                                                    ' Continue For skips just this component, so each of
                                                    ' the three c1 values is blanked on its own.
                                                    ' Example: previous (1, 2, 3) and current (1, 5, 3)
                                                    ' leave columns 6 and 8 empty and show 5 in column
                                                    ' 7.
                                                    If Not vFlag.IdSet AndAlso TmpGmCirCopy1IDX <> 0 AndAlso .c1(idx) = Gm(TmpGmCirCopy1IDX).c1(idx) Then Continue For
                                                    SprMod.SetValue(DspRow, 6 + idx, .c1(idx))
                                                Next
                                            End If
                                        Case 601, 602, 610, 612, 614, 615, 617, 620, 622, 624, 627, 630, 632
                                            For idx As Integer = 0 To 2
                                                If Not vFlag.IdSet AndAlso TmpGmCirCopy1IDX <> 0 AndAlso .c1(idx) = Gm(TmpGmCirCopy1IDX).c1(idx) Then Continue For
                                                SprMod.SetValue(DspRow, 6 + idx, .c1(idx))
                                            Next
                                    End Select
                                    '加工基点ID/加工基準点ID/円の中心座標
                                    Select Case .iType
                                        ' c2 fills columns 9 to 11, with the same per-component
                                        ' check against its own tracker.
                                        Case 610, 615, 617, 620, 624, 627, 630
                                            For idx As Integer = 0 To 2
                                                If Not vFlag.IdSet AndAlso TmpGmCirCopy2IDX <> 0 AndAlso .c2(idx) = Gm(TmpGmCirCopy2IDX).c2(idx) Then Continue For
                                                SprMod.SetValue(DspRow, 9 + idx, .c2(idx))
                                            Next
                                    End Select
                                    'モードレスダイヤログ終了モード
                                    Select Case .iType
                                        Case 641, 642
                                            If Not vFlag.IdSet AndAlso TmpGmMSurfIDX <> 0 AndAlso .iRev = Gm(TmpGmMSurfIDX).iRev Then Exit Select
                                            ' These columns are placed relative to the sheet's
                                            ' width, so they stay at the right edge. With 20
                                            ' columns, iRev goes to 15, and dv, x, y and z go to
                                            ' 16 through 19.
                                            SprMod.SetValue(DspRow, SprObj.ActiveSheet.ColumnCount - 5, .iRev)
                                    End Select
                                    '座標系,点,線の場合　座標系デルタ　ｘ　ｙ　ｚ
                                    Select Case .iType
                                        Case 610 To 618, 641
                                            ' Each of dv, x, y and z is compared on its own
                                            ' against the last record of types 610 to 618 or 641.
                                            If vFlag.IdSet OrElse TmpGmCoordIDX = 0 OrElse .dv <> Gm(TmpGmCoordIDX).dv Then
                                                SprMod.SetValue(DspRow, SprObj.ActiveSheet.ColumnCount - 4, .dv)
                                            End If
                                            If vFlag.IdSet OrElse TmpGmCoordIDX = 0 OrElse .x <> Gm(TmpGmCoordIDX).x Then
                                                SprMod.SetValue(DspRow, SprObj.ActiveSheet.ColumnCount - 3, .x)
                                            End If
                                            If vFlag.IdSet OrElse TmpGmCoordIDX = 0 OrElse .y <> Gm(TmpGmCoordIDX).y Then
                                                SprMod.SetValue(DspRow, SprObj.ActiveSheet.ColumnCount - 2, .y)
                                            End If
                                            If vFlag.IdSet OrElse TmpGmCoordIDX = 0 OrElse .z <> Gm(TmpGmCoordIDX).z Then
                                                SprMod.SetValue(DspRow, SprObj.ActiveSheet.ColumnCount - 1, .z)
                                            End If
                                    End Select

                                    ' Tracker updates come after all writes for the row, so every
                                    ' comparison above sees the previous matching record, never
                                    ' the current one.
                                    Select Case .iType
                                        Case 600
                                            '貼り付け１
                                            TmpGmAttach1IDX = TmpGmIdx
                                        Case 601, 615, 616, 624 To 626
                                            '貼り付け２
                                            TmpGmAttach2IDX = TmpGmIdx
                                        Case 602, 617, 618, 627 To 629
                                            '貼り付け３
                                            TmpGmAttach3IDX = TmpGmIdx
                                    End Select
                                    Select Case .iType
                                        Case 610 To 634, 641 To 643
                                            TmpGmCompondIDX = TmpGmIdx
                                    End Select
                                    Select Case .iType
                                        Case 600 To 602, 610, 612, 614, 615, 617, 620, 622, 624, 627, 630, 632
                                            ' The iSub limit applies to every type in this list,
                                            ' not only 600, so a record with a larger iSub leaves
                                            ' the c1 tracker unchanged.
                                            If .iSub <= 1 Then
                                                TmpGmCirCopy1IDX = TmpGmIdx
                                            End If
                                    End Select
                                    Select Case .iType
                                        Case 610, 615, 617, 620, 624, 627, 630
                                            TmpGmCirCopy2IDX = TmpGmIdx
                                    End Select
                                    Select Case .iType
                                        Case 641, 642
                                            TmpGmMSurfIDX = TmpGmIdx
                                    End Select
                                    Select Case .iType
                                        Case 610 To 618, 641
                                            TmpGmCoordIDX = TmpGmIdx
                                    End Select

                            End Select
                        End With
                    End If
                Next
            End With

            ' Reached only when every row was formatted without a message.
            RtnCode = ""
PrfEnd:
            Return RtnCode
        Catch ex As Exception
            ' Same error format as the other two sheets, naming this sheet.
            Return "｢ID設定｣シートの表示中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function
End Module
