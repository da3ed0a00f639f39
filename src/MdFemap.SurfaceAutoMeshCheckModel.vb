' Copies auto-mesh settings from the Sup table onto FEMAP surfaces, reverses the elements on the
' curves or surfaces of one Gm entry, and merges coincident nodes and elements in the open model.
' Sup(1..num.SurfAutoMesh) drives the mesh settings: each entry targets either every surface or
' the surfaces of the Gm entries found through InIdx over a stepped range. Gm holds either one
' FEMAP ID in fidx or nfidxs IDs in fidxs, and the first two functions branch on nfidxs. All three
' functions work through the module's femap application object.
Imports femap

Partial Module MdFemap
    ''' <summary>
    ''' Returns an empty string on success, or a message with the exception text and stack trace.
    ''' Surfaces whose Get call does not return -1 are skipped silently.
    ''' </summary>
    Public Function FemapSurfaceAutoMesh() As String
        Try
            ' With no settings rows, no FEMAP object is created.
            If num.SurfAutoMesh = 0 Then Return ""
            Dim feSurface As Object = femap.feSurface
            Dim surfId() As String
            For i As Integer = 1 To num.SurfAutoMesh
                With Sup(i)
                    If .idf = 0 Then                'サーフェス番号.idfが0のとき全てのサーフェス
                        With feSurface
                            ' First moves to the first surface, and Loop While .Next walks the
                            ' rest. Get(.ID) then loads the current surface before its attributes
                            ' are changed.
                            .First
                            Do
                                If .Get(.ID) = -1 Then
                                    .Suppressed = False
                                    .attrInitialized = True
                                    .attrTopology = Sup(i).ElemShape
                                    .attrMesher = Sup(i).Mesher
                                    .attrMidsideGeom = Sup(i).MidsideGeom
                                    .attrMidsideAngle = Sup(i).MidsideAngle
                                    .attrConnectEdgeNodeTol = Sup(i).ConnectEdgeNodeTol
                                    .attrSmoothLaplacian = Sup(i).SmoothLaplacian
                                    .attrSmoothIter = Sup(i).SmoothIter
                                    .attrSmoothTolerance = Sup(i).SmoothTolerance
                                    .attrOffsetFrom = Sup(i).OffsetFrom
                                    .attrOffset = Sup(i).Offset
                                    ' Integer flags become Booleans by comparing with 1, so
                                    ' MapPedLevel = 1 gives True and 0 or 2 gives False. The same
                                    ' rule applies to each Map and PostMeshCleanup flag below.
                                    .attrMapPedLevel = (Sup(i).MapPedLevel = 1)
                                    .attrMapAngleDeviation = Sup(i).MapAngleDeviation
                                    .attrMapMinCornerAngle = Sup(i).MapMinCornerAngle
                                    .attrMapEqualOnly = (Sup(i).MapEqualOnly = 1)
                                    .attrMapSubdivisions = (Sup(i).MapSubdivisions = 1)
                                    .attrMapSplitQuads = (Sup(i).MapSplitQuads = 1)
                                    .attrMapAltTri = (Sup(i).MapAltTri = 1)
                                    .attrMapRightBias = (Sup(i).MapRightBias = 1)
                                    .attrPostMeshCleanup = (Sup(i).PostMeshCleanup = 1)
                                    .QuadMeshLayers = Sup(i).QuadMeshLayers
                                    .attrQuadCutAngle = Sup(i).QuadCutAngle
                                    .attrMinBetween = Sup(i).MinBetween
                                    .attrMaxAspect = Sup(i).MaxAspect
                                    .attrQuickCutNodes = Sup(i).QuickCutNodes
                                    .Put(-.ID)
                                End If
                            Loop While .Next
                        End With
                    Else
                        ' Visits index values idf, idf+inc, and so on up to idl. InIdx entries
                        ' with Gm = 0 have no geometry and are skipped.
                        For j As Integer = .idf To .idl Step .inc
                            If InIdx(j).Gm <> 0 Then
                                ' surfId is reused across entries and resized to exactly the
                                ' current count. Example: an entry with nfidxs = 3 and fidxs
                                ' {10,11,12} fills surfId(0..2). A later entry with nfidxs = 1
                                ' shrinks it back to one slot, so the loop below sees only its
                                ' fidx.
                                If Gm(InIdx(j).Gm).nfidxs <= 1 Then
                                    ReDim Preserve surfId(0)
                                    surfId(0) = Gm(InIdx(j).Gm).fidx
                                Else
                                    ReDim Preserve surfId(Gm(InIdx(j).Gm).nfidxs - 1)
                                    For k As Integer = 0 To Gm(InIdx(j).Gm).nfidxs - 1
                                        surfId(k) = Gm(InIdx(j).Gm).fidxs(k)
                                    Next
                                End If
                                For k As Integer = 0 To surfId.Length - 1
                                    With feSurface
                                        ' Sets the same attributes as the all-surfaces branch, so
                                        ' a change to one list must be made to both.
                                        If .Get(surfId(k)) = -1 Then
                                            .Suppressed = False
                                            .attrInitialized = True
                                            .attrTopology = Sup(i).ElemShape
                                            .attrMesher = Sup(i).Mesher
                                            .attrMidsideGeom = Sup(i).MidsideGeom
                                            .attrMidsideAngle = Sup(i).MidsideAngle
                                            .attrConnectEdgeNodeTol = Sup(i).ConnectEdgeNodeTol
                                            .attrSmoothLaplacian = Sup(i).SmoothLaplacian
                                            .attrSmoothIter = Sup(i).SmoothIter
                                            .attrSmoothTolerance = Sup(i).SmoothTolerance
                                            .attrOffsetFrom = Sup(i).OffsetFrom
                                            .attrOffset = Sup(i).Offset
                                            .attrMapPedLevel = (Sup(i).MapPedLevel = 1)
                                            .attrMapAngleDeviation = Sup(i).MapAngleDeviation
                                            .attrMapMinCornerAngle = Sup(i).MapMinCornerAngle
                                            .attrMapEqualOnly = (Sup(i).MapEqualOnly = 1)
                                            .attrMapSubdivisions = (Sup(i).MapSubdivisions = 1)
                                            .attrMapSplitQuads = (Sup(i).MapSplitQuads = 1)
                                            .attrMapAltTri = (Sup(i).MapAltTri = 1)
                                            .attrMapRightBias = (Sup(i).MapRightBias = 1)
                                            .attrPostMeshCleanup = (Sup(i).PostMeshCleanup = 1)
                                            .QuadMeshLayers = Sup(i).QuadMeshLayers
                                            .attrQuadCutAngle = Sup(i).QuadCutAngle
                                            .attrMinBetween = Sup(i).MinBetween
                                            .attrMaxAspect = Sup(i).MaxAspect
                                            .attrQuickCutNodes = Sup(i).QuickCutNodes
                                            .Put(-surfId(k))
                                        End If
                                    End With
                                Next
                            End If
                        Next
                    End If
                End With
            Next
            feSurface = Nothing
            Return ""
        Catch ex As Exception
            ' Any exception stops processing the remaining Sup rows. Surfaces already stored keep
            ' their new settings.
            Return "サーフェスのオートメッシュの設定中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace

        End Try
    End Function
    ''' <summary>
    ''' iType 641 takes element IDs from curves and 642 takes them from surfaces. realm gathers the
    ''' strings returned by the helper calls, and one reverse call covers every collected element.
    ''' </summary>
    Public Function FemapElementmReverse(ByVal iType As Integer, ByVal idx As Integer) As String
        Dim realm As String = ""
        Dim Elements(2) As Double
        Dim ElId() As Integer
        Dim feSet As Object = femap.feSet
        ' Clearing first keeps element IDs from earlier use of the set out of the reverse.
        feSet.clear()
        With Gm(idx)
            ' A single entity uses fidx, and its helper message becomes realm directly.
            If .nfidxs <= 1 Then
                Select Case iType
                    Case 641 'ハード点
                        realm = GetCurveElement(.fidx, ElId)
                    Case 642 '面
                        realm = GetSurfaceElement(.fidx, ElId)
                End Select
                ' Every ID the helper left in ElId is added to the set. Duplicates across several
                ' entities end up in one set.
                For j As Integer = 0 To ElId.Length - 1
                    feSet.add(ElId(j))
                Next
            Else
                For i As Integer = 0 To .nfidxs - 1
                    Select Case iType
                        Case 641 'ハード点
                            ' Messages from each entity are appended in fidxs order.
                            realm &= GetCurveElement(.fidxs(i), ElId)
                        Case 642 '面
                            realm &= GetSurfaceElement(.fidxs(i), ElId)
                    End Select
                    For j As Integer = 0 To ElId.Length - 1
                        feSet.add(ElId(j))
                    Next
                Next
            End If

            ' The single call acts on the whole set, so one failure affects all the gathered
            ' elements.
            rc = femap.feModifyElemReverse(feSet.id, 0, Elements)
            ' A zero result replaces any gathered helper messages with a single failure message.
            If rc = 0 Then
                realm = "リバース出来ませんでした。"
            End If
            feSet = Nothing
            Return realm
        End With
    End Function
    ''' <summary>
    ''' Returns an empty string on success, or a message with the exception text and stack trace.
    ''' The return codes of the FEMAP calls are stored in rc but not checked here.
    ''' </summary>
    Public Function FemapCheckModel() As String
        Try                            'Testしていないので注意！！！！！！
            '重複節点のマージ------------------------------------------------------------------
            Dim feSet As Object = femap.feSet
            Dim feNode As Object = femap.fenode
            feSet.clear()
            ' The set is filled with every node in the model.
            rc = feSet.AddAll(zDataType.FT_NODE)
            ' Opt.ErDou is passed with fixed flag values. Nodes are handled before elements, so
            ' elements that only become identical after node merging can be found by the element
            ' check.
            rc = femap.feCheckCoincidentNode2(feSet.id, Opt.ErDou, True, 0, 0, True, 2, False)
            '重複要素のマージ------------------------------------------------------------------
            Dim feElem As Object = femap.feelem
            ' The same set object is cleared and reused for every element.
            feSet.clear()
            rc = feSet.AddAll(zDataType.FT_ELEM)
            rc = femap.feCheckCoincidentElem(feSet.id, False, False, False, True, False, False)
            feSet = Nothing
            Return ""
        Catch ex As Exception
            Return "モデルの重複節点及び要素のマージ中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace

        End Try
    End Function
End Module
