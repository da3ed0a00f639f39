' Stand-in for the FEMAP API (COM library "femap"): editing solids bounded by flat faces with
' straight edges (slice by a plane, add, remove, common, embed, explode, stitch), and lines
' projected onto or drawn across flat surfaces. A solid is
' taken as the corner loops of its faces; slices and the boolean operations are done for convex
' solids (a remove where the tool cuts a convex piece off, an add whose result is convex) and
' return 0 otherwise. A result that is a prism (a four-sided face moved along a vector) keeps
' that face and vector for the solid mesher.
Namespace femap

    Partial Public Class model

        ''' <summary>Slices the solids of a Set (-ID or Set ID) by the plane through planeBase
        ''' normal to planeNormal: the solid keeps the part behind the plane and a new solid is
        ''' made of the part in front. -1 when a solid was cut.</summary>
        Public Function feSolidSlice(ByVal solidSET As Integer, ByVal planeBase() As Double, ByVal planeNormal() As Double) As Integer
            Dim n As Double() = Unit(planeNormal)
            If n Is Nothing Then Return 0
            Dim d As Double = Dot(n, planeBase), made As Integer = 0
            For Each sid As Integer In Targets(solidSET).Where(Function(q) Solids.ContainsKey(q)).ToList()
                Dim f As List(Of Double()()) = SolidFaces(sid)
                If f Is Nothing Then Continue For
                Dim back As List(Of Double()()) = ClipFaces(f, n, d), front As List(Of Double()()) = ClipFaces(f, Scale3(n, -1), -d)
                If back Is Nothing OrElse front Is Nothing Then Continue For
                PutSolid(back, sid)
                PutSolid(front, 0)
                made += 1
            Next
            Return If(made > 0, -1, 0)
        End Function

        ''' <summary>As feSolidSlice; the two parts share the faces at the cut.</summary>
        Public Function feSolidSliceMatch(ByVal solidSET As Integer, ByVal planeBase() As Double, ByVal planeNormal() As Double) As Integer
            Return feSolidSlice(solidSET, planeBase, planeNormal)
        End Function

        ''' <summary>The target solid becomes the volume it shares with the solids of a Set, which
        ''' are deleted.</summary>
        Public Function feSolidCommon(ByVal targetSolid As Integer, ByVal solidSET As Integer) As Integer
            Return Boolean3(targetSolid, solidSET, True, Function(a, b) CommonOf(a, b))
        End Function

        ''' <summary>The solids of a Set are taken away from the target solid and deleted.</summary>
        Public Function feSolidRemove(ByVal targetSolid As Integer, ByVal solidSET As Integer) As Integer
            Return Boolean3(targetSolid, solidSET, True, Function(a, b) RemoveFrom(a, b))
        End Function

        ''' <summary>The solids of a Set are taken away from the target solid and kept.</summary>
        Public Function feSolidEmbed(ByVal targetSolid As Integer, ByVal solidSET As Integer) As Integer
            Return Boolean3(targetSolid, solidSET, False, Function(a, b) RemoveFrom(a, b))
        End Function

        ''' <summary>The solids of a Set are joined to the target solid and deleted.</summary>
        Public Function feSolidAdd(ByVal targetSolid As Integer, ByVal solidSET As Integer) As Integer
            Return Boolean3(targetSolid, solidSET, True, Function(a, b) UnionOf(a, b))
        End Function

        Private Function Boolean3(target As Integer, solidSET As Integer, deleteTools As Boolean,
                                  op As Func(Of List(Of Double()()), List(Of Double()()), List(Of Double()()))) As Integer
            Dim a As List(Of Double()()) = SolidFaces(target)
            If a Is Nothing Then Return 0
            Dim tools As List(Of Integer) = Targets(solidSET).Where(Function(q) q <> target AndAlso Solids.ContainsKey(q)).ToList()
            If tools.Count = 0 Then Return 0
            For Each t As Integer In tools
                Dim b As List(Of Double()()) = SolidFaces(t)
                If b Is Nothing Then Return 0
                a = op(a, b)
                If a Is Nothing Then Return 0
            Next
            PutSolid(a, target)
            If deleteTools Then
                For Each t As Integer In tools
                    DeleteEntity(zDataType.FT_SOLID, t)
                Next
            End If
            Changed()
            Return -1
        End Function

        ''' <summary>The surfaces of the solids of a Set are kept as free surfaces and the solids
        ''' deleted.</summary>
        Public Function feSolidExplode(ByVal solidSET As Integer) As Integer
            Dim made As Integer = 0
            For Each sid As Integer In Targets(solidSET).Where(Function(q) Solids.ContainsKey(q)).ToList()
                For Each f As Integer In Solids(sid).SurfaceIDs
                    If Surfaces.ContainsKey(f) Then Surfaces(f).SolidID = 0
                Next
                DeleteMeshOn(zDataType.FT_SOLID, sid)
                Solids.Remove(sid)
                made += 1
            Next
            Changed()
            Return If(made > 0, -1, 0)
        End Function

        ''' <summary>A solid bounded by the surfaces of a Set, when each of their edges (end points
        ''' within tolerance) is met by two of them.</summary>
        Public Function feSolidStitch(ByVal surfaceSET As Integer, ByVal tolerance As Double) As Integer
            Dim ids As List(Of Integer) = Targets(surfaceSET).Where(Function(q) Surfaces.ContainsKey(q)).ToList()
            If ids.Count < 4 Then Return 0
            Dim tol As Double = Math.Max(tolerance, Tolerance)
            Dim edges As New List(Of Double()())
            For Each sid As Integer In ids
                Dim lp As Double()() = FaceLoop(Surfaces(sid))
                If lp Is Nothing Then Return 0
                For k As Integer = 0 To lp.Length - 1
                    edges.Add({lp(k), lp((k + 1) Mod lp.Length)})
                Next
            Next
            For Each e As Double()() In edges
                Dim m As Integer = edges.Where(Function(o) (Dist(o(0), e(0)) <= tol AndAlso Dist(o(1), e(1)) <= tol) OrElse (Dist(o(0), e(1)) <= tol AndAlso Dist(o(1), e(0)) <= tol)).Count()
                If m <> 2 Then Return 0
            Next
            PutSolid(ids.Select(Function(s) FaceLoop(Surfaces(s))).ToList(), 0)
            For Each sid As Integer In ids
                DeleteEntity(zDataType.FT_SURFACE, sid)
            Next
            Return -1
        End Function

        ''' <summary>The corner loops of a solid's faces; Nothing when a face is not bounded by lines.</summary>
        Friend Function SolidFaces(solidID As Integer) As List(Of Double()())
            Dim so As Solid = Nothing
            If Not Solids.TryGetValue(solidID, so) Then Return Nothing
            Dim faces As New List(Of Double()())
            For Each sid As Integer In so.SurfaceIDs
                Dim s As Surface = Nothing
                If Not Surfaces.TryGetValue(sid, s) Then Continue For
                Dim lp As Double()() = FaceLoop(s)
                If lp Is Nothing Then Return Nothing
                faces.Add(lp)
            Next
            Return If(faces.Count >= 4, faces, Nothing)
        End Function

        ''' <summary>Lines on a flat surface bounded by lines: each line of a Set (-ID or Set ID)
        ''' moved onto the surface's plane along vec (alongVector) or square to the plane, the
        ''' part inside the surface kept. -1 when a line was made.</summary>
        Public Function feCurveProjectOntoSurface(ByVal curveSET As Integer, ByVal surfaceID As Integer, ByVal alongVector As Boolean, ByVal vec() As Double) As Integer
            Dim s As Surface = Nothing
            If Not Surfaces.TryGetValue(surfaceID, s) Then Return 0
            Dim lp As Double()() = FaceLoop(s)
            If lp Is Nothing Then Return 0
            Dim n As Double() = LoopNormal(lp)
            Dim v As Double() = If(alongVector, vec, n)
            If n Is Nothing OrElse v Is Nothing OrElse Math.Abs(Dot(v, n)) < Tolerance * Math.Sqrt(Dot(v, v)) Then Return 0
            Dim made As Integer = 0
            For Each cid As Integer In Targets(curveSET)
                Dim c As Curve = Nothing
                If Not Curves.TryGetValue(cid, c) OrElse c.type <> 0 Then Continue For
                Dim ends As Double()() = {PointXYZ(c.StdPoint(0)), PointXYZ(c.StdPoint(1))}.Select(
                    Function(p)
                        Dim t As Double = Dot(Sub3(lp(0), p), n) / Dot(v, n)
                        Return New Double() {p(0) + t * v(0), p(1) + t * v(1), p(2) + t * v(2)}
                    End Function).ToArray()
                If LineInFace(lp, n, ends(0), ends(1)) Then made += 1
            Next
            Return If(made > 0, -1, 0)
        End Function

        ''' <summary>A line across a flat four-sided surface through the place nearest xyz, along
        ''' the surface's first side (u) or its second (v).</summary>
        Public Function feCurveParametric(ByVal surfaceID As Integer, ByVal alongV As Boolean, ByVal xyz() As Double) As Integer
            Dim s As Surface = Nothing
            If Not Surfaces.TryGetValue(surfaceID, s) Then Return 0
            Dim lp As Double()() = FaceLoop(s)
            If lp Is Nothing OrElse lp.Length <> 4 Then Return 0
            Dim n As Double() = LoopNormal(lp)
            If n Is Nothing Then Return 0
            Dim q As Double() = Sub3(xyz, Scale3(n, Dot(Sub3(xyz, lp(0)), n)))
            Dim d As Double() = If(alongV, Sub3(lp(2), lp(1)), Sub3(lp(1), lp(0)))
            Dim big As Double = lp.Max(Function(p) Dist(p, q)) * 2 / Math.Sqrt(Dot(d, d))
            Return If(LineInFace(lp, n, Sub3(q, Scale3(d, big)), Sub3(q, Scale3(d, -big))), -1, 0)
        End Function

        ''' <summary>Makes the line of the segment a-b that lies inside the convex corner loop lp
        ''' (normal n); False when none does.</summary>
        Private Function LineInFace(lp As Double()(), n As Double(), a As Double(), b As Double()) As Boolean
            Dim t0 As Double = 0, t1 As Double = 1
            Dim c As Double() = Mean(lp)
            For k As Integer = 0 To lp.Length - 1
                Dim m As Double() = Cross(n, Sub3(lp((k + 1) Mod lp.Length), lp(k)))
                If Dot(m, Sub3(c, lp(k))) < 0 Then m = Scale3(m, -1)
                Dim fa As Double = Dot(m, Sub3(a, lp(k))), fb As Double = Dot(m, Sub3(b, lp(k)))
                If fa < 0 AndAlso fb < 0 Then Return False
                If fa < 0 Then t0 = Math.Max(t0, fa / (fa - fb))
                If fb < 0 Then t1 = Math.Min(t1, fa / (fa - fb))
            Next
            If t1 - t0 <= Tolerance Then Return False
            Dim p0 As Double() = Enumerable.Range(0, 3).Select(Function(i) a(i) + t0 * (b(i) - a(i))).ToArray()
            Dim p1 As Double() = Enumerable.Range(0, 3).Select(Function(i) a(i) + t1 * (b(i) - a(i))).ToArray()
            NewCurve(0, NewPoint(p0), NewPoint(p1))
            Return True
        End Function

        ''' <summary>The corners of a surface bounded by lines, in order round it; Nothing otherwise.</summary>
        Private Function FaceLoop(s As Surface) As Double()()
            Dim ends As New List(Of Integer())
            For Each cid As Integer In s.CurveIDs
                Dim c As Curve = Nothing
                If Not Curves.TryGetValue(cid, c) OrElse c.type <> 0 Then Return Nothing
                ends.Add({c.StdPoint(0), c.StdPoint(1)})
            Next
            If ends.Count < 3 Then Return Nothing
            Dim pts As New List(Of Integer) From {ends(0)(0), ends(0)(1)}
            ends.RemoveAt(0)
            Do While ends.Count > 0
                Dim last As Integer = pts(pts.Count - 1)
                Dim k As Integer = ends.FindIndex(Function(e) e(0) = last OrElse e(1) = last)
                If k < 0 Then Return Nothing
                Dim nxt As Integer = If(ends(k)(0) = last, ends(k)(1), ends(k)(0))
                ends.RemoveAt(k)
                If nxt = pts(0) Then Exit Do
                pts.Add(nxt)
            Loop
            Return pts.Select(Function(p) PointXYZ(p)).ToArray()
        End Function

        ''' <summary>The unit normal of a corner loop (Newell's method).</summary>
        Private Shared Function LoopNormal(lp As Double()()) As Double()
            Dim n(2) As Double
            For k As Integer = 0 To lp.Length - 1
                Dim a As Double() = lp(k), b As Double() = lp((k + 1) Mod lp.Length)
                n(0) += (a(1) - b(1)) * (a(2) + b(2))
                n(1) += (a(2) - b(2)) * (a(0) + b(0))
                n(2) += (a(0) - b(0)) * (a(1) + b(1))
            Next
            Return Unit(n)
        End Function

        Private Shared Function Scale3(a As Double(), s As Double) As Double()
            Return {a(0) * s, a(1) * s, a(2) * s}
        End Function

        Private Shared Function Mean(pts As IEnumerable(Of Double())) As Double()
            Dim l As List(Of Double()) = pts.ToList()
            Return Enumerable.Range(0, 3).Select(Function(k) l.Average(Function(p) p(k))).ToArray()
        End Function

        ''' <summary>The part of a convex solid (face loops) where n.x &lt;= d, closed by a face on
        ''' the plane; Nothing when that part has no volume.</summary>
        Friend Shared Function ClipFaces(faces As List(Of Double()()), n As Double(), d As Double) As List(Of Double()())
            Dim size As Double = faces.SelectMany(Function(f) f).Max(Function(p) Math.Abs(Dot(n, p) - d)) + 1
            Dim tol As Double = Tolerance * Math.Max(1, size)
            Dim result As New List(Of Double()())
            Dim cap As New List(Of Double())
            For Each f As Double()() In faces
                Dim kept As New List(Of Double())
                For k As Integer = 0 To f.Length - 1
                    Dim a As Double() = f(k), b As Double() = f((k + 1) Mod f.Length)
                    Dim da As Double = Dot(n, a) - d, db As Double = Dot(n, b) - d
                    If da <= tol Then kept.Add(a)
                    If (da < -tol AndAlso db > tol) OrElse (da > tol AndAlso db < -tol) Then
                        Dim t As Double = da / (da - db)
                        kept.Add({a(0) + t * (b(0) - a(0)), a(1) + t * (b(1) - a(1)), a(2) + t * (b(2) - a(2))})
                    End If
                Next
                For Each p As Double() In kept
                    If Math.Abs(Dot(n, p) - d) <= tol AndAlso Not cap.Any(Function(q) Dist(p, q) <= tol) Then cap.Add(p)
                Next
                If kept.Count >= 3 AndAlso Not kept.All(Function(p) Math.Abs(Dot(n, p) - d) <= tol) Then result.Add(kept.ToArray())
            Next
            If result.Count = 0 Then Return Nothing
            If cap.Count >= 3 Then
                Dim c As Double() = Mean(cap)
                Dim u As Double() = Unit(Sub3(cap(0), c))
                Dim v As Double() = Cross(n, u)
                result.Add(cap.OrderBy(Function(p) Math.Atan2(Dot(Sub3(p, c), v), Dot(Sub3(p, c), u))).ToArray())
            End If
            Dim cg(2) As Double
            If result.Count < 4 OrElse FacesVolume(result, cg) <= tol * tol * tol Then Return Nothing
            Return result
        End Function

        ''' <summary>Volume and centroid of a convex solid given by its face loops (pyramids from
        ''' the mean of its corners).</summary>
        Friend Shared Function FacesVolume(faces As List(Of Double()()), cg As Double()) As Double
            Dim c As Double() = Mean(faces.SelectMany(Function(f) f))
            Dim vol As Double = 0
            Dim m(2) As Double
            For Each f As Double()() In faces
                For k As Integer = 1 To f.Length - 2
                    Dim v As Double = Math.Abs(Dot(Sub3(f(0), c), Cross(Sub3(f(k), c), Sub3(f(k + 1), c)))) / 6
                    vol += v
                    For i As Integer = 0 To 2
                        m(i) += v * (c(i) + f(0)(i) + f(k)(i) + f(k + 1)(i)) / 4
                    Next
                Next
            Next
            For i As Integer = 0 To 2
                cg(i) = If(vol > 0, m(i) / vol, c(i))
            Next
            Return vol
        End Function

        ''' <summary>The planes (outward unit normal n, offset d: n.x &lt;= d inside) of a convex
        ''' solid's faces.</summary>
        Private Shared Function FacePlanes(faces As List(Of Double()())) As List(Of Tuple(Of Double(), Double))
            Dim c As Double() = Mean(faces.SelectMany(Function(f) f))
            Dim planes As New List(Of Tuple(Of Double(), Double))
            For Each f As Double()() In faces
                Dim n As Double() = LoopNormal(f)
                If n Is Nothing Then Continue For
                If Dot(n, Sub3(c, f(0))) > 0 Then n = Scale3(n, -1)
                planes.Add(Tuple.Create(n, Dot(n, f(0))))
            Next
            Return planes
        End Function

        Private Shared Function Volume(faces As List(Of Double()())) As Double
            If faces Is Nothing Then Return 0
            Dim cg(2) As Double
            Return FacesVolume(faces, cg)
        End Function

        Private Shared Function CommonOf(a As List(Of Double()()), b As List(Of Double()())) As List(Of Double()())
            For Each pl As Tuple(Of Double(), Double) In FacePlanes(b)
                If a Is Nothing Then Return Nothing
                a = ClipFaces(a, pl.Item1, pl.Item2)
            Next
            Return a
        End Function

        ''' <summary>a less b where b cuts off a convex piece of a across one of its faces; Nothing
        ''' otherwise (a unchanged when they do not meet).</summary>
        Private Shared Function RemoveFrom(a As List(Of Double()()), b As List(Of Double()())) As List(Of Double()())
            Dim va As Double = Volume(a), vi As Double = Volume(CommonOf(a, b))
            If vi <= 0.000001 * va Then Return a
            For Each pl As Tuple(Of Double(), Double) In FacePlanes(b)
                Dim rest As List(Of Double()()) = ClipFaces(a, Scale3(pl.Item1, -1), -pl.Item2)
                If rest IsNot Nothing AndAlso Math.Abs(va - vi - Volume(rest)) <= 0.000001 * va Then Return rest
            Next
            Return Nothing
        End Function

        ''' <summary>a joined to b when the result is convex: the box round both cut by the face
        ''' planes that have both on their inner side; Nothing otherwise.</summary>
        Private Shared Function UnionOf(a As List(Of Double()()), b As List(Of Double()())) As List(Of Double()())
            Dim pts As List(Of Double()) = a.Concat(b).SelectMany(Function(f) f).ToList()
            Dim lo As Double() = Enumerable.Range(0, 3).Select(Function(k) pts.Min(Function(p) p(k)) - 1).ToArray()
            Dim hi As Double() = Enumerable.Range(0, 3).Select(Function(k) pts.Max(Function(p) p(k)) + 1).ToArray()
            Dim u As List(Of Double()()) = BoxFaces(lo, hi)
            Dim tol As Double = Tolerance * Math.Max(1, hi.Zip(lo, Function(h, l) h - l).Max())
            For Each pl As Tuple(Of Double(), Double) In FacePlanes(a).Concat(FacePlanes(b))
                If u IsNot Nothing AndAlso pts.All(Function(p) Dot(pl.Item1, p) <= pl.Item2 + tol) Then u = ClipFaces(u, pl.Item1, pl.Item2)
            Next
            Dim va As Double = Volume(a), vb As Double = Volume(b)
            If Math.Abs(Volume(u) - (va + vb - Volume(CommonOf(a, b)))) > 0.000001 * (va + vb) Then Return Nothing
            Return u
        End Function

        Private Shared Function BoxFaces(lo As Double(), hi As Double()) As List(Of Double()())
            Dim c As Func(Of Integer, Double()) = Function(i) {If((i And 1) = 0, lo(0), hi(0)), If((i And 2) = 0, lo(1), hi(1)), If((i And 4) = 0, lo(2), hi(2))}
            Dim idx As Integer()() = {New Integer() {0, 1, 3, 2}, New Integer() {4, 5, 7, 6}, New Integer() {0, 1, 5, 4},
                                      New Integer() {2, 3, 7, 6}, New Integer() {0, 2, 6, 4}, New Integer() {1, 3, 7, 5}}
            Return idx.Select(Function(f) f.Select(Function(i) c(i)).ToArray()).ToList()
        End Function

        ''' <summary>Makes the faces a solid: points, lines and surfaces; the solid solidID (its old
        ''' faces deleted) or a new one when 0. Returns its ID.</summary>
        Friend Function PutSolid(faces As List(Of Double()()), solidID As Integer) As Integer
            Dim surfs As Integer() = faces.Select(Function(f)
                                                      Dim p As Integer() = f.Select(Function(q) NewPoint(q)).ToArray()
                                                      Return NewSurface(Enumerable.Range(0, p.Length).Select(Function(k) LineBetween(p(k), p((k + 1) Mod p.Length))).ToArray())
                                                  End Function).ToArray()
            Dim so As Solid = Nothing
            If solidID <> 0 AndAlso Solids.TryGetValue(solidID, so) Then
                For Each old As Integer In so.SurfaceIDs
                    If Not surfs.Contains(old) Then DeleteEntity(zDataType.FT_SURFACE, old)
                Next
            Else
                so = feSolid()
                solidID = so.NextEmptyID()
                so.Put(solidID)
                so = Solids(solidID)
            End If
            so.SurfaceIDs = surfs
            so.BaseSurface = 0 : so.SweepVec = Nothing : so.AxisBase = Nothing : so.AxisDir = Nothing : so.SweepScale = 1
            ' A prism: all corners are those of one four-sided face and of that face moved by v.
            Dim all As List(Of Double()) = faces.SelectMany(Function(f) f).ToList()
            Dim corners As New List(Of Double())
            For Each p As Double() In all
                If Not corners.Any(Function(q) Dist(p, q) <= Tolerance * 1000) Then corners.Add(p)
            Next
            For k As Integer = 0 To faces.Count - 1
                Dim f As Double()() = faces(k)
                If f.Length <> 4 OrElse corners.Count <> 8 Then Continue For
                Dim others As List(Of Double()) = corners.Where(Function(p) Not f.Any(Function(q) Dist(p, q) <= Tolerance * 1000)).ToList()
                For Each q As Double() In others
                    Dim v As Double() = Sub3(q, f(0))
                    If f.All(Function(p) others.Any(Function(o) Dist(o, {p(0) + v(0), p(1) + v(1), p(2) + v(2)}) <= Tolerance * 1000)) Then
                        so.BaseSurface = surfs(k) : so.SweepVec = v
                        Exit For
                    End If
                Next
                If so.BaseSurface <> 0 Then Exit For
            Next
            For Each f As Integer In surfs
                Surfaces(f).SolidID = solidID
            Next
            Changed()
            Return solidID
        End Function

    End Class

End Namespace
