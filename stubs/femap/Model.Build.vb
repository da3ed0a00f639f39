' Stand-in for the FEMAP API (COM library "femap"): the model's meshing commands (mesh sizes on
' surfaces and solids, meshing curves into bars and four-sided surfaces into plates), layers and
' functions, as the program's build routines call them.
Namespace femap

    ''' <summary>Layer: a title under an ID.</summary>
    Public Class Layer
        Inherits Entity(Of Layer)
        Public color As Integer
        Friend Overrides Function Store() As SortedDictionary(Of Integer, Layer)
            Return Owner.Layers
        End Function
    End Class

    ''' <summary>Function (table): type and the x/y value pairs.</summary>
    Public Class [Function]
        Inherits Entity(Of [Function])
        Public type As Integer
        Friend X As Double() = {}
        Friend Y As Double() = {}
        Friend Overrides Function Store() As SortedDictionary(Of Integer, [Function])
            Return Owner.Functions
        End Function
        ''' <summary>Takes the first numPoints x/y pairs as the function's values.</summary>
        Public Function PutFunctionList(ByVal numPoints As Integer, ByVal xValues() As Double, ByVal yValues() As Double) As Integer
            If numPoints <= 0 OrElse xValues Is Nothing OrElse yValues Is Nothing Then Return 0
            If xValues.Length < numPoints OrElse yValues.Length < numPoints Then Return 0
            X = xValues.Take(numPoints).ToArray()
            Y = yValues.Take(numPoints).ToArray()
            Return -1
        End Function
    End Class

    Partial Public Class model

        ''' <summary>Layers by ID.</summary>
        Friend Layers As New SortedDictionary(Of Integer, Layer)
        ''' <summary>Functions (tables) by ID.</summary>
        Friend Functions As New SortedDictionary(Of Integer, [Function])

        Public Function feLayer() As Layer
            Return New Layer With {.Owner = Me}
        End Function
        Public Function feFunction() As [Function]
            Return New [Function] With {.Owner = Me}
        End Function

        ''' <summary>Mesh size of surfaces (-ID or Set ID): the element size goes to the surface
        ''' and to its boundary curves that have no element count, with at least minEdge elements
        ''' on each of them. -1 when a surface was found, else 0.</summary>
        Public Function feMeshSizeSurface(ByVal entitySET As Integer, ByVal size As Double, ByVal minEdge As Integer, ByVal maxAngle As Double,
                                          ByVal maxOnSmall As Integer, ByVal smallSize As Double, ByVal vertexAspect As Double,
                                          ByVal mappedRefinement As Boolean, ByVal growthFactor As Double, ByVal refineRatio As Double) As Integer
            Dim found As Integer = 0
            For Each sid As Integer In Targets(entitySET)
                Dim s As Surface = Nothing
                If Not Surfaces.TryGetValue(sid, s) Then Continue For
                s.MeshSize = size
                SizeCurves(s.CurveIDs, size, minEdge)
                found = -1
            Next
            Changed()
            Return found
        End Function

        ''' <summary>Mesh size of solids (-ID or Set ID), passed on to their surfaces and curves.</summary>
        Public Function feMeshSizeSolid(ByVal entitySET As Integer, ByVal hexMesh As Boolean, ByVal size As Double, ByVal replaceAll As Boolean,
                                        ByVal minEdge As Integer, ByVal maxAngle As Double, ByVal maxOnSmall As Integer, ByVal smallSize As Double,
                                        ByVal vertexAspect As Double, ByVal mappedRefinement As Boolean, ByVal growthFactor As Double,
                                        ByVal refineRatio As Double, ByVal refineSurf As Boolean, ByVal matchAdjacent As Boolean, ByVal adjustColor As Boolean) As Integer
            Dim found As Integer = 0
            For Each sid As Integer In Targets(entitySET)
                Dim so As Solid = Nothing
                If Not Solids.TryGetValue(sid, so) Then Continue For
                so.MeshSize = size
                For Each fid As Integer In so.SurfaceIDs
                    Dim s As Surface = Nothing
                    If Surfaces.TryGetValue(fid, s) AndAlso (replaceAll OrElse s.MeshSize = 0) Then s.MeshSize = size
                Next
                SizeCurves(CurvesOfSurfaces(so.SurfaceIDs), size, minEdge)
                found = -1
            Next
            Changed()
            Return found
        End Function

        Private Sub SizeCurves(curveIDs As IEnumerable(Of Integer), size As Double, minEdge As Integer)
            For Each cid As Integer In curveIDs
                Dim c As Curve = Nothing
                If Not Curves.TryGetValue(cid, c) OrElse c.MeshElems > 0 Then Continue For
                c.MeshSpacing = size
                If minEdge > 0 AndAlso CurveDivisions(c) < minEdge Then c.MeshElems = minEdge
            Next
        End Sub

        ''' <summary>Meshes curves (-ID or Set ID) into line elements of a property, each curve
        ''' into its mesh count of equal pieces; nodes at an existing node's location are shared.
        ''' -1 when elements were made, else 0.</summary>
        Public Function feMeshCurve(ByVal entitySET As Integer, ByVal propID As Integer, ByVal orient() As Double) As Integer
            Dim made As Integer = 0
            Dim p As Prop = Nothing
            Dim elemType As Integer = If(Props.TryGetValue(propID, p), p.type, zElementType.FET_L_BAR)
            For Each cid As Integer In Targets(entitySET)
                Dim c As Curve = Nothing
                If Not Curves.TryGetValue(cid, c) Then Continue For
                Dim n As Integer = CurveDivisions(c)
                Dim prev As Integer = MeshNode(CurveAt(c, 0), zDataType.FT_CURVE, cid)
                For i As Integer = 1 To n
                    Dim cur As Integer = MeshNode(CurveAt(c, i / CDbl(n)), zDataType.FT_CURVE, cid)
                    Dim e As Elem = NewElem(elemType, 0, propID, zDataType.FT_CURVE, cid)
                    e.node(0) = prev : e.node(1) = cur
                    If orient IsNot Nothing Then Array.Copy(orient, e.orient, Math.Min(3, orient.Length))
                    prev = cur
                    made += 1
                Next
            Next
            Changed()
            Return If(made > 0, -1, 0)
        End Function

        ''' <summary>Meshes four-sided surfaces (-ID or Set ID) into a grid of quadrilaterals
        ''' (topology 4 or 5) or triangles (2 or 3, each quad split in two) by the mesh counts of
        ''' their boundary curves (the larger of opposite sides); the grid follows the edge curves
        ''' (SurfaceGrid). Other surfaces are not meshed. -1 when elements were made, else 0.</summary>
        Public Function feMeshSurface2(ByVal entitySET As Integer, ByVal propID As Integer, ByVal topology As Integer,
                                       ByVal mapped As Boolean, ByVal redo As Boolean) As Integer
            Dim made As Integer = 0
            Dim p As Prop = Nothing
            Dim elemType As Integer = If(Props.TryGetValue(propID, p), p.type, zElementType.FET_L_PLATE)
            For Each sid As Integer In Targets(entitySET)
                Dim s As Surface = Nothing
                If Not Surfaces.TryGetValue(sid, s) OrElse s.CurveIDs.Length <> 4 Then Continue For
                Dim cv(3) As Curve, nu, nv As Integer
                Dim g(,,) As Double = SurfaceGrid(s, cv, nu, nv)
                If g Is Nothing Then Continue For
                Dim grid(nu, nv) As Integer
                For i As Integer = 0 To nu
                    For j As Integer = 0 To nv
                        Dim xyz As Double() = {g(i, j, 0), g(i, j, 1), g(i, j, 2)}
                        ' Edge nodes belong to the edge curve, inner nodes to the surface.
                        Dim gType As Integer = zDataType.FT_CURVE, gID As Integer = 0
                        If j = 0 Then
                            gID = cv(0).ID
                        ElseIf i = nu Then
                            gID = cv(1).ID
                        ElseIf j = nv Then
                            gID = cv(2).ID
                        ElseIf i = 0 Then
                            gID = cv(3).ID
                        Else
                            gType = zDataType.FT_SURFACE : gID = sid
                        End If
                        grid(i, j) = MeshNode(xyz, gType, gID)
                    Next
                Next
                For i As Integer = 0 To nu - 1
                    For j As Integer = 0 To nv - 1
                        Dim quad() As Integer = {grid(i, j), grid(i + 1, j), grid(i + 1, j + 1), grid(i, j + 1)}
                        If topology = 2 OrElse topology = 3 Then
                            Dim e1 As Elem = NewElem(elemType, 2, propID, zDataType.FT_SURFACE, sid)
                            e1.node(0) = quad(0) : e1.node(1) = quad(1) : e1.node(2) = quad(2)
                            Dim e2 As Elem = NewElem(elemType, 2, propID, zDataType.FT_SURFACE, sid)
                            e2.node(0) = quad(0) : e2.node(1) = quad(2) : e2.node(2) = quad(3)
                            made += 2
                        Else
                            Dim e As Elem = NewElem(elemType, 4, propID, zDataType.FT_SURFACE, sid)
                            For k As Integer = 0 To 3
                                e.node(k) = quad(k)
                            Next
                            made += 1
                        End If
                    Next
                Next
            Next
            Changed()
            Return If(made > 0, -1, 0)
        End Function

        ''' <summary>Corner points of a four-sided surface in order round the boundary, with the
        ''' curve leaving each corner (cv(k) runs from corner k to corner k+1).</summary>
        Private Function SurfaceCorners(s As Surface, corner() As Integer, cv() As Curve) As Boolean
            Dim ends(3, 1) As Integer
            For k As Integer = 0 To 3
                If Not Curves.TryGetValue(s.CurveIDs(k), cv(k)) Then Return False
                cv(k).EndPoints(ends(k, 0), ends(k, 1))
            Next
            ' Corner k is the end of curve k that curve k+1 does not share.
            For k As Integer = 0 To 3
                Dim a As Integer = ends(k, 0), b As Integer = ends(k, 1)
                Dim nxt As Integer = (k + 1) Mod 4
                If SamePoint(b, ends(nxt, 0)) OrElse SamePoint(b, ends(nxt, 1)) Then
                    corner(k) = a
                ElseIf SamePoint(a, ends(nxt, 0)) OrElse SamePoint(a, ends(nxt, 1)) Then
                    corner(k) = b
                Else
                    Return False
                End If
            Next
            Return True
        End Function

        Private Function SamePoint(a As Integer, b As Integer) As Boolean
            If a = b Then Return True
            Return Dist(PointXYZ(a), PointXYZ(b)) <= Tolerance
        End Function

        ''' <summary>The location at parameter t (0..1, by length) along a curve: round the
        ''' centre for arcs and circles, along its polyline otherwise.</summary>
        Friend Function CurveAt(c As Curve, t As Double) As Double()
            If c.type = 1 OrElse c.type = 2 Then
                Dim f As ArcFrame = ArcOf(c)
                Dim ang As Double = f.Sweep * t
                Return Enumerable.Range(0, 3).Select(Function(k) f.Centre(k) + f.Radius * (f.U(k) * Math.Cos(ang) + f.V(k) * Math.Sin(ang))).ToArray()
            End If
            Dim pts As List(Of Double()) = CurvePolyline(c)
            Dim goal As Double = t * CurveLength(c)
            For i As Integer = 1 To pts.Count - 1
                Dim seg As Double = Dist(pts(i - 1), pts(i))
                If goal <= seg OrElse i = pts.Count - 1 Then
                    Dim f As Double = If(seg > 0, Math.Min(1, goal / seg), 0)
                    Return {pts(i - 1)(0) + f * (pts(i)(0) - pts(i - 1)(0)), pts(i - 1)(1) + f * (pts(i)(1) - pts(i - 1)(1)),
                            pts(i - 1)(2) + f * (pts(i)(2) - pts(i - 1)(2))}
                End If
                goal -= seg
            Next
            Return pts(0)
        End Function

        ''' <summary>The node at a location: an existing one there, else a new node made on the
        ''' given geometry.</summary>
        Private Function MeshNode(xyz As Double(), geomType As Integer, geomID As Integer) As Integer
            Dim at As Integer() = NodesAt(xyz(0), xyz(1), xyz(2))
            If at.Length > 0 Then Return at(0)
            Dim n As New Node With {.Owner = Me, .x = xyz(0), .y = xyz(1), .z = xyz(2), .GeomType = geomType, .GeomID = geomID}
            n.ID = n.NextEmptyID()
            Nodes(n.ID) = n
            Return n.ID
        End Function

        Private Function NewElem(elemType As Integer, topology As Integer, propID As Integer, geomType As Integer, geomID As Integer) As Elem
            Dim e As New Elem With {.Owner = Me, .Type = elemType, .topology = topology, .propID = propID, .GeomType = geomType, .GeomID = geomID}
            e.ID = e.NextEmptyID()
            Elems(e.ID) = e
            Return e
        End Function

    End Class

End Namespace
