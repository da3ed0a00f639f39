''' <summary>
''' Looks up the ids of nodes, curves, surfaces and solids in the model held by the femap object. It
''' matches them by coordinates, point ids, curve ids or surface ids, or finds the entity whose
''' centre lies nearest a given position. Each function walks one entity collection from First with
''' Next, or the child lists of one given surface or solid, and writes the result into a ByRef id
''' that stays 0 when nothing matches. Every function returns an empty string on success and a
''' message text otherwise. The helper lookups (GetCurveEndPoint, GetPointCoord, GetSurfacePoint and
''' the rest) follow the same convention, and their messages are passed straight back to the caller.
''' Positions are compared through CoordConpair, which applies a per-axis tolerance of Opt.ErDou.
''' </summary>
Module MdFemapIdSet

    ''' <summary>
    ''' Finds the node lying at (x, y, z), within Opt.ErDou on every axis, by walking the node
    ''' collection from First with Next. On a hit, nd becomes a one-element array holding that node
    ''' id and nnd becomes 1. With no hit, nnd is 0 and nd gets back the array reference the caller
    ''' passed. The result is an empty string on success, or an error text carrying the exception
    ''' message and stack trace.
    ''' </summary>
    Public Function GetNodeCoord2(ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef nnd As Integer, ByRef nd() As Integer) As String
        Dim fenode As Object
        Dim rnd() As Integer
        Try


            fenode = femap.fenode
            ' rnd starts as the caller's array reference, so ReDim Preserve at index nnd = 0
            ' yields one slot. nd itself is reassigned only after the loop finishes normally.
            rnd = nd
            nnd = 0

            ' The Do ... Loop While form tests the node that First positioned on before Next is
            ' ever called. Next returning False ends the scan.
            Call fenode.First
            Do
                ' These three nested tests are the same per-axis box test as CoordConpair, written
                ' inline. Each axis must differ by strictly less than Opt.ErDou.
                If Math.Abs(x - fenode.x) < Opt.ErDou Then
                    If Math.Abs(y - fenode.y) < Opt.ErDou Then
                        If Math.Abs(z - fenode.z) < Opt.ErDou Then
                            ReDim Preserve rnd(nnd)
                            rnd(nnd) = fenode.id()
                            nnd += 1
                            ' Leaving at the first hit caps nnd at 1, so only the first node at
                            ' that location in collection order is returned.
                            Exit Do
                        End If
                    End If
                End If

            Loop While fenode.Next()
            ' Reached only on normal completion; an exception raised earlier leaves the caller's
            ' nd as it was, with nnd already reset to 0.
            nd = rnd
            fenode = Nothing
            Return ""
        Catch ex As Exception
            Return "節点座標で指定したノードIDを読込み中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace

        End Try

    End Function

    ''' <summary>
    ''' Loads point id through fePoint.get and then asks that point for its associated nodes, which
    ''' fills nnd with the count and nd with the ids. The result is an empty string on success. When
    ''' get reports 0, the point id itself comes back as the text, so the caller sees a non-empty
    ''' string with nnd at 0.
    ''' </summary>
    Public Function GetPointNode(ByVal id As Integer, ByRef nnd As Integer, ByRef nd() As Integer) As String
        Dim fePoint As Object
        Dim rnd() As Integer
        Try


            fePoint = femap.fePoint
            nnd = 0
            ' rc is not a local here; the status written to it stays visible outside this
            ' function.
            rc = fePoint.get(id)
            If rc = 0 Then
                Return id.ToString
            End If
            ' nodes writes the count into nnd and the node ids into rnd, which is then handed to
            ' the caller through nd.
            rc = fePoint.nodes(nnd, rnd)
            nd = rnd
            fePoint = Nothing
            Return ""
        Catch ex As Exception
            Return "ポイントに関連付けされているノードIDを読込み中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace

        End Try

    End Function

    ''' <summary>
    ''' Scans every curve in collection order for the first one whose two end points each coincide
    ''' with (x1,y1,z1) or (x2,y2,z2), with orientation ignored. The curve id goes to id, which
    ''' stays 0 when nothing matches. A search with no match still returns an empty string.
    ''' </summary>
    Public Function GetCourveIdCoord2(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double,
                                 ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, ByRef id As Integer) As String
        Dim feCurve As Object
        Dim ep(1) As Integer
        Dim mes As String
        Dim np As Integer
        Dim x As Double
        Dim y As Double
        Dim z As Double
        Try


            id = 0
            feCurve = femap.feCurve
            Call feCurve.first
            Do
                ' GetCurveEndPoint fills ep(0) and ep(1) with the curve's end point ids. Any
                ' message from it stops the whole search and is passed back to the caller.
                mes = GetCurveEndPoint(feCurve.id, np, ep)
                If mes.Length <> 0 Then
                    Return mes
                End If

                mes = GetPointCoord(ep(0), x, y, z)
                If mes.Length <> 0 Then
                    Return mes
                End If
                ' The second end is fetched only after the first end lies on one of the targets.
                ' Example with targets A and B: a curve from B to A passes both tests, while a
                ' curve from A to C fails the second. Each end is tested against both targets, so
                ' a curve whose ends both sit at A is also accepted.
                If CoordConpair(x1, y1, z1, x, y, z) Or
                   CoordConpair(x2, y2, z2, x, y, z) Then
                    mes = GetPointCoord(ep(1), x, y, z)
                    If mes.Length <> 0 Then
                        Return mes
                    End If

                    If CoordConpair(x1, y1, z1, x, y, z) Or
                   CoordConpair(x2, y2, z2, x, y, z) Then
                        id = feCurve.id
                        Exit Do
                    End If
                End If

            Loop While feCurve.Next
            feCurve = Nothing

            Return ""
        Catch ex As Exception

            Return "2点の座標値からカーブ端点の2点が一致するカーブIDの読込み中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' Performs the same search as GetCourveIdCoord2 but compares point ids instead of positions,
    ''' so two different points at the same spot do not count. Example: with p1 = 10 and p2 = 20, a
    ''' curve with ends (20, 10) matches through the second clause. The first matching curve in
    ''' collection order is kept, and id stays 0 if none matches.
    ''' </summary>
    Public Function GetCourveIdPoint2(ByVal p1 As Integer, ByVal p2 As Integer,
                                      ByRef id As Integer) As String
        Dim feCurve As Object
        Dim ep(1) As Integer
        Dim mes As String
        Dim np As Integer

        Try

            id = 0
            feCurve = femap.feCurve
            Call feCurve.first
            Do
                mes = GetCurveEndPoint(feCurve.id, np, ep)
                If mes.Length <> 0 Then
                    Return mes
                End If

                If (p1 = ep(0) AndAlso p2 = ep(1)) Or
                    (p1 = ep(1) AndAlso p2 = ep(0)) Then
                    id = feCurve.id
                    Exit Do
                 End If

            Loop While feCurve.Next
            feCurve = Nothing

            Return ""
        Catch ex As Exception

            Return "2点のポイントIDからカーブ端点の2点が一致するカーブIDの読込み中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' Returns the first type 1 or type 2 curve whose standard point 0 lies within tolerance of (x,
    ''' y, z); curves of every other type are skipped. This needs a match inside Opt.ErDou, not
    ''' merely the nearest curve, so id stays 0 when no such point is close enough.
    ''' </summary>
    Public Function GetCourveIdCenter(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByRef id As Integer) As String
        Dim feCurve As Object
        Dim mes As String
        Dim cx As Double
        Dim cy As Double
        Dim cz As Double
        Try

            id = 0
            feCurve = femap.feCurve
            Call feCurve.first
            Do
                If feCurve.Type = 1 _
                    Or feCurve.Type = 2 Then
                    mes = GetPointCoord(feCurve.stdpoint(0), cx, cy, cz)
                    If mes.Length <> 0 Then
                        Return mes
                    End If

                    ' The first curve inside the tolerance wins, even when a later curve's point
                    ' is closer.
                    If CoordConpair(x, y, z, cx, cy, cz) Then
                        id = feCurve.id
                        Exit Do
                    End If
                End If
            Loop While feCurve.Next
            feCurve = Nothing
            Return ""
        Catch ex As Exception
            Return "2点の座標値からカーブ端点の2点が一致するカーブIDの読込み中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' Picks the curve whose reference centre is nearest to (x, y, z) by Euclidean distance. Every
    ''' curve is visited, and the smallest distance so far is kept in bmin. Ties keep the earlier
    ''' curve because the test is strictly greater-than.
    ''' </summary>
    Public Function GetLineIdCenter(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByRef id As Integer) As String
        Dim feCurve As Object
        Dim mes As String
        Dim np As Integer
        Dim cx As Double
        Dim cy As Double
        Dim cz As Double
        Dim ax As Double
        Dim ay As Double
        Dim az As Double
        Dim sck As Double
        Dim kh As Integer
        ' This starting value caps the search: a curve whose centre is 1.0E+09 or more away is
        ' never chosen, and id then stays 0.
        Dim bmin As Double = 1.0E+09

        Try

            id = 0
            feCurve = femap.feCurve
            Call feCurve.first
            Do
                ' np is reset for each curve, so a count set for a previous type 3 or type 4 curve
                ' does not carry into this one.
                np = 0
                ' Each curve type gets its own reference centre. Types 0 and 5 average two standard
                ' points, type 3 averages four and type 4 averages its B-spline point count. Types
                ' 1 and 2 take standard point 0 as it is.
                Select Case feCurve.Type
                    Case 0
                        np = 2
                    Case 1, 2
                        mes = GetPointCoord(feCurve.stdpoint(0), cx, cy, cz)
                        If mes.Length = 0 Then
                            Exit Select
                        Else
                            Return mes
                        End If
                    Case 3
                        np = 4
                    Case 4
                        np = feCurve.BSplineNumPoints

                    Case 5
                        np = 2
                End Select

                ' Averaging runs only for the types that set np. Types 1 and 2 already hold their
                ' centre in cx, cy, cz from the first Select.
                Select Case feCurve.Type
                    Case 0, 3, 4, 5
                        cx = 0
                        cy = 0
                        cz = 0
                        For kh = 0 To np - 1
                            ' The point's coordinates are added before its message is checked, but
                            ' any failure returns at once, so the partial sum is never used.
                            mes = GetPointCoord(feCurve.stdpoint(kh), ax, ay, az)
                            cx = cx + ax
                            cy = cy + ay
                            cz = cz + az
                            If mes.Length <> 0 Then
                                Return mes
                            End If
                        Next
                        ' Example: a type 0 curve with standard points (0,0,0) and (2,0,0) gets
                        ' the centre (1,0,0), and a query at (1,3,0) gives sck = 3. If np is 0,
                        ' these divisions give NaN; bmin > NaN is False, so that curve is never
                        ' chosen.
                        cx = cx / np
                        cy = cy / np
                        cz = cz / np

                End Select
                sck = Math.Sqrt((x - cx) ^ 2 + (y - cy) ^ 2 + (z - cz) ^ 2)
                If bmin > sck Then
                    bmin = sck
                    id = feCurve.id
                End If
            Loop While feCurve.Next
            feCurve = Nothing
            Return ""
        Catch ex As Exception
            Return "2点の座標値からカーブ端点の2点が一致するカーブIDの読込み中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' Finds the first surface, in collection order, whose point list holds one point at (x1,y1,z1)
    ''' and another at (x2,y2,z2), within tolerance. For each point that lies on either target, the
    ''' later points of the same surface are searched for the opposite target. The first such pair
    ''' ends the whole scan with id set.
    ''' </summary>
    Public Function GetSurfaceIdCoord2(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double,
                                 ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, ByRef id As Integer) As String
        Dim fesurface As Object
        Dim mes As String
        Dim i As Integer
        Dim nv As Integer
        Dim va() As Integer
        Dim x As Double
        Dim y As Double
        Dim z As Double
        Dim ptx1 As Boolean
        Dim ptx2 As Boolean
        Dim j As Integer
        Dim x3 As Double
        Dim y3 As Double
        Dim z3 As Double
        Try


            id = 0
            fesurface = femap.fesurface
            Call fesurface.first
            Do
                ' GetSurfacePoint supplies the count nv and the point ids va for the current
                ' surface. Its message, if any, ends the search.
                mes = GetSurfacePoint(fesurface.id, nv, va)
                If mes.Length <> 0 Then
                    Return mes
                End If
                For i = 0 To nv - 1
                    mes = GetPointCoord(va(i), x, y, z)
                    If mes.Length <> 0 Then
                        Return mes
                    End If
                    ' ptx1 and ptx2 record which target va(i) matched. When the two targets are
                    ' within tolerance of each other, both tests pass and the later assignment
                    ' leaves ptx2 True.
                    If CoordConpair(x1, y1, z1, x, y, z) Or
                   CoordConpair(x2, y2, z2, x, y, z) Then
                        If CoordConpair(x1, y1, z1, x, y, z) Then
                            ptx1 = True
                            ptx2 = False
                        End If
                        If CoordConpair(x2, y2, z2, x, y, z) Then
                            ptx2 = True
                            ptx1 = False
                        End If
                        ' The partner is sought only after index i. The pair is still found
                        ' whichever order the two points are listed in, because the outer loop
                        ' reaches the earlier of them first.
                        For j = i + 1 To nv - 1
                            mes = GetPointCoord(va(j), x3, y3, z3)
                            If mes.Length <> 0 Then
                                Return mes
                            End If
                            If ptx1 AndAlso CoordConpair(x2, y2, z2, x3, y3, z3) Then
                                id = fesurface.id
                                ' Exit Do leaves both For loops and the surface scan together, so
                                ' the first matching surface in collection order is kept.
                                Exit Do
                            End If
                            If ptx2 AndAlso id = 0 AndAlso CoordConpair(x1, y1, z1, x3, y3, z3) Then
                                id = fesurface.id
                                Exit Do
                            End If
                        Next

                    End If
                Next
            Loop While fesurface.Next
            fesurface = Nothing
            Return ""
        Catch ex As Exception
            Return "2点の座標値からサーフェイスの2点が一致するサーフェイスIDの読込み中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' Runs the same pair search as GetSurfaceIdCoord2 but on point ids, with a sign rule. A
    ''' surface listing p1 before p2 sets a positive id and stops the scan. A surface listing p2
    ''' before p1 records the negated surface id, and the scan goes on.
    ''' </summary>
    Public Function GetSurfaceIdPoint2(ByVal p1 As Integer, ByVal p2 As Integer, ByRef id As Integer) As String
        Dim fesurface As Object
        Dim mes As String
        Dim i As Integer
        Dim nv As Integer
        Dim va() As Integer
        Dim ptx1 As Boolean
        Dim ptx2 As Boolean
        Dim j As Integer

        Try


            id = 0
            fesurface = femap.fesurface
            Call fesurface.first
            Do
                mes = GetSurfacePoint(fesurface.id, nv, va)
                If mes.Length <> 0 Then
                    Return mes
                End If
                For i = 0 To nv - 1
                    If p1 = va(i) Or
                   p2 = va(i) Then
                        If p1 = va(i) Then
                            ptx1 = True
                            ptx2 = False
                        End If
                        If p2 = va(i) Then
                            ptx2 = True
                            ptx1 = False
                        End If
                        ' The inner loop starts at i itself, so when p1 equals p2, a single listed
                        ' point satisfies the reversed test straight away.
                        For j = i To nv - 1
                            If ptx1 AndAlso p2 = va(j) Then
                                id = fesurface.id
                                Exit Do
                            End If
                            ' The id = 0 condition keeps only the first reversed match. Example
                            ' with p1 = 10 and p2 = 20: surface 5 lists (20, 10) and gives id =
                            ' -5. Surface 7 later lists (10, 20), overwrites this with 7 and
                            ' exits. With surface 5 alone, the result stays -5.
                            If ptx2 AndAlso id = 0 AndAlso p1 = va(j) Then
                                id = -fesurface.id
                            End If
                        Next

                    End If
                Next
            Loop While fesurface.Next
            fesurface = Nothing
            Return ""
        Catch ex As Exception
            Return "2点のポイントIDからサーフェイスの2点のポイントIDが一致するサーフェイスIDの読込み中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' Finds the first surface whose curve list holds both c1 and c2, in either order;
    ''' GetSurfaceCurve supplies nc and ca. The inner search starts at i, so when c1 equals c2, any
    ''' surface holding that curve matches at once.
    ''' </summary>
    Public Function GetSurfaceIdCurve2(ByVal c1 As Integer, ByVal c2 As Integer, ByRef id As Integer) As String
        Dim fesurface As Object
        Dim mes As String
        Dim i As Integer
        Dim nc As Integer
        Dim ca() As Integer
        Dim ptx1 As Boolean
        Dim ptx2 As Boolean
        Dim j As Integer
        Try


            id = 0
            fesurface = femap.fesurface
            Call fesurface.first
            Do
                mes = GetSurfaceCurve(fesurface.id, nc, ca)
                If mes.Length <> 0 Then
                    Return mes
                End If

                For i = 0 To nc - 1
                    If ca(i) = c1 Or ca(i) = c2 Then
                        If ca(i) = c1 Then
                            ptx1 = True
                            ptx2 = False
                        End If
                        If ca(i) = c2 Then
                            ptx2 = True
                            ptx1 = False
                        End If

                        For j = i To nc - 1
                            If ptx1 AndAlso ca(j) = c2 Then
                                id = fesurface.id
                                Exit Do
                            End If
                            If ptx2 AndAlso ca(j) = c1 Then
                                id = fesurface.id
                                Exit Do
                            End If

                        Next
                    End If
                Next
            Loop While fesurface.Next
            fesurface = Nothing

            Return ""

        Catch ex As Exception
            Return "2つのカーブIDからサーフェイスの2つのカーブIDが一致するサーフェイスIDの読込み中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace

        End Try

    End Function

    ''' <summary>
    ''' Picks the surface whose centre is nearest to (x, y, z); the centre is the plain mean of the
    ''' point coordinates from GetSurfacePoint. Every surface is visited, and the strict comparison
    ''' keeps the earlier surface on ties. Example: points (0,0,0), (2,0,0), (2,2,0) and (0,2,0)
    ''' give the centre (1,1,0).
    ''' </summary>
    Public Function GetSurfaceIdCenter(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByRef id As Integer) As String
        Dim fesurface As Object
        Dim mes As String
        Dim i As Integer
        Dim nv As Integer
        Dim va() As Integer
        Dim ax As Double
        Dim ay As Double
        Dim az As Double
        Dim cx As Double
        Dim cy As Double
        Dim cz As Double
        Dim sck As Double
        ' This search starts at 1.0E+10, so a surface can be chosen at up to ten times the
        ' distance limit of the curve and solid centre searches.
        Dim bmin As Double = 1.0E+10
        Try
            id = 0
            fesurface = femap.fesurface
            Call fesurface.first
            Do
                mes = GetSurfacePoint(fesurface.id, nv, va)
                If mes.Length <> 0 Then
                    Return mes
                End If
                cx = 0
                cy = 0
                cz = 0
                For i = 0 To nv - 1
                    mes = GetPointCoord(va(i), ax, ay, az)
                    If mes.Length <> 0 Then
                        Return mes
                    End If
                    cx = cx + ax
                    cy = cy + ay
                    cz = cz + az
                Next
                ' When nv is 0, every term is 0/0 = NaN, so a surface with no points is never
                ' chosen.
                sck = Math.Sqrt((x - cx / nv) ^ 2 + (y - cy / nv) ^ 2 + (z - cz / nv) ^ 2)
                If bmin > sck Then
                    bmin = sck
                    id = fesurface.id
                End If
            Loop While fesurface.Next
            fesurface = Nothing
            Return ""
        Catch ex As Exception
            Return "2点の座標値からサーフェイスの2点が一致するサーフェイスIDの読込み中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' Solid counterpart of GetSurfaceIdCoord2, using GetSolidPoint; the first solid that holds
    ''' points at both target positions wins. Its inner loop starts at j = i and reuses x, y, z. So
    ''' when the two targets lie within tolerance of each other, a single point at that spot matches
    ''' itself.
    ''' </summary>
    Public Function GetSolidIdCoord2(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double,
                                 ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, ByRef id As Integer) As String
        Dim feSolid As Object
        Dim mes As String
        Dim i As Integer
        Dim nv As Integer
        Dim va() As Integer
        Dim x As Double
        Dim y As Double
        Dim z As Double
        Dim ptx1 As Boolean
        Dim ptx2 As Boolean
        Dim j As Integer
        Try


            id = 0
            feSolid = femap.feSolid
            Call feSolid.first
            Do
                mes = GetSolidPoint(feSolid.id, nv, va)
                If mes.Length <> 0 Then
                    Return mes
                End If
                For i = 0 To nv - 1
                    mes = GetPointCoord(va(i), x, y, z)
                    If mes.Length <> 0 Then
                        Return mes
                    End If
                    If CoordConpair(x1, y1, z1, x, y, z) Or
                   CoordConpair(x2, y2, z2, x, y, z) Then
                        If CoordConpair(x1, y1, z1, x, y, z) Then
                            ptx1 = True
                            ptx2 = False
                        End If
                        If CoordConpair(x2, y2, z2, x, y, z) Then
                            ptx2 = True
                            ptx1 = False
                        End If
                        For j = i To nv - 1
                            mes = GetPointCoord(va(j), x, y, z)
                            If mes.Length <> 0 Then
                                Return mes
                            End If
                            If ptx1 AndAlso CoordConpair(x2, y2, z2, x, y, z) Then
                                id = feSolid.id
                                Exit Do
                            End If
                            If ptx2 AndAlso CoordConpair(x1, y1, z1, x, y, z) Then
                                id = feSolid.id
                                Exit Do
                            End If
                        Next

                    End If
                Next
            Loop While feSolid.Next
            feSolid = Nothing
            Return ""
        Catch ex As Exception
            Return "2点の座標値からソリッドの2点が一致するソリッドIDの読込み中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' Finds the first solid whose point id list holds both p1 and p2. Either order gives a
    ''' positive id, unlike GetSurfaceIdPoint2.
    ''' </summary>
    Public Function GetSolidIdPoint2(ByVal p1 As Integer, ByVal p2 As Integer, ByRef id As Integer) As String
        Dim feSolid As Object
        Dim mes As String
        Dim i As Integer
        Dim nv As Integer
        Dim va() As Integer
        Dim ptx1 As Boolean
        Dim ptx2 As Boolean
        Dim j As Integer

        Try


            id = 0
            feSolid = femap.feSolid
            Call feSolid.first
            Do
                mes = GetSolidPoint(feSolid.id, nv, va)
                If mes.Length <> 0 Then
                    Return mes
                End If
                For i = 0 To nv - 1
                    If p1 = va(i) Or
                   p2 = va(i) Then
                        If p1 = va(i) Then
                            ptx1 = True
                            ptx2 = False
                        End If
                        If p2 = va(i) Then
                            ptx2 = True
                            ptx1 = False
                        End If
                        For j = i To nv - 1
                            If ptx1 AndAlso p2 = va(j) Then
                                id = feSolid.id
                                Exit Do
                            End If
                            If ptx2 AndAlso p1 = va(j) Then
                                id = feSolid.id
                                Exit Do
                            End If
                        Next

                    End If
                Next
            Loop While feSolid.Next
            feSolid = Nothing
            Return ""
        Catch ex As Exception
            Return "2点のポイントIDからソリッドの2点のポイントIDが一致するソリッドIDの読込み中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' Finds the first solid whose curve list from GetSolidCurve holds both c1 and c2, in either
    ''' order. Equal c1 and c2 match any solid that holds that curve.
    ''' </summary>
    Public Function GetSolidIdCurve2(ByVal c1 As Integer, ByVal c2 As Integer, ByRef id As Integer) As String
        Dim feSolid As Object
        Dim mes As String
        Dim i As Integer
        Dim nc As Integer
        Dim ca() As Integer
        Dim ptx1 As Boolean
        Dim ptx2 As Boolean
        Dim j As Integer
        Try

            id = 0
            feSolid = femap.feSolid
            Call feSolid.first
            Do
                mes = GetSolidCurve(feSolid.id, nc, ca)
                If mes.Length <> 0 Then
                    Return mes
                End If
                For i = 0 To nc - 1
                    If ca(i) = c1 Or ca(i) = c2 Then
                        If ca(i) = c1 Then
                            ptx1 = True
                            ptx2 = False
                        End If
                        If ca(i) = c2 Then
                            ptx2 = True
                            ptx1 = False
                        End If
                        For j = i To nc - 1
                            If ptx1 AndAlso ca(j) = c2 Then
                                id = feSolid.id
                                Exit Do
                            End If
                            If ptx2 AndAlso ca(j) = c1 Then
                                id = feSolid.id
                                Exit Do
                            End If

                        Next
                    End If
                Next
            Loop While feSolid.Next
            feSolid = Nothing
            Return ""
        Catch ex As Exception
            Return "2つのカーブIDからソリッドの2つのカーブIDが一致するソリッドIDの読込み中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' Every solid is visited with no early exit. So when several solids list surface s1, id is
    ''' left holding the last one in collection order.
    ''' </summary>
    Public Function GetSolidIdSurface1(ByVal s1 As Integer, ByRef id As Integer) As String
        Dim feSolid As Object
        Dim mes As String
        Dim i As Integer
        Dim ns As Integer
        Dim sa() As Integer
        Try

            id = 0
            feSolid = femap.feSolid
            Call feSolid.first
            Do
                mes = GetSolidSurface(feSolid.id, ns, sa)
                If mes.Length <> 0 Then
                    Return mes
                End If

                For i = 0 To ns - 1
                    If sa(i) = s1 Then
                        id = feSolid.id
                    End If
                Next
            Loop While feSolid.Next
            feSolid = Nothing
            Return ""

        Catch ex As Exception
            Return "1つのサーフェイスIDからソリッドの1つのサーフェイスIDが一致するソリッドIDの読込み中に予期しないエラーが発生しました。" & vbLf &
                        ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' Finds the first solid whose surface list from GetSolidSurface holds both s1 and s2, in
    ''' either order, and stops there.
    ''' </summary>
    Public Function GetSolidIdSurface2(ByVal s1 As Integer, ByVal s2 As Integer, ByRef id As Integer) As String
        Dim feSolid As Object
        Dim mes As String
        Dim i As Integer
        Dim ns As Integer
        Dim sa() As Integer
        Dim ptx1 As Boolean
        Dim ptx2 As Boolean
        Dim j As Integer
        Try


            id = 0
            feSolid = femap.feSolid
            Call feSolid.first
            Do
                mes = GetSolidSurface(feSolid.id, ns, sa)
                If mes.Length <> 0 Then
                    Return mes
                End If
                For i = 0 To ns - 1
                    If sa(i) = s1 Or sa(i) = s2 Then
                        If sa(i) = s1 Then
                            ptx1 = True
                            ptx2 = False
                        End If
                        If sa(i) = s2 Then
                            ptx2 = True
                            ptx1 = False
                        End If

                        For j = i To ns - 1
                            If ptx1 AndAlso sa(j) = s2 Then
                                id = feSolid.id
                                Exit Do
                            End If
                            If ptx2 AndAlso sa(j) = s1 Then
                                id = feSolid.id
                                Exit Do
                            End If

                        Next
                    End If
                Next
            Loop While feSolid.Next
            feSolid = Nothing
            Return ""

        Catch ex As Exception
            Return "2つのサーフェイスIDからソリッドの2つのサーフェイスIDが一致するソリッドIDの読込み中に予期しないエラーが発生しました。" & vbLf &
                        ex.Message & vbLf & ex.StackTrace
        End Try

    End Function
    ''' <summary>
    ''' Chooses the solid whose point, read from the first three entries of nodeCoord after
    ''' feMeasureSolidMassProp, is nearest to (cx, cy, cz). The strict comparison keeps the earlier
    ''' solid on ties. A solid 1.0E+09 or farther away is never chosen.
    ''' </summary>
    Public Function GetSolidIdCenter(ByVal cx As Double, ByVal cy As Double, ByVal cz As Double, ByRef id As Integer) As String
        Dim feSolid As Object
        Dim nodeCoord As Double()
        Dim massProp As Double()
        Dim x As Double
        Dim y As Double
        Dim sck As Double
        Dim bmin As Double = 1.0E+9

        Try

            id = 0
            feSolid = femap.feSolid
            Call feSolid.first
            Do
                ' nodeCoord is read at indices 0 to 2, so it must hold at least three values after
                ' this call. Otherwise the exception comes back as the Catch message.
                rc = femap.feMeasureSolidMassProp(feSolid.id, x, y, nodeCoord, massProp)
                sck = Math.Sqrt((cx - nodeCoord(0)) ^ 2 + (cy - nodeCoord(1)) ^ 2 + (cz - nodeCoord(2)) ^ 2)
                If bmin > sck Then
                    id = feSolid.id
                    bmin = sck
                End If
            Loop While feSolid.Next
            feSolid = Nothing

            Return ""

        Catch ex As Exception
            Return "座標値から重心が一番近いソリッドIDの読込みソリッドIDの読込み中に予期しないエラーが発生しました。" & vbLf &
                ex.Message & vbLf & ex.StackTrace

        End Try

    End Function


    ''' <summary>
    ''' Checks only the given surface SuId: id becomes SuId when one of its curves starts at
    ''' (x1,y1,z1) and ends at (x2,y2,z2). Direction matters here, so a curve from B to A does not
    ''' match the targets A then B. No match still returns an empty string, with id at 0.
    ''' </summary>
    Public Function GetSurfaceSurfaceIdCoord2M(ByRef SuId As Integer, ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, _
                                 ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, ByRef id As Integer) As String
        Dim mes As String
        Dim i As Integer
        Dim nc As Integer
        Dim ca() As Integer
        Dim np As Integer
        Dim va(1) As Integer
        Dim xc1 As Double
        Dim yc1 As Double
        Dim zc1 As Double
        Dim xc2 As Double
        Dim yc2 As Double
        Dim zc2 As Double

        Try


            id = 0

            mes = GetSurfaceCurve(SuId, nc, ca)

            If mes.Length() <> 0 Then
                Return mes
            End If

            For i = 0 To nc - 1

                mes = GetCurveEndPoint(ca(i), np, va)
                If mes.Length <> 0 Then
                    Return mes
                End If
                mes = GetPointCoord(va(0), xc1, yc1, zc1)
                If mes.Length <> 0 Then
                    Return mes
                End If
                mes = GetPointCoord(va(1), xc2, yc2, zc2)
                If mes.Length <> 0 Then
                    Return mes
                End If

                If CoordConpair(x1, y1, z1, xc1, yc1, zc1) AndAlso
                    CoordConpair(x2, y2, z2, xc2, yc2, zc2) Then
                    id = SuId
                    Exit For
                End If
            Next

            Return ""
        Catch ex As Exception

            Return "指定したサーフェイスの2点のカーブ座標値からサーフェイスの2点のカーブ座標値が一致するサーフェイスIDの読込み中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try
    End Function


    ''' <summary>
    ''' Checks the given surface SuId for points at both target positions, setting id to SuId on the
    ''' first pair found. Otherwise id stays 0, and the result is still an empty string.
    ''' </summary>
    Public Function GetSurfaceSurfaceIdCoord2(ByRef SuId As Integer, ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double,
                             ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, ByRef id As Integer) As String
        Dim mes As String
        Dim i As Integer
        Dim nv As Integer
        Dim va() As Integer
        Dim x As Double
        Dim y As Double
        Dim z As Double
        Dim ptx1 As Boolean
        Dim ptx2 As Boolean
        Dim j As Integer
        Try


            id = 0

            mes = GetSurfacePoint(SuId, nv, va)
            If mes.Length <> 0 Then
                Return mes
            End If

            For i = 0 To nv - 1
                mes = GetPointCoord(va(i), x, y, z)
                If mes.Length <> 0 Then
                    Return mes
                End If
                If CoordConpair(x1, y1, z1, x, y, z) Or
               CoordConpair(x2, y2, z2, x, y, z) Then
                    If CoordConpair(x1, y1, z1, x, y, z) Then
                        ptx1 = True
                        ptx2 = False
                    End If
                    If CoordConpair(x2, y2, z2, x, y, z) Then
                        ptx2 = True
                        ptx1 = False
                    End If
                    ' Starting at 0 lets the partner appear anywhere in the list. When the targets
                    ' are within tolerance of each other, a point lying on both can pair with
                    ' itself.
                    For j = 0 To nv - 1
                        mes = GetPointCoord(va(j), x, y, z)
                        If mes.Length <> 0 Then
                            Return mes
                        End If
                        If ptx1 AndAlso CoordConpair(x2, y2, z2, x, y, z) Then

                            id = SuId
                            Return ""
                        End If
                        If ptx2 AndAlso CoordConpair(x1, y1, z1, x, y, z) Then

                            id = SuId
                            Return ""
                        End If
                    Next
                End If
            Next

            Return ""

        Catch ex As Exception

            Return "指定したサーフェイスの2点の座標値からサーフェイスの2点が一致するサーフェイスIDの読込み中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' Ordered point id version of GetSurfaceSurfaceIdCoord2M. A curve of SuId must have va(0) = p1
    ''' and va(1) = p2; the reversed order does not match.
    ''' </summary>
    Public Function GetSurfaceSurfaceIdPoint2M(ByVal SuId As Integer, ByVal p1 As Integer, ByVal p2 As Integer, ByRef id As Integer) As String
        Dim mes As String
        Dim i As Integer
        Dim nc As Integer
        Dim ca() As Integer
        Dim np As Integer
        Dim va(1) As Integer

        Try


            id = 0

            mes = GetSurfaceCurve(SuId, nc, ca)

            If mes.Length() <> 0 Then
                Return mes
            End If

            For i = 0 To nc - 1

                mes = GetCurveEndPoint(ca(i), np, va)
                If mes.Length <> 0 Then
                    Return mes
                End If

                If p1 = va(0) AndAlso
                    p2 = va(1) Then
                    id = SuId
                    Exit For
                End If
            Next

            Return ""
        Catch ex As Exception

            Return "指定したサーフェイスカーブの2点のポイントIDからサーフェイスカーブの2点のポイントIDが一致するサーフェイスIDの読込み中に予期しないエラーが発生しました。" & vbLf &
                ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' Turns p1 and p2 into coordinates and delegates to GetSurfaceSurfaceIdCoord2, so the test is
    ''' by position. Any surface point lying where p1 or p2 lies counts, even if it has a different
    ''' id. id is cleared inside the delegate rather than here.
    ''' </summary>
    Public Function GetSurfaceSurfaceIdPoint2(ByVal SuId As Integer, ByVal p1 As Integer, ByVal p2 As Integer, ByRef id As Integer) As String
        Dim mes As String
        Dim xc1 As Double
        Dim yc1 As Double
        Dim zc1 As Double
        Dim xc2 As Double
        Dim yc2 As Double
        Dim zc2 As Double

        Try


            mes = GetPointCoord(p1, xc1, yc1, zc1)
            If mes.Length <> 0 Then
                Return mes
            End If
            mes = GetPointCoord(p2, xc2, yc2, zc2)
            If mes.Length <> 0 Then
                Return mes
            End If
            mes = GetSurfaceSurfaceIdCoord2(SuId, xc1, yc1, zc1, xc2, yc2, zc2, id)
            Return mes

        Catch ex As Exception

            Return "指定したサーフェイスの2点のポイントIDからサーフェイスの2点のポイントIDが一致するサーフェイスIDの読込み中に予期しないエラーが発生しました。" & vbLf &
                ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' Matches curves by geometry. The end coordinates of c1 and c2 are read first. Surface Suid is
    ''' then accepted when one of its curves has both ends on c1's ends and one of its curves has
    ''' both ends on c2's ends. Either orientation counts.
    ''' </summary>
    Public Function GetSurfaceSurfaceIdCurve2(ByVal Suid As Integer, ByVal c1 As Integer, ByVal c2 As Integer, ByRef id As Integer) As String
        Dim mes As String
        Dim i As Integer
        Dim nc As Integer
        Dim ca() As Integer
        Dim np As Integer
        Dim va(1) As Integer
        Dim f1x1 As Double
        Dim f1y1 As Double
        Dim f1z1 As Double
        Dim f1x2 As Double
        Dim f1y2 As Double
        Dim f1z2 As Double

        Dim f2x1 As Double
        Dim f2y1 As Double
        Dim f2z1 As Double
        Dim f2x2 As Double
        Dim f2y2 As Double
        Dim f2z2 As Double

        Dim x3 As Double
        Dim y3 As Double
        Dim z3 As Double
        Dim x32 As Double
        Dim y32 As Double
        Dim z32 As Double


        Try


            ' va is reused for c1, for c2 and for every surface curve. Each GetCurveEndPoint call
            ' overwrites both slots, so the coordinates must be read before the next call.
            mes = GetCurveEndPoint(c1, np, va)
            If mes.Length <> 0 Then
                Return mes
            End If
            mes = GetPointCoord(va(0), f1x1, f1y1, f1z1)
            If mes.Length <> 0 Then
                Return mes
            End If
            mes = GetPointCoord(va(1), f1x2, f1y2, f1z2)
            If mes.Length <> 0 Then
                Return mes
            End If
            mes = GetCurveEndPoint(c2, np, va)
            If mes.Length <> 0 Then
                Return mes
            End If
            mes = GetPointCoord(va(0), f2x1, f2y1, f2z1)
            If mes.Length <> 0 Then
                Return mes
            End If
            mes = GetPointCoord(va(1), f2x2, f2y2, f2z2)
            If mes.Length <> 0 Then
                Return mes
            End If
            mes = GetSurfaceCurve(Suid, nc, ca)

            If mes.Length() <> 0 Then
                Return mes
            End If

            For i = 0 To nc - 1
                mes = GetCurveEndPoint(ca(i), np, va)
                If mes.Length <> 0 Then
                    Return mes
                End If
                mes = GetPointCoord(va(0), x3, y3, z3)
                If mes.Length <> 0 Then
                    Return mes
                End If
                mes = GetPointCoord(va(1), x32, y32, z32)
                If mes.Length <> 0 Then
                    Return mes
                End If
                ' Each end of c1 is tested against both ends of curve ca(i). Example: if c1 runs
                ' from A to B, a surface curve from B to A passes both tests.
                If CoordConpair(f1x1, f1y1, f1z1, x3, y3, z3) Or
                    CoordConpair(f1x1, f1y1, f1z1, x32, y32, z32) Then
                    If CoordConpair(f1x2, f1y2, f1z2, x3, y3, z3) Or
                        CoordConpair(f1x2, f1y2, f1z2, x32, y32, z32) Then
                        ' The inner loop overwrites va and x3 through z32. The outer loop reloads
                        ' them at the start of its next pass, so nothing carries over between
                        ' passes.
                        For j = 0 To nc - 1
                            mes = GetCurveEndPoint(ca(j), np, va)
                            If mes.Length <> 0 Then
                                Return mes
                            End If
                            mes = GetPointCoord(va(0), x3, y3, z3)
                            If mes.Length <> 0 Then
                                Return mes
                            End If
                            mes = GetPointCoord(va(1), x32, y32, z32)
                            If mes.Length <> 0 Then
                                Return mes
                            End If
                            If CoordConpair(f2x1, f2y1, f2z1, x3, y3, z3) Or
                            CoordConpair(f2x1, f2y1, f2z1, x32, y32, z32) Then
                                If CoordConpair(f2x2, f2y2, f2z2, x3, y3, z3) Or
                            CoordConpair(f2x2, f2y2, f2z2, x32, y32, z32) Then
                                    id = Suid

                                    Return ""
                                End If
                            End If
                        Next
                    End If
                End If
            Next

            Return ""


        Catch ex As Exception

            Return "指定したサーフェイスの2つのカーブIDからサーフェイスの2つのカーブIDが一致するサーフェイスIDの読込み中に予期しないエラーが発生しました。" & vbLf &
                ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' Searches the surfaces of solid SoId for a curve that starts at (x1,y1,z1) and ends at
    ''' (x2,y2,z2), returning that surface's id. No match returns an empty string, with id at 0.
    ''' </summary>
    Public Function GetSolidSurfaceIdCoord2M(ByRef SoId As Integer, ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double,
                                 ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, ByRef id As Integer) As String
        Dim mes As String
        Dim i As Integer
        Dim ns As Integer
        Dim sa() As Integer
        Dim j As Integer
        Dim nc As Integer
        Dim ca() As Integer
        Dim np As Integer
        Dim va(1) As Integer
        Dim xc1 As Double
        Dim yc1 As Double
        Dim zc1 As Double
        Dim xc2 As Double
        Dim yc2 As Double
        Dim zc2 As Double

        Try


            id = 0
            mes = GetSolidSurface(SoId, ns, sa)
            If mes.Length <> 0 Then
                Return mes
            End If
            ' Walking from ns - 1 down to 0 means that, when several surfaces hold a matching
            ' curve, the one listed last by GetSolidSurface wins.
            For i = ns - 1 To 0 Step -1
                mes = GetSurfaceCurve(sa(i), nc, ca)
                If mes.Length <> 0 Then
                    Return mes
                End If

                For j = 0 To nc - 1

                    mes = GetCurveEndPoint(ca(j), np, va)
                    If mes.Length <> 0 Then
                        Return mes
                    End If
                    mes = GetPointCoord(va(0), xc1, yc1, zc1)
                    If mes.Length <> 0 Then
                        Return mes
                    End If
                    mes = GetPointCoord(va(1), xc2, yc2, zc2)
                    If mes.Length <> 0 Then
                        Return mes
                    End If

                    If CoordConpair(x1, y1, z1, xc1, yc1, zc1) AndAlso
                        CoordConpair(x2, y2, z2, xc2, yc2, zc2) Then
                        id = sa(i)
                        Return ""
                    End If
                Next
            Next

            Return ""
        Catch ex As Exception

            Return "指定したソリッドのサーフェイスの2点のカーブ座標値からサーフェイスの2点のカーブ座標値が一致するサーフェイスIDの読込み中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' Finds, among the surfaces of solid SoId walked from last to first, one holding points at
    ''' both target positions, and returns its id. A negative SoId is read through its absolute
    ''' value.
    ''' </summary>
    Public Function GetSolidSurfaceIdCoord2(ByRef SoId As Integer, ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double,
                                 ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, ByRef id As Integer) As String
        Dim mes As String
        Dim i As Integer
        Dim ns As Integer
        Dim sa() As Integer
        Dim j As Integer
        Dim nv As Integer
        Dim va() As Integer
        Dim x As Double
        Dim y As Double
        Dim z As Double
        Dim ptx1 As Boolean
        Dim ptx2 As Boolean
        Dim k As Integer
        Try


            id = 0
            mes = GetSolidSurface(System.Math.Abs(SoId), ns, sa)
            If mes.Length <> 0 Then
                Return mes
            End If
            ' SoId is ByRef, so the caller's variable becomes the absolute value. This happens
            ' only after GetSolidSurface succeeds; if GetSolidSurface returns a message, the
            ' caller's SoId keeps its sign.
            SoId = System.Math.Abs(SoId)
            For i = ns - 1 To 0 Step -1

                mes = GetSurfacePoint(sa(i), nv, va)
                If mes.Length <> 0 Then
                    Return mes
                End If

                For j = 0 To nv - 1
                    mes = GetPointCoord(va(j), x, y, z)
                    If mes.Length <> 0 Then
                        Return mes
                    End If
                    If CoordConpair(x1, y1, z1, x, y, z) Or
                   CoordConpair(x2, y2, z2, x, y, z) Then
                        If CoordConpair(x1, y1, z1, x, y, z) Then
                            ptx1 = True
                            ptx2 = False
                        End If
                        If CoordConpair(x2, y2, z2, x, y, z) Then
                            ptx2 = True
                            ptx1 = False
                        End If
                        ' k starts at j, so the partner must be listed at or after the first
                        ' matching point of the same surface.
                        For k = j To nv - 1
                            mes = GetPointCoord(va(k), x, y, z)
                            If mes.Length <> 0 Then
                                Return mes
                            End If
                            If ptx1 AndAlso CoordConpair(x2, y2, z2, x, y, z) Then
                                id = sa(i)
                                Return ""
                            End If
                            If ptx2 AndAlso CoordConpair(x1, y1, z1, x, y, z) Then
                                id = sa(i)
                                Return ""
                            End If
                        Next
                    End If
                Next
            Next

            Return ""

        Catch ex As Exception
            Return "指定したソリッドのサーフェイスの2点の座標値がソリッドのサーフェイスの2点が一致するのサーフェイスIDの読込み中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace

        End Try

    End Function

    ''' <summary>
    ''' Ordered point id search over the curves of every surface of SoId, last surface first. A
    ''' curve with va(0) = p1 and va(1) = p2 yields that surface. Unlike the coordinate variant, no
    ''' match returns a not-found message, so the caller receives a non-empty string with id at 0.
    ''' </summary>
    Public Function GetSolidSurfaceIdPoint2M(ByVal SoId As Integer, ByVal p1 As Integer, ByVal p2 As Integer, ByRef id As Integer) As String
        Dim mes As String
        Dim i As Integer
        Dim ns As Integer
        Dim sa() As Integer
        Dim j As Integer
        Dim nc As Integer
        Dim ca() As Integer
        Dim np As Integer
        Dim va(1) As Integer

        Try


            id = 0
            mes = GetSolidSurface(SoId, ns, sa)
            If mes.Length <> 0 Then
                Return mes
            End If
            For i = ns - 1 To 0 Step -1

                mes = GetSurfaceCurve(sa(i), nc, ca)
                If mes.Length <> 0 Then
                    Return mes
                End If

                For j = 0 To nc - 1

                    mes = GetCurveEndPoint(ca(j), np, va)
                    If mes.Length <> 0 Then
                        Return mes
                    End If

                    If p1 = va(0) AndAlso
                        p2 = va(1) Then
                        id = sa(i)
                        Return ""
                    End If
                Next
            Next

            ' Falling out of both loops means no curve matched, and the caller gets this not-found
            ' text instead of an empty string.
            Return "指定したソリッドのカーブの2点のポイントIDからサーフェイスのカーブの2点のポイントIDが一致するサーフェイスは見つかりませんでした。"

        Catch ex As Exception
            Return "指定したソリッドのカーブの2点のポイントIDからサーフェイスのカーブの2点のポイントIDが一致するサーフェイスの読込み中に予期しないエラーが発生しました。" & vbLf &
                ex.Message & vbLf & ex.StackTrace
        End Try

    End Function
    ''' <summary>
    ''' Point id pair search over the surfaces of SoId, last surface first, with either order
    ''' accepted. The absolute value is taken as in GetSolidSurfaceIdCoord2, but SoId is ByVal here,
    ''' so the caller's value is not changed. No match returns a not-found message rather than an
    ''' empty string.
    ''' </summary>
    Public Function GetSolidSurfaceIdPoint2(ByVal SoId As Integer, ByVal p1 As Integer, ByVal p2 As Integer, ByRef id As Integer) As String
        Dim mes As String
        Dim i As Integer
        Dim ns As Integer
        Dim sa() As Integer
        Dim j As Integer
        Dim nv As Integer
        Dim va() As Integer
        Dim ptx1 As Boolean
        Dim ptx2 As Boolean
        Dim k As Integer

        Try

            id = 0
            mes = GetSolidSurface(System.Math.Abs(SoId), ns, sa)
            If mes.Length <> 0 Then
                Return mes
            End If
            SoId = System.Math.Abs(SoId)

            For i = ns - 1 To 0 Step -1
                mes = GetSurfacePoint(sa(i), nv, va)
                If mes.Length <> 0 Then
                    Return mes
                End If
                For j = 0 To nv - 1
                    If va(j) = p1 Or
                   va(j) = p2 Then
                        If va(j) = p1 Then
                            ptx1 = True
                            ptx2 = False
                        End If
                        If va(j) = p2 Then
                            ptx2 = True
                            ptx1 = False
                        End If
                        For k = j To nv - 1
                            If ptx1 AndAlso va(k) = p2 Then
                                id = sa(i)
                                Return ""
                            End If
                            If ptx2 AndAlso va(k) = p1 Then
                                id = sa(i)
                                Return ""
                            End If
                        Next
                    End If
                Next
            Next
            Return "指定したソリッドの2点のポイントIDからサーフェイスの2点のポイントIDが一致するサーフェイスは見つかりませんでした。"


        Catch ex As Exception
            Return "指定したサーフェイスの2点のポイントIDからサーフェイスの2点のポイントIDが一致するサーフェイスIDの読込み中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' Finds, among the surfaces of SoId walked from last to first, one whose curve list holds both
    ''' c1 and c2, in either order. SoId is used as given, with no absolute value taken. No match
    ''' returns a not-found message, with id at 0.
    ''' </summary>
    Public Function GetSolidSurfaceIdCurve2(ByVal SoId As Integer, ByVal c1 As Integer, ByVal c2 As Integer, ByRef id As Integer) As String
        Dim mes As String
        Dim i As Integer
        Dim nc As Integer
        Dim ca() As Integer
        Dim ns As Integer
        Dim sa() As Integer
        Dim ptx1 As Boolean
        Dim ptx2 As Boolean
        Dim j As Integer
        Try


            mes = GetSolidSurface(SoId, ns, sa)
            If mes.Length <> 0 Then
                Return mes
            End If

            id = 0
            mes = GetSolidSurface(SoId, ns, sa)
            If mes.Length <> 0 Then
                Return mes
            End If
            For i = ns - 1 To 0 Step -1

                mes = GetSurfaceCurve(sa(i), nc, ca)
                If mes.Length <> 0 Then
                    Return mes
                End If

                For j = 0 To nc - 1
                    If ca(j) = c1 Or ca(j) = c2 Then
                        If ca(j) = c1 Then
                            ptx1 = True
                            ptx2 = False
                        End If
                        If ca(j) = c2 Then
                            ptx2 = True
                            ptx1 = False
                        End If
                        For k = j To nc - 1
                            If ptx1 AndAlso ca(k) = c2 Then
                                id = sa(i)
                                Return ""
                            End If
                            If ptx2 AndAlso ca(k) = c1 Then
                                id = sa(i)
                                Return ""
                            End If
                        Next
                    End If
                Next
            Next
            Return "指定したソリッドの2つのカーブIDからサーフェイスの2つのカーブIDが一致するサーフェイスは見つかりませんでした。"


        Catch ex As Exception

            Return "指定したサーフェイスの2つのカーブIDからサーフェイスの2つのカーブIDが一致するサーフェイスIDの読込み中に予期しないエラーが発生しました。" & vbLf &
                ex.Message & vbLf & ex.StackTrace
        End Try

    End Function
    ''' <summary>
    ''' Returns True when every axis differs by strictly less than Opt.ErDou; this is a box test
    ''' rather than a distance test. Example with ErDou = 0.01: (0,0,0) and (0.009,0.009,0.009)
    ''' match even though their distance is about 0.0156, while (0.01,0,0) does not because the
    ''' bound is strict. A NaN coordinate makes its comparison False, so it never matches.
    ''' </summary>
    Public Function CoordConpair(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double) As Boolean
        If Math.Abs(x1 - x2) < Opt.ErDou AndAlso Math.Abs(y1 - y2) < Opt.ErDou AndAlso Math.Abs(z1 - z2) < Opt.ErDou Then
            Return True
        Else
            Return False
        End If
    End Function

End Module
