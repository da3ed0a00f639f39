' Builds FEMAP mass elements and rigid elements from the module's Ms and Rb input tables, using
' late-bound FEMAP objects, which Option Strict Off allows. Both functions look up existing nodes
' by coordinates, by point, or by curve or surface through GetNodeCoord, GetCurveNode and
' GetSurfaceNode, so those nodes must exist in the nNd/ndID/x/y/z arrays or in the model before
' either function is called. Each function returns an empty string on success. On the first
' failure it returns a Japanese message and stops the loop, so entities already created for
' earlier records stay in the model. After creating elements, both functions pass the nodes they
' used to FemapNodeCsysSet with the record's cp and cd.
Option Strict Off
Option Explicit On
Partial Module MdFemap
    ''' <summary>
    ''' Stores one property per Ms record from 1 to num.Mass, and adds one mass element when a node
    ''' is found. The node arrays are only read here and passed through to GetNodeCoord.
    ''' </summary>
    Public Function FemapMass(ByRef nNd As Integer, ByRef ndID() As Integer, ByRef x() As Double,
                           ByRef y() As Double, ByRef z() As Double) As String
        Dim strMsg As String = ""
        Dim xx, yy, zz As Double
        Dim nd1 As Integer
        Dim nds() As Integer

        Try
            ' With no mass records, nothing in the model is touched and an empty string (success)
            ' is returned.
            If num.Mass = 0 Then Return ""
            Dim fPoint As Object
            Dim fProp As Object
            Dim fElm As Object
            Dim fNode As Object
            ' Handles are taken once from the femap object and reused for every record. Each put
            ' writes the current field values under the ID that nextemptyid returned.
            fPoint = CObj(femap).fePoint
            fProp = CObj(femap).feProp
            fElm = CObj(femap).feelem
            fNode = CObj(femap).fenode

            Dim prop_id, elm_id As Integer
            prop_id = 0
            elm_id = 0
            For i = 1 To num.Mass
                With Ms(i)
                    ' nd1 is reset for each record so that a node found for the previous record
                    ' cannot make the element block below run.
                    nd1 = 0
                    ' Define a property.
                    fProp.Type = 27
                    fProp.color = GetColor(num.Mass, i)
                    ' Slots 7 to 10 take the mass value and the three offsets. Slots 11 and 12
                    ' copy slot 7, so all three hold the same mass value.
                    fProp.pval(7) = .Mass
                    fProp.pval(8) = .Offx
                    fProp.pval(9) = .Offy
                    fProp.pval(10) = .Offz
                    fProp.pval(11) = fProp.pval(7)
                    fProp.pval(12) = fProp.pval(7)
                    ' The property is stored before any node lookup. A record whose node is not
                    ' found, or whose iType is neither 1 nor 2, still leaves its property in the
                    ' model.
                    prop_id = fProp.nextemptyid()
                    rc = fProp.put(prop_id)

                    Select Case .iType
                        Case 1
                            ' Coordinates given in csys .cp are converted into xx, yy, zz before
                            ' the search. GetNodeCoord reports through nd1 and nds, and zero in
                            ' nd1 means no node was found at those coordinates.
                            FemapMoveRotate(.cp, 0, .x, .y, .z, xx, yy, zz)
                            strMsg = GetNodeCoord(nNd, ndID, x, y, z, xx, yy, zz, nd1, nds)
                            ' A non-empty message from the lookup is passed up unchanged.
                            If strMsg.Length <> 0 Then
                                Return strMsg
                            End If
                            If nd1 = 0 Then
                                Return "節点質量データID:" & Ms(i).id & "で指定された座標値に節点が見つかりません。"
                            End If
                        Case 2
                            ' The point ID is resolved through InIdx to a Po entry, and a zero
                            ' fidx there is treated as the point not existing. The point's stored
                            ' x, y, z are then searched as they are, without the FemapMoveRotate
                            ' step used for iType 1.
                            If Po(InIdx(.p).Po).fidx = 0 Then Return "節点質量データで指定されたポイントID:" & .p & "が見つかりません。"
                            strMsg = GetNodeCoord(nNd, ndID, x, y, z, Po(InIdx(.p).Po).x, Po(InIdx(.p).Po).y, Po(InIdx(.p).Po).z, nd1, nds)
                            If strMsg.Length <> 0 Then
                                Return strMsg
                            End If
                            If nd1 = 0 Then
                                Return "節点質量データID:" & Ms(i).id & "で指定されたポイントID:" & .p & "で作成された節点が見つかりません。"
                            End If
                    End Select

                    ' Create Mass Elements
                    If nd1 <> 0 Then
                        ' Only the first matching node, nds(0), receives the mass element, which
                        ' is tied to the property just stored.
                        fElm.Type = 27
                        fElm.topology = 9
                        fElm.node(0) = nds(0)
                        fElm.propID = prop_id
                        elm_id = fElm.nextemptyid()
                        rc = fElm.put(elm_id)

                        ' The same node list then goes to FemapNodeCsysSet with the record's cp
                        ' and cd.
                        Call FemapNodeCsysSet(fNode, .cp, .cd, nd1, nds)

                    End If

                End With
            Next
            fPoint = Nothing
            fProp = Nothing
            fElm = Nothing
            fNode = Nothing
            Return ""
        Catch ex As Exception
            ' Any exception is turned into a message with its text and stack trace instead of
            ' propagating, so callers must check the returned string.
            Return "節点質量の作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function
    ''' <summary>
    ''' Collects main and dependent nodes for each Rb record whose Type is 1, 2 or 3, and hands
    ''' every set to FemapRigidNode along with Type, comp1, comp2, Factor and InIdx(i).Rb. MainType
    ''' chooses the source of the nodes: coordinates (1), points (2), or matching node sets on
    ''' curves (3) or surfaces (4).
    ''' </summary>
    Public Function FemapRigid1(ByRef nRbe As Integer, ByRef nNd As Integer, ByRef ndID() As Integer, ByRef x() As Double,
                             ByRef y() As Double, ByRef z() As Double) As String
        Dim strMsg As String = ""
        Dim iSe As Integer
        Dim xx, yy, zz As Double
        Dim nd, nd1, nd2 As Integer
        Dim nds(), ndx(), ndp(), ndm() As Integer
        Dim nsv As Integer
        Try
            If num.Rigid = 0 Then Return ""

            Dim fNode As Object
            fNode = CObj(femap).fenode

            Dim ndx0 As Integer

            iSe = 0

            For i = 1 To num.Rigid
                ' nd and nsv restart for each record. Because nsv starts at 0, the first ReDim
                ' Preserve below shrinks ndm to one slot, so dependents from the previous record
                ' never carry into this one.
                nd = 0
                nsv = 0
                With Rb(i)
                    ' Records with any other Type, or with a MainType outside 1 to 4, are skipped
                    ' without a message.
                    If .Type = 1 Or .Type = 2 Or .Type = 3 Then
                        Select Case .MainType
                            Case 1, 2
                                Select Case .MainType
                                    Case 1 ' Node
                                        ' Main and dependent coordinates are all converted from
                                        ' the record's csys .cp before searching, and only the
                                        ' first matching node of each lookup is kept.
                                        Call FemapMoveRotate(.cp, 0, .MainX, .MainY, .MainZ, xx, yy, zz)
                                        strMsg = GetNodeCoord(nNd, ndID, x, y, z, xx, yy, zz, nd, nds)
                                        If strMsg.Length <> 0 Then
                                            Return "剛体要素で" & strMsg
                                        ElseIf nd = 0 Then
                                            Return "剛体要素ID:" & .id & "のメイン節点の座標値をチェックして下さい。" & vbLf _
                                                    & "指定した座標値の節点はありませんでした。"
                                        End If
                                        ndx0 = nds(0)

                                        For k = 0 To .x.Length - 1 ' Nodes
                                            nd1 = 0
                                            Call FemapMoveRotate(.cp, 0, .x(k), .y(k), .z(k), xx, yy, zz)
                                            strMsg = GetNodeCoord(nNd, ndID, x, y, z, xx, yy, zz, nd1, ndx)
                                            If strMsg.Length <> 0 Then
                                                Return "剛体要素で" & strMsg
                                            ElseIf nd1 = 0 Then
                                                Return "剛体要素ID:" & .id & "の従属節点の" & k + 1 & "番目の座標値をチェックして下さい。" _
                                                & vbLf & "指定した座標値の節点はありませんでした。"
                                            End If

                                            ' ndm grows by one slot per dependent. After three
                                            ' dependent coordinates, nsv is 3 and ndm holds ndx(0)
                                            ' of each, in input order.
                                            ReDim Preserve ndm(nsv)
                                            ndm(nsv) = ndx(0)

                                            nsv = nsv + 1
                                        Next
                                        ' If .x is empty, nsv stays 0 and the record is rejected
                                        ' here, as it is when the main node ID is zero.
                                        If ndx0 = 0 Or nsv < 1 Then Return "剛体要素ID:" & .id & "にはメイン節点と従属の節点座標値を入力して下さい。"

                                        strMsg = FemapRigidNode(nRbe, .Type, InIdx(i).Rb, .comp1, .comp2, .Factor, ndx0, nsv, ndm)
                                        If strMsg.Length <> 0 Then Return strMsg

                                    Case 2 ' Point
                                        nd1 = 0
                                        ' The main point is found through InIdx(.MainId).Po and
                                        ' converted from the point's own cp, not from the record's
                                        ' cp.
                                        iSe = InIdx(.MainId).Po
                                        FemapMoveRotate(Po(iSe).cp, 0, Po(iSe).x, Po(iSe).y, Po(iSe).z, xx, yy, zz)
                                        strMsg = GetNodeCoord(nNd, ndID, x, y, z, xx, yy, zz, nd, nds)
                                        If strMsg.Length <> 0 Then
                                            Return "剛体要素で" & strMsg
                                        ElseIf nd = 0 Then
                                            Return "剛体要素ID:" & .id & "のメインポイントをチェックして下さい。" & vbLf _
                                                    & "指定したポイントに" & .MainId & "節点はありませんでした。"
                                        End If
                                        ndx0 = nds(0)

                                        ' Dependents come from the point IDs in .Subp, and each is
                                        ' converted from its own point's cp before the node
                                        ' search.
                                        For k = 0 To .Subp.Length - 1
                                            nd2 = 0
                                            iSe = InIdx(.Subp(k)).Po
                                            FemapMoveRotate(Po(iSe).cp, 0, Po(iSe).x, Po(iSe).y, Po(iSe).z, xx, yy, zz)
                                            strMsg = GetNodeCoord(nNd, ndID, x, y, z, xx, yy, zz, nd2, ndp)
                                            If strMsg.Length <> 0 Then
                                                Return "剛体要素で" & strMsg
                                            ElseIf nd2 = 0 Then
                                                Return "剛体要素ID:" & .id & "の従属ポイントの" & k + 1 & "番目をチェックして下さい。" _
                                                & vbLf & "指定したポイントに節点はありませんでした。"
                                            End If

                                            ReDim Preserve ndm(nsv)
                                            ndm(nsv) = ndp(0)

                                            nsv = nsv + 1
                                        Next
                                        strMsg = FemapRigidNode(nRbe, .Type, InIdx(i).Rb, .comp1, .comp2, .Factor, ndx0, nsv, ndm)
                                        If strMsg.Length <> 0 Then Return strMsg

                                End Select
                                ' Both branches reach this point. nd and nds describe the main
                                ' lookup, and nsv and ndm describe the collected dependents.
                                Call FemapNodeCsysSet(fNode, .cp, .cd, nd, nds)
                                Call FemapNodeCsysSet(fNode, .cp, .cd, nsv, ndm)

                            Case 3, 4
                                ' For curves and surfaces, .Subp lists the dependent geometry IDs.
                                ' Each main node gets one FemapRigidNode call that ties it to the
                                ' nearest node on every dependent geometry.
                                Dim crv() As Integer = .Subp
                                Dim nodes0 As Integer = 0
                                Dim crvN(,) As Integer
                                Dim ndA() As Integer

                                Select Case .MainType
                                    Case 3
                                        iSe = Gm(InIdx(.MainId).Gm).fidx
                                        strMsg = GetCurveNode(iSe, nd, nds)
                                        If strMsg.Length <> 0 Then
                                            Return "剛体要素で" & strMsg
                                        ElseIf nd = 0 Then
                                            Return "剛体要素のカーブ(ラインを含む)ID:" & .MainId.ToString & "に節点がありません。"
                                        End If
                                    Case 4
                                        iSe = Gm(InIdx(.MainId).Gm).fidx
                                        strMsg = GetSurfaceNode(iSe, nd, nds)
                                        If strMsg.Length <> 0 Then
                                            Return "剛体要素で" & strMsg
                                        ElseIf nd = 0 Then
                                            Return "剛体要素のサーフェイスID:" & .MainId.ToString & "に節点がありません。"
                                        End If
                                End Select

                                ' crvN has one row per dependent geometry and one column per
                                ' main-geometry node. Example: a main curve with 5 nodes and two
                                ' dependent curves gives a 2 by 5 table.
                                ReDim crvN(crv.Length - 1, nd - 1)

                                For j = 0 To crv.Length - 1 ' カーブ(ライン、エッジの場合は要注意)
                                    Select Case .MainType
                                        Case 3
                                            iSe = Gm(InIdx(crv(j)).Gm).fidx
                                            strMsg = GetCurveNode(iSe, nodes0, ndA)
                                            If strMsg.Length <> 0 Then
                                                Return "剛体要素で" & strMsg
                                            ElseIf nodes0 = 0 Then
                                                Return "剛体要素のカーブ(ラインを含む)ID:" & crv(j).ToString & "に節点がありません。"
                                            ElseIf nodes0 <> nd Then
                                                Return "剛体要素のカーブ(ラインを含む)ID:" & .MainId.ToString & "とID:" & crv(j).ToString & "の節点数が異なります。"
                                            End If
                                        Case 4
                                            iSe = Gm(InIdx(crv(j)).Gm).fidx
                                            strMsg = GetSurfaceNode(iSe, nodes0, ndA)
                                            If strMsg.Length <> 0 Then
                                                Return "剛体要素で" & strMsg
                                            ElseIf nodes0 = 0 Then
                                                Return "剛体要素のサーフェイスID:" & crv(j).ToString & "に節点がありません。"
                                            ElseIf nodes0 <> nd Then
                                                Return "剛体要素のサーフェイスID:" & .MainId.ToString & "とID:" & crv(j).ToString & "の節点数が異なります。"
                                            End If
                                    End Select

                                    For k = 0 To nd - 1
                                        crvN(j, k) = ndA(k)
                                    Next
                                Next
                                ' The order that GetCurveNode or GetSurfaceNode returns does not
                                ' need to agree between geometries, because nodes are paired by
                                ' distance, not by index.
                                For k = 0 To nd - 1 '従属節点
                                    Dim ndm2(crv.Length - 1) As Integer
                                    Dim xm, ym, zm As Double

                                    fNode.Get(nds(k))
                                    xm = fNode.x
                                    ym = fNode.y
                                    zm = fNode.z

                                    For m = 0 To crv.Length - 1

                                        Dim dmin As Double

                                        ' This start value only has to exceed every real distance,
                                        ' so that the first candidate replaces it.
                                        dmin = 1000000000
                                        Dim minNode As Integer

                                        For kk = 0 To nd - 1
                                            fNode.Get(crvN(m, kk))
                                            ' Euclidean distance between the main node and the
                                            ' candidate. Only a strictly smaller value replaces
                                            ' the current best, so on a tie the earlier node in
                                            ' the row is kept.
                                            If dmin > Math.Sqrt(Math.Abs(xm - fNode.x) ^ 2 + _
                                                          Math.Abs(ym - fNode.y) ^ 2 + _
                                                          Math.Abs(zm - fNode.z) ^ 2) Then
                                                minNode = crvN(m, kk)
                                                dmin = Math.Sqrt(Math.Abs(xm - fNode.x) ^ 2 + _
                                                            Math.Abs(ym - fNode.y) ^ 2 + _
                                                            Math.Abs(zm - fNode.z) ^ 2)
                                            End If
                                        Next

                                        ' The nearest node must be strictly closer than Opt.ErRbe.
                                        ' With ErRbe 0.01, a gap of 0.004 is accepted, while a gap
                                        ' of 0.01 ends the whole call with a message giving both
                                        ' node IDs and the distance.
                                        If dmin >= Opt.ErRbe Then
                                            Select Case .MainType
                                                Case 3
                                                    Return "剛体要素のカーブ(ラインを含む)ID:" & .MainId.ToString & "とID:" & crv(m).ToString _
                                                        & "の節点が" & Opt.ErRbe.ToString & "以上離れています。" & vbLf _
                                                         & "一番近い節点は" & nds(k) & "と" & minNode & "で距離は" & Format(dmin, "0.0##") & "です。" _
                                                         & "オプションの剛体要素の距離を見直してください。"
                                                Case 4
                                                    Return "剛体要素のサーフェイスID:" & .MainId.ToString & "とID:" & crv(m).ToString _
                                                        & "の節点が" & Opt.ErRbe.ToString & "以上離れています。" & vbLf _
                                                         & "一番近い節点は" & nds(k) & "と" & minNode & "で距離は" & Format(dmin, "0.0##") & "です。" _
                                                         & "オプションの剛体要素の距離を見直してください。"
                                            End Select
                                        End If
                                        ' ndm2 is rebuilt for each main node, so slot m names the
                                        ' chosen node on dependent geometry m.
                                        ndm2(m) = minNode
                                    Next

                                    ' FemapRigidNode is called once per main node. In the 5-node
                                    ' example it runs five times, each with main node nds(k) and
                                    ' two dependents.
                                    strMsg = FemapRigidNode(nRbe, .Type, InIdx(i).Rb, .comp1, .comp2, .Factor, nds(k), crv.Length, ndm2)
                                    If strMsg.Length <> 0 Then Return strMsg

                                    ' The csys update runs inside the per-node loop, passing the
                                    ' full main list each time together with the current ndm2.
                                    Call FemapNodeCsysSet(fNode, .cp, .cd, nd, nds)
                                    Call FemapNodeCsysSet(fNode, .cp, .cd, crv.Length, ndm2)
                                Next
                        End Select
                    End If
                End With
            Next
            fNode = Nothing
            Return ""
        Catch ex As Exception
            ' As in FemapMass, failures reach the caller only as the returned string, which holds
            ' the exception text and stack trace.
            Return "剛体要素(同じ入力タイプ)の作成中に予期しないエラーが発生しました。" & vbLf & _
                    ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
