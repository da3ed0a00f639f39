Option Strict Off
Option Explicit On
Partial Module MdFemap
    ''' <summary>
    ''' Resolves the FEMAP entity ids for definition Gm(idx) according to its iType. Returns "" on
    ''' success, or a message naming the definition. On success it writes .fidx, .nfidxs and .fidxs,
    ''' or for 600-602 adds a Po slot, or for 640 fills the Po slot that .id already maps to.
    ''' Referenced definitions must already be resolved, because their fidx values are read here and
    ''' fidx = 0 is reported as not created.
    ''' </summary>
    Public Function FemapGeometryIdSet(ByVal idx As Integer) As String
        ' Late-bound FEMAP entity objects (Option Strict Off). Each is used only for get calls
        ' that test whether an id still exists in the model.
        Dim fePoint, feCurve, feSurface, feSolid

        ' buf carries the result: it stays "" on success and otherwise holds the message returned
        ' at Check.
        Dim buf As String
        ' name prefixes most messages. Some copy-type messages (640-643) start with "ID:" and
        ' leave it out.
        Dim name As String
        ' iSfidx, iLfidx and iCfidx hold record ids taken from p1..p3, not FEMAP ids; they are
        ' resolved through InIdx(..).Gm wherever they are used.
        Dim iSfidx As Integer
        Dim iLfidx As Integer
        Dim iCfidx As Integer
        ' iPcp receives the FEMAP id found by whichever search the type uses: a point for 600-602,
        ' a curve for 610-618, a surface for 620-629 and a solid for 630-634. It starts at 0, and
        ' nonzero means found.
        Dim iPcp As Integer
        ' Sx..Sz and Ex..Ez are the start and end coordinates after FemapMoveRotate; the searches
        ' compare them with FEMAP coordinates.
        Dim Sx As Double
        Dim Sy As Double
        Dim Sz As Double
        Dim Ex As Double
        Dim Ey As Double
        Dim Ez As Double
        ' x, y and z receive each candidate point's coordinates in the 600 and 601 coordinate
        ' scans.
        Dim x As Double
        Dim y As Double
        Dim z As Double

        ' iPointID and iPointID2 are used only by the point checks at the top.
        Dim iPointID As Integer
        Dim iPointID2 As Integer

        ' npts and pntIDs come from GetCurvePoint or GetCurveEndPoint; nent and entIDs list the
        ' curves of one surface or solid.
        Dim npts As Integer
        Dim pntIDs() As Integer
        Dim nent As Integer
        Dim entIDs() As Integer
        Dim i As Integer
        Dim j As Integer
        ' fcPnt1 is returned by GetCurvePoint and is tested only for 600 with iSub 2.
        Dim fcPnt1 As Integer

        ' wx, wy and wz are reused: as end distances for iSub 1, as a curve's first point in
        ' 615/617, and as the found point's coordinates for 600-602.
        Dim wx As Double
        Dim wy As Double
        Dim wz As Double

        ' wx1..wz1 and wx2..wz2 hold the two end coordinates for the iSub end choice; wx2..wz2
        ' also take a curve's second point in 615/617.
        Dim wx1 As Double
        Dim wy1 As Double
        Dim wz1 As Double
        Dim wx2 As Double
        Dim wy2 As Double
        Dim wz2 As Double

        ' k indexes points in the 601 scan, where i and j already index surfaces and curves.
        Dim k As Integer

        Try
            ' buf is cleared first, so any path that writes no message returns success.
            buf = ""
            ' The four entity objects are fetched once and reused for every existence check.
            fePoint = femap.fePoint
            feCurve = femap.feCurve
            feSurface = femap.feSurface
            feSolid = femap.feSolid
            ' This string is the prefix placed in front of the record id in messages.
            name = "ID設定"
            Dim iw(0) As Integer

            ' Every field below written without a prefix (.iType, .p1, .fidx and so on) belongs to
            ' Gm(idx), the row being resolved.
            With Gm(idx)
                'ポイントIDの抽出
                Select Case .iType
                    ' Point references resolve through InIdx(..).Po into Po. There, fidx = 0 means
                    ' the point has no FEMAP entity yet.
                    Case 611, 613, 616, 618, 621, 625, 628, 631, 640
                        ' The inner Select only chooses which fields name the points; the checks
                        ' that follow are shared by all these types.
                        Select Case .iType
                            Case 613
                                iPointID = .p1
                            Case 611, 621, 631, 640
                                ' 640 also fills iPointID2, but the second-point checks skip 640,
                                ' so only p1 matters for it.
                                iPointID = .p1
                                iPointID2 = .p2
                            ' These types keep the surface or solid in p1, so their two points are
                            ' p2 and p3.
                            Case 616, 618, 625, 628
                                iPointID = .p2
                                iPointID2 = .p3
                        End Select
                        'ポイントIDの存在チェック
                        If Po(InIdx(iPointID).Po).fidx = 0 Then
                            ' The not-created test on the first point comes before any load, so a
                            ' point that was never created is reported as such, not as deleted.
                            buf = name & "ID:" & .id & "のポイントID:" & iPointID &
                                  "は作成されていません。"
                            ' GoTo Check leaves the With and Try blocks and goes straight to the
                            ' return, so no later step runs and nothing on the row is written. The
                            ' same holds for every GoTo Check below.
                            GoTo Check
                        Else
                            ' Types 613 and 640 reference a single point, so the second point is
                            ' skipped for them.
                            If (.iType <> 613 AndAlso .iType <> 640) Then
                                ' The second point's creation is tested before either point is
                                ' loaded.
                                If Po(InIdx(iPointID2).Po).fidx = 0 Then
                                    buf = name & "ID:" & .id & "のポイントID:" & iPointID2 &
                                          "は作成されていません。"
                                    GoTo Check
                                Else
                                    'ポイントの存在チェック(削除の検知:存在しない場合0)
                                    rc = fePoint.get(Po(InIdx(iPointID2).Po).fidx)
                                    If rc = 0 Then
                                        buf = name & "ID:" & .id & "のポイントID:" & iPointID2 &
                                                       "は削除されています。"
                                        GoTo Check
                                    End If
                                End If
                            End If
                            'ポイントの存在チェック(削除の検知:存在しない場合0)
                            rc = fePoint.get(Po(InIdx(iPointID).Po).fidx)
                            ' This is reached only after the second point, when the type uses one,
                            ' passed both its tests.
                            If rc = 0 Then
                                buf = name & "ID:" & .id & "のポイントID:" & iPointID &
                                              "は削除されています。"
                                GoTo Check
                            End If
                        End If
                End Select

                'カーブIDの抽出
                Select Case .iType
                    ' Curves resolve through InIdx(..).Gm. For these types p1 is a curve, and 623
                    ' and 633 also name a second curve in p2.
                    Case 600, 623, 633, 641
                        ' iCfidx here is the curve's record id from p1; its FEMAP id is
                        ' Gm(InIdx(iCfidx).Gm).fidx.
                        iCfidx = .p1
                        ' Only the primary fidx is tested and loaded; the other entries of the
                        ' curve row's fidxs are not checked.
                        If Gm(InIdx(iCfidx).Gm).fidx = 0 Then
                            buf = name & "ID: " & .id & "のカーブID:" & iCfidx &
                                  "は作成されていません。"
                            GoTo Check
                        Else
                            'カーブコピーの存在チェック(削除の検知:存在しない場合0)

                            rc = feCurve.get(Gm(InIdx(iCfidx).Gm).fidx)
                            If rc = 0 Then
                                buf = name & "ID:" & .id & "のカーブID:" & iCfidx &
                                              "は削除されています。"
                                GoTo Check
                            End If
                        End If
                End Select
                ' 623 and 633 reach this point only after p1 passed the block above, so p2 is
                ' checked only when p1 is in order.
                Select Case .iType
                    Case 623, 633
                        iCfidx = .p2
                        If Gm(InIdx(iCfidx).Gm).fidx = 0 Then
                            buf = name & "ID:" & .id & "のカーブID:" & iCfidx &
                                  "は作成されていません。"
                            GoTo Check
                        Else
                            'カーブコピーの存在チェック(削除の検知:存在しない場合0)
                            rc = feCurve.get(Gm(InIdx(iCfidx).Gm).fidx)
                            If rc = 0 Then
                                buf = name & "ID:" & .id & "のカーブID:" & iCfidx &
                                              "は削除されています。"
                                GoTo Check
                            End If
                        End If
                End Select
                Select Case .iType
                    Case 626, 629
                        iCfidx = .p2
                        ' Both curves must be created before either is loaded, so a missing p3 is
                        ' reported ahead of a deleted p2.
                        If Gm(InIdx(iCfidx).Gm).fidx = 0 Then
                            buf = name & "ID:" & .id & "のカーブID:" & iCfidx &
                                  "は作成されていません。"
                            GoTo Check
                        Else
                            ' Once p2 is known to be created, p3 is checked for creation before
                            ' either curve is loaded.
                            iCfidx = .p3
                            If Gm(InIdx(iCfidx).Gm).fidx = 0 Then
                                buf = name & "ID:" & .id & "のカーブID:" & iCfidx &
                                  "は作成されていません。"
                                GoTo Check
                            End If
                            'カーブコピーの存在チェック(削除の検知:存在しない場合0)
                            iCfidx = .p2
                            rc = feCurve.get(Gm(InIdx(iCfidx).Gm).fidx)
                            If rc = 0 Then
                                buf = name & "ID:" & .id & "のカーブID:" & iCfidx &
                                              "は削除されています。"
                                GoTo Check
                            End If
                            iCfidx = .p3
                            rc = feCurve.get(Gm(InIdx(iCfidx).Gm).fidx)
                            If rc = 0 Then
                                buf = name & "ID:" & .id & "のカーブID:" & iCfidx &
                                              "は削除されています。"
                                GoTo Check
                            End If
                        End If
                End Select

                'サーフェイスIDの抽出
                Select Case .iType
                    ' Each type here names its surface in p1; 634 also has a second surface in p2,
                    ' which the next block checks.
                    Case 601, 615, 616, 624, 625, 626, 634, 642
                        iSfidx = .p1
                        ' Abs is needed because the sign of p1 carries meaning for types such as
                        ' 615, 616, 624 and 625. It selects ordered matching or the M variant of a
                        ' search, and the id itself is the magnitude.
                        If Gm(InIdx(System.Math.Abs(iSfidx)).Gm).fidx = 0 Then
                            buf = name & "ID:" & .id & "のサーフェイスID:" & iSfidx &
                                  "は作成されていません。"
                            GoTo Check
                        Else
                            ' A surface definition may map to several FEMAP surfaces in fidxs. It
                            ' counts as deleted only when every one of them fails to load, and the
                            ' first that loads ends the check. With nfidxs = 0 the loop does not
                            ' run and no error is raised.
                            For i = 0 To Gm(InIdx(System.Math.Abs(iSfidx)).Gm).nfidxs - 1
                                ' fidxs(i) is the i-th FEMAP surface of the record; feSurface.get
                                ' returns nonzero when it loads.
                                rc = feSurface.get(Gm(InIdx(System.Math.Abs(iSfidx)).Gm).fidxs(i))
                                ' A surface that loads ends the loop at once, before the
                                ' last-entry test can set the message.
                                If rc <> 0 Then Exit For
                                ' The deleted message is set only at the last entry, after every
                                ' earlier entry failed to load.
                                If i = Gm(InIdx(System.Math.Abs(iSfidx)).Gm).nfidxs - 1 Then
                                    ' This message shows the magnitude of p1, while the
                                    ' not-created message above shows p1 with its sign.
                                    buf = name & "ID:" & .id & "のサーフェイスID:" & System.Math.Abs(iSfidx) &
                                                   "は削除されています。"
                                    GoTo Check
                                End If
                            Next
                        End If
                End Select
                Select Case .iType
                    Case 634
                        ' p2 of 634 is checked the same way as its p1. The created test uses p2 as
                        ' it stands, while the load loop uses its magnitude.
                        iSfidx = .p2
                        If Gm(InIdx(iSfidx).Gm).fidx = 0 Then
                            buf = name & "ID:" & .id & "のサーフェイスID:" & iSfidx &
                                  "は作成されていません。"
                            GoTo Check
                        Else
                            For i = 0 To Gm(InIdx(System.Math.Abs(iSfidx)).Gm).nfidxs - 1
                                rc = feSurface.get(Gm(InIdx(System.Math.Abs(iSfidx)).Gm).fidxs(i))
                                If rc <> 0 Then Exit For
                                If i = Gm(InIdx(System.Math.Abs(iSfidx)).Gm).nfidxs - 1 Then
                                    buf = name & "ID:" & .id & "のサーフェイスID:" & System.Math.Abs(iSfidx) &
                                                   "は削除されています。"
                                    GoTo Check
                                End If
                            Next
                        End If
                End Select

                'ソリッドIDの抽出
                Select Case .iType
                    Case 602, 617, 618, 627, 628, 629, 643
                        ' As for surfaces, the magnitude of p1 is the solid's record id.
                        iLfidx = .p1
                        ' The not-created test reads the primary fidx of the solid row.
                        If Gm(InIdx(System.Math.Abs(iLfidx)).Gm).fidx = 0 Then
                            buf = name & "ID:" & .id & "のソリッドID:" & iLfidx &
                                  "は作成されていません。"
                            GoTo Check
                        Else
                            ' Only the primary fidx of the solid is loaded here; the other entries
                            ' in fidxs are not tested.
                            rc = feSolid.get(Gm(InIdx(System.Math.Abs(iLfidx)).Gm).fidx)
                            If rc = 0 Then
                                buf = name & "ID:" & .id & "のソリッドID:" & iLfidx &
                                              "は削除されています。"
                                GoTo Check
                            End If
                        End If
                End Select

                ' Sx..Sz and Ex..Ez are filled only here. Types 600-602 need them only for iSub 0
                ' and 1, which match by position or pick the nearest end. The other iSub values
                ' work from the curve's own end points. Types not listed leave these values at 0
                ' unless a later step sets them, as 613 does from its point.
                Select Case .iType
                    ' 612, 614, 622 and 632 search by a single coordinate, while 600-602 use it to
                    ' locate a point.
                    Case 600, 601, 602, 612, 614, 622, 632
                        '座標値に回転角度が入れられていた場合、ラベル座標は回転していなかった場合
                        If .iSub = 0 Or .iSub = 1 Then
                            ' Converts the start coordinate .c1 through FemapMoveRotate, using the
                            ' record's coordinate system .cp.
                            FemapMoveRotate(.cp, 0, .c1(0), .c1(1), .c1(2), Sx, Sy, Sz)
                        End If
                    ' These types search by a start and an end coordinate, so both are converted
                    ' every time.
                    Case 610, 615, 617, 620, 624, 627, 630
                        '座標値に回転角度が入れられていた場合、ラベル座標は回転していなかった場合
                        FemapMoveRotate(.cp, 0, .c1(0), .c1(1), .c1(2), Sx, Sy, Sz)
                        ' Two-coordinate types also convert the end coordinate .c2 into Ex, Ey,
                        ' Ez.
                        FemapMoveRotate(.cp, 0, .c2(0), .c2(1), .c2(2), Ex, Ey, Ez)
                End Select

                'IDのセット
                Select Case .iType

                    Case 600, 601, 602
                        ' 600 looks for the point on a curve, 601 on a surface and 602 on a solid;
                        ' all three finish by registering the found point.
                        Select Case .iType
                            'カーブの指定
                            Case 600
                                ' fcPnt1, npts and pntIDs describe the curve. pntIDs holds FEMAP
                                ' point ids, which later steps index by position.
                                buf = GetCurvePoint(Gm(InIdx(.p1).Gm).fidx, fcPnt1, npts, pntIDs)
                                ' A failing GetCurvePoint ends the call, with its message placed
                                ' after the record's id.
                                If buf.Length <> 0 Then
                                    buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                                    GoTo Check
                                End If
                                ' iSub 0 matches the entered coordinate and 2 takes the first
                                ' point; any other value picks an end by distance or by axis.
                                Select Case .iSub
                                    'カーブ上の指定
                                    Case 0
                                        ' Takes the first curve point whose coordinates match the
                                        ' converted start coordinate. A GetPointCoord failure on
                                        ' any point ends the call with an error.
                                        For i = 0 To npts - 1
                                            ' A point that cannot be read ends the call, even if a
                                            ' later point would have matched.
                                            buf = GetPointCoord(pntIDs(i), x, y, z)
                                            If buf.Length <> 0 Then
                                                buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                                                GoTo Check
                                            End If
                                            '座標の比較
                                            If CoordConpair(Sx, Sy, Sz, x, y, z) = True Then
                                                ' iPcp is a FEMAP point id, and the scan stops at
                                                ' the first coordinate match.
                                                iPcp = pntIDs(i)
                                                Exit For
                                            Else
                                                If iPcp <> 0 Then
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    Case 2
                                        ' Only fcPnt1 values of 1 or 2 are accepted, which the
                                        ' message names as a curve or an arc. For those, the first
                                        ' point id is taken.
                                        If fcPnt1 < 1 Or fcPnt1 > 2 Then
                                            buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf &
                                                  "指定したカーブIDはカーブでも円弧でもありません。"
                                            GoTo Check
                                        End If
                                        ' This case uses neither the coordinate nor .c1; Sx..Sz
                                        ' were converted only for iSub 0 and 1.
                                        iPcp = pntIDs(0)
                                    ' Case Else covers iSub 1 and 11-32. The end points are read
                                    ' for each of them before the choice is made.
                                    Case Else
                                        '垂線の方向指定
                                        Dim bufw(2) As Double
                                        Dim w1 As Integer
                                        Dim w2 As Integer
                                        ' With 2 points the ends are pntIDs(0) and pntIDs(1); with
                                        ' 4 points they are pntIDs(1) and pntIDs(3). Any other
                                        ' count is treated as an internal error. w1 and w2 keep
                                        ' those indexes for the choice below.
                                        If npts = 2 Then
                                            w1 = 0
                                            w2 = 1
                                            'カーブの始点終点のポイントを求める
                                            buf = GetPointCoord(pntIDs(0), wx1, wy1, wz1)
                                            ' With npts = 2, pntIDs(npts - 1) is pntIDs(1), the
                                            ' second end.
                                            buf = GetPointCoord(pntIDs(npts - 1), wx2, wy2, wz2)
                                        ElseIf npts = 4 Then
                                            w1 = 1
                                            w2 = 3
                                            'カーブの始点終点のポイントを求める
                                            buf = GetPointCoord(pntIDs(1), wx1, wy1, wz1)
                                            buf = GetPointCoord(pntIDs(3), wx2, wy2, wz2)
                                        Else
                                            buf = name & "ID:" & .id & "の設定でプログラムエラーが発生しました。" & vbLf &
                                                  "カーブのポイント数が2または4以外になっています。"
                                            GoTo Check
                                        End If

                                        'どちらかのポイント上にのせる
                                        Select Case .iSub
                                            ' wx and wy are reused here as the distances from the
                                            ' converted start coordinate to each end.
                                            Case 1
                                                '座標の比較
                                                wx = Math.Sqrt(Math.Pow(Sx - wx1, 2) + Math.Pow(Sy - wy1, 2) +
                                                               Math.Pow(Sz - wz1, 2))
                                                wy = Math.Sqrt(Math.Pow(Sx - wx2, 2) + Math.Pow(Sy - wy2, 2) +
                                                               Math.Pow(Sz - wz2, 2))
                                                ' The test is strict, so a tie goes to the second
                                                ' end. Example: start (0,0,0) with ends at (1,0,0)
                                                ' and (0,3,0) gives distances 1 and 3, so the first
                                                ' end is taken.
                                                If wx < wy Then
                                                    iPcp = pntIDs(w1)
                                                    bufw(0) = wx1
                                                    bufw(1) = wy1
                                                    bufw(2) = wz1
                                                Else
                                                    iPcp = pntIDs(w2)
                                                    bufw(0) = wx2
                                                    bufw(1) = wy2
                                                    bufw(2) = wz2
                                                End If
                                            Case 11
                                                ' Ends whose X values differ by less than Opt.ErDou
                                                ' cannot be ordered, so the call fails instead of
                                                ' picking one. 11 takes the end with the smaller X
                                                ' and 12 the larger. 21/22 and 31/32 do the same for
                                                ' Y and Z.
                                                If Math.Abs(wx1 - wx2) < Opt.ErDou Then
                                                    ' The message names p1, the curve's record id, not
                                                    ' the FEMAP id.
                                                    buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & "カーブID:" & .p1 & "のX座標値が同じです。"
                                                    GoTo Check
                                                End If
                                                ' With near-equal X values already rejected, the end
                                                ' with the smaller X wins. Example: ends with X = 4
                                                ' and X = 1 give the second end.
                                                If wx1 < wx2 Then
                                                    iPcp = pntIDs(w1)
                                                    bufw(0) = wx1
                                                    bufw(1) = wy1
                                                    bufw(2) = wz1
                                                Else
                                                    iPcp = pntIDs(w2)
                                                    bufw(0) = wx2
                                                    bufw(1) = wy2
                                                    bufw(2) = wz2
                                                End If
                                            Case 12
                                                If Math.Abs(wx1 - wx2) < Opt.ErDou Then
                                                    buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & "カーブID:" & .p1 & "のX座標値が同じです。"
                                                    GoTo Check
                                                End If
                                                If wx1 > wx2 Then
                                                    iPcp = pntIDs(w1)
                                                    bufw(0) = wx1
                                                    bufw(1) = wy1
                                                    bufw(2) = wz1
                                                Else
                                                    iPcp = pntIDs(w2)
                                                    bufw(0) = wx2
                                                    bufw(1) = wy2
                                                    bufw(2) = wz2
                                                End If
                                            Case 21

                                                If Math.Abs(wy1 - wy2) < Opt.ErDou Then
                                                    buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & "カーブID:" & .p1 & "のY座標値が同じです。"
                                                    GoTo Check
                                                End If
                                                ' Example: ends with Y = 5 and Y = 2 under iSub 21
                                                ' give the second end, the one with the smaller Y.
                                                If wy1 < wy2 Then
                                                    iPcp = pntIDs(w1)
                                                    bufw(0) = wx1
                                                    bufw(1) = wy1
                                                    bufw(2) = wz1
                                                Else
                                                    iPcp = pntIDs(w2)
                                                    bufw(0) = wx2
                                                    bufw(1) = wy2
                                                    bufw(2) = wz2
                                                End If
                                            Case 22
                                                If Math.Abs(wy1 - wy2) < Opt.ErDou Then
                                                    buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & "カーブID:" & .p1 & "のY座標値が同じです。"
                                                    GoTo Check
                                                End If
                                                ' iSub 22 mirrors 21: the end with the larger Y is
                                                ' taken.
                                                If wy1 > wy2 Then
                                                    iPcp = pntIDs(w1)
                                                    bufw(0) = wx1
                                                    bufw(1) = wy1
                                                    bufw(2) = wz1
                                                Else
                                                    iPcp = pntIDs(w2)
                                                    bufw(0) = wx2
                                                    bufw(1) = wy2
                                                    bufw(2) = wz2
                                                End If
                                            Case 31
                                                If Math.Abs(wz1 - wz2) < Opt.ErDou Then
                                                    buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & "カーブID:" & .p1 & "のZ座標値が同じです。"
                                                    GoTo Check
                                                End If
                                                If wz1 < wz2 Then
                                                    iPcp = pntIDs(w1)
                                                    bufw(0) = wx1
                                                    bufw(1) = wy1
                                                    bufw(2) = wz1
                                                Else
                                                    iPcp = pntIDs(w2)
                                                    bufw(0) = wx2
                                                    bufw(1) = wy2
                                                    bufw(2) = wz2
                                                End If
                                            Case 32
                                                If Math.Abs(wz1 - wz2) < Opt.ErDou Then
                                                    buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & "カーブID:" & .p1 & "のZ座標値が同じです。"
                                                    GoTo Check
                                                End If
                                                ' iSub 32 takes the end with the larger Z, once
                                                ' equal Z values have been rejected.
                                                If wz1 > wz2 Then
                                                    iPcp = pntIDs(w1)
                                                    bufw(0) = wx1
                                                    bufw(1) = wy1
                                                    bufw(2) = wz1
                                                Else
                                                    iPcp = pntIDs(w2)
                                                    bufw(0) = wx2
                                                    bufw(1) = wy2
                                                    bufw(2) = wz2
                                                End If
                                        End Select
                                        ' The entered coordinate in .c1 is replaced by the chosen
                                        ' end point's coordinates, so after a successful call .c1
                                        ' no longer holds what was typed. For an iSub value not
                                        ' handled above, bufw stays (0,0,0) and iPcp stays 0, so
                                        ' the not-found check below ends the call.
                                        .c1 = bufw
                                End Select
                                ' This one test serves every iSub path: no coordinate match for
                                ' iSub 0, a zero first point id for iSub 2, or an unhandled iSub
                                ' value.
                                If iPcp = 0 Then
                                    buf = name & "ID:" & .id &
                                          "のカーブ上に入力した座標値のポイントは存在しませんでした。"
                                    GoTo Check
                                End If
                            ' For 601, the entered coordinate is matched against the points of
                            ' every curve of each FEMAP surface behind p1.
                            Case 601
                                'サーフェイスの指定
                                'サーフェイス上のカーブをを抽出
                                For i = 0 To Gm(InIdx(.p1).Gm).nfidxs - 1
                                    '1サーフェイスの第1方向と第2方向の終点を返す
                                    buf = GetSurfaceCurve(Gm(InIdx(.p1).Gm).fidxs(i), nent, entIDs)
                                    ' A failing GetSurfaceCurve ends the call for any surface,
                                    ' including surfaces reached after the point was found.
                                    If buf.Length <> 0 Then
                                        buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                                        GoTo Check
                                    End If
                                    ' Curves are tried in the order GetSurfaceCurve returns them.
                                    For j = 0 To nent - 1
                                        'ポイントの必要なカーブの指定がある場合
                                        buf = GetCurvePoint(entIDs(j), fcPnt1, npts, pntIDs)
                                        If buf.Length <> 0 Then
                                            buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                                            GoTo Check
                                        End If
                                        ' k walks the points of one curve, and the first
                                        ' coordinate match sets iPcp.
                                        For k = 0 To npts - 1
                                            buf = GetPointCoord(pntIDs(k), x, y, z)
                                            If buf.Length <> 0 Then
                                                buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                                                GoTo Check
                                            End If
                                            '座標の比較
                                            If CoordConpair(Sx, Sy, Sz, x, y, z) = True Then
                                                iPcp = pntIDs(k)
                                                Exit For
                                            Else
                                                ' The outer loop over surfaces has no exit, so each
                                                ' later surface is still read. Once iPcp is set, the
                                                ' scan of a later surface stops after its first
                                                ' curve's first point, and that point replaces iPcp
                                                ' only if it also matches.
                                                If iPcp <> 0 Then
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                        ' This leaves the curve loop of the current surface once a
                                        ' point is known.
                                        If iPcp <> 0 Then
                                            Exit For
                                        End If
                                    Next
                                Next
                                If iPcp = 0 Then
                                    buf = name & "ID:" & .id &
                                          "のサーフェイス上に入力した座標値のポイントは存在しませんでした。"
                                    GoTo Check
                                End If
                            ' For 602, the search is left to GetSolidCoordPoint, called once per
                            ' FEMAP solid behind p1.
                            Case 602
                                'ソリッドの指定
                                'ソリッド上のカーブを抽出
                                For i = 0 To Gm(InIdx(.p1).Gm).nfidxs - 1
                                    ' Each FEMAP solid behind p1 is searched in turn, and the
                                    ' first that returns a nonzero point id ends the search.
                                    buf = GetSolidCoordPoint(Gm(InIdx(.p1).Gm).fidxs(i), Sx, Sy, Sz, iPcp)
                                    ' A failing solid ends the call, even if another solid could
                                    ' have matched.
                                    If buf.Length <> 0 Then
                                        buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                                        GoTo Check
                                    End If
                                    ' A nonzero id from a solid ends the search; a zero moves on
                                    ' to the next solid.
                                    If iPcp <> 0 Then
                                        Exit For
                                    End If
                                Next
                                If iPcp = 0 Then
                                    buf = name & "ID:" & .id &
                                          "のソリッド上に入力した座標値のポイントは存在しませんでした。"
                                    GoTo Check
                                End If
                        End Select
                        '座標値のセット
                        buf = GetPointCoord(iPcp, wx, wy, wz)

                        'ダミーカーブ用ポイントIDに登録
                        num.Point += 1
                        ' Registers the found FEMAP point in a new Po slot, one past the previous
                        ' num.Point, and points this definition's id at it. Later records that
                        ' reference .id as a point, through InIdx(..).Po, then resolve to this
                        ' FEMAP point.
                        InIdx(.id).Po = num.Point
                        ' The Po slot takes the FEMAP point id found by the search; no new FEMAP
                        ' point is made.
                        Po(num.Point).fidx = iPcp
                        ' x, y and z hold the FEMAP point's coordinates as read back. For iSub 1
                        ' and above they equal the chosen end, which .c1 now also holds.
                        Po(num.Point).x = wx
                        Po(num.Point).y = wy
                        Po(num.Point).z = wz
                        ' cp and cd come from this row, not from the FEMAP point. Types 600-602
                        ' leave the Gm row's own fidx, nfidxs and fidxs unchanged; only the new Po
                        ' slot and InIdx(.id).Po are written.
                        Po(num.Point).cp = .cp
                        Po(num.Point).cd = .cd


                    Case 610
                        ' Finds a curve from its start and end coordinates. A nonzero iPcp is the
                        ' FEMAP curve id, stored as a single-entry fidxs.
                        buf = GetCourveIdCoord2(Sx, Sy, Sz, Ex, Ey, Ez, iPcp)
                        ' Only iPcp decides success. The text from GetCourveIdCoord2 is appended
                        ' to the not-found message but is otherwise not tested.
                        If iPcp = 0 Then
                            buf = name & "ID:" & .id & "の設定の座標値のカーブは存在しませんでした。" & vbLf & buf
                            GoTo Check
                        Else
                            ' The curve found becomes this row's only FEMAP curve.
                            .fidx = iPcp
                            .nfidxs = 1
                            ' iw is allocated anew on each call, so the one-entry array stored in
                            ' .fidxs is not shared with any other record.
                            iw(0) = .fidx
                            .fidxs = iw
                            buf = ""
                            GoTo Check
                        End If
                    ' 611 searches for a curve between two existing points; both were checked as
                    ' created and not deleted at the top.
                    Case 611
                        ' p1 and p2 are resolved to FEMAP point ids before the search.
                        buf = GetCourveIdPoint2(Po(InIdx(.p1).Po).fidx, Po(InIdx(.p2).Po).fidx, iPcp)
                        If iPcp = 0 Then
                            buf = name & "ID:" & .id & "の設定のポイントIDのカーブは存在しませんでした。" & vbLf & buf
                            GoTo Check
                        Else
                            .fidx = iPcp
                            .nfidxs = 1
                            iw(0) = .fidx
                            .fidxs = iw
                            buf = ""
                            GoTo Check
                        End If
                    Case 612, 613
                        ' 612 keeps the converted .c1 as its search coordinate; only 613 replaces
                        ' it.
                        Select Case .iType
                            Case 613
                                ' 613 is not in the coordinate conversion list, so its search
                                ' coordinate comes from the FEMAP point behind p1.
                                buf = GetPointCoord(Po(InIdx(.p1).Po).fidx, Sx, Sy, Sz)
                                If buf.Length <> 0 Then
                                    buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                                    GoTo Check
                                End If
                        End Select

                        ' 612 and 613 both search by a single coordinate; only the wording of the
                        ' not-found message differs.
                        buf = GetCourveIdCenter(Sx, Sy, Sz, iPcp)
                        ' Both 612 and 613 reach the writes below only when iPcp is nonzero.
                        If iPcp = 0 Then
                            If .iType = 612 Then
                                buf = name & "ID:" & .id & "の設定の座標値のカーブは存在しませんでした。" & vbLf & buf
                                GoTo Check
                            ElseIf .iType = 613 Then
                                buf = name & "ID:" & .id & "の設定のポイントIDのカーブは存在しませんでした。" & vbLf & buf
                                GoTo Check
                            End If
                        End If
                        .fidx = iPcp
                        .nfidxs = 1
                        iw(0) = .fidx
                        .fidxs = iw
                        buf = ""
                        GoTo Check
                    Case 614
                        ' 614 takes the same converted coordinate as 612 but searches through
                        ' GetLineIdCenter, returning the id in iPcp.
                        buf = GetLineIdCenter(Sx, Sy, Sz, iPcp)
                        If iPcp = 0 Then
                            buf = name & "ID:" & .id & "の設定の座標値のカーブは存在しませんでした。" & vbLf & buf
                            GoTo Check
                        Else
                            .fidx = iPcp
                            .nfidxs = 1
                            iw(0) = .fidx
                            .fidxs = iw
                            buf = ""
                            GoTo Check
                        End If

                    Case 615, 617
                        ' iLCid is the record id of the surface (615) or solid (617), with the
                        ' sign removed.
                        Dim iLCid As Integer
                        ' The magnitude of p1 is the surface (615) or solid (617) id. A negative
                        ' p1 requires the curve's first point to match the start coordinate and
                        ' its second point to match the end coordinate. A positive p1 accepts
                        ' either direction.
                        iLCid = Math.Abs(.p1)
                        Dim b As Boolean
                        b = False
                        ' When b is True the direction must match: the start on the curve's first
                        ' point and the end on its second.
                        If .p1 < 0 Then b = True
                        ' Each FEMAP surface or solid behind the record is searched in turn.
                        For i = 0 To Gm(InIdx(iLCid).Gm).nfidxs - 1
                            Select Case .iType
                                Case 615
                                    'サーフェイス上のカーブをを抽出
                                    buf = GetSurfaceCurve(Gm(InIdx(iLCid).Gm).fidxs(i), nent, entIDs)
                                    If buf.Length <> 0 Then
                                        buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                                        GoTo Check
                                    End If
                                Case 617
                                    'ソリッド上のカーブをを抽出
                                    buf = GetSolidCurve(Gm(InIdx(iLCid).Gm).fidxs(i), nent, entIDs)
                                    If buf.Length <> 0 Then
                                        buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                                        GoTo Check
                                    End If
                            End Select
                            For j = 0 To nent - 1
                                ' GetCurvePoint supplies the curve's point ids; for a two-point
                                ' curve these are its ends.
                                buf = GetCurvePoint(entIDs(j), fcPnt1, npts, pntIDs)
                                If buf.Length <> 0 Then
                                    buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                                    GoTo Check
                                End If
                                ' Only two-point curves are compared. A curve with any other point
                                ' count ends the call with an internal error instead of being
                                ' skipped.
                                If npts = 2 Then
                                    'ポイントの必要なカーブの指定がある場合
                                    buf = GetPointCoord(pntIDs(0), wx, wy, wz)
                                    ' A failed read of either end point ends the call.
                                    If buf.Length <> 0 Then
                                        buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                                        GoTo Check
                                    End If
                                    buf = GetPointCoord(pntIDs(1), wx2, wy2, wz2)
                                    If buf.Length <> 0 Then
                                        buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                                        GoTo Check
                                    End If
                                    ' Example: for a curve from (0,0,0) to (1,0,0), a start of
                                    ' (1,0,0) and an end of (0,0,0) match only when p1 is
                                    ' positive, because only then is the reversed pair accepted.
                                    If b = True Then
                                        '入力された座標がサーフェイス上のポイント座標と同じだった場合終点側のカーブIDを返す
                                        If CoordConpair(Sx, Sy, Sz, wx, wy, wz) = True AndAlso _
                                        CoordConpair(Ex, Ey, Ez, wx2, wy2, wz2) = True Then
                                            ' With b True, only the ordered pair matches.
                                            iPcp = entIDs(j)
                                        End If
                                    Else
                                        '入力された座標がサーフェイス上のポイント座標と同じだった場合終点側のカーブIDを返す
                                        If (CoordConpair(Sx, Sy, Sz, wx, wy, wz) = True AndAlso _
                                        CoordConpair(Ex, Ey, Ez, wx2, wy2, wz2) = True) OrElse _
                                            (CoordConpair(Ex, Ey, Ez, wx, wy, wz) = True AndAlso _
                                            CoordConpair(Sx, Sy, Sz, wx2, wy2, wz2) = True) Then
                                            ' With b False, the pair matches in either order.
                                            iPcp = entIDs(j)
                                        End If
                                    End If
                                    ' The first matching curve ends the call. Curves are tried in
                                    ' the order returned for each surface or solid.
                                    If iPcp <> 0 Then
                                        ' Every success path for a found entity writes the same
                                        ' three fields: fidx, nfidxs = 1 and a one-entry fidxs.
                                        .fidx = iPcp
                                        .nfidxs = 1
                                        iw(0) = .fidx
                                        .fidxs = iw
                                        buf = ""
                                        GoTo Check
                                    End If
                                Else
                                    buf = "プログラムエラー(FemapGeometoryIdSet)" & vbLf &
                                    name & "ID:" & .id & "の設定でエラーが発生しました。"
                                    GoTo Check
                                End If
                            Next
                        Next

                        ' This is reached only when every curve of every surface or solid was
                        ' tried without a match, or when the record maps to no FEMAP entity.
                        Select Case .iType
                            Case 615
                                buf = name & "ID:" & .id & "のサーフェイス上に" &
                                              "入力した座標値のカーブは存在しませんでした。"
                                GoTo Check
                            Case 617
                                buf = name & "ID:" & .id & "のソリッド上に" &
                                              "入力した座標値のカーブは存在しませんでした。"
                                GoTo Check
                        End Select
                    Case 616, 618
                        Dim iLCid As Integer
                        ' Same sign rule as 615/617. Here, though, the FEMAP point ids behind p2
                        ' and p3 are compared with the curve's end point ids, not coordinates.
                        iLCid = Math.Abs(.p1)
                        Dim b As Boolean
                        b = False
                        ' When b is True, p2 must be the curve's first end and p3 its second.
                        If .p1 < 0 Then b = True
                        For i = 0 To Gm(InIdx(iLCid).Gm).nfidxs - 1
                            Select Case .iType
                                Case 616
                                    'サーフェイス上のカーブをを抽出
                                    buf = GetSurfaceCurve(Gm(InIdx(iLCid).Gm).fidxs(i), nent, entIDs)
                                    If buf.Length <> 0 Then
                                        buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                                        GoTo Check
                                    End If
                                Case 618
                                    'ソリッド上のカーブをを抽出
                                    buf = GetSolidCurve(Gm(InIdx(iLCid).Gm).fidxs(i), nent, entIDs)
                                    If buf.Length <> 0 Then
                                        buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                                        GoTo Check
                                    End If
                            End Select
                            'カーブの始点終点のポイントを求める
                            For j = 0 To nent - 1
                                ' GetCurveEndPoint returns the curve's end point ids; no
                                ' coordinates are read for 616/618.
                                buf = GetCurveEndPoint(entIDs(j), npts, pntIDs)
                                If buf.Length <> 0 Then
                                    buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                                    GoTo Check
                                End If
                                ' Only pntIDs(0) and pntIDs(1) are compared, as the start and end
                                ' point.
                                If b = True Then
                                    '入力されたポイントがカーブの始点終点と同じだった場合カーブIDを返す
                                    If Po(InIdx(.p2).Po).fidx = pntIDs(0) AndAlso _
                                    Po(InIdx(.p3).Po).fidx = pntIDs(1) Then
                                        ' Point ids are compared directly, so a different FEMAP
                                        ' point at the same location does not match.
                                        iPcp = entIDs(j)
                                    End If
                                Else
                                    '入力されたポイントがカーブの始点終点と同じだった場合カーブIDを返す
                                    If (Po(InIdx(.p2).Po).fidx = pntIDs(0) AndAlso _
                                    Po(InIdx(.p3).Po).fidx = pntIDs(1)) OrElse _
                                    (Po(InIdx(.p3).Po).fidx = pntIDs(0) AndAlso _
                                    Po(InIdx(.p2).Po).fidx = pntIDs(1)) Then
                                        iPcp = entIDs(j)
                                    End If
                                End If
                                ' The first matching curve wins and ends the call.
                                If iPcp <> 0 Then
                                    .fidx = iPcp
                                    .nfidxs = 1
                                    iw(0) = .fidx
                                    .fidxs = iw
                                    buf = ""
                                    GoTo Check
                                End If
                            Next
                        Next

                        ' The surface (616) and solid (618) messages differ only in their wording.
                        Select Case .iType
                            Case 616
                                buf = name & "ID:" & .id & "のサーフェイス上に" &
                                              "入力したポイントのカーブは存在しませんでした。"
                                GoTo Check
                            Case 618
                                buf = name & "ID:" & .id & "のソリッド上に" &
                                              "入力したポイントのカーブは存在しませんでした。"
                                GoTo Check
                        End Select
                    ' 620 searches surfaces by the converted start and end coordinates. From here
                    ' on, the helper's message is tested first, and any text ends the call.
                    Case 620
                        buf = GetSurfaceIdCoord2(Sx, Sy, Sz, Ex, Ey, Ez, iPcp)
                        If buf.Length <> 0 Then
                            buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                            GoTo Check
                        Else
                            ' With an empty message, a zero id is reported as not found.
                            If iPcp = 0 Then
                                buf = name & "ID:" & .id & "の設定の座標値のサーフェイスは存在しませんでした。" & vbLf & buf
                                GoTo Check
                            End If
                        End If
                        ' The search may return a negative id; only its magnitude is stored as the
                        ' FEMAP surface id.
                        iPcp = Math.Abs(iPcp)
                        .fidx = iPcp
                        .nfidxs = 1
                        iw(0) = .fidx
                        .fidxs = iw
                        buf = ""
                        GoTo Check
                    Case 621
                        ' The two points are passed as FEMAP point ids, resolved through
                        ' InIdx(..).Po.
                        buf = GetSurfaceIdPoint2(Po(InIdx(.p1).Po).fidx, Po(InIdx(.p2).Po).fidx, iPcp)
                        If buf.Length <> 0 Then
                            buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                            GoTo Check
                        Else
                            If iPcp = 0 Then
                                buf = name & "ID:" & .id & "の設定のポイントIDのサーフェイスは存在しませんでした。" & vbLf & buf
                                GoTo Check
                            End If
                        End If
                        ' As in 620, only the magnitude is stored.
                        iPcp = Math.Abs(iPcp)
                        .fidx = iPcp
                        .nfidxs = 1
                        iw(0) = .fidx
                        .fidxs = iw
                        buf = ""
                        GoTo Check
                    Case 622
                        '座標値の指定
                        buf = GetSurfaceIdCenter(Sx, Sy, Sz, iPcp)
                        If buf.Length <> 0 Then
                            buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                            GoTo Check
                        Else
                            If iPcp = 0 Then
                                buf = name & "ID:" & .id & "の設定の座標値のサーフェイスは存在しませんでした。" & vbLf & buf
                                GoTo Check
                            End If
                        End If
                        iPcp = Math.Abs(iPcp)
                        .fidx = iPcp
                        .nfidxs = 1
                        iw(0) = .fidx
                        .fidxs = iw
                        buf = ""
                        GoTo Check
                    Case 623
                        'カーブIDの指定
                        buf = GetSurfaceIdCurve2(Gm(InIdx(.p1).Gm).fidx, Gm(InIdx(.p2).Gm).fidx, iPcp)
                        If buf.Length <> 0 Then
                            buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                            GoTo Check
                        Else
                            If iPcp = 0 Then
                                buf = name & "ID:" & .id & "の設定のカーブIDのサーフェイスは存在しませんでした。" & vbLf & buf
                                GoTo Check
                            End If
                        End If
                        ' Unlike 620-622, the id from GetSurfaceIdCurve2 is stored as returned,
                        ' without Abs.
                        .fidx = iPcp
                        .nfidxs = 1
                        iw(0) = .fidx
                        .fidxs = iw
                        buf = ""
                        GoTo Check
                    Case 624
                        '座標値の指定
                        For i = 0 To Gm(InIdx(Math.Abs(.p1)).Gm).nfidxs - 1
                            ' The sign of p1 selects the M variant of the search, and the
                            ' magnitude is the surface id. Only a positive result stops the loop
                            ' early.
                            If .p1 > 0 Then
                                ' p1 > 0 uses GetSurfaceSurfaceIdCoord2 and p1 < 0 uses
                                ' GetSurfaceSurfaceIdCoord2M; each is given one FEMAP surface of
                                ' p1 and both converted coordinates.
                                buf = GetSurfaceSurfaceIdCoord2(Gm(InIdx(Math.Abs(.p1)).Gm).fidxs(i), Sx, Sy, Sz, Ex, Ey, Ez, iPcp)
                            Else
                                buf = GetSurfaceSurfaceIdCoord2M(Gm(InIdx(Math.Abs(.p1)).Gm).fidxs(i), Sx, Sy, Sz, Ex, Ey, Ez, iPcp)
                            End If
                            ' A helper message from any surface ends the call at once.
                            If buf.Length <> 0 Then
                                buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                                GoTo Check
                            Else
                                ' A negative result does not stop the loop, so a later surface can
                                ' replace it; the value left after the last query is what the test
                                ' below sees.
                                If iPcp > 0 Then Exit For
                            End If
                        Next
                        ' Any nonzero result counts as found and is stored as its magnitude.
                        If iPcp <> 0 Then
                            ' A negative id left by the last surface is stored as its magnitude.
                            .fidx = Math.Abs(iPcp)
                            .nfidxs = 1
                            iw(0) = .fidx
                            .fidxs = iw
                            buf = ""
                            GoTo Check
                        Else
                            buf = name & "ID:" & .id & "の設定の座標値のサーフェイスは存在しませんでした。" & vbLf & buf
                            GoTo Check
                        End If
                    Case 625
                        'ポイントIDの指定
                        For i = 0 To Gm(InIdx(Math.Abs(.p1)).Gm).nfidxs - 1
                            ' The same sign rule as 624 applies, with the FEMAP point ids of p2
                            ' and p3 in place of coordinates.
                            If .p1 > 0 Then
                                buf = GetSurfaceSurfaceIdPoint2(Gm(InIdx(Math.Abs(.p1)).Gm).fidxs(i), Po(InIdx(.p2).Po).fidx, Po(InIdx(.p3).Po).fidx, iPcp)
                            Else
                                buf = GetSurfaceSurfaceIdPoint2M(Gm(InIdx(Math.Abs(.p1)).Gm).fidxs(i), Po(InIdx(.p2).Po).fidx, Po(InIdx(.p3).Po).fidx, iPcp)
                            End If
                            If buf.Length <> 0 Then
                                buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                                GoTo Check
                            Else
                                If iPcp > 0 Then Exit For
                            End If
                        Next
                        ' Only a positive id counts as found here; zero or negative is reported as
                        ' not found.
                        If iPcp > 0 Then
                            .fidx = Math.Abs(iPcp)
                            .nfidxs = 1
                            iw(0) = .fidx
                            .fidxs = iw
                            buf = ""
                            GoTo Check
                        Else
                            buf = name & "ID:" & .id & "の設定のポイントIDのサーフェイスは存在しませんでした。" & vbLf & buf
                            GoTo Check
                        End If
                    ' 626 uses p1 as it stands, without Abs, and tries each of its FEMAP surfaces
                    ' with the two FEMAP curves.
                    Case 626
                        'カーブIDの抽出
                        For i = 0 To Gm(InIdx(.p1).Gm).nfidxs - 1
                            ' p2 and p3 are resolved to FEMAP curve ids. Each FEMAP surface behind
                            ' p1 is tried until one yields a surface.
                            buf = GetSurfaceSurfaceIdCurve2(Gm(InIdx(.p1).Gm).fidxs(i), Gm(InIdx(.p2).Gm).fidx, Gm(InIdx(.p3).Gm).fidx, iPcp)
                            If buf.Length <> 0 Then
                                buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                                GoTo Check
                            Else
                                ' Any nonzero id is stored as returned and ends the call.
                                If iPcp <> 0 Then
                                    .fidx = iPcp
                                    .nfidxs = 1
                                    iw(0) = .fidx
                                    .fidxs = iw
                                    buf = ""
                                    GoTo Check
                                End If
                            End If
                        Next
                        ' This is reached when no surface gave an id, including when p1 maps to no
                        ' FEMAP surfaces.
                        buf = name & "ID:" & .id & "の設定のカーブIDのサーフェイスは存在しませんでした。" & vbLf & buf
                        GoTo Check
                    Case 627
                        'サーフェイスIDの抽出
                        For i = 0 To Gm(InIdx(Math.Abs(.p1)).Gm).nfidxs - 1
                            ' The same sign rule as 624, applied to the solids behind p1.
                            If .p1 > 0 Then
                                buf = GetSolidSurfaceIdCoord2(Gm(InIdx(Math.Abs(.p1)).Gm).fidxs(i), Sx, Sy, Sz, Ex, Ey, Ez, iPcp)
                            Else
                                buf = GetSolidSurfaceIdCoord2M(Gm(InIdx(Math.Abs(.p1)).Gm).fidxs(i), Sx, Sy, Sz, Ex, Ey, Ez, iPcp)
                            End If
                            ' This loop has no exit on a hit, so each solid is queried unless a
                            ' helper returns a message, and the value left in iPcp after the last
                            ' query decides the result below.
                            If buf.Length <> 0 Then
                                buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                                GoTo Check
                            End If
                        Next
                        ' Types 627 to 634 do not jump to Check on success. They fall through to
                        ' the final reset of buf, which returns "" just the same.
                        If iPcp = 0 Then
                            ' From 627 on, the not-found messages do not carry the helper's text.
                            buf = name & "ID:" & .id & "の設定の座標値のサーフェイスは存在しませんでした。"
                            GoTo Check
                        Else
                            ' The id is stored as returned, without the Abs that 624 and 625
                            ' apply.
                            .fidx = iPcp
                            .nfidxs = 1
                            iw(0) = .fidx
                            .fidxs = iw
                        End If
                    Case 628
                        'サーフェイスIDの抽出
                        For i = 0 To Gm(InIdx(Math.Abs(.p1)).Gm).nfidxs - 1
                            If .p1 > 0 Then
                                buf = GetSolidSurfaceIdPoint2(Gm(InIdx(Math.Abs(.p1)).Gm).fidxs(i), Po(InIdx(.p2).Po).fidx, Po(InIdx(.p3).Po).fidx, iPcp)
                            Else
                                buf = GetSolidSurfaceIdPoint2M(Gm(InIdx(Math.Abs(.p1)).Gm).fidxs(i), Po(InIdx(.p2).Po).fidx, Po(InIdx(.p3).Po).fidx, iPcp)
                            End If
                            If buf.Length <> 0 Then
                                buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                                GoTo Check
                            Else
                                ' 628 and 629 stop at the first nonzero id, negative ids included.
                                If iPcp <> 0 Then Exit For
                            End If
                        Next
                        If iPcp = 0 Then
                            buf = name & "ID:" & .id & "の設定のポイントIDのサーフェイスは存在しませんでした。"
                            GoTo Check
                        Else
                            .fidx = iPcp
                            .fidx = iPcp
                            .nfidxs = 1
                            iw(0) = .fidx
                            .fidxs = iw
                        End If
                    Case 629
                        'サーフェイスIDの抽出
                        For i = 0 To Gm(InIdx(.p1).Gm).nfidxs - 1
                            buf = GetSolidSurfaceIdCurve2(Gm(InIdx(.p1).Gm).fidxs(i), Gm(InIdx(.p2).Gm).fidx, Gm(InIdx(.p3).Gm).fidx, iPcp)
                            If buf.Length <> 0 Then
                                buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                                GoTo Check
                            Else
                                If iPcp <> 0 Then Exit For
                            End If
                        Next
                        If iPcp = 0 Then
                            buf = name & "ID:" & .id & "の設定のカーブIDのサーフェイスは存在しませんでした。"
                            GoTo Check
                        Else
                            .fidx = iPcp
                            .nfidxs = 1
                            iw(0) = .fidx
                            .fidxs = iw
                        End If
                    Case 630
                        ' 630 searches solids by the converted start and end coordinates.
                        buf = GetSolidIdCoord2(Sx, Sy, Sz, Ex, Ey, Ez, iPcp)
                        If buf.Length <> 0 Then
                            buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                            GoTo Check
                        Else
                            If iPcp = 0 Then
                                buf = name & "ID:" & .id & "の設定の座標値のソリッドは存在しませんでした。"
                                GoTo Check
                            Else
                                .fidx = iPcp
                                .nfidxs = 1
                                iw(0) = .fidx
                                .fidxs = iw
                            End If
                        End If

                    Case 631
                        ' p1 and p2 are passed as the FEMAP ids of the two points.
                        buf = GetSolidIdPoint2(Po(InIdx(.p1).Po).fidx, Po(InIdx(.p2).Po).fidx, iPcp)
                        If buf.Length <> 0 Then
                            buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                            GoTo Check
                        Else
                            If iPcp = 0 Then
                                buf = name & "ID:" & .id & "の設定のポイントIDのソリッドは存在しませんでした。"
                                GoTo Check
                            Else
                                .fidx = iPcp
                                .nfidxs = 1
                                iw(0) = .fidx
                                .fidxs = iw
                            End If
                        End If

                    Case 632
                        ' 632 searches solids by the single converted coordinate.
                        buf = GetSolidIdCenter(Sx, Sy, Sz, iPcp)
                        If buf.Length <> 0 Then
                            buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                            GoTo Check
                        Else
                            If iPcp = 0 Then
                                buf = name & "ID:" & .id & "の設定の座標値のソリッドは存在しませんでした。"
                                GoTo Check
                            Else
                                .fidx = iPcp
                                .nfidxs = 1
                                iw(0) = .fidx
                                .fidxs = iw
                            End If
                        End If

                    Case 633
                        ' 633 passes the primary fidx of both curve records, the same ids the
                        ' checks above loaded.
                        buf = GetSolidIdCurve2(Gm(InIdx(.p1).Gm).fidx, Gm(InIdx(.p2).Gm).fidx, iPcp)
                        If buf.Length <> 0 Then
                            buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                            GoTo Check
                        Else
                            If iPcp = 0 Then
                                buf = name & "ID:" & .id & "の設定のカーブIDのソリッドは存在しませんでした。"
                                GoTo Check
                            Else
                                .fidx = iPcp
                                .nfidxs = 1
                                iw(0) = .fidx
                                .fidxs = iw
                            End If
                        End If

                    Case 634
                        ' 634 passes the primary fidx of both surface records, although the checks
                        ' above tested their fidxs lists.
                        buf = GetSolidIdSurface2(Gm(InIdx(.p1).Gm).fidx, Gm(InIdx(.p2).Gm).fidx, iPcp)
                        If buf.Length <> 0 Then
                            buf = name & "ID:" & .id & "の設定でエラーが発生しました。" & vbLf & buf
                            GoTo Check
                        Else
                            If iPcp = 0 Then
                                buf = name & "ID:" & .id & "の設定のサーフェイスIDのソリッドは存在しませんでした。"
                                GoTo Check
                            Else
                                .fidx = iPcp
                                .nfidxs = 1
                                iw(0) = .fidx
                                .fidxs = iw
                            End If
                        End If
                        'ポイントコピー
                    Case 640
                        ' Existence is tested through the slot's id rather than fidx. The FEMAP
                        ' point is then loaded to catch a deletion made in FEMAP.
                        If Po(InIdx(.p1).Po).id = 0 Then
                            ' This message starts with "ID:" and leaves out the name prefix.
                            buf = "ID:" & .id & "の設定のポイントIDのポイントは存在しませんでした。"
                            GoTo Check
                        Else
                            ' The source point must still load in FEMAP before anything is copied.
                            rc = fePoint.get(Po(InIdx(.p1).Po).fidx)
                            If rc = 0 Then
                                buf = name & "ID:" & .id & "のポイントID:" & .p1 &
                                              "は削除されています。"
                                GoTo Check
                            Else
                                ' The copy reuses p1's FEMAP point, so no new FEMAP point is made.
                                ' The values are written into the slot that InIdx(.id).Po already
                                ' points at.
                                Po(InIdx(.id).Po).fidx = Po(InIdx(.p1).Po).fidx
                                ' The coordinates are copied from the source slot's stored values,
                                ' not read again from FEMAP.
                                Po(InIdx(.id).Po).x = Po(InIdx(.p1).Po).x
                                Po(InIdx(.id).Po).y = Po(InIdx(.p1).Po).y
                                Po(InIdx(.id).Po).z = Po(InIdx(.p1).Po).z

                                ' cd and cp also come from the source slot, so the copy keeps the
                                ' source's values rather than its own row's.
                                Po(InIdx(.id).Po).cd = Po(InIdx(.p1).Po).cd
                                Po(InIdx(.id).Po).cp = Po(InIdx(.p1).Po).cp
                            End If
                        End If
                    Case 641
                        ' The source row's id is tested instead of its fidx, so a row with id 0
                        ' counts as missing; only the primary fidx is loaded after that.
                        If Gm(InIdx(.p1).Gm).id = 0 Then
                            buf = "ID:" & .id & "の設定のカーブIDのカーブは存在しませんでした。"
                            GoTo Check
                        Else
                            ' The copy reuses the source's FEMAP entities, so this record refers
                            ' to the same curve rather than a new one.
                            rc = feCurve.get(Gm(InIdx(.p1).Gm).fidx)
                            If rc = 0 Then
                                buf = name & "ID:" & .id & "のカーブID:" & .p1 &
                                              "は削除されています。"
                                GoTo Check
                            Else
                                ' After this, the copy's fidx and nfidxs equal the source's.
                                .fidx = Gm(InIdx(.p1).Gm).fidx
                                .nfidxs = Gm(InIdx(.p1).Gm).nfidxs
                                ' Arrays are reference types, so this record and the source record
                                ' share one fidxs array. Changing an element through either record
                                ' changes both.
                                .fidxs = Gm(InIdx(.p1).Gm).fidxs
                            End If
                        End If
                    Case 642
                        If Gm(InIdx(.p1).Gm).id = 0 Then
                            buf = "ID:" & .id & "の設定のサーフェイスIDのサーフェイスは存在しませんでした。"
                            GoTo Check
                        Else
                            ' As for 641, only the primary fidx is loaded.
                            rc = feSurface.get(Gm(InIdx(.p1).Gm).fidx)
                            If rc = 0 Then
                                buf = name & "ID:" & .id & "のサーフェイスID:" & .p1 &
                                              "は削除されています。"
                                GoTo Check
                            Else
                                .fidx = Gm(InIdx(.p1).Gm).fidx
                                .nfidxs = Gm(InIdx(.p1).Gm).nfidxs
                                ' As with 641, fidxs is shared with the source row.
                                .fidxs = Gm(InIdx(.p1).Gm).fidxs
                            End If
                        End If
                    Case 643
                        ' The existence test, the load and all three copied fields use the
                        ' magnitude of p1.
                        If Gm(InIdx(Math.Abs(.p1)).Gm).id = 0 Then
                            buf = "ID:" & .id & "の設定のソリッドIDのソリッドは存在しませんでした。"
                            GoTo Check
                        Else
                            ' The sign of p1 is dropped for the lookup; the message still shows p1
                            ' as entered.
                            rc = feSolid.get(Gm(InIdx(Math.Abs(.p1)).Gm).fidx)
                            If rc = 0 Then
                                buf = name & "ID:" & .id & "のソリッドID:" & .p1 &
                                              "は削除されています。"
                                GoTo Check
                            Else
                                .fidx = Gm(InIdx(Math.Abs(.p1)).Gm).fidx
                                .nfidxs = Gm(InIdx(Math.Abs(.p1)).Gm).nfidxs
                                .fidxs = Gm(InIdx(Math.Abs(.p1)).Gm).fidxs
                            End If
                        End If
                End Select
                '今は例外なし(要素の作成不可の理由の場合)
                buf = ""

            End With
        Catch exc As Exception
            ' Any exception ends in this message, carrying the exception text and stack trace so
            ' the failing step can be found.
            buf = "ジオメトリのID設定中に予期しないエラーが発生しました。" & _
                  vbLf & exc.Message & _
                  vbLf & exc.StackTrace

        End Try
' Every path reaches here. An empty string means the ids were set; anything else is the message to
' show.
Check:
        ' The Catch message reaches this return too, with no further handling.
        Return buf

    End Function

End Module
