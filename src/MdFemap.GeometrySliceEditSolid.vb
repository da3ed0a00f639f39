Option Strict Off
Option Explicit On
Imports femap

Partial Module MdFemap

    '============================================================================
    ' Function: FemapGeometrySliceSolid
    ' Input   : idx - Gmのインデックス
    ' Output  : ""=OK, other=NG
    ' 処理内容: ソリッド分割(PPL,PMA:ポイントの基点と法線、PPLX～Z:ポイントを通る座標面、
    '           NPL,NMA:座標の基点と法線、NPLX～Z:座標値の座標面、AL:サーフェイスの面)で
    '           ソリッドを分割し、削除方法(DradL)で元のソリッドIDと分割IDに振り分ける
    '============================================================================
    Public Function FemapGeometrySliceSolid(ByVal idx As Integer) As String
        ' Finds a cutting plane as base point b and normal n from the row's type, then slices each
        ' solid listed in lid by it. Types 200/201 take the base from point 1 and, when iSub is 0,
        ' the normal from points 2 and 3. Types 210/211 pass coordinates c1, sVe1 and sVe2 through
        ' FemapMoveRotate with iRota. A nonzero iSub picks a global axis instead. Type 202 takes
        ' the plane from a surface.
        Try
            With Gm(idx)
                Dim msg As String
                Dim b(), n() As Double
                ' Index 0 is Nothing because iSub 0 means the normal is built from points or
                ' coordinates. iSub 1 to 3 selects X, Y or Z, and any other value raises an index
                ' error that the Catch turns into a message.
                Dim axis()() As Double = {Nothing, New Double() {1, 0, 0}, New Double() {0, 1, 0}, New Double() {0, 0, 1}}
                Select Case .iType
                    Case 200, 201
                        msg = FemapGmPointXYZ(idx, 1, b) : If msg.Length Then Return msg
                        If .iSub = 0 Then
                            Dim q2(), q3() As Double
                            msg = FemapGmPointXYZ(idx, 2, q2) : If msg.Length Then Return msg
                            msg = FemapGmPointXYZ(idx, 3, q3) : If msg.Length Then Return msg
                            n = FvSub(q3, q2)
                        Else
                            n = axis(.iSub)
                        End If
                    Case 210, 211
                        If .iSub = 0 Then
                            Dim c()() As Double = {.c1, .sVe1, .sVe2}
                            For k As Integer = 0 To 2
                                Dim g(2) As Double
                                ' All three coordinates go through the same FemapMoveRotate with
                                ' iRota, so the base point and both ends of the normal share one
                                ' frame before the normal is formed.
                                FemapMoveRotate(.iRota, 0, c(k)(0), c(k)(1), c(k)(2), g(0), g(1), g(2))
                                c(k) = g
                            Next
                            b = c(0) : n = FvSub(c(2), c(1))
                        Else
                            ' With an axis chosen, the base point is derived by FvScale from that
                            ' axis and Leng, so the plane is a coordinate plane placed by Leng.
                            n = axis(.iSub) : b = FvScale(n, .Leng)
                        End If
                    Case 202
                        Return FemapSliceSolidAlongFace(idx)
                    Case Else
                        Return "ソリッド分割ID:" & .id & "(TYPE " & .Type & ")の作成には対応していません。"
                End Select
                ' A normal that FvUnit cannot normalise, where FvUnit returns Nothing, is rejected
                ' before any solid is touched.
                If FvUnit(n) Is Nothing Then Return "ソリッド分割ID:" & .id & "の法線ベクトルが0です。"
                For k As Integer = 0 To .nId - 1
                    Dim g As Integer
                    ' True demands a solid-type row and builds it first, so row g holds FEMAP
                    ' solid IDs in fidxs.
                    msg = FemapEditSolidRow("ソリッド分割ID:" & .id, .lid(k), True, g) : If msg.Length Then Return msg
                    msg = FemapSliceSolidPlane(idx, g, b, n)
                    If msg.Length Then Return msg
                    ' The slice row's fidx stays 0 until some solid has actually been cut, so a
                    ' plane that misses the first listed solid ends the loop with this message.
                    If Gm(idx).fidx = 0 Then Return "ソリッド分割ID:" & .id & "でソリッドID:" & .lid(k) & "が分割できませんでした。"
                Next
                Return ""
            End With
        Catch ex As Exception
            ' Any exception, including a bad axis index, becomes a message with the exception text
            ' and stack trace instead of propagating.
            Return "ソリッド分割ID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>Slices the solids of Gm row g by the plane through b normal to n for the slice
    ''' row idx; "" also when the plane misses them (fidx of idx stays 0).</summary>
    Private Function FemapSliceSolidPlane(ByVal idx As Integer, ByVal g As Integer, ByVal b() As Double, ByVal n() As Double) As String
        ' Every FEMAP solid of row g goes into one set, so a row holding several solids is sliced
        ' in a single call.
        Dim feSet As Object = femap.feSet
        FemapGeometrySetId(Gm(g).fidxs, feSet)
        ' The next free solid ID before slicing marks where the new pieces start. If it has not
        ' moved afterwards, nothing was cut.
        Dim nxt As Integer = femap.Info_NextID(zDataType.FT_SOLID)
        ' Types 201 and 211 use the matching slice and the others the plain slice, with the same
        ' plane arguments.
        If Gm(idx).iType = 201 OrElse Gm(idx).iType = 211 Then
            rc = femap.feSolidSliceMatch(feSet.ID, b, n)
        Else
            rc = femap.feSolidSlice(feSet.ID, b, n)
        End If
        ' A failed call or no new solid returns "" with row idx untouched. Callers detect this
        ' case through that row's fidx.
        If rc = 0 OrElse femap.Info_NextID(zDataType.FT_SOLID) = nxt Then Return ""
        ' FemapSliceSolidId assigns the original and new solids between row g and row idx
        ' according to DradL, starting from the recorded first new ID.
        Dim msg As String = FemapSliceSolidId(g, idx, nxt, Gm(idx).DradL)
        ' When both pieces are kept, the piece under the slice ID is meshed with the base's property.
        If Gm(idx).DradL < 0 Then Gm(idx).pid = Gm(g).pid
        Return msg
    End Function

    ''' <summary>AL: slices every solid that the plane of the surface t1 passes through.</summary>
    Private Function FemapSliceSolidAlongFace(ByVal idx As Integer) As String
        With Gm(idx)
            Dim s As Integer
            ' t1 must name a surface row. It is built first so that its FEMAP surface ID in fidx
            ' can be queried.
            Dim msg As String = FemapEditSolidRow("ソリッド分割ID:" & .id, .t1, False, s)
            If msg.Length Then Return msg
            Dim fid As Integer = Gm(s).fidx
            ' FemapSurfaceNormal returns Nothing for a surface that is not planar, which is
            ' rejected.
            Dim n() As Double = FemapSurfaceNormal(fid, Nothing)
            If n Is Nothing Then Return "ソリッド分割ID:" & .id & "のサーフェイスID:" & .t1 & "は平面ではありません。"
            Dim b(2) As Double
            Dim feSurf As Object = femap.feSurface
            ' The surface's centre of gravity is the base point, so the cutting plane is the
            ' face's plane extended through that point.
            feSurf.Get(fid)
            feSurf.cg(b)
            ' Holds FEMAP solid IDs already sliced, so Gm rows that share the same solid cut it
            ' only once.
            Dim seen As New List(Of Integer)
            For g As Integer = 1 To num.Geometry
                ' Skips the slice row itself, rows not yet built, rows owning no solid, and rows
                ' whose first solid ID was already handled.
                If g = idx OrElse Not GeometryBuilt(g) OrElse Gm(g).fidx = 0 OrElse seen.Contains(Gm(g).fidx) Then Continue For
                ' Only solid types 130–139 and 180–213 are cut here.
                If Not (130 <= Gm(g).iType AndAlso Gm(g).iType <= 139 OrElse 180 <= Gm(g).iType AndAlso Gm(g).iType <= 213) Then Continue For
                ' All of the row's IDs are recorded, not just the first, before its slice runs.
                seen.AddRange(Gm(g).fidxs)
                msg = FemapSliceSolidPlane(idx, g, b, n)
                If msg.Length Then Return msg
            Next
            ' Each FemapSliceSolidPlane call that cuts something sets this row's fidx. A value
            ' still at 0 means the plane met no built solid.
            If .fidx = 0 Then Return "ソリッド分割ID:" & .id & "のサーフェイスID:" & .t1 & "で分割されるソリッドはありませんでした。"
            Return ""
        End With
    End Function

    '============================================================================
    ' Function: FemapGeometryEditSolid
    ' Input   : idx - Gmのインデックス
    ' Output  : ""=OK, other=NG
    ' 処理内容: ソリッド編集(ステッチ・分解・フィレット・面取り・シェル・面の削除・和・差・積・埋め込み・
    '           インターセクト)を行う。和・差・積・埋め込みは元のソリッドを編集後のソリッドとし、
    '           加算・減算・積をとったソリッドは削除される。フィレット・面取り・シェル・面の削除は
    '           元のソリッドIDのまま編集し、インターセクトは重なる部分を新しいソリッドとする
    '============================================================================
    Public Function FemapGeometryEditSolid(ByVal idx As Integer) As String
        ' Dispatches on iType. Stitch, explode, fillet/chamfer, shell/remove face and intersect
        ' finish inside the Select. Union, subtract, common and embed only choose a target and a
        ' tool list, then share the code after it. Rows whose geometry is consumed get fidx and
        ' nfidxs reset to 0.
        Try
            With Gm(idx)
                Dim msg As String
                Dim name As String = "ソリッド編集ID:" & .id
                Dim feSet As Object = femap.feSet
                Dim g As Integer
                Dim target As Integer = 0
                Dim tools As New List(Of Integer)
                Select Case .iType
                    Case 180 'ステッチ(マイナスはクリーンアップなし)
                        Dim ids As New List(Of Integer)
                        For k As Integer = 0 To .nId - 1
                            ' Math.Abs drops the sign of each ID for lookup. Every listed surface
                            ' row's FEMAP IDs are pooled into one set.
                            msg = FemapEditSolidRow(name, Math.Abs(.lid(k)), False, g) : If msg.Length Then Return msg
                            ids.AddRange(Gm(g).fidxs)
                        Next
                        FemapGeometrySetId(ids.ToArray, feSet)
                        ' The stitched solid is taken to be the next free solid ID recorded before
                        ' the call.
                        Dim nxt As Integer = femap.Info_NextID(zDataType.FT_SOLID)
                        rc = femap.feSolidStitch(feSet.ID, .Tol)
                        If rc = 0 Then Return name & "のサーフェイスが閉じたソリッドになりませんでした。"
                        For k As Integer = 0 To .nId - 1
                            ' The source surface rows are cleared because their surfaces now form
                            ' the stitched solid, which this row owns alone.
                            Gm(InIdx(Math.Abs(.lid(k))).Gm).fidx = 0 : Gm(InIdx(Math.Abs(.lid(k))).Gm).nfidxs = 0
                        Next
                        .fidx = nxt
                        .nfidxs = 0
                        Return ""
                    Case 181 '分解
                        Dim surfs As New List(Of Integer)
                        Dim feSolid As Object = femap.feSolid
                        For k As Integer = 0 To .nId - 1
                            msg = FemapEditSolidRow(name, .lid(k), True, g) : If msg.Length Then Return msg
                            For Each sid As Integer In Gm(g).fidxs
                                Dim ns As Integer, sa() As Integer
                                ' Surfaces of each solid are collected before exploding, since
                                ' afterwards only the surfaces remain. -1 is FEMAP's success code.
                                If feSolid.Get(sid) = -1 AndAlso feSolid.surfaces(0, ns, sa) = -1 Then surfs.AddRange(sa)
                            Next
                            FemapGeometrySetId(Gm(g).fidxs, feSet)
                            rc = femap.feSolidExplode(feSet.ID)
                            If rc = 0 Then Return name & "でソリッドID:" & .lid(k) & "が分解できませんでした。"
                            ' The exploded solid's row is emptied, and this row takes over its
                            ' surfaces.
                            Gm(g).fidx = 0 : Gm(g).nfidxs = 0
                        Next
                        .fidxs = surfs.ToArray
                        .nfidxs = surfs.Count
                        ' If no surfaces were gathered, surfs(0) throws and the Catch reports it.
                        .fidx = surfs(0)
                        Return ""
                    Case 182, 183 'フィレット・面取り(ソリッドの稜線上のカーブ)
                        Dim cus As New List(Of Integer)
                        For k As Integer = 0 To .nId - 1
                            Dim c As Integer = .lid(k)
                            ' Accepts any curve type or types 610–618. Unused IDs, IDs outside
                            ' 1..MAX_INDEX and other types are reported as missing.
                            If c <= 0 OrElse c > MAX_INDEX OrElse InIdx(c).Gm = 0 OrElse Not (CheckType(TYPE_CURVELALL, c) OrElse (610 <= Gm(InIdx(c).Gm).iType AndAlso Gm(InIdx(c).Gm).iType <= 618)) Then Return name & "のカーブID:" & c & "は存在しません。"
                            msg = FemapGeometryBuild(InIdx(c).Gm) : If msg.Length Then Return msg
                            If Gm(InIdx(c).Gm).fidx = 0 Then Return name & "のカーブID:" & c & "は存在しません。"
                            cus.AddRange(Gm(InIdx(c).Gm).fidxs)
                        Next
                        FemapGeometrySetId(cus.ToArray, feSet)
                        ' A fillet uses radius Rad and a chamfer uses length Leng, both on the
                        ' edge curves in the set.
                        rc = If(.iType = 182, femap.feSolidFillet(feSet.ID, .Rad), femap.feSolidChamfer(feSet.ID, .Leng))
                        If rc = 0 Then Return name & "(TYPE " & .Type & ")が作成できませんでした。"
                        ' The solid keeps its own ID and row, so this edit row holds no geometry
                        ' of its own.
                        .fidx = 0 : .nfidxs = 0
                        Return ""
                    Case 184, 185 'シェル(lidのサーフェイスを開口とする)・面の削除
                        ' lid lists surfaces: the openings for a shell, or the faces to remove for
                        ' type 185.
                        msg = FemapEditSolidSet(name, .lid, False, feSet) : If msg.Length Then Return msg
                        If .iType = 185 Then
                            rc = femap.feSolidRemoveFace(feSet.ID)
                        Else
                            msg = FemapEditSolidRow(name, .p1, True, g) : If msg.Length Then Return msg
                            Dim nxt As Integer = femap.Info_NextID(zDataType.FT_SOLID)
                            ' Only the first solid of row p1 is shelled, with thickness Thic and
                            ' the set of opening surfaces.
                            rc = femap.feSolidShell(Gm(g).fidx, feSet.ID, .Thic)
                            ' The walls made besides the solid are kept with it.
                            Dim walls As New List(Of Integer)(Gm(g).fidxs)
                            ' Solid IDs from nxt up to the new next free ID are appended to row
                            ' p1's fidxs.
                            For sid As Integer = nxt To femap.Info_NextID(zDataType.FT_SOLID) - 1
                                walls.Add(sid)
                            Next
                            Gm(g).fidxs = walls.ToArray : Gm(g).nfidxs = walls.Count
                        End If
                        If rc = 0 Then Return name & "(TYPE " & .Type & ")が作成できませんでした。"
                        .fidx = 0 : .nfidxs = 0
                        Return ""
                    Case 190 'インターセクト(重なる部分は最初のソリッドのプロパティでメッシュ)
                        msg = FemapEditSolidSet(name, .lid, True, feSet) : If msg.Length Then Return msg
                        Dim nxt As Integer = femap.Info_NextID(zDataType.FT_SOLID)
                        rc = femap.feSolidIntersect(feSet.ID)
                        ' Both a failed call and a call that made no new solid report that nothing
                        ' could be made.
                        If rc = 0 OrElse femap.Info_NextID(zDataType.FT_SOLID) = nxt Then Return name & "(TYPE " & .Type & ")が作成できませんでした。"
                        Dim made As New List(Of Integer)
                        For sid As Integer = nxt To femap.Info_NextID(zDataType.FT_SOLID) - 1
                            made.Add(sid)
                        Next
                        ' The overlap solids, numbered consecutively from nxt, become this row's
                        ' geometry. For example, nxt 12 and a next free ID of 14 give fidxs {12,
                        ' 13}.
                        .fidxs = made.ToArray : .nfidxs = made.Count : .fidx = made(0)
                        ' The overlap takes the property of the first listed solid.
                        .pid = Gm(InIdx(.lid(0)).Gm).pid
                        Return ""
                    Case 186 '和(最初のソリッドに加算)
                        ' A union adds lid(1..) to lid(0). A subtract removes all of lid from p1.
                        ' Common and embed pair p1 with p2.
                        target = .lid(0)
                        For k As Integer = 1 To .nId - 1
                            tools.Add(.lid(k))
                        Next
                    Case 187 '差
                        target = .p1
                        tools.AddRange(.lid)
                    Case 188, 189 '積・埋め込み
                        target = .p1
                        tools.Add(.p2)
                    Case Else
                        Return name & "(TYPE " & .Type & ")の作成には対応していません。"
                End Select
                ' For example, a union with nId 1 leaves no tool.
                If tools.Count = 0 Then Return name & "のソリッドIDは2つ以上入力して下さい。"
                Dim t As Integer
                ' The target and every tool must be built solid rows. The tool solids go into one
                ' set, and the target's first solid is passed directly.
                msg = FemapEditSolidRow(name, target, True, t) : If msg.Length Then Return msg
                Dim ids2 As New List(Of Integer)
                For Each tid As Integer In tools
                    msg = FemapEditSolidRow(name, tid, True, g) : If msg.Length Then Return msg
                    ids2.AddRange(Gm(g).fidxs)
                Next
                FemapGeometrySetId(ids2.ToArray, feSet)
                Select Case .iType
                    Case 186
                        rc = femap.feSolidAdd(Gm(t).fidx, feSet.ID)
                    Case 187
                        rc = femap.feSolidRemove(Gm(t).fidx, feSet.ID)
                    Case 188
                        rc = femap.feSolidCommon(Gm(t).fidx, feSet.ID)
                    Case 189
                        rc = femap.feSolidEmbed(Gm(t).fidx, feSet.ID)
                End Select
                If rc = 0 Then Return name & "(TYPE " & .Type & ")が作成できませんでした。"
                ' Embed leaves the tool solids in place. The other Boolean operations consume
                ' them, so their rows are cleared.
                If .iType <> 189 Then
                    For Each tid As Integer In tools
                        Gm(InIdx(tid).Gm).fidx = 0 : Gm(InIdx(tid).Gm).nfidxs = 0
                    Next
                End If
                ' The edited solid keeps the target's ID, so this row points at it and owns no
                ' list of its own.
                .fidx = Gm(t).fidx
                .nfidxs = 0
                Return ""
            End With
        Catch ex As Exception
            Return "ソリッド編集ID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    '============================================================================
    ' Function: FemapGeometryEditSurfaceCurve
    ' Input   : idx - Gmのインデックス
    ' Output  : ""=OK, other=NG
    ' 処理内容: サーフェイス編集SU(カーブをサーフェイスに投影、投影方法0:ベクトル方向 1:面の法線方向)・
    '           PA(サーフェイス上の座標を通るパラメトリックカーブ、カーブ生成方向0:U 1:V)でカーブを作成し、
    '           分割方法が1の時はそのカーブでサーフェイスを分割し削除タイプで片方を削除する
    '============================================================================
    Public Function FemapGeometryEditSurfaceCurve(ByVal idx As Integer) As String
        ' Type 161 projects the curves of lid2 onto each surface of lid, passing t1 = 0 and vector
        ' sVe1. Other types make a parametric curve on surface p1 through c1, passing p2 = 1. Each
        ' new curve is sized. When DradL is 1, a surface is split between the curve's end points.
        Try
            With Gm(idx)
                Dim msg As String
                Dim name As String = "サーフェイス編集ID:" & .id
                Dim feSet As Object = femap.feSet
                ' For other types the single surface p1 is wrapped in an array, so one loop serves
                ' both cases.
                Dim sids() As Integer = If(.iType = 161, .lid, New Integer() {.p1})
                If .iType = 161 Then
                    Dim cus As New List(Of Integer)
                    For k As Integer = 0 To .nId2 - 1
                        Dim c As Integer = .lid2(k)
                        If c <= 0 OrElse c > MAX_INDEX OrElse InIdx(c).Gm = 0 OrElse Not CheckType(TYPE_CURVELALL, c) Then Return name & "のカーブID:" & c & "は存在しません。"
                        msg = FemapGeometryBuild(InIdx(c).Gm) : If msg.Length Then Return msg
                        cus.AddRange(Gm(InIdx(c).Gm).fidxs)
                    Next
                    ' One set of projected curves is reused for every surface.
                    FemapGeometrySetId(cus.ToArray, feSet)
                End If
                Dim made As New List(Of Integer)
                For Each sid As Integer In sids
                    Dim g As Integer
                    msg = FemapEditSolidRow(name, sid, False, g) : If msg.Length Then Return msg
                    ' A copy is edited, and the row's list is replaced only after all its surfaces
                    ' are processed. The For bound is fixed at entry, so surfaces appended below
                    ' are not visited in this pass.
                    Dim fids() As Integer = CType(Gm(g).fidxs.Clone, Integer())
                    For i As Integer = 0 To fids.Length - 1
                        Dim nxt As Integer = femap.Info_NextID(zDataType.FT_CURVE)
                        If .iType = 161 Then
                            rc = femap.feCurveProjectOntoSurface(feSet.ID, fids(i), .t1 = 0, .sVe1)
                        Else
                            rc = femap.feCurveParametric(fids(i), .p2 = 1, .c1)
                        End If
                        ' A surface the call fails on is skipped silently. Only the absence of any
                        ' curve at all is an error.
                        If rc = 0 Then Continue For
                        ' New curves are the IDs from nxt to the new next free curve ID, and one
                        ' call can yield several.
                        For c As Integer = nxt To femap.Info_NextID(zDataType.FT_CURVE) - 1
                            made.Add(c)
                            msg = FemapCurveSize(c, .dv) : If msg.Length Then Return msg
                            If .DradL <> 1 Then Continue For
                            Dim ct As Integer, pt() As Integer
                            msg = MdFemapModel.GetCurveEndPoint(c, ct, pt) : If msg.Length Then Return msg
                            Dim ns As Integer = femap.Info_NextID(zDataType.FT_SURFACE)
                            rc = femap.feCurveSplitPointToPoint(pt(0), pt(1))
                            ' No new surface ID means the split did nothing, so the surface list
                            ' stays unchanged.
                            If femap.Info_NextID(zDataType.FT_SURFACE) = ns Then Continue For
                            ' With a delete type t2, FemapGeometySurfaceEditDel picks which of the
                            ' two pieces survives and returns it in keep. Otherwise both pieces
                            ' are kept and the new one is appended.
                            If .t2 <> 0 Then
                                Dim keep As Integer = fids(i)
                                msg = FemapGeometySurfaceEditDel(keep, ns, .t2) : If msg.Length Then Return msg
                                fids(i) = keep
                            Else
                                ' Grows the array by one. ReDim Preserve to upper bound
                                ' fids.Length keeps all old entries and adds one slot for ns.
                                ReDim Preserve fids(fids.Length)
                                fids(fids.Length - 1) = ns
                            End If
                        Next
                    Next
                    Gm(g).fidxs = fids
                    Gm(g).nfidxs = fids.Length
                    ' The first surface stays the row's main ID.
                    Gm(g).fidx = fids(0)
                Next
                If made.Count = 0 Then Return name & "でカーブが作成できませんでした。"
                .fidxs = made.ToArray
                .nfidxs = made.Count
                .fidx = made(0)
                Return ""
            End With
        Catch ex As Exception
            Return "サーフェイス編集ID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>The FEMAP IDs of the solids (solid True) or surfaces of the Gm rows gids, built
    ''' first, put into feSet.</summary>
    Private Function FemapEditSolidSet(ByVal name As String, ByVal gids() As Integer, ByVal solid As Boolean, ByVal feSet As Object) As String
        ' Concatenates the FEMAP IDs of all rows and fills feSet in one call. The first invalid ID
        ' aborts with its message.
        Dim ids As New List(Of Integer)
        For Each gid As Integer In gids
            Dim g As Integer
            Dim msg As String = FemapEditSolidRow(name, gid, solid, g)
            If msg.Length Then Return msg
            ids.AddRange(Gm(g).fidxs)
        Next
        FemapGeometrySetId(ids.ToArray, feSet)
        Return ""
    End Function

    ''' <summary>The Gm row g of the solid (solid True) or surface gid that the row named name
    ''' refers to, built first.</summary>
    Private Function FemapEditSolidRow(ByVal name As String, ByVal gid As Integer, ByVal solid As Boolean, ByRef g As Integer) As String
        Dim kind As String = If(solid, "ソリッド", "サーフェイス")
        If gid <= 0 OrElse gid > MAX_INDEX OrElse InIdx(gid).Gm = 0 Then Return name & "の" & kind & "ID:" & gid & "は存在しません。"
        g = InIdx(gid).Gm
        Dim it As Integer = Gm(g).iType
        ' Solid rows are types 130–139, 180–213 and 630–634. Surface rows are types 80–127,
        ' 160–177 and 620–629.
        Dim ok As Boolean = If(solid, (130 <= it AndAlso it <= 139) OrElse (180 <= it AndAlso it <= 213) OrElse (630 <= it AndAlso it <= 634), (80 <= it AndAlso it <= 127) OrElse (160 <= it AndAlso it <= 177) OrElse (620 <= it AndAlso it <= 629))
        If Not ok Then Return name & "のID:" & gid & "は" & kind & "ではありません。"
        ' The row is built here on demand, so callers need not build referenced rows beforehand.
        Dim msg As String = FemapGeometryBuild(g)
        If msg.Length Then Return msg
        ' A row with no FEMAP ID or ID list after building counts as missing.
        If Gm(g).fidx = 0 OrElse Gm(g).fidxs Is Nothing Then Return name & "の" & kind & "ID:" & gid & "は存在しません。"
        Return ""
    End Function

End Module
