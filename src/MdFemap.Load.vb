' Turns the load table Lo into Femap loads in two passes. The first pass checks each entry's iType
' and, only for 26 or 81–86, fetches the element connectivity once through GetElemNode. The second
' pass dispatches on the Type string to FemapLoadGrav, FemapLoadGeom or FemapLoadMesh. Loads that
' target nodes or elements find them either by coordinate lookup in the caller's x/y/z arrays or
' by a tolerant box test, then call FemapNodeCsysSet on the matched nodes. Every failure is
' returned as a message string, the first one stops all remaining loads, and an empty string means
' success.
Imports femap

Partial Module MdFemap

    '========================================================================================
    '   Femap Model Data
    '========================================================================================
    '   【 Loads 】
    '----------------------------------------------------------------------------------------
    Public Function FemapLoad(ByRef nNd As Integer, ByRef ndID() As Integer, ByRef Ndidx() As Integer, ByRef x() As Double, ByRef y() As Double, ByRef z() As Double) As String
        ' Any exception is turned into a returned message rather than thrown, so callers only need
        ' to test the string length.
        Try
            ' With no load entries there is nothing to create, and the empty string reports
            ' success.
            If num.Load = 0 Then Return ""
            Dim Msg As String = ""
            '----- 節点荷重
            Dim fNode As femap.Node = femap.feNode
            ' Receives the transformed point used for the coordinate lookup of FORN-style and
            ' FORP-style loads.
            Dim dX, dY, dZ As Double
            ' Receives each node's transformed position for the FORB-style box test.
            Dim bX, bY, bZ As Double
            ' nEl stays 0 until GetElemNode has run, which is how the first pass knows whether
            ' connectivity is already loaded.
            Dim nEl As Integer
            ' Filled by GetElemNode: PID(m) is passed on as the element ID, LID(m) selects which
            ' elements the box loads consider, and anch(k,m) is a node reference mapped through
            ' Ndidx into x/y/z.
            Dim PID(), SID(), TID(), LID() As Integer
            Dim anch(,) As Integer
            Dim EID(), cNd(), sNd(), LEID() As Integer
            Dim nSub As Integer
            Dim nID As Integer
            nEl = 0
            '
            For i As Integer = 1 To num.Load
                With Lo(i)
                    Select Case .iType
                        Case 26, 36, 46, 56, 66
                        Case 81 To 86
                        Case Else
                            Continue For
                    End Select
                    ' Entries with iType 36, 46, 56 or 66 get past the Select above but do not
                    ' trigger the fetch; only 26 and 81–86 do.
                    If .iType = 26 Or (.iType >= 81 And .iType <= 86) Then
                        ' The fetch runs at most once. If no entry triggers it, nEl stays 0, the
                        ' PREB and PB* loops find nothing, and those loads return their "no
                        ' elements" message.
                        If nEl = 0 Then
                            Msg = MdFemapModel.GetElemNode(nEl, PID, SID, TID, LID, LID, anch)
                            If Msg.Length Then Return Msg
                        End If
                    End If
                End With
            Next
            For i As Integer = 1 To num.Load
                ' nID is reset for every entry because it is both the match count from
                ' GetNodeCoord and the running counter of the FORB-style box collection.
                nID = 0
                With Lo(i)
                    Select Case .Type
                        Case "GRAV" : Msg = FemapLoadGrav(.Lid, .Title, .sc, .Loadx, .Loady, .Loadz)
                            If Msg.Length Then Return Msg
                        ' Pressure on the geometry listed in .p, with the components passed as
                        ' zero and the scale .sc passed unchanged.
                        Case "PRES" : Msg = FemapLoadGeom("P_SURFACE", .Lid, .Title, .sc, 0, 0, 0, .p.Length, .p)
                            If Msg.Length Then Return "荷重設定ID:" & .id & "でエラーが発生しました。入力データをチェックして下さい。" & vbLf & Msg
                        Case "PREB"
                            ' Collects the plate elements whose checked corner nodes all lie
                            ' inside the box from .x/.y/.z, and counts them in nPl.
                            Dim nPl As Integer = 0
                            For m As Integer = 0 To nEl - 1
                                Select Case LID(m)
                                    ' LID 2 or 3 checks the first two corner nodes and LID 4 or 5
                                    ' the first three. Elements with any other LID are skipped.
                                    Case 2, 3, 4, 5
                                        Select Case LID(m)
                                            Case 2, 3
                                                nID = 2
                                            Case 4, 5
                                                nID = 3
                                        End Select
                                        Dim notPressed As Boolean = True
                                        Dim ka As Integer
                                        ' A node must pass all three axis tests. The first failing
                                        ' axis marks the element as outside and ends the node loop
                                        ' early.
                                        For j As Integer = 0 To nID - 1
                                            ka = Ndidx(anch(j, m))
                                            ' The test accepts either order of the two bounds and
                                            ' widens both ends by Opt.ErDou. Example: bounds (10,
                                            ' 0), ErDou 0.001, x = 10.0005. The first clause fails
                                            ' (10.0005 ≤ 0.001 is false) but the second passes
                                            ' (10.0015 ≥ 0 and 10.0005 ≤ 10.001), so the node is
                                            ' inside.
                                            If (x(ka) + Opt.ErDou >= .x(0) AndAlso x(ka) <= .x(1) + Opt.ErDou) _
                                             Or (x(ka) + Opt.ErDou >= .x(1) AndAlso x(ka) <= .x(0) + Opt.ErDou) Then
                                            Else
                                                notPressed = False
                                                Exit For
                                            End If
                                            If (y(ka) + Opt.ErDou >= .y(0) AndAlso y(ka) <= .y(1) + Opt.ErDou) _
                                             Or (y(ka) + Opt.ErDou >= .y(1) AndAlso y(ka) <= .y(0) + Opt.ErDou) Then
                                            Else
                                                notPressed = False
                                                Exit For
                                            End If
                                            If (z(ka) + Opt.ErDou >= .z(0) AndAlso z(ka) <= .z(1) + Opt.ErDou) _
                                             Or (z(ka) + Opt.ErDou >= .z(1) AndAlso z(ka) <= .z(0) + Opt.ErDou) Then
                                            Else
                                                notPressed = False
                                                Exit For
                                            End If
                                        Next
                                        If notPressed = True Then
                                            ' Each ReDim sets the upper bound to the new index, so
                                            ' after the loop EID holds exactly nPl IDs, even if it
                                            ' held more from an earlier entry.
                                            ReDim Preserve EID(nPl)
                                            EID(nPl) = PID(m)
                                            nPl += 1
                                        End If
                                End Select
                            Next

                            ' An empty selection is treated as an input error and aborts every
                            ' remaining load.
                            If nPl = 0 Then Return "静荷重ID:" & .id & "の範囲に要素はありませんでした。"
                            Msg = FemapLoadMesh("P_PLATE", .Lid, .Title, .sc, 0, 0, 0, EID)
                            If Msg.Length Then Return Msg
                        ' Point loads given by coordinates: each listed point is looked up as a
                        ' mesh node and gets its own load call, so one entry can create several
                        ' Femap loads under the same .Lid.
                        Case "FORN", "MOMN", "DISN", "ROTN"
                            For j As Integer = 0 To .x.Length - 1
                                ' The input point passes through FemapMoveRotate with .cp before
                                ' the lookup, so matching runs on dX/dY/dZ rather than on the raw
                                ' input.
                                FemapMoveRotate(.cp, 0, .x(j), .y(j), .z(j), dX, dY, dZ)
                                Msg = MdFemapModel.GetNodeCoord(nNd, ndID, x, y, z, dX, dY, dZ, nID, EID)
                                If Msg.Length Then Return Msg
                                ' nID = 0 after the lookup means no node was found at that point,
                                ' and the whole run stops with the coordinates in the message.
                                If nID = 0 Then Return "静荷重ID:" & .id & "のX座標:" & .x(j) & " Y座標:" & .y(j) & " Z座標:" & .z(j) & " の節点はありませんでした。"
                                Select Case .Type
                                    Case "FORN" : Msg = FemapLoadMesh("F_NODE", .Lid, .Title, .sc, .Loadx, .Loady, .Loadz, EID)
                                    Case "MOMN" : Msg = FemapLoadMesh("M_NODE", .Lid, .Title, .sc, .Loadx, .Loady, .Loadz, EID)
                                    Case "DISN" : Msg = FemapLoadMesh("D_NODE", .Lid, .Title, .sc, .Loadx, .Loady, .Loadz, EID)
                                    Case "ROTN" : Msg = FemapLoadMesh("R_NODE", .Lid, .Title, .sc, .Loadx, .Loady, .Loadz, EID)
                                End Select
                                If Msg.Length Then Return Msg
                                ' Applied after each successful load call, using .cp and .cd, to
                                ' every node ID that GetNodeCoord placed in EID.
                                FemapNodeCsysSet(fNode, .cp, .cd, EID.Length, EID)
                            Next
                        Case "FORP", "MOMP", "DISP", "ROTP"
                            For j As Integer = 0 To .p.Length - 1
                                ' The point IDs in .p go through InIdx into the Po table, and
                                ' FemapMoveRotate is called with 0 for both of its first two
                                ' arguments.
                                FemapMoveRotate(0, 0, Po(InIdx(.p(j)).Po).x, Po(InIdx(.p(j)).Po).y, Po(InIdx(.p(j)).Po).z, dX, dY, dZ)
                                Msg = MdFemapModel.GetNodeCoord(nNd, ndID, x, y, z, dX, dY, dZ, nID, EID)
                                If Msg.Length Then Return Msg
                                If nID = 0 Then Return "静荷重ID:" & .id & "のポイントID:" & .p(j) & " の節点はありませんでした。"
                                Select Case .Type
                                    Case "FORP" : Msg = FemapLoadMesh("F_NODE", .Lid, .Title, .sc, .Loadx, .Loady, .Loadz, EID)
                                    Case "MOMP" : Msg = FemapLoadMesh("M_NODE", .Lid, .Title, .sc, .Loadx, .Loady, .Loadz, EID)
                                    Case "DISP" : Msg = FemapLoadMesh("D_NODE", .Lid, .Title, .sc, .Loadx, .Loady, .Loadz, EID)
                                    Case "ROTP" : Msg = FemapLoadMesh("R_NODE", .Lid, .Title, .sc, .Loadx, .Loady, .Loadz, EID)
                                End Select
                                If Msg.Length Then Return Msg
                                FemapNodeCsysSet(fNode, .cp, .cd, EID.Length, EID)
                            Next
                        Case "FORC", "MOMC", "DISC", "ROTC"
                            For j As Integer = 0 To .p.Length - 1
                                ' The coordinate-system step for curve nodes runs only when .cd is
                                ' nonzero. The load itself is created below for all curves in one
                                ' call.
                                If .cd <> 0 Then
                                    nSub = 0
                                    Msg = MdFemapModel.GetCurveNode(Gm(InIdx(.p(j)).Gm).fidx, nSub, cNd)
                                    If Msg.Length Then Return Msg
                                    FemapNodeCsysSet(fNode, .cp, .cd, nSub, cNd)
                                End If
                            Next
                            Select Case .Type
                                ' The scale is folded into the components and 1 is passed as the
                                ' scale, unlike the mesh calls that pass .sc separately. For
                                ' example, Loadx 2 with sc 1.5 is sent as 3 with scale 1.
                                Case "FORC" : Msg = FemapLoadGeom("F_CURVE", .Lid, .Title, 1, .Loadx * .sc, .Loady * .sc, .Loadz * .sc, .p.Length, .p)
                                Case "MOMC" : Msg = FemapLoadGeom("M_CURVE", .Lid, .Title, 1, .Loadx * .sc, .Loady * .sc, .Loadz * .sc, .p.Length, .p)
                                Case "DISC" : Msg = FemapLoadGeom("D_CURVE", .Lid, .Title, 1, .Loadx * .sc, .Loady * .sc, .Loadz * .sc, .p.Length, .p)
                                Case "ROTC" : Msg = FemapLoadGeom("R_CURVE", .Lid, .Title, 1, .Loadx * .sc, .Loady * .sc, .Loadz * .sc, .p.Length, .p)
                            End Select
                            ' Geometry failures are wrapped with the load-setting ID so the user
                            ' can locate the bad input.
                            If Msg.Length Then Return "荷重設定ID:" & .id & "でエラーが発生しました。入力データをチェックして下さい。" & vbLf & Msg
                        Case "FORS", "MOMS", "DISS", "ROTS"
                            For j As Integer = 0 To .p.Length - 1
                                ' Same pattern as the curve loads, using the nodes of each listed
                                ' surface.
                                If .cd <> 0 Then
                                    nSub = 0
                                    Msg = MdFemapModel.GetSurfaceNode(Gm(InIdx(.p(j)).Gm).fidx, nSub, sNd)
                                    If Msg.Length Then Return Msg
                                    FemapNodeCsysSet(fNode, .cp, .cd, nSub, sNd)
                                End If
                            Next
                            Select Case .Type
                                Case "FORS" : Msg = FemapLoadGeom("F_SURFACE", .Lid, .Title, 1, .Loadx * .sc, .Loady * .sc, .Loadz * .sc, .p.Length, .p)
                                Case "MOMS" : Msg = FemapLoadGeom("M_SURFACE", .Lid, .Title, 1, .Loadx * .sc, .Loady * .sc, .Loadz * .sc, .p.Length, .p)
                                Case "DISS" : Msg = FemapLoadGeom("D_SURFACE", .Lid, .Title, 1, .Loadx * .sc, .Loady * .sc, .Loadz * .sc, .p.Length, .p)
                                Case "ROTS" : Msg = FemapLoadGeom("R_SURFACE", .Lid, .Title, 1, .Loadx * .sc, .Loady * .sc, .Loadz * .sc, .p.Length, .p)
                            End Select
                            If Msg.Length Then Return "荷重設定ID:" & .id & "でエラーが発生しました。入力データをチェックして下さい。" & vbLf & Msg
                        Case "FORB", "MOMB", "DISB", "ROTB"
                            Dim m As Object
                            m = femap.feNode
                            ' Every model node is moved into the |.cp| frame and tested against
                            ' the box. Unlike the element checks, all three axes run here without
                            ' an early exit.
                            For j As Integer = 0 To nNd - 1
                                Dim notPressed As Boolean = True
                                FemapMoveRotate(0, Math.Abs(.cp), x(j), y(j), z(j), bX, bY, bZ)
                                If (bX + Opt.ErDou >= .x(0) AndAlso bX <= .x(1) + Opt.ErDou) _
                                 Or (bX + Opt.ErDou >= .x(1) AndAlso bX <= .x(0) + Opt.ErDou) Then
                                Else
                                    notPressed = False
                                End If
                                If (bY + Opt.ErDou >= .y(0) AndAlso bY <= .y(1) + Opt.ErDou) _
                                 Or (bY + Opt.ErDou >= .y(1) AndAlso bY <= .y(0) + Opt.ErDou) Then
                                Else
                                    notPressed = False
                                End If
                                If (bZ + Opt.ErDou >= .z(0) AndAlso bZ <= .z(1) + Opt.ErDou) _
                                 Or (bZ + Opt.ErDou >= .z(1) AndAlso bZ <= .z(0) + Opt.ErDou) Then
                                Else
                                    notPressed = False
                                End If
                                If notPressed = True Then
                                    ' nID starts at 0 for this entry, so EID ends up sized exactly
                                    ' to the number of nodes found.
                                    ReDim Preserve EID(nID)
                                    EID(nID) = ndID(j)
                                    nID += 1
                                End If
                            Next

                            ' An empty box aborts the run in the same way as an empty element
                            ' selection.
                            If nID = 0 Then Return "静荷重ID:" & .id & "の範囲に節点はありませんでした。"
                            Select Case .Type
                                Case "FORB" : Msg = FemapLoadMesh("F_NODE", .Lid, .Title, .sc, .Loadx, .Loady, .Loadz, EID)
                                Case "MOMB" : Msg = FemapLoadMesh("M_NODE", .Lid, .Title, .sc, .Loadx, .Loady, .Loadz, EID)
                                Case "DISB" : Msg = FemapLoadMesh("D_NODE", .Lid, .Title, .sc, .Loadx, .Loady, .Loadz, EID)
                                Case "ROTB" : Msg = FemapLoadMesh("R_NODE", .Lid, .Title, .sc, .Loadx, .Loady, .Loadz, EID)
                            End Select
                            If Msg.Length Then Return Msg
                            ' The output coordinate system is applied to all collected nodes in
                            ' one call after the load is created.
                            FemapNodeCsysSet(fNode, .cp, .cd, EID.Length, EID)
                        Case "PCFX", "PCFY", "PCFZ", "PCXE", "PCYE", "PCZE"
                            ' EID is reused here to hold each listed curve's fidx. The elements on
                            ' each curve are fetched into LEID and loaded with one call per curve.
                            ReDim Preserve EID(.p.Length - 1)
                            For j As Integer = 0 To .p.Length - 1
                                EID(j) = Gm(InIdx(.p(j)).Gm).fidx
                                Msg = MdFemapModel.GetCurveElement(EID(j), LEID)
                                If Msg.Length Then
                                    Msg = "静荷重ID:" & .id & "、カーブID:" & .p(j) & "の荷重データ作成でエラーが発生しました。" & vbLf & Msg
                                    Return Msg
                                End If
                                ' Substring(2, 2) takes the third and fourth characters of the
                                ' type, so "PCFX" becomes "P_LINE_FX" and "PCXE" becomes
                                ' "P_LINE_XE". The Z component is always passed as 0.
                                Msg = FemapLoadMesh("P_LINE_" & .Type.Substring(2, 2), .Lid, .Title, .sc, .Loadx, .Loady, 0, LEID)
                                If Msg.Length Then Return Msg
                            Next
                        Case "PBFX", "PBFY", "PBFZ", "PBXE", "PBYE", "PBZE"
                            ' Same box test as PREB, but it considers only elements with LID 0 and
                            ' checks exactly two end nodes.
                            Dim ele As Integer = 0
                            For j As Integer = 0 To nEl - 1
                                Select Case LID(j)
                                    Case 0
                                        Dim notPressed As Boolean = True
                                        Dim ka As Integer
                                        For k As Integer = 0 To 1
                                            ka = Ndidx(anch(k, j))
                                            If (x(ka) + Opt.ErDou >= .x(0) AndAlso x(ka) <= .x(1) + Opt.ErDou) _
                                             Or (x(ka) + Opt.ErDou >= .x(1) AndAlso x(ka) <= .x(0) + Opt.ErDou) Then
                                            Else
                                                notPressed = False
                                                Exit For
                                            End If
                                            If (y(ka) + Opt.ErDou >= .y(0) AndAlso y(ka) <= .y(1) + Opt.ErDou) _
                                             Or (y(ka) + Opt.ErDou >= .y(1) AndAlso y(ka) <= .y(0) + Opt.ErDou) Then
                                            Else
                                                notPressed = False
                                                Exit For
                                            End If
                                            If (z(ka) + Opt.ErDou >= .z(0) AndAlso z(ka) <= .z(1) + Opt.ErDou) _
                                             Or (z(ka) + Opt.ErDou >= .z(1) AndAlso z(ka) <= .z(0) + Opt.ErDou) Then
                                            Else
                                                notPressed = False
                                                Exit For
                                            End If
                                        Next
                                        If notPressed = True Then
                                            ReDim Preserve EID(ele)
                                            EID(ele) = PID(j)
                                            ele += 1
                                        End If
                                End Select
                            Next

                            ' ele counts the matches, so an empty box stops the run before any
                            ' line load is made.
                            If ele = 0 Then Return "静荷重ID:" & .id & "の範囲に要素はありませんでした。"
                            ' The load name is built the same way as for the curve case, so "PBFY"
                            ' becomes "P_LINE_FY", applied to every matched element in one call.
                            Msg = FemapLoadMesh("P_LINE_" & .Type.Substring(2, 2), .Lid, .Title, .sc, .Loadx, .Loady, 0, EID)
                            If Msg.Length Then Return Msg
                    End Select
                End With
            Next
            ' Releases the shared node object once all entries have been processed successfully.
            fNode = Nothing
        Catch ex As System.Exception
            ' Joins the message and the stack trace into the returned text, since no exception
            ' reaches the caller.
            Return "静荷重条件の作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
        ' Reached only when every entry has been created without error.
        Return ""
    End Function


End Module
