Option Strict Off
Option Explicit On
Imports femap

Partial Module MdFemap

    '============================================================================
    ' Function: FemapLineFromCurves
    ' Input   : idx - Gmのインデックス
    ' Output  : ""=OK, other=NG、p1/p2 にラインの始点・終点
    ' 処理内容: カーブを参照するライン(平行・角度・接線・垂線・2カーブ接線・中間線)の両端を求める
    '============================================================================
    Public Function FemapLineFromCurves(ByVal idx As Integer, ByRef p1() As Double, ByRef p2() As Double) As String
        With Gm(idx)
            Dim msg As String
            Dim q1(), q2() As Double
            ' Point 1 is read before the curve because every line type here starts from it or uses
            ' it to pick a side or solution.
            msg = FemapGmPointXYZ(idx, 1, q1) : If msg.Length Then Return msg
            Dim a(), b(), ctr(), nrm() As Double, r As Double
            ' The shape of curve 1 comes back as its end points a and b, and for an arc or circle
            ' also its centre, normal and radius; ctr left as Nothing is the sign, tested below,
            ' that the curve is taken as straight from a to b.
            msg = FemapCurveShape(.t1, a, b, ctr, nrm, r) : If msg.Length Then Return msg
            ' The work-plane normal is the axis used below to turn directions within the plane.
            Dim wz() As Double = FvUnit(femap.Info_WorkplaneZ)
            ' The chord from start to end serves as the direction of a straight curve 1; the arc
            ' branches below replace or ignore it.
            Dim dir() As Double = FvUnit(FvSub(b, a))
            Select Case .iType
                Case 3, 13 '平行(オフセット距離、ポイント側)
                    If ctr IsNot Nothing Then Return "ラインID:" & .id & "のカーブ1は直線を指定して下さい。"
                    ' The part of (point − start) at right angles to the line is kept, so the
                    ' offset goes toward the point's side; e.g. a=(0,0,0), b=(10,0,0), q1=(3,4,0)
                    ' leaves off=(0,4,0).
                    Dim off() As Double = FvSub(q1, a)
                    off = FvSub(off, FvScale(dir, FvDot(off, dir)))
                    ' A point lying on the line gives no side, so the left-hand normal in the work
                    ' plane (wz × dir) is used instead.
                    If FvLen(off) <= 0.000001 Then off = FvCross(wz, dir)
                    ' The offset is scaled to .Leng, continuing the example with Leng=2 to get
                    ' p1=(0,2,0), p2=(10,2,0); a negative .Leng puts the line on the far side.
                    off = FvScale(FvUnit(off), .Leng)
                    p1 = FvAdd(a, off) : p2 = FvAdd(b, off)
                Case 5, 15 'カーブに対する角度と長さ
                    ' On an arc, the reference direction becomes the tangent at the circle point
                    ' nearest point 1 (normal × radial).
                    If ctr IsNot Nothing Then dir = FvUnit(FvCross(nrm, FvSub(FvNearOnCircle(ctr, nrm, r, q1), ctr)))
                    Dim t As Double = .Ang * Math.PI / 180.0
                    ' The direction is turned by .Ang about wz: dir=(1,0,0), wz=(0,0,1), Ang=90
                    ' gives d=(0,1,0).
                    Dim d() As Double = FvAdd(FvScale(dir, Math.Cos(t)), FvScale(FvCross(wz, dir), Math.Sin(t)))
                    p1 = q1 : p2 = FvAdd(q1, FvScale(FvUnit(d), .Leng))
                Case 6, 16, 7, 17 '接線・垂線(ポイント2は近い側の指定)
                    Dim q2n() As Double
                    ' Point 2 never becomes an end point; it only sets the length for a straight
                    ' tangent or picks between two candidate points on a circle.
                    msg = FemapGmPointXYZ(idx, 2, q2n) : If msg.Length Then Return msg
                    p1 = q1
                    If ctr Is Nothing Then
                        If .iType = 6 OrElse .iType = 16 Then
                            ' The line runs from point 1 parallel to the straight curve, ending at
                            ' point 2's projection on it: q1=(0,5,0), dir=(1,0,0), q2=(7,9,0)
                            ' gives p2=(7,5,0).
                            p2 = FvAdd(q1, FvScale(dir, FvDot(FvSub(q2n, q1), dir)))
                        Else
                            ' The perpendicular ends at the foot on the curve's infinite line:
                            ' a=(0,0,0), dir=(1,0,0), q1=(3,4,0) gives p2=(3,0,0).
                            p2 = FvAdd(a, FvScale(dir, FvDot(FvSub(q1, a), dir)))
                        End If
                    Else
                        Dim w() As Double = FvSub(q1, ctr)
                        ' The component along the arc normal is removed, so w and d are measured
                        ' in the arc's plane.
                        w = FvSub(w, FvScale(nrm, FvDot(w, nrm)))
                        Dim d As Double = FvLen(w)
                        If d <= 0.000001 Then Return "ラインID:" & .id & "のポイントがカーブ1の中心にあります。"
                        w = FvScale(w, 1.0 / d)
                        Dim c1(), c2() As Double
                        If .iType = 6 OrElse .iType = 16 Then
                            ' A tangent exists only for a point strictly outside the circle.
                            If d <= r Then Return "ラインID:" & .id & "のポイントからカーブ1への接線が引けません。"
                            ' phi is the angle at the centre between point 1 and a touching point,
                            ' cos(phi)=r/d; with r=3, d=5 the touching points are ctr+3·(0.6·w ±
                            ' 0.8·s) and the tangent is 4 long.
                            Dim phi As Double = Math.Acos(r / d)
                            Dim s() As Double = FvCross(nrm, w)
                            c1 = FvAdd(ctr, FvScale(FvAdd(FvScale(w, Math.Cos(phi)), FvScale(s, Math.Sin(phi))), r))
                            c2 = FvAdd(ctr, FvScale(FvAdd(FvScale(w, Math.Cos(phi)), FvScale(s, -Math.Sin(phi))), r))
                        Else
                            ' A perpendicular from the point meets the circle on the line through
                            ' the centre, at the near point (+r) and the far point (−r).
                            c1 = FvAdd(ctr, FvScale(w, r))
                            c2 = FvAdd(ctr, FvScale(w, -r))
                        End If
                        ' Of the two candidates the one closer to point 2 is taken; a tie goes to
                        ' c1.
                        p2 = If(FvLen(FvSub(c1, q2n)) <= FvLen(FvSub(c2, q2n)), c1, c2)
                    End If
            End Select
            ' An iType matched by no case also reaches here and returns "" with p1 and p2 as
            ' passed in.
            Return ""
        End With
    End Function

    '============================================================================
    ' Function: FemapLineTwoCurves
    ' Output  : ""=OK, other=NG、p1/p2 にラインの始点・終点
    ' 処理内容: 2カーブの共通接線(8,18 ポイントに近いもの)または中間線(9)の両端を求める
    '============================================================================
    Public Function FemapLineTwoCurves(ByVal idx As Integer, ByRef p1() As Double, ByRef p2() As Double) As String
        With Gm(idx)
            Dim msg As String
            Dim a1(), b1(), c1(), n1(), a2(), b2(), c2(), n2() As Double, r1, r2 As Double
            msg = FemapCurveShape(.t1, a1, b1, c1, n1, r1) : If msg.Length Then Return msg
            msg = FemapCurveShape(.t2, a2, b2, c2, n2, r2) : If msg.Length Then Return msg
            ' The middle line needs only the end points of both curves, so neither the point nor
            ' an arc check is used for type 9.
            If .iType = 9 Then '中間線
                ' Curve 2's ends are swapped when pairing start with start is longer than pairing
                ' across; e.g. (0,0)-(10,0) against (10,2)-(0,2) gives about 20.4 versus 4, so
                ' they swap and the line runs (0,1)-(10,1).
                If FvLen(FvSub(a1, a2)) + FvLen(FvSub(b1, b2)) > FvLen(FvSub(a1, b2)) + FvLen(FvSub(b1, a2)) Then
                    Dim t() As Double = a2 : a2 = b2 : b2 = t
                End If
                p1 = FvScale(FvAdd(a1, a2), 0.5) : p2 = FvScale(FvAdd(b1, b2), 0.5)
                Return ""
            End If
            ' A common tangent is computed only between two curves that both report a centre.
            If c1 Is Nothing OrElse c2 Is Nothing Then Return "ラインID:" & .id & "のカーブ1・カーブ2は円弧または円を指定して下さい。"
            Dim q() As Double
            ' Point 1 only chooses which of up to four common tangents is returned.
            msg = FemapGmPointXYZ(idx, 1, q) : If msg.Length Then Return msg
            Dim w() As Double = FvSub(c2, c1)
            ' The centre offset is flattened into curve 1's plane, and the tangents are solved in
            ' that plane.
            w = FvSub(w, FvScale(n1, FvDot(w, n1)))
            Dim dd As Double = FvLen(w)
            If dd <= 0.000001 Then Return "ラインID:" & .id & "のカーブ1・カーブ2の中心が一致しています。"
            w = FvScale(w, 1.0 / dd)
            ' s is the in-plane unit vector at right angles to the centre line, used to build the
            ' two mirror solutions.
            Dim s() As Double = FvCross(n1, w)
            Dim best As Double = Double.MaxValue
            ' sg=1 gives the outer tangents (both radii on the same side), sg=−1 the crossing
            ' inner ones.
            For Each sg As Integer In {1, -1}
                ' The tangent touches at c1+r1·m and c2+sg·r2·m with the line square to m, which
                ' needs m·w = (r1 − sg·r2)/dd; e.g. r1=3, r2=1, dd=10 gives k=0.2 outer and 0.4
                ' inner.
                Dim k As Double = (r1 - sg * r2) / dd
                ' |k|>1 means that family of tangents does not exist, as when one circle lies
                ' inside the other or, for inner ones, when the circles overlap.
                If Math.Abs(k) > 1 Then Continue For
                For Each sh As Integer In {1, -1}
                    Dim m() As Double = FvAdd(FvScale(w, k), FvScale(s, sh * Math.Sqrt(1 - k * k)))
                    Dim t1() As Double = FvAdd(c1, FvScale(m, r1)), t2() As Double = FvAdd(c2, FvScale(m, sg * r2))
                    ' Each candidate is scored by the distance from the middle of its tangent
                    ' segment to point 1; the smallest wins.
                    Dim dist As Double = FvLen(FvSub(FvScale(FvAdd(t1, t2), 0.5), q))
                    If dist < best Then best = dist : p1 = t1 : p2 = t2
                Next
            Next
            ' best still at its start value means all four candidates were skipped.
            If best = Double.MaxValue Then Return "ラインID:" & .id & "のカーブ1・カーブ2の接線が引けません。"
            Return ""
        End With
    End Function

    '============================================================================
    ' Function: FemapGeometryArc
    ' Input   : idx - Gmのインデックス
    ' Output  : ""=OK, other=NG
    ' 処理内容: 円弧(3点・中心始点終点・始点終点半径・始点終点角度・中心始点角度・中心始点長さ)を作成
    '============================================================================
    Public Function FemapGeometryArc(ByVal idx As Integer) As String
        ' Any exception becomes a returned message with the exception text and stack trace, so
        ' callers only see strings.
        Try
            With Gm(idx)
                Dim msg As String
                Dim q1(), q2(), q3() As Double
                msg = FemapGmPointXYZ(idx, 1, q1) : If msg.Length Then Return msg
                msg = FemapGmPointXYZ(idx, 2, q2) : If msg.Length Then Return msg
                Dim wz() As Double = FvUnit(femap.Info_WorkplaneZ)
                ' The ID the next curve will receive is recorded before creating it and is used
                ' afterwards for the FemapCurveSize call.
                .fidx = femap.Info_NextID(zDataType.FT_CURVE)
                .nfidxs = 0
                Select Case .iType
                    Case 20, 30, 21, 31 '3点(始点・通過点・終点)、中心・始点・終点
                        msg = FemapGmPointXYZ(idx, 3, q3) : If msg.Length Then Return msg
                        ' A units digit of 0 (20, 30) means start, through and end points; 1 (21,
                        ' 31) means centre, start and end. Whether the tens group reads point IDs
                        ' or coordinates is settled in FemapGmPointXYZ.
                        If .iType Mod 10 = 0 Then
                            rc = femap.feArcPoints(q1, q2, q3)
                        Else
                            Dim n() As Double = FvCross(FvSub(q2, q1), FvSub(q3, q1))
                            ' The three points' own plane normal replaces the work-plane normal
                            ' unless it is nearly parallel to it, so an arc off the work plane
                            ' keeps its points' plane.
                            If Math.Abs(FvDot(FvUnit(n), wz)) < 0.999999 AndAlso FvLen(n) > 0.000001 Then wz = FvUnit(n)
                            rc = femap.feArcCenterStartEnd(q1, q2, q3, wz)
                        End If
                    Case 22, 32, 23, 33 '始点・終点と半径または角度
                        Dim u() As Double = FvSub(q2, q1)
                        Dim d As Double = FvLen(u)
                        If d <= 0.000001 Then Return "円弧ID:" & .id & "の始点と終点が一致しています。"
                        Dim h As Double
                        If .iType Mod 10 = 2 Then
                            ' No circle of that radius passes through both ends when |Rad| is
                            ' under half the chord.
                            If Math.Abs(.Rad) < d / 2 Then Return "円弧ID:" & .id & "の半径が小さすぎます。"
                            ' h is the signed distance from chord middle to centre: q1=(0,0,0),
                            ' q2=(6,0,0), Rad=5 gives h=4 and centre (3,4,0); Rad=−5 gives
                            ' (3,−4,0).
                            h = Math.Sqrt(.Rad * .Rad - d * d / 4) * Math.Sign(.Rad)
                        Else
                            If .Ang <= 0 OrElse .Ang >= 360 Then Return "円弧ID:" & .id & "の角度は0～360の間で入力して下さい。"
                            ' .Ang is the swept angle, so h=(d/2)/tan(Ang/2): d=6 with Ang=90
                            ' gives h=3, and angles over 180 make h negative, moving the centre to
                            ' the other side.
                            h = d / 2 / Math.Tan(.Ang * Math.PI / 360.0)
                        End If
                        ' The centre sits at the chord middle offset by h along the in-plane
                        ' normal wz × u.
                        Dim c() As Double = FvAdd(FvScale(FvAdd(q1, q2), 0.5), FvScale(FvUnit(FvCross(wz, u)), h))
                        rc = femap.feArcCenterStartEnd(c, q1, q2, wz)
                    Case 24, 34, 25, 35 '中心・始点と角度または弧長
                        Dim r As Double = FvLen(FvSub(q2, q1))
                        If r <= 0.000001 Then Return "円弧ID:" & .id & "の中心と始点が一致しています。"
                        ' The sweep comes either from .Ang in degrees (units digit 4) or from arc
                        ' length over radius (5); e.g. Leng=π·r/2 gives a quarter turn.
                        Dim ang As Double = If(.iType Mod 10 = 4, .Ang * Math.PI / 180.0, .Leng / r)
                        If ang <= 0 OrElse ang >= 2 * Math.PI Then Return "円弧ID:" & .id & "の角度は0～360の間で入力して下さい。"
                        Dim u() As Double = FvSub(q2, q1)
                        ' The end point is the start radius u turned by ang about wz: centre at
                        ' origin, u=(2,0,0), ang=90° gives e=(0,2,0).
                        Dim e() As Double = FvAdd(q1, FvAdd(FvScale(u, Math.Cos(ang)), FvScale(FvCross(wz, u), Math.Sin(ang))))
                        rc = femap.feArcCenterStartEnd(q1, q2, e, wz)
                    Case Else
                        Return "円弧ID:" & .id & "(TYPE " & .Type & ")の作成には対応していません。"
                End Select
                ' A zero result from the create call is reported as failure, and no size step is
                ' run.
                If rc = 0 Then Return "円弧ID:" & .id & "が作成できませんでした。"
                Return FemapCurveSize(.fidx, .dv)
            End With
        Catch ex As Exception
            Return "円弧ID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    '============================================================================
    ' Function: FemapGeometryCircle
    ' Input   : idx - Gmのインデックス
    ' Output  : ""=OK, other=NG
    ' 処理内容: 円(3点・中心と点・直径両端・中心と直径/半径・2点と半径・中心とカーブ接線・
    '           2カーブ接線と半径・同心円)をワークプレーン上に作成
    '============================================================================
    Public Function FemapGeometryCircle(ByVal idx As Integer) As String
        Try
            With Gm(idx)
                Dim msg As String
                Dim q1(), q2(), q3(), c() As Double
                Dim r As Double
                Dim wz() As Double = FvUnit(femap.Info_WorkplaneZ)
                ' Types 47 and 48 are defined by curves alone and read no point 1.
                If .iType <> 47 AndAlso .iType <> 48 Then
                    msg = FemapGmPointXYZ(idx, 1, q1) : If msg.Length Then Return msg
                End If
                Select Case .iType
                    ' Only these types read point 2; the three-point types read points 2 and 3
                    ' together below.
                    Case 41, 42, 45, 51, 52, 55
                        msg = FemapGmPointXYZ(idx, 2, q2) : If msg.Length Then Return msg
                End Select
                Select Case .iType
                    Case 40, 50 '3点
                        ' For the three-point types c and r stay unset; the circle is made
                        ' straight from the points further down.
                        msg = FemapGmPointXYZ(idx, 3, q3) : If msg.Length Then Return msg
                    Case 41, 51 '中心と円周上の点
                        c = q1 : r = FvLen(FvSub(q2, q1))
                    Case 42, 52 '直径の両端
                        c = FvScale(FvAdd(q1, q2), 0.5) : r = FvLen(FvSub(q2, q1)) / 2
                    Case 43, 53 '中心と直径
                        c = q1 : r = .Dia / 2
                    Case 44, 54 '中心と半径
                        c = q1 : r = .Rad
                    Case 45, 55 '2点と半径
                        Dim u() As Double = FvSub(q2, q1)
                        Dim d As Double = FvLen(u)
                        If d <= 0.000001 OrElse Math.Abs(.Rad) < d / 2 Then Return "サークルID:" & .id & "の半径が小さすぎます。"
                        ' The centre is found as in the arc code: chord middle plus the signed
                        ' offset along wz × u, with the side chosen by the sign of .Rad.
                        c = FvAdd(FvScale(FvAdd(q1, q2), 0.5), FvScale(FvUnit(FvCross(wz, u)), Math.Sqrt(.Rad * .Rad - d * d / 4) * Math.Sign(.Rad)))
                        r = Math.Abs(.Rad)
                    Case 46, 56 '中心とカーブ2に接する
                        Dim a(), b(), cc(), nn() As Double, rr As Double
                        msg = FemapCurveShape(.t2, a, b, cc, nn, rr) : If msg.Length Then Return msg
                        c = q1
                        If cc Is Nothing Then
                            Dim dir() As Double = FvUnit(FvSub(b, a))
                            ' Against a straight curve, r is the distance from the centre to its
                            ' infinite line (the component of q1−a at right angles to dir).
                            r = FvLen(FvSub(FvSub(q1, a), FvScale(dir, FvDot(FvSub(q1, a), dir))))
                        Else
                            ' Against an arc, r is the centre-to-centre distance minus rr, as an
                            ' absolute value: centre (0,0,0), arc centre (10,0,0), rr=4 gives r=6.
                            r = Math.Abs(FvLen(FvSub(q1, cc)) - rr)
                        End If
                    Case 47 '2直線に接する半径
                        Dim a1(), b1(), c1(), n1(), a2(), b2(), c2(), n2() As Double, r1, r2 As Double
                        msg = FemapCurveShape(.t1, a1, b1, c1, n1, r1) : If msg.Length Then Return msg
                        msg = FemapCurveShape(.t2, a2, b2, c2, n2, r2) : If msg.Length Then Return msg
                        If c1 IsNot Nothing OrElse c2 IsNot Nothing Then Return "サークルID:" & .id & "のカーブ1・カーブ2は直線を指定して下さい。"
                        ' The centre comes from FemapCircleTangentLines, whose message is only a
                        ' tail and gets the ID put in front of it below.
                        msg = FemapCircleTangentLines(a1, b1, a2, b2, .Rad, wz, c)
                        If msg.Length Then Return "サークルID:" & .id & msg
                        r = .Rad
                    Case 48 'カーブ1と同心
                        Dim a(), b(), nn() As Double, rr As Double
                        msg = FemapCurveShape(.t1, a, b, c, nn, rr) : If msg.Length Then Return msg
                        If c Is Nothing Then Return "サークルID:" & .id & "のカーブ1は円弧または円を指定して下さい。"
                        ' A concentric circle takes curve 1's centre and axis, so wz here is the
                        ' curve normal, not the work plane.
                        wz = nn : r = .Rad
                    Case Else
                        Return "サークルID:" & .id & "(TYPE " & .Type & ")の作成には対応していません。"
                End Select
                .fidx = femap.Info_NextID(zDataType.FT_CURVE)
                .nfidxs = 0
                If .iType = 40 OrElse .iType = 50 Then
                    rc = femap.feCirclePoints(q1, q2, q3)
                Else
                    ' Every circle built from a centre must have a positive radius, including a
                    ' 45/55 circle from a negative .Rad, whose r is already an absolute value.
                    If r <= 0 Then Return "サークルID:" & .id & "の半径は0より大きい値にして下さい。"
                    ' The work-plane X axis is flattened at right angles to wz, which matters when
                    ' wz was replaced by a curve normal.
                    Dim x() As Double = FvCross(FvCross(wz, femap.Info_WorkplaneX), wz)
                    ' If X is parallel to wz, nothing is left, so a perpendicular is built from a
                    ' world axis that is not nearly parallel to wz.
                    If FvLen(x) <= 0.000001 Then x = FvCross(wz, If(Math.Abs(wz(0)) < 0.9, New Double() {1, 0, 0}, New Double() {0, 1, 0}))
                    ' The circle is given by its centre, one point on it at distance r along x,
                    ' and the axis wz.
                    rc = femap.feCircleCenter(c, FvAdd(c, FvScale(FvUnit(x), r)), wz)
                End If
                If rc = 0 Then Return "サークルID:" & .id & "が作成できませんでした。"
                Return FemapCurveSize(.fidx, .dv)
            End With
        Catch ex As Exception
            Return "サークルID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>Centre (c) of the circle of radius rad touching two lines, in the corner nearest
    ''' the middle of the two lines' middles; "" or a message tail.</summary>
    Private Function FemapCircleTangentLines(a1() As Double, b1() As Double, a2() As Double, b2() As Double, rad As Double, wz() As Double, ByRef c() As Double) As String
        Dim d1() As Double = FvUnit(FvSub(b1, a1)), d2() As Double = FvUnit(FvSub(b2, a2))
        ' m1 and m2 are the in-plane normals of the two lines; the centre lies rad away from each
        ' line along ±m.
        Dim m1() As Double = FvUnit(FvCross(wz, d1)), m2() As Double = FvUnit(FvCross(wz, d2))
        ' den is the signed sine of the angle between the lines about wz; near zero they are
        ' parallel and the corner solve below has no answer.
        Dim den As Double = FvDot(FvCross(d1, d2), wz)
        If rad <= 0 OrElse Math.Abs(den) < 0.000001 Then Return "のカーブ1・カーブ2は平行でない直線と正の半径を指定して下さい。"
        ' The target is the average of the four end points, i.e. the midpoint between the two
        ' lines' midpoints.
        Dim goal() As Double = FvScale(FvAdd(FvAdd(a1, b1), FvAdd(a2, b2)), 0.25)
        Dim best As Double = Double.MaxValue
        For Each s1 As Integer In {1, -1}
            For Each s2 As Integer In {1, -1}
                ' Each sign pair moves both lines rad to one side; the crossing of the two moved
                ' lines is the centre for one of the four corners.
                Dim o1() As Double = FvAdd(a1, FvScale(m1, s1 * rad)), o2() As Double = FvAdd(a2, FvScale(m2, s2 * rad))
                ' Solving o1+t·d1 = o2+u·d2 by crossing with d2 and taking the wz part gives t;
                ' x-axis and y-axis lines with rad=1 and s1=1, s2=−1 give o1=(0,1,0), o2=(1,0,0),
                ' t=1, p=(1,1,0).
                Dim t As Double = FvDot(FvCross(FvSub(o2, o1), d2), wz) / den
                Dim p() As Double = FvAdd(o1, FvScale(d1, t))
                ' The corner centre nearest the target wins, which in that example is (1,1,0)
                ' against a target of (2.5,2.5,0).
                If FvLen(FvSub(p, goal)) < best Then best = FvLen(FvSub(p, goal)) : c = p
            Next
        Next
        Return ""
    End Function

    '============================================================================
    ' Function: FemapGeometrySpline
    ' Input   : idx - Gmのインデックス
    ' Output  : ""=OK, other=NG
    ' 処理内容: ポイントIDまたは座標の並びを通るスプライン(開・閉)を作成
    '============================================================================
    Public Function FemapGeometrySpline(ByVal idx As Integer) As String
        Try
            With Gm(idx)
                Dim n As Integer
                Dim xyz() As Double
                Select Case .iType
                    Case 60, 61
                        n = .sPoi.Length
                        ' The coordinates are packed flat as x,y,z per point, 3·n values in all.
                        ReDim xyz(3 * n - 1)
                        For k As Integer = 0 To n - 1
                            ' The sign of a stored point ID is ignored when looking it up, but the
                            ' error message shows it as stored.
                            Dim id As Integer = Math.Abs(.sPoi(k))
                            If id > MAX_INDEX OrElse InIdx(id).Po = 0 Then Return "スプラインID:" & .id & "のポイントID:" & .sPoi(k) & "は存在しません。"
                            xyz(3 * k) = Po(InIdx(id).Po).x : xyz(3 * k + 1) = Po(InIdx(id).Po).y : xyz(3 * k + 2) = Po(InIdx(id).Po).z
                        Next
                    Case 70, 71
                        n = .sPox.Length
                        ReDim xyz(3 * n - 1)
                        For k As Integer = 0 To n - 1
                            ' The coordinate forms read matching entries of sPox, sPoy and sPoz
                            ' for each index k.
                            xyz(3 * k) = .sPox(k) : xyz(3 * k + 1) = .sPoy(k) : xyz(3 * k + 2) = .sPoz(k)
                        Next
                    Case Else
                        Return "スプラインID:" & .id & "(TYPE " & .Type & ")の作成には対応していません。"
                End Select
                .fidx = femap.Info_NextID(zDataType.FT_CURVE)
                .nfidxs = 0
                ' A units digit of 1 (61, 71) asks for a closed spline; 60 and 70 give an open
                ' one.
                rc = femap.feSplinePoints(n, xyz, .iType Mod 10 = 1)
                If rc = 0 Then Return "スプラインID:" & .id & "が作成できませんでした。"
                Return FemapCurveSize(.fidx, .dv)
            End With
        Catch ex As Exception
            Return "スプラインID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    '============================================================================
    ' Function: FemapGeometrySolid
    ' Input   : idx - Gmのインデックス
    ' Output  : ""=OK, other=NG
    ' 処理内容: サーフェイスの押し出し(130,135)・回転(131,136)、プリミティブ(132)でソリッドを作成
    '============================================================================
    Public Function FemapGeometrySolid(ByVal idx As Integer) As String
        Try
            With Gm(idx)
                Dim msg As String
                Dim wz() As Double = FvUnit(femap.Info_WorkplaneZ)
                Dim feSet As Object = femap.feSet
                ' Only the primitive type goes without a surface; all others need .t1 to name an
                ' already built surface.
                If .iType <> 132 Then
                    If .t1 <= 0 OrElse .t1 > MAX_INDEX OrElse InIdx(.t1).Gm = 0 OrElse Gm(InIdx(.t1).Gm).fidx = 0 Then
                        Return "ソリッドID:" & .id & "のサーフェイスID:" & .t1 & "は存在しません。"
                    End If
                    ' A zero result from FemapGeometryRangeSet for .t1 is reported as "not a
                    ' surface"; feSet is then passed by ID to the extrude and revolve calls.
                    If FemapGeometryRangeSet(.t1, .t1, 1, feSet, 80, 127, 160, 177) = 0 Then Return "ソリッドID:" & .id & "のID:" & .t1 & "はサーフェイスではありません。"
                End If
                ' The solid ID is read before creating and stored in .fidx only after a successful
                ' call.
                Dim sid As Integer = femap.Info_NextID(zDataType.FT_SOLID)
                Select Case .iType
                    Case 130, 135 '押し出し
                        ' The default direction is the surface normal, or the work-plane normal
                        ' when none can be found.
                        Dim v() As Double = FemapSurfaceNormal(Gm(InIdx(.t1).Gm).fidx, wz)
                        Dim depth As Double = .c1(0)
                        Select Case .iDirMode
                            Case 2 '面の法線の逆向き
                                v = FvScale(v, -1)
                            Case 3 To 5 '2点(ベクトル)の向き
                                Dim q2(), q3() As Double
                                If .iType = 130 Then
                                    msg = FemapGmPointXYZ(idx, 2, q2) : If msg.Length Then Return msg
                                    msg = FemapGmPointXYZ(idx, 3, q3) : If msg.Length Then Return msg
                                Else
                                    ' For type 135 the direction is taken from the coordinates in
                                    ' sVe1 and sVe2 as the two points.
                                    q2 = .sVe1 : q3 = .sVe2
                                End If
                                v = FvUnit(FvSub(q3, q2))
                                ' FvUnit returns Nothing for a zero vector, so two matching points
                                ' stop here.
                                If v Is Nothing Then Return "ソリッドID:" & .id & "の方向ベクトルが0です。"
                                ' With a depth mode set on type 130, the distance between the two
                                ' points becomes the depth.
                                If .iDepthMode <> 0 AndAlso .iType = 130 Then depth = FvLen(FvSub(q3, q2))
                        End Select
                        If .iType = 135 AndAlso .iDepthMode = 2 Then
                            ' For type 135 with depth mode 2, c1 is a full vector whose direction
                            ' and length become direction and depth.
                            v = FvUnit(.c1) : depth = FvLen(.c1)
                        ElseIf .iType = 130 AndAlso .iDepthMode <> 0 AndAlso .iDirMode < 3 Then
                            Dim q1() As Double
                            msg = FemapGmPointXYZ(idx, 1, q1) : If msg.Length Then Return msg
                            Dim cgv(2) As Double
                            Dim feSurf As Object = femap.feSurface
                            feSurf.Get(Gm(InIdx(.t1).Gm).fidx)
                            feSurf.cg(cgv)
                            ' Depth is the signed distance of point 1 from the surface centroid
                            ' along v; e.g. centroid (0,0,0), v=(0,0,1), q1=(1,2,5) gives 5, and a
                            ' point below gives a negative depth, so it extrudes backward.
                            depth = FvDot(FvSub(q1, cgv), v)
                        End If
                        If v Is Nothing OrElse depth = 0 Then Return "ソリッドID:" & .id & "の押し出し距離が0です。"
                        ' The extrusion vector is direction times depth.
                        rc = femap.feSolidExtrude(.iOperation, feSet.ID, .t2, FvScale(v, depth))
                    Case 131, 136 '回転
                        Dim ang As Double = .c1(0)
                        Dim ab(), ae() As Double
                        If .iType = 131 Then
                            msg = FemapGmPointXYZ(idx, 2, ab) : If msg.Length Then Return msg
                            msg = FemapGmPointXYZ(idx, 3, ae) : If msg.Length Then Return msg
                        Else
                            ' For type 136 the axis runs from base point sVe1 toward sVe1+sVe2, so
                            ' sVe2 is a direction, not a second point.
                            ab = .sVe1 : ae = FvAdd(.sVe1, .sVe2)
                        End If
                        ' An angle of 0 is taken as a full 360-degree turn.
                        If ang = 0 Then ang = 360.0
                        rc = femap.feSolidRevolve(.iOperation, feSet.ID, .t2, ang, ab, ae)
                    Case 132 'プリミティブ(ワークプレーン上の原点)
                        Dim o() As Double = femap.Info_WorkplaneOrigin
                        Dim wx() As Double = femap.Info_WorkplaneX, wy() As Double = femap.Info_WorkplaneY
                        ' The primitive is placed at the work-plane origin shifted by sVe1(0)
                        ' along work-plane X and sVe1(1) along Y.
                        Dim ori() As Double = FvAdd(o, FvAdd(FvScale(wx, .sVe1(0)), FvScale(wy, .sVe1(1))))
                        ' The Boolean .iOperation = 0 is passed as a flag, with c1 as the size
                        ' values.
                        rc = femap.feSolidPrimitive(0, .iShape, .iOperation = 0, ori, .c1, .Title)
                    Case Else
                        Return "ソリッドID:" & .id & "(TYPE " & .Type & ")の作成には対応していません。"
                End Select
                If rc = 0 Then Return "ソリッドID:" & .id & "が作成できませんでした。"
                .fidx = sid
                .nfidxs = 0
                Return ""
            End With
        Catch ex As Exception
            Return "ソリッドID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' The coordinates of the k-th point (1 to 3) of a Gm row: Po of p1/p2/p3 for the point
    ''' forms, c1/c2/c3 for the coordinate forms (iType of 10 or more in its group of 20).
    ''' </summary>
    Private Function FemapGmPointXYZ(ByVal idx As Integer, ByVal k As Integer, ByRef xyz() As Double) As String
        With Gm(idx)
            ' In each group of 20 types, the upper 10 read coordinates: 31 (mod 20 = 11) reads
            ' c1–c3, 21 (mod 20 = 1) reads point IDs.
            Dim coord As Boolean = (.iType Mod 20) >= 10
            ' The solid types break that pattern: 130–134 use point IDs and 135–139 use
            ' coordinates.
            If .iType >= 130 AndAlso .iType < 140 Then coord = (.iType >= 135)
            If coord Then
                ' Any k other than 1 or 2 reads the third slot.
                Dim c() As Double = If(k = 1, .c1, If(k = 2, .c2, .c3))
                If c Is Nothing Then Return "ジオメトリID:" & .id & "の座標" & k & "が入力されていません。"
                ' A new three-element array is returned, so the caller can't change the stored
                ' coordinates through it.
                xyz = New Double() {c(0), c(1), c(2)}
                Return ""
            End If
            Dim id As Integer = If(k = 1, .p1, If(k = 2, .p2, .p3))
            If id <= 0 OrElse id > MAX_INDEX OrElse InIdx(id).Po = 0 Then Return "ジオメトリID:" & .id & "のポイント" & k & "(ID:" & id & ")が存在しません。"
            With Po(InIdx(id).Po)
                xyz = New Double() {.x, .y, .z}
            End With
            Return ""
        End With
    End Function

    ''' <summary>
    ''' The shape of the curve made for a geometry ID: its end coordinates a and b, and for an
    ''' arc or circle its centre, normal and radius (ctr stays Nothing for other curves).
    ''' </summary>
    Private Function FemapCurveShape(ByVal gid As Integer, ByRef a() As Double, ByRef b() As Double, ByRef ctr() As Double, ByRef nrm() As Double, ByRef r As Double) As String
        If gid <= 0 OrElse gid > MAX_INDEX OrElse InIdx(gid).Gm = 0 Then Return "カーブID:" & gid & "は存在しません。"
        ' The referenced geometry is built first, so a curve that isn't created yet gets created
        ' here, and its error stops the caller.
        Dim msg As String = FemapGeometryBuild(InIdx(gid).Gm)
        If msg.Length Then Return msg
        If Gm(InIdx(gid).Gm).fidx = 0 Then Return "カーブID:" & gid & "は存在しません。"
        Dim feCurve As Object = femap.feCurve
        Dim fePoint As Object = femap.fePoint
        ' -1 is the success value checked for these femap object calls.
        If feCurve.Get(Gm(InIdx(gid).Gm).fidx) <> -1 Then Return "カーブID:" & gid & "は存在しません。"
        Dim p1, p2 As Integer
        feCurve.EndPoints(p1, p2)
        fePoint.Get(p1) : a = New Double() {fePoint.x, fePoint.y, fePoint.z}
        fePoint.Get(p2) : b = New Double() {fePoint.x, fePoint.y, fePoint.z}
        ctr = Nothing
        Dim c(), n() As Double, rr As Double
        ' Centre, normal and radius are set only when the curve reports arc/circle data; otherwise
        ' nrm and r keep whatever the caller passed.
        If feCurve.ArcCircleInfo(c, n, rr) = -1 Then ctr = c : nrm = n : r = rr
        Return ""
    End Function

    ''' <summary>The unit normal of a surface from its first three boundary points not in a
    ''' line, or def when it has none.</summary>
    Private Function FemapSurfaceNormal(ByVal fid As Integer, ByVal def() As Double) As Double()
        Dim feSurf As Object = femap.feSurface
        Dim fePoint As Object = femap.fePoint
        Dim n As Integer, ids() As Integer
        ' A missing surface, a failed point query or fewer than three points all fall back to def.
        If feSurf.Get(fid) <> -1 OrElse feSurf.Points(0, n, ids) <> -1 OrElse n < 3 Then Return def
        Dim p(n - 1)() As Double
        For k As Integer = 0 To n - 1
            fePoint.Get(ids(k))
            p(k) = New Double() {fePoint.x, fePoint.y, fePoint.z}
        Next
        ' p(0) and p(1) stay fixed while later points are tried until one is not in line with
        ' them.
        For k As Integer = 2 To n - 1
            Dim v() As Double = FvCross(FvSub(p(1), p(0)), FvSub(p(k), p(0)))
            ' The test is relative: |cross| over the product of lengths is the sine of the angle,
            ' so the result does not depend on model size.
            If FvLen(v) > 0.000001 * FvLen(FvSub(p(1), p(0))) * FvLen(FvSub(p(k), p(0))) Then Return FvUnit(v)
        Next
        Return def
    End Function

    Private Function FvNearOnCircle(c() As Double, n() As Double, r As Double, q() As Double) As Double()
        Dim w() As Double = FvSub(q, c)
        ' The offset is flattened into the circle's plane before scaling it to r, giving the
        ' circle point nearest q.
        w = FvSub(w, FvScale(n, FvDot(w, n)))
        ' A point on the axis has no nearest direction, so any in-plane direction is built from a
        ' world axis not parallel to n.
        If FvLen(w) <= 0.000001 Then w = FvCross(n, If(Math.Abs(n(0)) < 0.9, New Double() {1, 0, 0}, New Double() {0, 1, 0}))
        Return FvAdd(c, FvScale(FvUnit(w), r))
    End Function

    ''' <summary>
    ''' Vectors are three-element arrays, and each helper here returns a new array instead of
    ''' changing its inputs.
    ''' </summary>
    Private Function FvAdd(a() As Double, b() As Double) As Double()
        Return New Double() {a(0) + b(0), a(1) + b(1), a(2) + b(2)}
    End Function
    Private Function FvSub(a() As Double, b() As Double) As Double()
        Return New Double() {a(0) - b(0), a(1) - b(1), a(2) - b(2)}
    End Function
    Private Function FvScale(a() As Double, s As Double) As Double()
        Return New Double() {a(0) * s, a(1) * s, a(2) * s}
    End Function
    Private Function FvDot(a() As Double, b() As Double) As Double
        Return a(0) * b(0) + a(1) * b(1) + a(2) * b(2)
    End Function
    Private Function FvCross(a() As Double, b() As Double) As Double()
        Return New Double() {a(1) * b(2) - a(2) * b(1), a(2) * b(0) - a(0) * b(2), a(0) * b(1) - a(1) * b(0)}
    End Function
    Private Function FvLen(a() As Double) As Double
        Return Math.Sqrt(FvDot(a, a))
    End Function
    ''' <summary>The unit vector of a, or Nothing for a zero vector.</summary>
    Private Function FvUnit(a() As Double) As Double()
        Dim l As Double = FvLen(a)
        If l = 0 Then Return Nothing
        Return FvScale(a, 1.0 / l)
    End Function

End Module
