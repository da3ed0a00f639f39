Option Strict Off
Option Explicit On
Imports femap

Partial Module MdFemap

    '============================================================================
    ' Function: FemapGeometryEditCurve
    ' Input   : idx - Gmのインデックス
    ' Output  : ""=OK, other=NG
    ' 処理内容: カーブ編集(トリム・延長・ジョイン・フィレット・面取り・ブレイク)を行う。
    '           フィレット・面取りは作成したカーブ、ブレイクは追加カーブを入力IDのカーブとする
    '============================================================================
    Public Function FemapGeometryEditCurve(ByVal idx As Integer) As String
        Try
            With Gm(idx)
                Dim msg As String
                Dim q() As Double
                Dim f1, f2 As Integer
                ' q is read once from the row's first point and passed to every edit call below as
                ' the position that tells FEMAP which part or end of the curve is meant; a failure
                ' returns its message unchanged.
                msg = FemapGmPointXYZ(idx, 1, q) : If msg.Length Then Return msg
                ' f1 is the FEMAP curve behind t1. FemapEditCurveFid fails when t1 is out of
                ' range, not mapped, not a curve or not yet created, so an edit row must run after
                ' the curves it names.
                msg = FemapEditCurveFid(.id, .t1, f1) : If msg.Length Then Return msg
                ' Only the last digit of iType selects the operation. Trim (0), join (2), fillet
                ' (3) and chamfer (4) act on two curves and also need f2 from t2; extend (1) and
                ' break (5) use f1 alone.
                Select Case .iType Mod 10
                    Case 0, 2, 3, 4
                        msg = FemapEditCurveFid(.id, .t2, f2) : If msg.Length Then Return msg
                End Select
                ' g1 is the Gm row of the first input curve. Trim and break rewrite that row's
                ' fidx and fidxs, because the edit changes which FEMAP curves stand for it.
                Dim g1 As Integer = InIdx(.t1).Gm
                ' nxt is read before any edit, and the code takes it as the id of the curve the
                ' edit adds. Trim compares against it afterwards to see whether a curve was added.
                Dim nxt As Integer = femap.Info_NextID(zDataType.FT_CURVE)
                ' iTrim 0 trims both inputs, 1 only the first and 2 only the second; any other
                ' value trims both. Example: iTrim = 1 gives trim1 = True, trim2 = False.
                Dim trim1 As Boolean = (.iTrim <> 2), trim2 As Boolean = (.iTrim <> 1)
                ' By default this row stands for the edited first curve itself, as it does for
                ' trim, extend and join; fillet, chamfer and break replace it below. nfidxs 0
                ' leaves this row with no fidxs list.
                .fidx = f1
                .nfidxs = 0
                Select Case .iType Mod 10
                    Case 0 'トリム(中間を削除した時は後側を追加カーブとする)
                        rc = femap.feCurveTrim(f1, f2, q)
                        ' A nonzero rc together with a larger next id is taken as the trim having
                        ' added a curve, so the first input's row then maps to both f1 and the
                        ' added curve nxt.
                        If rc <> 0 AndAlso femap.Info_NextID(zDataType.FT_CURVE) > nxt Then
                            Gm(g1).fidxs = New Integer() {f1, nxt}
                            Gm(g1).nfidxs = 2
                            msg = FemapCurveSize(nxt, Gm(g1).dv) : If msg.Length Then Return msg
                        End If
                    Case 1 '延長
                        rc = femap.feCurveExtend(f1, q)
                    Case 2 'ジョイン
                        rc = femap.feCurveJoin(f1, f2, q, trim1, trim2)
                    Case 3 'フィレット
                        ' The fillet curve is new, so this row points at the id read before the
                        ' call. trim1 and trim2 say which input curves are cut back to it.
                        .fidx = nxt
                        rc = femap.feCurveFillet(f1, f2, q, .Rad, trim1, trim2)
                    Case 4 '面取り
                        .fidx = nxt
                        rc = femap.feCurveChamfer(f1, f2, q, .Leng, .Leng2, trim1, trim2)
                    Case 5 'ブレイク(長さまたは中点座標の大小で追加・削除するカーブを選ぶ)
                        rc = femap.feCurveBreak(f1, q)
                        If rc <> 0 Then
                            ' code is read as two digits of |iTrim|. A tens digit of 0 compares
                            ' lengths, and 1, 2 or 3 compare the X, Y or Z of the curve's midpoint
                            ' (parameter 0.5). A units digit of 1 chooses the smaller value; any
                            ' other digit chooses the larger. The sign of iTrim is handled further
                            ' down.
                            Dim code As Integer = Math.Abs(CInt(.iTrim))
                            Dim v(1) As Double
                            Dim feCurve As Object = femap.feCurve
                            For k As Integer = 0 To 1
                                ' k = 0 reads the original curve f1 and k = 1 the piece nxt added
                                ' by the break, so v(0) and v(1) hold their lengths or midpoint
                                ' coordinates.
                                feCurve.Get(If(k = 0, f1, nxt))
                                If code \ 10 = 0 Then
                                    Dim leng As Double
                                    feCurve.Length(leng)
                                    v(k) = leng
                                Else
                                    Dim xyz() As Double
                                    feCurve.XYZAtParam(0.5, xyz)
                                    v(k) = xyz(code \ 10 - 1)
                                End If
                            Next
                            ' pick is 0 when "choose smaller" agrees with v(0) <= v(1). Example:
                            ' code 21 with midpoint Y values 5 and 3 gives True = False, so pick =
                            ' 1 and nxt (Y = 3) is chosen. Code 2 with lengths 4 and 6 also picks
                            ' nxt, the longer piece.
                            Dim pick As Integer = If((code Mod 10 = 1) = (v(0) <= v(1)), 0, 1)
                            Dim chosen As Integer = If(pick = 0, f1, nxt), other As Integer = If(pick = 0, nxt, f1)
                            ' A positive iTrim keeps both pieces: this row takes the chosen one
                            ' and the first curve's row takes the other. Zero or negative deletes
                            ' the chosen piece, this row takes the remainder, and the first
                            ' curve's row is left with fidx 0. Example: iTrim 0 deletes the longer
                            ' piece.
                            If .iTrim > 0 Then
                                .fidx = chosen
                                Gm(g1).fidx = other
                            Else
                                ' The negative value names one curve id instead of a set, as the
                                ' FEMAP API reads it; feSurfaceRevolve below uses the same form.
                                rc = femap.feDelete(zDataType.FT_CURVE, -chosen)
                                .fidx = other
                                Gm(g1).fidx = 0
                            End If
                            ' nfidxs and fidxs follow the first curve's new fidx, so a deleted
                            ' piece leaves a count of 0 and a one-entry array holding 0.
                            Gm(g1).nfidxs = If(Gm(g1).fidx = 0, 0, 1)
                            Gm(g1).fidxs = New Integer() {Gm(g1).fidx}
                        End If
                End Select
                ' rc holds the result of the last FEMAP call made above, and zero is taken as
                ' failure.
                If rc = 0 Then Return "カーブ編集ID:" & .id & "(TYPE " & .Type & ")が作成できませんでした。"
                ' Fillet, chamfer and break leave this row on a curve the edit made, so
                ' FemapCurveSize is applied to it with this row's dv. Trim, extend and join keep
                ' an existing curve and skip this step.
                Select Case .iType Mod 10
                    Case 3, 4, 5
                        Return FemapCurveSize(.fidx, .dv)
                End Select
                Return ""
            End With
        Catch ex As Exception
            Return "カーブ編集ID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>The FEMAP curve of the curve (or edited curve) gid that the Gm row id edits.</summary>
    Private Function FemapEditCurveFid(ByVal id As Integer, ByVal gid As Integer, ByRef fid As Integer) As String
        ' OrElse tests left to right, so InIdx and Gm are indexed only once gid is known to lie in
        ' 1..MAX_INDEX. A curve whose row has fidx 0 has not been created and counts as missing.
        If gid <= 0 OrElse gid > MAX_INDEX OrElse InIdx(gid).Gm = 0 OrElse Not CheckType(TYPE_CURVELALL, gid) OrElse Gm(InIdx(gid).Gm).fidx = 0 Then
            Return "カーブ編集ID:" & id & "のカーブID:" & gid & "は存在しません。"
        End If
        fid = Gm(InIdx(gid).Gm).fidx
        Return ""
    End Function

    '============================================================================
    ' Function: FemapGeometrySplineShape
    ' Input   : idx - Gmのインデックス
    ' Output  : ""=OK, other=NG
    ' 処理内容: 楕円(62,72 作図位置の1/4ごと)・放物線(63,73)・双曲線(64,74)・接線(65,75)・
    '           ブレンド(66,76)の上の点を通るスプラインをワークプレーン上に作成
    '============================================================================
    Public Function FemapGeometrySplineShape(ByVal idx As Integer) As String
        Try
            With Gm(idx)
                Dim msg As String
                Dim q1(), q2(), q3() As Double
                ' wz is the unit normal of the FEMAP workplane. Only the ellipse uses it, to keep
                ' its axes in that plane.
                Dim wz() As Double = FvUnit(femap.Info_WorkplaneZ)
                ' Each entry is one point array that becomes one spline; only the ellipse can add
                ' more than one.
                Dim pts As New List(Of Double()())
                ' n is the segment count, so parabola, hyperbola, tangent and blend splines pass
                ' through n + 1 = 17 points.
                Dim n As Integer = 16
                msg = FemapGmPointXYZ(idx, 1, q1) : If msg.Length Then Return msg
                ' The ellipse is defined by its centre alone; every other type also needs the
                ' row's second point.
                If .iType Mod 10 <> 2 Then
                    msg = FemapGmPointXYZ(idx, 2, q2) : If msg.Length Then Return msg
                End If
                Select Case .iType Mod 10
                    Case 2 '楕円(中心、ベクトル方向の半径、直交方向の半径)
                        ' sVe1 loses its component along wz and is normalized, which gives the
                        ' in-plane direction of the Rad axis. Nothing means sVe1 has no part in
                        ' the plane.
                        Dim u() As Double = FvUnit(FvSub(.sVe1, FvScale(wz, FvDot(.sVe1, wz))))
                        If u Is Nothing OrElse .Rad <= 0 OrElse .RadE <= 0 Then Return "スプラインID:" & .id & "の楕円のベクトルと半径を入力して下さい。"
                        ' v = wz × u lies in the workplane at right angles to u and carries the
                        ' RadE axis.
                        Dim v() As Double = FvCross(wz, u)
                        ' Each digit 1-4 of DradL names one quarter, drawn as a separate spline; 0
                        ' draws all four. Example: DradL = 13 gives two splines, the first and
                        ' third quarters.
                        Dim quads As String = If(.DradL = 0, "1234", .DradL.ToString)
                        For Each ch As Char In quads
                            If ch < "1"c OrElse ch > "4"c Then Return "スプラインID:" & .id & "の作図位置は1～4の組合せで入力して下さい。"
                            Dim p(8)() As Double
                            For k As Integer = 0 To 8
                                ' Quarter digit c covers angles from (c - 1)·90° to c·90° in eight
                                ' steps of 11.25°. Example: digit 2 runs from 90° at k = 0 to 180°
                                ' at k = 8.
                                Dim a As Double = ((AscW(ch) - AscW("1"c)) + k / 8.0) * Math.PI / 2
                                p(k) = FvAdd(q1, FvAdd(FvScale(u, .Rad * Math.Cos(a)), FvScale(v, .RadE * Math.Sin(a))))
                            Next
                            pts.Add(p)
                        Next
                    Case 3 '放物線(頂点、焦点、終点の近接点)
                        msg = FemapGmPointXYZ(idx, 3, q3) : If msg.Length Then Return msg
                        ' f is the vertex-to-focus distance. The curve below uses the axial offset
                        ' x²/(4f), which puts the parabola's focus at that distance along ax.
                        Dim f As Double = FvLen(FvSub(q2, q1))
                        Dim ax() As Double = FvUnit(FvSub(q2, q1))
                        If ax Is Nothing Then Return "スプラインID:" & .id & "の頂点と焦点が一致しています。"
                        ' The third point's offset from the vertex, with its part along the axis
                        ' removed, gives the lateral direction w and the half-width h.
                        Dim w() As Double = FvSub(q3, q1)
                        w = FvSub(w, FvScale(ax, FvDot(w, ax)))
                        Dim h As Double = FvLen(w)
                        If h <= 0.000001 Then Return "スプラインID:" & .id & "の終点の近接点が軸上にあります。"
                        w = FvScale(w, 1.0 / h)
                        Dim p(n)() As Double
                        For k As Integer = 0 To n
                            ' x runs evenly from -h to h, so the spline is symmetric about the
                            ' axis. Example: f = 1 and h = 2 put both ends 2 to either side and 1
                            ' along the axis from the vertex.
                            Dim x As Double = h * (2.0 * k / n - 1)
                            p(k) = FvAdd(q1, FvAdd(FvScale(w, x), FvScale(ax, x * x / (4 * f))))
                        Next
                        pts.Add(p)
                    Case 4 '双曲線(漸近線の角度、頂点の高さ、頂点、終点の近接点、焦点へ向くベクトル)
                        Dim ax() As Double = FvUnit(.sVe1)
                        If ax Is Nothing OrElse .Hei <= 0 OrElse .Ang <= 0 OrElse .Ang >= 90 Then Return "スプラインID:" & .id & "の双曲線の角度・高さ・ベクトルをチェックして下さい。"
                        ' b is the half-axis that sets the asymptote angle: b/Hei = tan Ang, so
                        ' the asymptotes run at Ang to the axis. Example: Hei = 1 and Ang = 45
                        ' give b = 1.
                        Dim b As Double = .Hei * Math.Tan(.Ang * Math.PI / 180.0)
                        Dim w() As Double = FvSub(q2, q1)
                        w = FvSub(w, FvScale(ax, FvDot(w, ax)))
                        Dim h As Double = FvLen(w)
                        If h <= 0.000001 Then Return "スプラインID:" & .id & "の終点の近接点が軸上にあります。"
                        w = FvScale(w, 1.0 / h)
                        ' smax = asinh(h/b), so b·sinh(±smax) = ±h and the ends lie at the lateral
                        ' distance of the second point. Example: h = b gives smax ≈ 0.881.
                        Dim smax As Double = Math.Log(h / b + Math.Sqrt((h / b) ^ 2 + 1))
                        ' The centre lies Hei behind the vertex q1, against sVe1, so s = 0 (cosh 0
                        ' = 1) lands on q1 and the branch opens along sVe1.
                        Dim ctr() As Double = FvSub(q1, FvScale(ax, .Hei))
                        Dim p(n)() As Double
                        For k As Integer = 0 To n
                            Dim s As Double = smax * (2.0 * k / n - 1)
                            p(k) = FvAdd(ctr, FvAdd(FvScale(ax, .Hei * Math.Cosh(s)), FvScale(w, b * Math.Sinh(s))))
                        Next
                        pts.Add(p)
                    Case 5 '接線(始点・終点と各点の接線成分)
                        ' The spline runs from the first point to the second with sVe1 and sVe2 as
                        ' its end tangents; their lengths also set how far the curve bulges.
                        pts.Add(FemapHermite(q1, .sVe1, q2, .sVe2, n))
                    Case 6 'ブレンド(カーブ1・カーブ2の近接点側の端をつなぐ)
                        Dim e1(), d1(), e2(), d2() As Double
                        msg = FemapCurveEndDir(.t1, q1, e1, d1) : If msg.Length Then Return "スプラインID:" & .id & "の" & msg
                        msg = FemapCurveEndDir(.t2, q2, e2, d2) : If msg.Length Then Return "スプラインID:" & .id & "の" & msg
                        ' The tangent length is the distance between the two ends times Fact, with
                        ' a Fact of 0 read as 1. Example: ends 10 apart with Fact 0 give tangents
                        ' of length 10.
                        Dim s As Double = FvLen(FvSub(e2, e1)) * If(.Fact = 0, 1.0, .Fact)
                        ' The start tangent follows d1 and continues out of curve 1. The end
                        ' tangent is -d2, so the spline arrives moving into curve 2, against that
                        ' curve's outward direction.
                        pts.Add(FemapHermite(e1, FvScale(d1, s), e2, FvScale(d2, -s), n))
                    Case Else
                        Return "スプラインID:" & .id & "(TYPE " & .Type & ")の作成には対応していません。"
                End Select
                Dim ids(pts.Count - 1) As Integer
                For k As Integer = 0 To pts.Count - 1
                    ' Each spline's points are flattened into x, y, z triples, the layout that
                    ' feSplinePoints takes together with its point count.
                    Dim xyz(3 * pts(k).Length - 1) As Double
                    For m As Integer = 0 To pts(k).Length - 1
                        xyz(3 * m) = pts(k)(m)(0) : xyz(3 * m + 1) = pts(k)(m)(1) : xyz(3 * m + 2) = pts(k)(m)(2)
                    Next
                    ' The id is read before the spline is made and is stored as that spline's id.
                    ids(k) = femap.Info_NextID(zDataType.FT_CURVE)
                    rc = femap.feSplinePoints(pts(k).Length, xyz, False)
                    If rc = 0 Then Return "スプラインID:" & .id & "が作成できませんでした。"
                    msg = FemapCurveSize(ids(k), .dv) : If msg.Length Then Return msg
                Next
                ' A single spline leaves nfidxs at 0, with fidxs holding one id; only several
                ' quarters set nfidxs to their count.
                .fidx = ids(0)
                .fidxs = ids
                .nfidxs = If(ids.Length > 1, ids.Length, 0)
                Return ""
            End With
        Catch ex As Exception
            Return "スプラインID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>n + 1 points of the cubic from p0 (tangent t0) to p1 (tangent t1).</summary>
    Private Function FemapHermite(p0() As Double, t0() As Double, p1() As Double, t1() As Double, n As Integer) As Double()()
        Dim p(n)() As Double
        For k As Integer = 0 To n
            ' s runs from 0 to 1 in n equal steps; the callers pass n = 16.
            Dim s As Double = k / CDbl(n)
            ' These are the four cubic Hermite basis weights. At s = 0 the point is p0 and at s =
            ' 1 it is p1. At s = 0.5 the weights are 0.5, 0.125, 0.5 and -0.125.
            p(k) = FvAdd(FvAdd(FvScale(p0, 2 * s ^ 3 - 3 * s ^ 2 + 1), FvScale(t0, s ^ 3 - 2 * s ^ 2 + s)),
                         FvAdd(FvScale(p1, -2 * s ^ 3 + 3 * s ^ 2), FvScale(t1, s ^ 3 - s ^ 2)))
        Next
        Return p
    End Function

    ''' <summary>The end e of curve gid nearer q, and the unit direction d leaving the curve there.</summary>
    Private Function FemapCurveEndDir(ByVal gid As Integer, ByVal q() As Double, ByRef e() As Double, ByRef d() As Double) As String
        Dim a(), b(), ctr(), nrm() As Double, r As Double
        ' FemapCurveShape supplies the curve's ends a and b; its ctr, nrm and r are not used here.
        ' Its error text is returned as is, and the caller prefixes the spline id.
        Dim msg As String = FemapCurveShape(gid, a, b, ctr, nrm, r)
        If msg.Length Then Return msg
        ' The test is strict, so when q is equally far from both ends the start a is taken.
        Dim atEnd As Boolean = FvLen(FvSub(b, q)) < FvLen(FvSub(a, q))
        Dim feCurve As Object = femap.feCurve
        Dim inner() As Double
        feCurve.Get(Gm(InIdx(gid).Gm).fidx)
        ' A point just inside the chosen end, at parameter 0.999 or 0.001, gives the local
        ' direction. The code treats parameter 0 as end a and parameter 1 as end b.
        feCurve.XYZAtParam(If(atEnd, 0.999, 0.001), inner)
        e = If(atEnd, b, a)
        ' e minus the inner point points outward, away from the curve. Nothing means the two
        ' points coincided.
        d = FvUnit(FvSub(e, inner))
        If d Is Nothing Then Return "カーブID:" & gid & "の端の向きが求められません。"
        Return ""
    End Function

    '============================================================================
    ' Function: FemapGeometrySurfaceRevolve
    ' Input   : idx - Gmのインデックス
    ' Output  : ""=OK, other=NG
    ' 処理内容: カーブ(lid)を座標1～座標2の軸まわりに角度だけ回転したサーフェイスを作成
    '============================================================================
    Public Function FemapGeometrySurfaceRevolve(ByVal idx As Integer) As String
        With Gm(idx)
            ' The revolve axis runs from c1 to c2 and must have nonzero length; missing
            ' coordinates are reported with the same message.
            If .c1 Is Nothing OrElse .c2 Is Nothing OrElse FvLen(FvSub(.c2, .c1)) = 0 Then Return "サーフェイスID:" & .id & "の回転軸の座標1と座標2が一致しています。"
            ' One surface is revolved from each of the nId curves listed in lid, all with the same
            ' angle and axis.
            Dim ids(.nId - 1) As Integer
            For i As Integer = 0 To .nId - 1
                ' The next free surface id is read before each revolve and taken as the id of the
                ' surface it makes.
                ids(i) = femap.Info_NextID(zDataType.FT_SURFACE)
                ' lid(i) is resolved through InIdx to the curve row's FEMAP id, which is passed
                ' negated as a single curve id.
                rc = femap.feSurfaceRevolve(-Gm(InIdx(.lid(i)).Gm).fidx, .Ang, .c1, .c2)
                If rc = 0 Then Return "サーフェイスID:" & .id & "が作成できませんでした。"
            Next
            .fidx = ids(0)
            .fidxs = ids
            ' Unlike the spline builder, this sets nfidxs to nId even when only one surface is
            ' made.
            .nfidxs = .nId
            Return ""
        End With
    End Function

End Module
