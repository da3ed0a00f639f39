' Builds femap surfaces from geometry records in Gm. First, the record's curve or surface ID lists
' are expanded, with a range shorthand, into femap sets and index-aligned arrays, and the result
' is stored in Gm(idx).lid/.nId and .lid2/.nId2. The creation functions then read those lists and
' turn each listed ID into a femap entity through Gm(InIdx(id).Gm).fidx. They can build boundary,
' aligned-curve, ruled, extruded or swept surfaces. After creation, endpoint coordinates captured
' beforehand are matched against the new surfaces to rewrite those fidx values. Every function
' returns an empty string on success, or an error message that also carries any caught exception.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread.Design

Partial Module MdFemap

    ''' <summary>
    ''' サーフェスを構成するIDの連続指定を展開してセットに追加
    ''' </summary>
    Public Function FemapGeometrySurfaceIdSet(ByVal idx As Integer,
                                              ByRef nId As Integer,
                                              ByRef nId2 As Integer,
                                              ByVal CuId() As Integer,
                                              ByVal CuId2() As Integer,
                                              ByRef SetId() As Integer,
                                              ByRef SetId2() As Integer,
                                              ByRef Id() As Integer,
                                              ByRef Id2() As Integer,
                                              ByRef feSet As Object, ByRef feSet2 As Object) As String
        ' Expands CuId into femap entity IDs. An entry is a single ID, or, when it is zero or
        ' negative and not first, the end of a range continuing from the previous entry. Results
        ' go to feSet and to SetId (femap index) and Id (input ID), with nId as the count.
        Try
            Dim msg As String = ""
            Dim isID1 As Integer
            Dim inID1 As Integer
            Dim ioID1 As Integer
            With Gm(idx)
                Select Case .iType
                    Case 80, 82, 83, 100, 101, 103, 104, 105, 161
                        nId = 0
                        For i = 0 To CuId.Length - 1
                            ' Example: CuId = {3, -6} gives 3, then 4, 5, 6; {6, -3} gives 6, then
                            ' 5, 4, 3.
                            If i = 0 Or CuId(i) > 0 Then '最初の配列の場合か、正数または0の時はそのまま入れる
                                isID1 = Math.Abs(CuId(i))
                                inID1 = isID1
                                ioID1 = 1
                            Else '前の値が負数の時(同一のカーブの可能性あり)

                                isID1 = Math.Abs(CuId(i - 1))
                                inID1 = Math.Abs(CuId(i))
                                If (inID1 - isID1) > 0 Then
                                    ioID1 = 1
                                Else
                                    ioID1 = -1
                                End If
                                ' Starting one step past the previous entry avoids adding it
                                ' twice. With equal values, e.g. {3, -3}, the step is -1 and the
                                ' loop from 2 to 3 runs zero times.
                                isID1 = Math.Abs(CuId(i - 1)) + ioID1
                            End If

                            ' Types 80, 100, 101, 103, 104 and 105 list curves; 82, 83 and 161
                            ' list surfaces. IDs that fail CheckType or have a zero fidx are
                            ' skipped silently.
                            Select Case .iType
                                Case 80, 100, 101, 103, 104, 105
                                    For lineId = isID1 To inID1 Step ioID1
                                        If CheckType(TYPE_CURVELALL, lineId) Then
                                            If Gm(InIdx(lineId).Gm).fidx Then
                                                rc = feSet.Add(Gm(InIdx(lineId).Gm).fidx)
                                                ' Growing both arrays by one per hit keeps SetId and
                                                ' Id exactly nId long and index-aligned.
                                                ReDim Preserve SetId(nId)
                                                ReDim Preserve Id(nId)
                                                SetId(nId) = Gm(InIdx(lineId).Gm).fidx
                                                Id(nId) = lineId
                                                nId = nId + 1
                                            End If
                                        End If
                                    Next lineId

                                    ' Checked after every entry, so an entry that yields nothing
                                    ' while nothing was collected before it returns this error at
                                    ' once, even if later entries would match.
                                    If nId = 0 Then
                                        Return "サーフェイスID:" & .id & "で入力したカーブは存在しませんでした。"
                                    End If

                                Case 82, 83, 161
                                    For lineId = isID1 To inID1 Step ioID1
                                        If CheckType(TYPE_SURFACE, lineId) Then
                                            If Gm(InIdx(lineId).Gm).fidx Then
                                                rc = feSet.Add(Gm(InIdx(lineId).Gm).fidx)
                                                ReDim Preserve SetId(nId)
                                                ReDim Preserve Id(nId)
                                                SetId(nId) = Gm(InIdx(lineId).Gm).fidx
                                                Id(nId) = lineId
                                                nId = nId + 1
                                            End If
                                        End If
                                    Next lineId

                                    If nId = 0 Then
                                        Return "サーフェイスID:" & .id & "で入力したサーフェイスは存在しませんでした。"
                                    End If
                            End Select
                        Next i

                        ' For type 83 a negative first entry keeps its sign in Id(0), and so in
                        ' .lid(0). nId is at least 1 here because of the empty check.
                        If .iType = 83 Then
                            If CuId(0) < 0 Then
                                Id(0) = CuId(0)
                            End If
                        End If

                        ' .lid receives the same array object as the ByRef Id, so the caller and
                        ' the record share it.
                        .lid = Id
                        .nId = nId

                    Case Else

                End Select

                ' Types 105 and 161 also take CuId2, expanded the same way but always as curves
                ' and with no empty check, into feSet2, SetId2, Id2 and .lid2/.nId2.
                Select Case .iType
                    Case 105, 161
                        nId2 = 0
                        For i = 0 To CuId2.Length - 1
                            If i = 0 Or CuId2(i) > 0 Then '最初の配列の場合か、正数または0の時はそのまま入れる
                                isID1 = Math.Abs(CuId2(i))
                                inID1 = isID1
                                ioID1 = 1
                            Else '前の値が負数の時(同一のカーブの可能性あり)

                                isID1 = Math.Abs(CuId2(i - 1))
                                inID1 = Math.Abs(CuId2(i))
                                If (inID1 - isID1) > 0 Then
                                    ioID1 = 1
                                Else
                                    ioID1 = -1
                                End If
                                isID1 = Math.Abs(CuId2(i - 1)) + ioID1
                            End If

                            For lineId = isID1 To inID1 Step ioID1
                                If CheckType(TYPE_CURVELALL, lineId) Then
                                    If Gm(InIdx(lineId).Gm).fidx Then
                                        rc = feSet2.Add(Gm(InIdx(lineId).Gm).fidx)
                                        ReDim Preserve SetId2(nId2)
                                        ReDim Preserve Id2(nId2)
                                        SetId2(nId2) = Gm(InIdx(lineId).Gm).fidx
                                        Id2(nId2) = lineId
                                        nId2 = nId2 + 1
                                    End If
                                End If
                            Next lineId
                        Next i
                        .lid2 = Id2
                        .nId2 = nId2

                End Select

                Return msg
            End With
        Catch ex As Exception
            Return "サーフェイスID:" & Gm(idx).id & "の連続したIDの展開中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' Applies a division count to each boundary curve, then builds a boundary from the curve set.
    ''' id, SetId and Dvs must be index-aligned as the ID expansion fills them; a negative Dvs(i)
    ''' skips sizing that curve.
    ''' </summary>
    Public Function FemapGeometrySurfaceBoundary(ByVal idx As Integer, ByVal id() As Integer, ByVal SetId() As Integer, ByVal Dvs() As Integer, ByVal feSet As Object) As String
        Try
            With Gm(idx)
                For i = 0 To SetId.Length - 1

                    If Dvs(i) < 0 Then Continue For
                    ' FemapCurveSize signals failure with a non-empty string; the first failure
                    ' stops before the boundary is built.
                    If FemapCurveSize(SetId(i), Dvs(i)).Length Then
                        Return "サーフェイスを構成するカーブの分割でエラーが発生しました。" & vbLf &
                            "サーフェイスID:" & .id & "カーブID:" & id(i)
                    End If

                Next i

                rc = femap.feBoundaryFromCurves(feSet.ID)

                ' A return code of 0 is taken as failure and reported as unconnected curves.
                If rc = 0 Then
                    Return "バウンダリサーフェイスID:" & Gm(idx).id.ToString & "をチェックして下さい。" &
                        vbLf & "カーブが繋がっていません。"
                End If
                Return ""
            End With
        Catch ex As Exception
            Return "バウンダリサーフェイスID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' Creates a surface through the listed curves (.nId of them, at least 1), then re-points the
    ''' first and last curves' fidx at entities found on the new surface.
    ''' </summary>
    Public Function FemapGeometrySurfaceAlignedCurves(ByVal idx As Integer) As String
        Try
            With Gm(idx)
                Dim msg As String = ""
                Dim CurId(3) As Integer
                Dim CurPXYZ(1, 2, 1) As Double
                Dim SurId(1) As Integer
                Dim Sur(1) As Integer
                Dim Sid(.nId - 1) As Integer
                For i = 0 To .nId - 1
                    Sid(i) = Gm(InIdx(.lid(i)).Gm).fidx
                Next i

                ' Only the first and last curves' endpoints are read, before creation, so they can
                ' be matched on the new surface afterwards. CurPXYZ is indexed (endpoint, x/y/z,
                ' curve).
                CurId(0) = Sid(0)
                CurId(1) = Sid(.nId - 1)

                msg = MdFemapModel.GetCurvePointXYZ(2, CurId, CurPXYZ)
                If msg.Length Then
                    Return msg
                End If

                ' The next free surface ID is read before the create call so the lookup below can
                ' name the surface about to be made.
                SurId(0) = femap.Info_NextID(Global.femap.zDataType.FT_SURFACE)
                rc = femap.feSurfaceAlignedCurves(.nId, Sid)
                If rc = 0 Then
                    Return "サーフェイスid: " & .id & "が作成できませんでした。"
                End If

                ' Looks up, on surface SurId(0), the entities matching the two curves' endpoint
                ' coordinates, one result per curve in Sur.
                msg = MdFemapModel.GetSurfacePointCuve(2, CurPXYZ, 1, SurId, Sur)
                If msg.Length Then
                    Return msg
                End If

                ' From here on, lookups of these curves through InIdx return the values found on
                ' the new surface instead of the original curve IDs.
                Gm(InIdx(.lid(0)).Gm).fidx = Sur(0)
                Gm(InIdx(.lid(.nId - 1)).Gm).fidx = Sur(1)

                Return ""
            End With
        Catch ex As Exception
            Return "サーフェイスID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' Same flow as the aligned-curve surface but with exactly two curves, .lid(0) and .lid(1),
    ''' joined by a ruled surface.
    ''' </summary>
    Public Function FemapGeometrySurfaceRuled(ByVal idx As Integer) As String
        Try
            With Gm(idx)
                Dim msg As String = ""
                Dim CurId(1) As Integer
                Dim CurPXYZ(1, 2, 1) As Double
                Dim SurId(1) As Integer
                Dim Sur(1) As Integer

                For i = 0 To 1
                    CurId(i) = Gm(InIdx(.lid(i)).Gm).fidx
                Next i

                msg = MdFemapModel.GetCurvePointXYZ(2, CurId, CurPXYZ)
                If msg.Length Then
                    Return msg
                End If

                SurId(0) = femap.Info_NextID(Global.femap.zDataType.FT_SURFACE)
                rc = femap.feSurfaceRuled(CurId(0), CurId(1))
                If rc = 0 Then
                    Return "サーフェイスid:" & .id & "が作成できませんでした。"
                End If

                msg = MdFemapModel.GetSurfacePointCuve(2, CurPXYZ, 1, SurId, Sur)
                If msg.Length Then
                    Return msg
                End If

                Gm(InIdx(.lid(0)).Gm).fidx = Sur(0)
                Gm(InIdx(.lid(1)).Gm).fidx = Sur(1)

                Return ""
            End With
        Catch ex As Exception
            Return "サーフェイスID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' Extrudes each listed curve separately along the vector from .c1 to .c2, then rewrites each
    ''' curve's fidx from matches on the recorded surfaces.
    ''' </summary>
    Public Function FemapGeometrySurfaceExtrude(ByVal idx As Integer) As String
        Try
            With Gm(idx)
                Dim msg As String = ""
                Dim cu(.nId - 1) As Integer
                Dim cp(1, 2, .nId - 1) As Double
                '使わない
                Dim SurId(.nId - 1) As Integer
                Dim sf(.nId - 1) As Integer
                Dim th As Double
                Dim Dir(2) As Double
                Dim VectId(.nId - 1) As Integer

                'カーブの座標を取得
                For i = 0 To .nId - 1
                    cu(i) = Gm(InIdx(.lid(i)).Gm).fidx
                Next
                msg = MdFemapModel.GetCurvePointXYZ(.nId, cu, cp)
                If msg.Length Then
                    Return msg
                End If

                ' Example: c1 = (0,0,0) and c2 = (3,0,4) give th = 5 and Dir = (3,0,4).
                th = Math.Sqrt((.c2(0) - .c1(0)) ^ 2 + (.c2(1) - .c1(1)) ^ 2 + (.c2(2) - .c1(2)) ^ 2)
                For i = 0 To 2
                    Dir(i) = .c2(i) - .c1(i)
                Next i

                .nfidxs = 0
                For i = 0 To .nId - 1

                    ' .fidx ends as the ID read before the last extrusion. VectId keeps, per
                    ' curve, the next surface ID read before its extrusion.
                    .fidx = femap.Info_NextID(Global.femap.zDataType.FT_SURFACE)
                    VectId(.nfidxs) = femap.Info_NextID(Global.femap.zDataType.FT_SURFACE)
                    .nfidxs += 1
                    rc = femap.feSurfaceExtrude(-cu(i), th, Dir)
                    ' On failure part way, the earlier extrusions remain; .nfidxs counts them but
                    ' .fidxs has not been set yet.
                    If rc = 0 Then
                        Return "サーフェイスid:" & .id & "が作成できませんでした。"
                    End If
                Next
                .fidxs = VectId

                ' Matches each curve's captured endpoints against the recorded surface IDs and
                ' writes one result per curve into sf.
                msg = MdFemapModel.GetSurfacePointCuve(.nId, cp, .nfidxs, VectId, sf)
                If msg.Length Then
                    Return msg
                End If

                For i = 0 To .nId - 1
                    Gm(InIdx(.lid(i)).Gm).fidx = sf(i)
                Next
                Return ""
            End With
        Catch ex As Exception
            Return "サーフェイスID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' Sweeps each profile curve in .lid along the path set feSet2, expecting .nId2 surfaces
    ''' numbered consecutively from the next free surface ID. It then sizes every edge of those
    ''' surfaces from Dvs, which holds .nId profile counts followed by .nId2 path counts.
    ''' </summary>
    Public Function FemapGeometrySurfaceSweep(ByVal idx As Integer, ByVal Dvs() As Integer, ByVal feSet2 As Object) As String
        Try
            With Gm(idx)
                Dim msg As String = ""
                Dim cuId(.nId - 1) As Integer
                Dim cp(1, 2, .nId - 1) As Double
                Dim Sur(.nId - 1) As Integer
                Dim CuId1(0) As Integer
                Dim sid(.nId * .nId2 - 1) As Integer
                Dim EpPt(1, 2, 3) As Double

                Dim zATSurface As Object = femap.fesurface
                ' .fidx keeps the surface ID read before the first sweep.
                .fidx = femap.Info_NextID(Global.femap.zDataType.FT_SURFACE)
                For i = 0 To .nId - 1
                    ' Only slot 0 of cuId and cp is used. cp(.,.,0) holds the current reference
                    ' edge's endpoints and moves along as surfaces are visited.
                    cuId(0) = Gm(InIdx(.lid(i)).Gm).fidx 'カーブ１本
                    msg = MdFemapModel.GetCurvePointXYZ(1, cuId, cp)
                    If msg.Length Then
                        Return msg
                    End If

                    Dim sweepId As Integer
                    Dim reverse As Boolean

                    sweepId = femap.Info_NextID(Global.femap.zDataType.FT_SURFACE)
                    rc = femap.feSurfaceSweep(-Gm(InIdx(.lid(i)).Gm).fidx, feSet2.id)
                    If rc = 0 Then
                        Return "サーフェイスid:" & .id & "のパスカーブが繋がっていない可能性があります。"
                    End If

                    '交点1で始まるかチェック
                    CuId1(0) = sweepId
                    ' Tests whether the first swept surface touches the profile curve's ends. If
                    ' Sur(0) is zero, the last surface is used instead and the walk runs
                    ' backwards; this first lookup's message is not checked.
                    msg = MdFemapModel.GetSurfacePointCuve(1, cp, 1, CuId1, Sur)
                    If Sur(0) Then
                        reverse = True
                        Gm(InIdx(.lid(i)).Gm).fidx = Sur(0)
                    Else
                        reverse = False
                        CuId1(0) = sweepId + .nId2 - 1
                        msg = MdFemapModel.GetSurfacePointCuve(1, cp, 1, CuId1, Sur)
                        If msg.Length Then
                            Return msg
                        End If

                        Gm(InIdx(.lid(i)).Gm).fidx = Sur(0)
                    End If
                    Dim ist, ied, ioc As Integer
                    ' Example: with sweepId = 10 and .nId2 = 3, reverse True visits 10, 11, 12 and
                    ' False visits 12, 11, 10. Each walk starts beside the profile curve.
                    If reverse Then
                        ist = 1
                        ied = .nId2
                        ioc = 1
                    Else
                        ist = .nId2
                        ied = 1
                        ioc = -1
                    End If

                    ' CouId restarts at .nId - 1 per profile curve and is incremented before use.
                    ' Example: .nId = 2 and .nId2 = 3 give Dvs(2), Dvs(3), Dvs(4) for the three
                    ' surfaces' path edges.
                    Dim CnId As Integer = 0
                    Dim CnId1 As Integer = 0
                    Dim CouId As Integer = .nId - 1
                    Dim nCu As Integer
                    Dim SfCuId() As Integer
                    Dim nEp As Integer
                    Dim EpId() As Integer
                    For j = ist To ied Step ioc
                        CnId = j + (sweepId - 1)
                        ' sid holds each profile curve's surfaces as a block of .nId2 entries, in
                        ' visiting order.
                        sid(.nId2 * i + CnId1) = CnId
                        CnId1 = CnId1 + 1
                        CouId += 1

                        ' Each surface is taken to have four edges; their endpoints go into EpPt,
                        ' indexed (endpoint, x/y/z, edge).
                        msg = MdFemapModel.GetSurfaceCurve(CnId, nCu, SfCuId)

                        For l = 0 To 3
                            MdFemapModel.GetCurveEndPoint(SfCuId(l), nEp, EpId)
                            For m = 0 To 1
                                msg = MdFemapModel.GetPointCoord(EpId(m), EpPt(m, 0, l), EpPt(m, 1, l), EpPt(m, 2, l))
                            Next m
                        Next l
                        ' flg(k) counts matches over the four pairings of edge k's ends with the
                        ' reference edge's ends. A new zeroed array is made per surface.
                        Dim flg(3) As Integer
                        For k = 0 To 3
                            If MdFemapIdSet.CoordConpair(cp(0, 0, 0), cp(0, 1, 0), cp(0, 2, 0), EpPt(0, 0, k), EpPt(0, 1, k), EpPt(0, 2, k)) Then
                                flg(k) += 1
                            End If
                            If MdFemapIdSet.CoordConpair(cp(1, 0, 0), cp(1, 1, 0), cp(1, 2, 0), EpPt(0, 0, k), EpPt(0, 1, k), EpPt(0, 2, k)) Then
                                flg(k) += 1
                            End If
                            If MdFemapIdSet.CoordConpair(cp(0, 0, 0), cp(0, 1, 0), cp(0, 2, 0), EpPt(1, 0, k), EpPt(1, 1, k), EpPt(1, 2, k)) Then
                                flg(k) += 1
                            End If
                            If MdFemapIdSet.CoordConpair(cp(1, 0, 0), cp(1, 1, 0), cp(1, 2, 0), EpPt(1, 0, k), EpPt(1, 1, k), EpPt(1, 2, k)) Then
                                flg(k) += 1
                            End If
                            ' An edge sharing exactly one end with the reference runs along the
                            ' path and takes the path count. Edges sharing zero or two ends lie
                            ' along the profile and take Dvs(i).
                            If flg(k) = 1 Then
                                msg = FemapCurveSize(SfCuId(k), Dvs(CouId))
                            Else
                                msg = FemapCurveSize(SfCuId(k), Dvs(i))
                            End If

                            If msg.Length Then
                                Return "サーフェイスを構成するカーブの分割でエラーが発生しました。" & vbLf &
                                    "サーフェイスID:" & .id & " FemapカーブID:" & SfCuId(k)
                            End If
                        Next k

                        ' The edge sharing no end is this surface's far side and becomes the
                        ' reference for the next surface, which is why surfaces are visited in
                        ' order from the profile outward. If several edges have flg 0, the last
                        ' wins.
                        For l = 0 To 3
                            If flg(l) = 0 Then
                                For m = 0 To 1
                                    For n = 0 To 2
                                        cp(m, n, 0) = EpPt(m, n, l)
                                    Next n
                                Next
                            End If
                        Next
                    Next j
                Next i
                ' Records all swept surfaces; the count equals the size of sid.
                .nfidxs = .nId * .nId2
                .fidxs = sid
                Return ""
            End With
        Catch ex As Exception
            Return "サーフェイスID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
