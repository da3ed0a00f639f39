' Stand-in for the FEMAP API (COM library "femap"): lookups the model's objects share (entities
' on geometry, geometry relations, sizes).
Namespace femap

    Partial Public Class model

        ''' <summary>Tolerance for "same location" (coordinates compared component-wise).</summary>
        Friend Const Tolerance As Double = 0.000001

        ''' <summary>IDs of the nodes at a location.</summary>
        Friend Function NodesAt(x As Double, y As Double, z As Double) As Integer()
            Return Nodes.Values.Where(Function(n) Math.Abs(n.x - x) <= Tolerance AndAlso Math.Abs(n.y - y) <= Tolerance AndAlso
                                          Math.Abs(n.z - z) <= Tolerance).Select(Function(n) n.ID).ToArray()
        End Function

        ''' <summary>IDs of the elements meshed on a geometry entity.</summary>
        Friend Function ElemsOn(geomType As Integer, geomID As Integer) As Integer()
            Return Elems.Values.Where(Function(e) e.GeomType = geomType AndAlso e.GeomID = geomID).Select(Function(e) e.ID).ToArray()
        End Function

        ''' <summary>IDs of the nodes on a geometry entity: the nodes of its elements, the
        ''' nodes made on it and, on a curve, every node lying on it, in ascending order.</summary>
        Friend Function NodesOn(geomType As Integer, geomID As Integer) As Integer()
            Dim ids As New SortedSet(Of Integer)
            Dim c As Curve = Nothing
            If geomType = zDataType.FT_CURVE AndAlso Curves.TryGetValue(geomID, c) Then
                Dim tol As Double = Tolerance * Math.Max(1, CurveLength(c))
                For Each n As Node In Nodes.Values
                    Dim xyz As Double() = {n.x, n.y, n.z}
                    If Dist(CurveAt(c, ParamAt(c, xyz)), xyz) <= tol Then ids.Add(n.ID)
                Next
            End If
            For Each e As Elem In Elems.Values
                If e.GeomType = geomType AndAlso e.GeomID = geomID Then
                    For Each n As Integer In e.node
                        If n <> 0 Then ids.Add(n)
                    Next
                End If
            Next
            For Each n As Node In Nodes.Values
                If n.GeomType = geomType AndAlso n.GeomID = geomID Then ids.Add(n.ID)
            Next
            Return ids.ToArray()
        End Function

        ''' <summary>The defining point IDs of a curve: the ends, then the centre of an arc or
        ''' circle, or the control points of a spline.</summary>
        Friend Function CurvePoints(c As Curve) As Integer()
            Select Case c.type
                Case 0 : Return {c.StdPoint(0), c.StdPoint(1)}
                Case 1 : Return {c.StdPoint(1), c.StdPoint(2), c.StdPoint(3), c.StdPoint(0)}
                Case 2 : Return {c.StdPoint(1), c.StdPoint(2), c.StdPoint(0)}
                Case Else : Return If(c.Through.Length > 0, c.Through, c.StdPoint.Take(4).Where(Function(p) p <> 0).ToArray())
            End Select
        End Function

        ''' <summary>The end point IDs of curves, each once, in the order met.</summary>
        Friend Function PointsOfCurves(curveIDs As IEnumerable(Of Integer)) As Integer()
            Dim ids As New List(Of Integer)
            For Each cid As Integer In curveIDs
                Dim c As Curve = Nothing
                If Not Curves.TryGetValue(cid, c) Then Continue For
                Dim s As Integer, e As Integer
                c.EndPoints(s, e)
                If s <> 0 AndAlso Not ids.Contains(s) Then ids.Add(s)
                If e <> 0 AndAlso Not ids.Contains(e) Then ids.Add(e)
            Next
            Return ids.ToArray()
        End Function

        ''' <summary>The boundary curve IDs of surfaces, each once.</summary>
        Friend Function CurvesOfSurfaces(surfaceIDs As IEnumerable(Of Integer)) As Integer()
            Dim ids As New List(Of Integer)
            For Each sid As Integer In surfaceIDs
                Dim s As Surface = Nothing
                If Not Surfaces.TryGetValue(sid, s) Then Continue For
                For Each c As Integer In s.CurveIDs
                    If Not ids.Contains(c) Then ids.Add(c)
                Next
            Next
            Return ids.ToArray()
        End Function

        ''' <summary>Coordinates of a point ID (zero when it does not exist).</summary>
        Friend Function PointXYZ(pointID As Integer) As Double()
            Dim p As Point = Nothing
            If Not Points.TryGetValue(pointID, p) Then Return {0.0, 0.0, 0.0}
            Return {p.x, p.y, p.z}
        End Function

        ''' <summary>Length of a curve: round the centre for arcs and circles, along its
        ''' polyline otherwise.</summary>
        Friend Function CurveLength(c As Curve) As Double
            If c.type = 1 OrElse c.type = 2 Then
                Dim f As ArcFrame = ArcOf(c)
                Return f.Radius * f.Sweep
            End If
            Dim pts As List(Of Double()) = CurvePolyline(c)
            Dim len As Double = 0
            For i As Integer = 1 To pts.Count - 1
                len += Dist(pts(i - 1), pts(i))
            Next
            Return len
        End Function

        ''' <summary>Number of elements a curve is meshed into: its mesh count, else its length
        ''' over the mesh spacing (rounded up), else one.</summary>
        Friend Function CurveDivisions(c As Curve) As Integer
            If c.MeshElems > 0 Then Return c.MeshElems
            If c.MeshSpacing > 0 Then Return Math.Max(1, CInt(Math.Ceiling(CurveLength(c) / c.MeshSpacing - Tolerance)))
            Return 1
        End Function

        ''' <summary>Area of the polygon through the points, and its centroid into cg(0..2).</summary>
        Friend Function PolygonArea(pointIDs As Integer(), cg As Double()) As Double
            Dim p As List(Of Double()) = pointIDs.Select(Function(id) PointXYZ(id)).ToList()
            Dim area As Double = 0
            Dim c(2) As Double
            For i As Integer = 1 To p.Count - 2
                Dim cr As Double() = Cross(Sub3(p(i), p(0)), Sub3(p(i + 1), p(0)))
                Dim a As Double = Math.Sqrt(Dot(cr, cr)) / 2
                area += a
                For k As Integer = 0 To 2
                    c(k) += a * (p(0)(k) + p(i)(k) + p(i + 1)(k)) / 3
                Next
            Next
            For k As Integer = 0 To 2
                Dim axis As Integer = k
                If area > 0 Then
                    cg(k) = c(k) / area
                ElseIf p.Count > 0 Then
                    cg(k) = p.Average(Function(q) q(axis))
                End If
            Next
            Return area
        End Function

        Friend Shared Function Sub3(a As Double(), b As Double()) As Double()
            Return {a(0) - b(0), a(1) - b(1), a(2) - b(2)}
        End Function
        Friend Shared Function Dot(a As Double(), b As Double()) As Double
            Return a(0) * b(0) + a(1) * b(1) + a(2) * b(2)
        End Function
        Friend Shared Function Cross(a As Double(), b As Double()) As Double()
            Return {a(1) * b(2) - a(2) * b(1), a(2) * b(0) - a(0) * b(2), a(0) * b(1) - a(1) * b(0)}
        End Function
        Friend Shared Function Dist(a As Double(), b As Double()) As Double
            Dim d As Double() = Sub3(a, b)
            Return Math.Sqrt(Dot(d, d))
        End Function

    End Class

End Namespace
