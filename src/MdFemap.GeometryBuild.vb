Option Strict Off
Option Explicit On
Imports femap

Partial Module MdFemap

    '============================================================================
    ' Function: FemapGeometryCurveSurfaceSolid
    ' Output  : ""=OK, other=NG
    ' 処理内容: ジオメトリ(ライン・円弧・サークル・スプライン・サーフェイス・編集サーフェイス・ソリッド・ID設定)を
    '           入力順に、各ジオメトリのワークプレーン上に作成
    '           (シートではラインがサークルより前に並ぶので、参照されたカーブは参照時に先に作成する)
    '============================================================================
    Private GeometryBuilt() As Boolean
    ''' <summary>
    ''' GeometryBuilding holds the Gm index whose build is under way, or zero at top level.
    ''' FemapGeometryBuild saves it and puts it back around each nested build, so after a referenced
    ''' geometry is made, the workplane of the geometry that asked for it can be set again.
    ''' </summary>
    Private GeometryBuilding As Integer

    ''' <summary>
    ''' Entries run from 1 to num.Geometry. An entry may already have been built as a dependency of
    ''' an earlier one, and then FemapGeometryBuild returns at once. The first non-empty message
    ''' ends the whole run and is returned as is.
    ''' </summary>
    Public Function FemapGeometryCurveSurfaceSolid() As String
        Dim msg As String = ""
        Try
            ' The array gets num.Geometry+1 slots, so index i matches Gm(i) directly. ReDim
            ' without Preserve clears every flag, so each call rebuilds all geometry from the
            ' start.
            ReDim GeometryBuilt(num.Geometry)
            ' Zero marks the top level. With it, FemapGeometryBuild does not switch back to
            ' another workplane after a build.
            GeometryBuilding = 0
            For i As Integer = 1 To num.Geometry
                msg = FemapGeometryBuild(i)
                ' Under Option Strict Off the length is used as a Boolean, so any nonzero length
                ' counts as an error.
                If msg.Length Then Return msg
            Next i
            Return ""
        Catch ex As Exception
            Return "ジオメトリデータ作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    '============================================================================
    ' Function: FemapGeometryBuild
    ' Input   : i - Gmのインデックス
    ' Output  : ""=OK, other=NG
    ' 処理内容: Gm(i)をまだ作成していなければ作成し、作成中だったジオメトリのワークプレーンに戻す
    '============================================================================
    Friend Function FemapGeometryBuild(ByVal i As Integer) As String
        ' The flag is set before the build, not after. A geometry reached again while its own
        ' build is still running then returns "" instead of recursing without end. A build that
        ' fails also stays marked.
        If GeometryBuilt(i) Then Return ""
        GeometryBuilt(i) = True
        ' Nesting example: building Gm(5), which refers to Gm(2), sets GeometryBuilding to 5, then
        ' 2, then back to 5. Once Gm(2) is done, Gm(5)'s workplane is set again.
        Dim outer As Integer = GeometryBuilding
        GeometryBuilding = i
        ' Each geometry is created on its own workplane, set before dispatch. If setting it fails,
        ' no type routine runs, but the state below is still restored.
        Dim msg As String = FemapCreateWorkPlane(Gm(i).wid)
        If msg.Length = 0 Then
            ' The first matching Case wins. Types 62–66 and 72–76 therefore go to the spline-shape
            ' routine before the wider 60–79 range can catch them. Types not listed, such as 128,
            ' 163 or 170, reach Case Else.
            Select Case Gm(i).iType
                Case 0 To 19
                    msg = FemapGeometryLine(i)
                Case 20 To 39
                    msg = FemapGeometryArc(i)
                Case 40 To 59
                    msg = FemapGeometryCircle(i)
                Case 62 To 66, 72 To 76
                    msg = FemapGeometrySplineShape(i)
                Case 60 To 79
                    msg = FemapGeometrySpline(i)
                Case 140 To 159
                    msg = FemapGeometryEditCurve(i)
                Case 130 To 139
                    msg = FemapGeometrySolid(i)
                Case 80 To 127
                    msg = FemapGeometrySurface(i)
                Case 160
                    msg = FemapGeometryEditSufaceIntersect(i)
                Case 161, 162
                    msg = FemapGeometryEditSurfaceCurve(i)
                Case 166, 176
                    msg = FemapGeometryEditSufaceSplitPointToPoint(i)
                Case 167, 177
                    msg = FemapGeometryEditSufaceSplitPointToEdge(i)
                Case 180 To 199
                    msg = FemapGeometryEditSolid(i)
                Case 200 To 213
                    msg = FemapGeometrySliceSolid(i)
                Case 600 To 699
                    msg = FemapGeometryIdSet(i)
                Case Else
                    msg = "ジオメトリID:" & Gm(i).id & "(TYPE " & Gm(i).Type & ")の作成には対応していません。"
            End Select
        End If
        ' One entity is also kept as a list of one, as the edit and ID-setting routines read it.
        If Gm(i).nfidxs = 0 AndAlso Gm(i).fidx <> 0 Then Gm(i).nfidxs = 1 : Gm(i).fidxs = New Integer() {Gm(i).fidx}
        ' This is restored before the outer workplane is set, so a further nested build sees the
        ' right outer index.
        GeometryBuilding = outer
        ' The outer workplane is set again only when this build succeeded and there is an outer
        ' geometry. An error message keeps priority over that reset.
        If msg.Length = 0 AndAlso outer <> 0 Then msg = FemapCreateWorkPlane(Gm(outer).wid)
        Return msg
    End Function

    '============================================================================
    ' Function: FemapGeometryLine
    ' Input   : idx - Gmのインデックス
    ' Output  : ""=OK, other=NG
    ' 処理内容: ラインの両端座標を求めて直線を作成し、ライン分割数を設定
    '============================================================================
    Public Function FemapGeometryLine(ByVal idx As Integer) As String
        Try
            With Gm(idx)
                Dim p1(2), p2(2), c(2) As Double
                ' d is the share of Leng placed before the base point. At 0.5 the line is centred
                ' on the point. The angle types set it to 0, so the line starts at the point.
                Dim d As Double = 0.5
                Select Case .iType
                    Case 0 'ポイント1～ポイント2
                        ' A zero from InIdx means the point ID does not exist, so no line is
                        ' attempted.
                        If InIdx(.p1).Po = 0 OrElse InIdx(.p2).Po = 0 Then Return "ラインID:" & .id & "のポイントが存在しません。"
                        p1 = New Double() {Po(InIdx(.p1).Po).x, Po(InIdx(.p1).Po).y, Po(InIdx(.p1).Po).z}
                        p2 = New Double() {Po(InIdx(.p2).Po).x, Po(InIdx(.p2).Po).y, Po(InIdx(.p2).Po).z}
                    Case 10 '座標1～座標2
                        ' Clone copies the coordinates, so the loops below never change .c1 or
                        ' .c2.
                        p1 = CType(.c1.Clone, Double())
                        p2 = CType(.c2.Clone, Double())
                    Case 1, 2, 4, 11, 12, 14 '中心(角度は始点)と長さ
                        ' Types below 10 take the base from a point ID. Types 10 and above take
                        ' coordinates, the same split as types 0 and 10.
                        If .iType < 10 Then
                            If InIdx(.p1).Po = 0 Then Return "ラインID:" & .id & "のポイントが存在しません。"
                            c = New Double() {Po(InIdx(.p1).Po).x, Po(InIdx(.p1).Po).y, Po(InIdx(.p1).Po).z}
                        Else
                            c = CType(.c1.Clone, Double())
                        End If
                        Dim ang As Double = 0.0
                        Select Case .iType
                            Case 2, 12 '垂直
                                ang = 90.0
                            Case 4, 14 '角度
                                ang = .Ang
                                d = 0.0
                        End Select
                        ' The direction is v = cos(ang)·X + sin(ang)·Y of the current workplane,
                        ' which FemapGeometryBuild has already set to this geometry's plane. For
                        ' example, ang = 90 makes v the workplane Y axis.
                        Dim wx() As Double = femap.Info_WorkplaneX, wy() As Double = femap.Info_WorkplaneY
                        Dim v() As Double = FvAdd(FvScale(wx, Math.Cos(ang * Math.PI / 180.0)), FvScale(wy, Math.Sin(ang * Math.PI / 180.0)))
                        For k As Integer = 0 To 2
                            ' Example: c = (0,0,0), Leng = 10 and v = (1,0,0). With d = 0.5 this
                            ' gives p1 = (−5,0,0) and p2 = (5,0,0). With d = 0 it gives p1 =
                            ' (0,0,0) and p2 = (10,0,0).
                            p1(k) = c(k) - d * .Leng * v(k)
                            p2(k) = p1(k) + .Leng * v(k)
                        Next
                    Case 3, 5 To 7, 13, 15 To 17 'カーブを参照するライン
                        ' On an empty message, whatever p1 and p2 hold after the call is used as
                        ' the two end points below.
                        Dim msg As String = FemapLineFromCurves(idx, p1, p2)
                        If msg.Length Then Return msg
                    Case 8, 9, 18 '2カーブの接線・中間線
                        Dim msg As String = FemapLineTwoCurves(idx, p1, p2)
                        If msg.Length Then Return msg
                    Case Else
                        Return "ラインID:" & .id & "(TYPE " & .Type & ")の作成には対応していません。"
                End Select
                ' Coincident end points are rejected before any FEMAP call, so no zero-length
                ' curve is attempted.
                If MdFemapIdSet.CoordConpair(p1(0), p1(1), p1(2), p2(0), p2(1), p2(2)) Then
                    Return "ラインID:" & .id & "の始点と終点が一致しています。"
                End If
                ' The ID is read before feLinePoints, so it is the ID the new line is about to
                ' get. nfidxs = 0 marks a single entity, which FemapGeometryBuild later wraps as a
                ' one-element list.
                .fidx = femap.Info_NextID(zDataType.FT_CURVE)
                .nfidxs = 0
                rc = femap.feLinePoints(False, p1, p2, flMessages)
                If rc = 0 Then Return "ラインID:" & .id & "が作成できませんでした。"
                ' The division count dv is applied to the new curve, and that routine's message
                ' becomes this function's result.
                Return FemapCurveSize(.fidx, .dv)
            End With
        Catch ex As Exception
            Return "ラインID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    '============================================================================
    ' Function: FemapGeometrySurface
    ' Input   : idx - Gmのインデックス
    ' Output  : ""=OK, other=NG
    ' 処理内容: サーフェイスをタイプ別の作成ルーチンで作成
    '============================================================================
    Public Function FemapGeometrySurface(ByVal idx As Integer) As String
        Try
            Dim msg As String = ""
            Dim nId, nId2 As Integer
            Dim SetId(), SetId2(), Id(), Id2() As Integer
            ' Two separate sets are kept, because FemapGeometrySurfaceIdSet fills both and the
            ' sweep type uses the second one.
            Dim feSet As Object = femap.feSet
            Dim feSet2 As Object = femap.feSet
            With Gm(idx)
                ' Dvs starts as the same array as .Dvs. The ReDim Preserve calls below allocate a
                ' new array, so growing it leaves .Dvs unchanged. When .Dvs is Nothing, one zero
                ' entry is used.
                Dim Dvs() As Integer = .Dvs
                If Dvs Is Nothing Then ReDim Dvs(0)
                Select Case .iType
                    ' Only these types read curve IDs through FemapGeometrySurfaceIdSet, which
                    ' supplies nId, Id, SetId and the sets. The other types gather their own
                    ' input.
                    Case 80, 101, 103, 104, 105
                        msg = FemapGeometrySurfaceIdSet(idx, nId, nId2, .lid, .lid2, SetId, SetId2, Id, Id2, feSet, feSet2)
                        If msg.Length Then Return msg
                End Select
                Select Case .iType
                    Case 80 'バウンダリ(カーブ)
                        ' Each boundary curve needs a division entry, so Dvs is padded to nId and
                        ' the new entries are zero.
                        If Dvs.Length < nId Then ReDim Preserve Dvs(nId - 1)
                        ' NextID is read before the create call, so fidx names the surface about
                        ' to be made. Types that do not set it here leave it to the called
                        ' routine.
                        .fidx = femap.Info_NextID(zDataType.FT_SURFACE)
                        msg = FemapGeometrySurfaceBoundary(idx, Id, SetId, Dvs, feSet)
                    Case 81, 91, 100 'バウンダリ(ポイント・座標)、４点
                        msg = FemapGeometrySurfaceCorner(idx, Dvs, feSet)
                    Case 101
                        .fidx = femap.Info_NextID(zDataType.FT_SURFACE)
                        msg = FemapGeometrySurfaceAlignedCurves(idx)
                    Case 102
                        ' The curve count for the ruled surface is taken from the number of
                        ' entries in lid.
                        .nId = .lid.Length
                        .fidx = femap.Info_NextID(zDataType.FT_SURFACE)
                        msg = FemapGeometrySurfaceRuled(idx)
                    Case 103
                        msg = FemapGeometrySurfaceExtrude(idx)
                    Case 104
                        msg = FemapGeometrySurfaceRevolve(idx)
                    Case 105
                        msg = FemapGeometrySurfaceSweep(idx, Dvs, feSet2)
                    Case 106, 126
                        Dim p1(2), p2(2) As Double
                        .fidx = femap.Info_NextID(zDataType.FT_SURFACE)
                        msg = FemapGeometrySurfacePoints(idx, p1, p2, femap.fePoint)
                    Case 107
                        msg = FemapGeometrySurfaceCylinder(idx, Dvs)
                    Case 108
                        msg = FemapGeometrySurfaceBall(idx, Dvs)
                    Case Else
                        Return "サーフェイスID:" & .id & "(TYPE " & .Type & ")の作成には対応していません。"
                End Select
                Return msg
            End With
        Catch ex As Exception
            Return "サーフェイスID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    '============================================================================
    ' Function: FemapGeometrySurfaceCorner
    ' Output  : ""=OK, other=NG
    ' 処理内容: ポイント(81,100)または座標(91)を順に結ぶ辺からバウンダリサーフェイスを作成
    '============================================================================
    Public Function FemapGeometrySurfaceCorner(ByVal idx As Integer, ByVal Dvs() As Integer, ByVal feSet As Object) As String
        With Gm(idx)
            Dim n As Integer
            Dim xyz(,) As Double
            ' Type 91 reads up to four coordinate triples, c1 to c4, and stops at the first one
            ' that is Nothing. So n counts the leading triples present. The other types take n
            ' point IDs from lid.
            If .iType = 91 Then
                Dim cs()() As Double = {.c1, .c2, .c3, .c4}
                ReDim xyz(3, 2)
                For k As Integer = 0 To 3
                    If cs(k) Is Nothing Then Exit For
                    For m As Integer = 0 To 2
                        xyz(k, m) = cs(k)(m)
                    Next
                    n += 1
                Next
            Else
                n = .lid.Length
                ReDim xyz(n - 1, 2)
                For k As Integer = 0 To n - 1
                    If InIdx(.lid(k)).Po = 0 Then Return "サーフェイスID:" & .id & "のポイントID:" & .lid(k) & "は存在しません。"
                    xyz(k, 0) = Po(InIdx(.lid(k)).Po).x : xyz(k, 1) = Po(InIdx(.lid(k)).Po).y : xyz(k, 2) = Po(InIdx(.lid(k)).Po).z
                Next
            End If
            ' Fewer than three vertices cannot close a boundary, so no curves are created.
            If n < 3 Then Return "サーフェイスID:" & .id & "の頂点は3つ以上入力して下さい。"
            Dim cu(n - 1) As Integer
            feSet.clear()
            ' Edge k joins vertex k to vertex (k+1) Mod n, so the last edge closes the loop. For n
            ' = 4 the edges are 0–1, 1–2, 2–3 and 3–0.
            For k As Integer = 0 To n - 1
                Dim p1() As Double = {xyz(k, 0), xyz(k, 1), xyz(k, 2)}
                Dim p2() As Double = {xyz((k + 1) Mod n, 0), xyz((k + 1) Mod n, 1), xyz((k + 1) Mod n, 2)}
                ' Each curve ID is read before its feLinePoints call, so cu lists the new edges in
                ' order. Each one is also added to feSet.
                cu(k) = femap.Info_NextID(zDataType.FT_CURVE)
                rc = femap.feLinePoints(False, p1, p2, flMessages)
                If rc = 0 Then Return "サーフェイスID:" & .id & "の" & (k + 1).ToString & "番目の辺が作成できませんでした。"
                rc = feSet.Add(cu(k))
            Next
            Dim id(n - 1) As Integer
            ' Dvs is passed ByVal, so this padding replaces only the local array, never the
            ' caller's.
            If Dvs.Length < n Then ReDim Preserve Dvs(n - 1)
            .fidx = femap.Info_NextID(zDataType.FT_SURFACE)
            .nfidxs = 0
            Return FemapGeometrySurfaceBoundary(idx, id, cu, Dvs, feSet)
        End With
    End Function

    ''' <summary>
    ''' Adds the FEMAP ids of Gm entries idf..idl (step inc) whose iType lies in one of the given
    ''' ranges (pairs of low/high) to feSet. Returns the number added.
    ''' </summary>
    Private Function FemapGeometryRangeSet(ByVal idf As Integer, ByVal idl As Integer, ByVal inc As Integer, ByVal feSet As Object, ByVal ParamArray TypeRange() As Integer) As Integer
        ' feSet is cleared first, so it holds only the IDs added by this call.
        Dim n As Integer = 0
        feSet.clear()
        ' An idl below idf is treated as the single ID idf. A step of zero or less becomes 1, so
        ' the For loop always moves forward.
        If idl < idf Then idl = idf
        If inc <= 0 Then inc = 1
        For id As Integer = idf To idl Step inc
            ' IDs outside 1 to MAX_INDEX, or with no geometry mapped, are skipped instead of
            ' indexing past the arrays.
            If id <= 0 OrElse id > MAX_INDEX OrElse InIdx(id).Gm = 0 Then Continue For
            With Gm(InIdx(id).Gm)
                Dim hit As Boolean = False
                ' TypeRange is read in low/high pairs, and a trailing odd value is ignored.
                ' Example: the pairs (80,127) and (160,177) match iType 90 or 170, but not 150.
                For k As Integer = 0 To TypeRange.Length - 2 Step 2
                    If TypeRange(k) <= .iType AndAlso .iType <= TypeRange(k + 1) Then hit = True
                Next
                If Not hit Then Continue For
                ' With nfidxs of 1 or less only fidx is used, and a zero fidx adds nothing.
                ' Otherwise every entry in fidxs is added, so split edits contribute all their
                ' curves or surfaces.
                If .nfidxs <= 1 Then
                    If .fidx <> 0 Then feSet.Add(.fidx) : n += 1
                Else
                    For k As Integer = 0 To .nfidxs - 1
                        feSet.Add(.fidxs(k)) : n += 1
                    Next
                End If
            End With
        Next
        Return n
    End Function

    '============================================================================
    ' Function: FemapCreateLayer
    ' Output  : ""=OK, other=NG
    ' 処理内容: レイヤ(Ls)をレイヤIDで作成
    '============================================================================
    Public Function FemapCreateLayer() As String
        Try
            If num.LayerSys = 0 Then Return ""
            Dim feLayer As Object = femap.feLayer
            For i As Integer = 1 To num.LayerSys
                With Ls(i)
                    ' One feLayer object is reused. The title is set before Put stores it under
                    ' the layer's ID, and a return of 0 is treated as failure.
                    feLayer.title = .Title
                    rc = feLayer.Put(.id)
                    If rc = 0 Then Return "レイヤID:" & .id & "が作成できませんでした。"
                End With
            Next
            Return ""
        Catch ex As Exception
            Return "レイヤを作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    '============================================================================
    ' Function: FemapCurveMesh
    ' Output  : ""=OK, other=NG
    ' 処理内容: カーブメッシュサイズ(Cum)を分割数またはメッシュサイズでカーブに設定
    '============================================================================
    Public Function FemapCurveMesh() As String
        Try
            For i As Integer = 1 To num.CurveMesh
                With Cum(i)
                    Dim n As Integer = 0
                    ' A step of zero or less becomes 1. The upper bound Max(idl, idf) makes a
                    ' smaller idl select just idf.
                    Dim inc As Integer = If(.inc <= 0, 1, .inc)
                    For id As Integer = .idf To Math.Max(.idl, .idf) Step inc
                        If id <= 0 OrElse InIdx(id).Gm = 0 Then Continue For
                        Dim g As Integer = InIdx(id).Gm
                        ' Only curve geometry is meshed here: types 0–79 and edited curves
                        ' 140–159.
                        If Not (Gm(g).iType <= 79 OrElse (140 <= Gm(g).iType AndAlso Gm(g).iType <= 159)) Then Continue For
                        ' Geometry that was never created in FEMAP has fidx 0 and is skipped.
                        If Gm(g).fidx = 0 Then Continue For
                        Dim numElem As Integer = .numElem
                        ' An explicit numElem takes precedence. meshSize is used only when numElem
                        ' is zero.
                        If numElem = 0 AndAlso .meshSize > 0 Then
                            ' The length is taken between the end points; a closed curve uses the
                            ' minimum count for closed curves.
                            Dim xyz(1, 2, 0) As Double
                            ' The two rows of xyz for curve 0 are used as the two end points, so
                            ' the length is the straight chord, not the arc length.
                            Dim msg As String = MdFemapModel.GetCurvePointXYZ(1, New Integer() {Gm(g).fidx}, xyz)
                            If msg.Length Then Return msg
                            Dim leng As Double = Math.Sqrt((xyz(1, 0, 0) - xyz(0, 0, 0)) ^ 2 + (xyz(1, 1, 0) - xyz(0, 1, 0)) ^ 2 + (xyz(1, 2, 0) - xyz(0, 2, 0)) ^ 2)
                            ' The tiny subtraction stops floating error from adding an element.
                            ' For example, 10.0000000001 / 2 gives 5.00000000005, which Ceiling
                            ' would turn into 6, but after the subtraction it stays 5.
                            numElem = CInt(Math.Ceiling(leng / .meshSize - 0.000001))
                            ' The lower bound depends on the curve: a zero chord (coinciding ends)
                            ' uses minClosed, line types 0–19 use minLine, and all others use
                            ' minOther. Example: leng 3 and meshSize 2 give 2, which is raised to
                            ' minLine if minLine is larger.
                            numElem = Math.Max(numElem, If(leng = 0, .minClosed, If(Gm(g).iType <= 19, .minLine, .minOther)))
                        End If
                        If numElem <= 0 Then Continue For
                        ' The curve ID is passed negated, the same form used for single entities
                        ' in the fedelete call of the ellipse routine.
                        rc = femap.feMeshSizeCurve(-Gm(g).fidx, numElem, 0, CDbl(.spacing), .bias, .biasMethod, 1, 0, 0.0, .biasLoc, True)
                        ' dv is recorded because FemapElement skips curves whose dv is 0.
                        Gm(g).dv = numElem
                        n += 1
                    Next
                    ' A range that yields no eligible curve is reported as an error, not silently
                    ' ignored.
                    If n = 0 Then Return "カーブメッシュデータID:" & .id & "のIDF:" & .idf & "～IDL:" & .idl & "にカーブはありませんでした。"
                End With
            Next
            Return ""
        Catch ex As Exception
            Return "カーブのメッシュサイズを設定中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    '============================================================================
    ' Function: FemapSurfaceMeshSize
    ' Output  : ""=OK, other=NG
    ' 処理内容: サーフェイスメッシュサイズ(Sum)を設定
    '============================================================================
    Public Function FemapSurfaceMeshSize() As String
        Try
            If num.SurfMeshSize = 0 Then Return ""
            Dim feSet As Object = femap.feSet
            For i As Integer = 1 To num.SurfMeshSize
                With Sum(i)
                    ' The pairs select surfaces 80–127, surface edits 160–177 and types 620–628.
                    If FemapGeometryRangeSet(.idf, .idl, .inc, feSet, 80, 127, 160, 177, 620, 628) = 0 Then
                        Return "サーフェイスメッシュサイズデータID:" & .id & "のIDF:" & .idf & "～IDL:" & .idl & "にサーフェイスはありませんでした。"
                    End If
                    ' The whole set is passed by its ID. Integer flags become Booleans through the
                    ' <> 0 tests.
                    rc = femap.feMeshSizeSurface(feSet.ID, .MeshSize, .MinEdge, .MaxAngle, .MaxOnSmall, .SmallSize, .VertexAspect, .MappedRefinement <> 0, .GrowthFactor, .RefineRatio)
                    If rc = 0 Then Return "サーフェイスメッシュサイズデータID:" & .id & "が設定できませんでした。"
                End With
            Next
            Return ""
        Catch ex As Exception
            Return "サーフェイスのメッシュサイズを設定中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    '============================================================================
    ' Function: FemapSolidMeshSize
    ' Output  : ""=OK, other=NG
    ' 処理内容: ソリッドメッシュサイズ(Som)を設定
    '============================================================================
    Public Function FemapSolidMeshSize() As String
        Try
            If num.SolidMeshSize = 0 Then Return ""
            Dim feSet As Object = femap.feSet
            For i As Integer = 1 To num.SolidMeshSize
                With Som(i)
                    ' The pairs select solids 130–139, solid edits and slices 180–213, and types
                    ' 630–634.
                    If FemapGeometryRangeSet(.idf, .idl, .inc, feSet, 130, 139, 180, 213, 630, 634) = 0 Then
                        Return "ソリッドメッシュサイズデータID:" & .id & "のIDF:" & .idf & "～IDL:" & .idl & "にソリッドはありませんでした。"
                    End If
                    rc = femap.feMeshSizeSolid(feSet.ID, .hexmesh <> 0, .meshsize, .replaceall <> 0, .minedge, .maxangle, .maxonsmall, .smallsize,
                                               .vertexaspect, .mappedrefinement <> 0, .growthfactor, .refineratio, .refinesurf <> 0, .matchadjacent <> 0, .adjustcolor <> 0)
                    If rc = 0 Then Return "ソリッドメッシュサイズデータID:" & .id & "が設定できませんでした。"
                End With
            Next
            Return ""
        Catch ex As Exception
            Return "ソリッドのメッシュサイズを設定中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    '============================================================================
    ' Function: FemapElement
    ' Output  : ""=OK, other=NG
    ' 処理内容: pidの入ったカーブを梁要素、サーフェイスを板要素、ソリッドをソリッド要素でメッシュ
    '============================================================================
    Public Function FemapElement() As String
        Try
            Dim feSet As Object = femap.feSet
            For i As Integer = 1 To num.Geometry
                With Gm(i)
                    ' Geometry without a property ID, or never created in FEMAP, gets no elements.
                    If .pid = 0 OrElse .fidx = 0 Then Continue For
                    ' Passing .id as both ends fills feSet with this one geometry's entities,
                    ' including every fidxs entry after a split. Types outside the meshable ranges
                    ' give 0 and are skipped.
                    If FemapGeometryRangeSet(.id, .id, 1, feSet, 0, 79, 140, 159, 80, 127, 160, 177, 130, 139, 180, 213) = 0 Then Continue For
                    Select Case .iType
                        ' After the range filter, the remaining Case Else types are the solid
                        ' ranges 130–139 and 180–213.
                        Case 0 To 79, 140 To 159
                            ' A division count of 0 makes neither nodes nor elements.
                            If .dv = 0 Then Continue For
                            If InIdx(.pid).Ba = 0 Then Return "ジオメトリID:" & .id & "の梁プロパティID:" & .pid & "は存在しません。"
                            ' The beam orientation vector comes from the geometry's own x, y and z
                            ' values.
                            Dim orient() As Double = {.x, .y, .z}
                            rc = femap.feMeshCurve(feSet.ID, Ba(InIdx(.pid).Ba).id, orient)
                        Case 80 To 127, 160 To 177
                            If InIdx(.pid).Sh = 0 Then Return "サーフェイスID:" & .id & "の板プロパティID:" & .pid & "は存在しません。"
                            ' This inner With rebinds the leading dot, which is why the property
                            ' index is written with Gm(i) in full.
                            With Sh(InIdx(Gm(i).pid).Sh)
                                rc = femap.feMeshSurface2(feSet.ID, .id, .ElemShape, .mappedlevel <> 0, False)
                            End With
                        Case Else
                            If InIdx(.pid).So = 0 Then Return "ソリッドID:" & .id & "のソリッドプロパティID:" & .pid & "は存在しません。"
                            rc = femap.feMeshTetSolid(feSet.ID, So(InIdx(.pid).So).id, So(InIdx(.pid).So).flagMidNode, 1.0)
                    End Select
                    If rc = 0 Then Return "ジオメトリID:" & .id & "のメッシュが作成できませんでした。"
                End With
            Next
            Return ""
        Catch ex As Exception
            Return "要素を作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    '============================================================================
    ' Function: FemapElementTypeDelete
    ' Input   : iType - FEMAPの要素タイプ
    ' Output  : ""=OK, other=NG
    ' 処理内容: 指定タイプの要素を全て削除
    '============================================================================
    Public Function FemapElementTypeDelete(ByVal iType As Integer) As String
        Try
            Dim feElem As Object = femap.feElem
            Dim feSet As Object = femap.feSet
            Dim n As Integer = 0
            feSet.clear()
            ' First returning −1 means at least one element exists. Next then advances until it
            ' returns False.
            If feElem.First() = -1 Then
                Do
                    If feElem.Type = iType Then
                        feSet.Add(feElem.ID)
                        n += 1
                    End If
                Loop While feElem.Next()
            End If
            ' feDelete runs only when at least one element of the type was collected. If none was,
            ' an empty string is still returned.
            If n Then rc = femap.feDelete(zDataType.FT_ELEM, feSet.ID)
            Return ""
        Catch ex As Exception
            Return "要素タイプ" & iType & "の要素を削除中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    '============================================================================
    ' Function: FemapDload
    ' Output  : ""=OK, other=NG
    ' 処理内容: 動解析(Dl)ごとに、テーブルの横軸をsc1倍した応答スペクトル関数を動解析IDで作成
    '============================================================================
    Public Function FemapDload() As String
        Try
            If num.Dload = 0 Then Return ""
            Dim feFunc As Object = femap.feFunction
            For i As Integer = 1 To num.Dload
                With Dl(i)
                    Dim t As Integer = 0
                    ' This is a linear search for the first table whose id equals tid. t stays 0
                    ' when no table matches.
                    For j As Integer = 1 To num.Table
                        If Ta(j).id = .tid Then t = j : Exit For
                    Next
                    If t = 0 OrElse Ta(t).nData = 0 Then Return "動解析ID:" & .id & "のテーブルID:" & .tid & "のデータがありません。"
                    Dim x(Ta(t).nData - 1), y(Ta(t).nData - 1) As Double
                    For k As Integer = 0 To Ta(t).nData - 1
                        ' An sc1 of zero means no scaling. For example, sc1 = 2 turns an x of 0.5
                        ' into 1.0, while y is copied unchanged.
                        x(k) = Ta(t).x(k) * If(.sc1 = 0, 1.0, .sc1)
                        y(k) = Ta(t).y(k)
                    Next
                    feFunc.title = "DLOAD " & .id & " TABLE " & .tid & " DAMP " & .damp
                    feFunc.type = 0
                    rc = feFunc.PutFunctionList(Ta(t).nData, x, y)
                    ' Put runs only after PutFunctionList succeeds, so a zero from either call
                    ' gives the error below.
                    If rc <> 0 Then rc = feFunc.Put(.id)
                    If rc = 0 Then Return "動解析ID:" & .id & "の関数が作成できませんでした。"
                End With
            Next
            Return ""
        Catch ex As Exception
            Return "動解析データを作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    '============================================================================
    ' Function: FemapTable
    ' Output  : ""=OK, other=NG
    ' 処理内容: テーブル(Ta)を関数として作成。動解析の関数と同じIDは空きIDに作成
    '============================================================================
    Public Function FemapTable() As String
        Try
            If num.Table = 0 Then Return ""
            Dim feFunc As Object = femap.feFunction
            For i As Integer = 1 To num.Table
                With Ta(i)
                    If .nData = 0 Then Continue For
                    Dim fid As Integer = .id
                    ' A return of −1 from Get means a function already exists under that ID. In
                    ' that case, and for IDs of zero or less, the next empty ID is used so the
                    ' existing function is not overwritten.
                    If fid <= 0 OrElse feFunc.Get(fid) = -1 Then fid = feFunc.NextEmptyID()
                    feFunc.title = "TABLE " & .id
                    feFunc.type = 0
                    rc = feFunc.PutFunctionList(.nData, .x, .y)
                    ' As in FemapDload, the list is stored first and the function is put only when
                    ' that succeeded.
                    If rc <> 0 Then rc = feFunc.Put(fid)
                    If rc = 0 Then Return "テーブルID:" & .id & "の関数が作成できませんでした。"
                End With
            Next
            Return ""
        Catch ex As Exception
            Return "テーブルデータを作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
