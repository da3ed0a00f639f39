Imports BELVOZA.MdFemapModel
Imports BELVOZA.MdMain

Partial Module MdFemap
    '境界条件の作成
    Public Function FemapBoundary(ByRef nNd As Integer, ByRef ndID() As Integer, ByRef x() As Double, ByRef y() As Double, ByRef z() As Double) As String
        ' Walks Bc from 1 to num.Boundary. For each entry it writes a constraint set and a
        ' definition under .sid, then either node records (types -3 to -1, 1 and 2) or curve and
        ' surface records (types 3 and 4), each carrying the DOF flags spelled by the digits of
        ' .comp. Afterwards it writes records with every flag clear for the nodes named by MPC
        ' entries of the current Main.Mid. The node arrays nNd, ndID, x, y and z are only passed
        ' on to the lookup helpers. The result is an empty string on success; any failure returns
        ' a message at once and leaves records already written in place.
        Try
            '境界条件がない場合
            If num.Boundary = 0 AndAlso num.Mpc <> 0 Then
                ' With boundaries absent but MPCs present, this return comes before the all-clear
                ' MPC node records at the end are written. With both counts zero the code falls
                ' through, both loops run zero times and the result is still an empty string.
                Return ""
            End If

            'データの設定
            Dim nX1, nY1, nZ1 As Double
            ' Handed to FemapNodeCsysSet for node boundaries and for geometry boundaries that
            ' carry a non-zero .cd.
            Dim ObjFeNode = femap.fenode
            Dim temp As String = ""
            ' Shared by all boundaries. nCpd is reset to 0 for each one, and GetPlaneNode or ReDim
            ' Preserve sets the contents, so only entries 0 to nCpd - 1 belong to the boundary
            ' being processed.
            Dim nCp() As Integer
            Dim nCd As Integer = 0
            Dim nCpd As Integer
            ' The four API objects are created once and reused for every boundary, so a property
            ' not assigned again, such as a title or setID, still holds the value from the
            ' previous Put.
            Dim fef_BCSet As femap.BCSet = femap.feBCSet
            Dim fef_BCDefinition As femap.BCDefinition = femap.feBCDefinition
            Dim fef_NodeBC As femap.BCNode = femap.feBCNode
            Dim fef_GeomBC As femap.BCGeom = femap.feBCGeom
            '境界条件数ループ
            For n1 As Integer = 1 To num.Boundary
                With Bc(n1)
                    Dim nodeBC As femap.Node = femap.feNode
                    ' Boundaries sharing one .sid write the same set and definition IDs, so their
                    ' constraints collect in one set.
                    fef_BCSet.title = "NASTRAN SPC " & .sid.ToString
                    fef_BCSet.Put(.sid)

                    'データセットを設定
                    Select Case .iType
                        Case -1, -2, -3, 0, 1, 2
                            fef_BCDefinition.title = "Pinned On Nodes"
                            fef_BCDefinition.OnType = 7 'ポイント
                            fef_BCDefinition.dataType = 18
                        Case 3
                            fef_BCDefinition.title = "Pinned On Curve"
                            fef_BCDefinition.OnType = 4 'カーブ
                            fef_BCDefinition.dataType = 19
                        Case 4
                            fef_BCDefinition.title = "Pinned On Boundary Surface"
                            fef_BCDefinition.OnType = 5 'サーフェス
                            fef_BCDefinition.dataType = 19
                    End Select
                    fef_BCDefinition.Put(.sid)
                    Select Case .iType
                        ' Type 0 creates only the set and definition above; no node or geometry
                        ' record is written for it.
                        Case -1, -2, -3, 1, 2
                            '対象節点取得()
                            nCpd = 0
                            ' Each branch below fills nCp and raises nCpd, and the node records
                            ' that follow are written only for those entries.
                            Select Case .iType
                                Case -1, -2, -3
                                    ' Types -1 to -3 take the nodes on the plane given by .axis
                                    ' and .coord in system .cp.
                                    temp = GetPlaneNode(nNd, ndID, x, y, z, .cp, .axis, .coord, nCpd, nCp)
                                    ' A non-empty string from the helper is an error message and
                                    ' is returned as it stands, before any node record for this
                                    ' boundary is written.
                                    If temp.Length <> 0 Then
                                        Return temp
                                    End If
                                    ' An empty result is also an error, because the plane must
                                    ' carry at least one node.
                                    If nCpd = 0 Then
                                        Return "拘束条件ID:" & .id & "の面座標値:" & .coord & "に節点がありませんでした。"
                                    End If
                                ' For coordinate input, each triple in .x, .y and .z names a node
                                ' location given in system .cp.
                                Case 1
                                    ' Walks the triples by the index of .x and reads .y(n) and
                                    ' .z(n) at the same index, so those arrays must be at least as
                                    ' long as .x.
                                    For n As Integer = 0 To .x.Length - 1
                                        Dim nSaveNode As Integer = 0
                                        Dim nSaveCp() As Integer
                                        '節点座標指定の場合
                                        FemapMoveRotate(.cp, 0, .x(n), .y(n), .z(n), nX1, nY1, nZ1)
                                        ' More than one node can match one point within the
                                        ' lookup, and every match is appended below.
                                        temp = GetNodeCoord(nNd, ndID, x, y, z, nX1, nY1, nZ1, nSaveNode, nSaveCp)
                                        If temp.Length <> 0 Then
                                            Return "拘束条件で" & temp
                                        End If
                                        ' A point with no node stops the whole function with a
                                        ' message naming the boundary ID and the coordinates as
                                        ' given, before conversion.
                                        If nSaveNode = 0 Then
                                            Return "拘束条件ID:" & .id & "の座標値X:" & .x(n) & " Y:" & .y(n) & " Z:" & .z(n) & "に節点がありませんでした。11"
                                        End If
                                        For n2 As Integer = 0 To nSaveNode - 1
                                            ' ReDim Preserve keeps entries 0 to nCpd - 1 and adds
                                            ' one slot at index nCpd. For example, after three
                                            ' nodes the array grows from three entries to four.
                                            ReDim Preserve nCp(nCpd)
                                            nCp(nCpd) = nSaveCp(n2)
                                            nCpd = nCpd + 1
                                        Next
                                    Next
                                ' Point IDs in .p are resolved to Po entries, and those
                                ' coordinates are searched the same way as coordinate input.
                                Case 2
                                    ' The nodes found for each point are appended to nCp, so the
                                    ' list covers every point of this boundary. A separate count
                                    ' and array keep GetNodeCoord from overwriting earlier
                                    ' results.
                                    For n As Integer = 0 To .p.Length - 1
                                        Dim nSaveNode As Integer = 0
                                        Dim nSaveCp() As Integer
                                        ' InIdx maps the point ID to its index in Po, and here nCd
                                        ' holds only that index.
                                        nCd = InIdx(.p(n)).Po
                                        ' Point coordinates are passed with system 0, while
                                        ' coordinate input uses .cp.
                                        FemapMoveRotate(0, 0, Po(nCd).x, Po(nCd).y, Po(nCd).z, nX1, nY1, nZ1)
                                        temp = GetNodeCoord(nNd, ndID, x, y, z, nX1, nY1, nZ1, nSaveNode, nSaveCp)
                                        If temp.Length <> 0 Then
                                            Return temp
                                        End If
                                        If nSaveNode = 0 Then
                                            Return "拘束条件ID:" & .id & "のポイントID:" & .p(n) & "に節点がありませんでした。"
                                        End If
                                        For n2 As Integer = 0 To nSaveNode - 1
                                            ' The array grows by one per node. If two points
                                            ' resolve to the same node, that node appears twice
                                            ' and is written twice.
                                            ReDim Preserve nCp(nCpd)
                                            nCp(nCpd) = nSaveCp(n2)
                                            nCpd = nCpd + 1
                                        Next
                                    Next
                            End Select
                            '節点の境界条件を作成する
                            fef_NodeBC.setID = .sid
                            ' Writes one record per collected node. It is keyed by the node ID and
                            ' placed in set .sid through the setID assigned just above.
                            For n As Integer = 0 To nCpd - 1
                                '各拘束を解除
                                fef_NodeBC.set_dof(0, False)
                                fef_NodeBC.set_dof(3, False)
                                fef_NodeBC.set_dof(1, False)
                                fef_NodeBC.set_dof(4, False)
                                fef_NodeBC.set_dof(2, False)
                                fef_NodeBC.set_dof(5, False)
                                ' Unlike FemapSupport, a Get on this node's ID comes between the
                                ' clearing and the setting, so the .comp flags are set on top of
                                ' whatever that Get loads into the object.
                                fef_NodeBC.Get(nCp(n))
                                '指定があるもののみ設定する
                                For n8 As Integer = 0 To .comp.ToString.Length - 1
                                    ' Each decimal digit of .comp, 1 to 6, selects DOF index digit
                                    ' - 1. For example, comp 123 sets indices 0, 1 and 2 and
                                    ' leaves 3 to 5 clear. A digit 0 would give index -1. The
                                    ' one-character string is converted to a number implicitly.
                                    fef_NodeBC.set_dof(.comp.ToString.Substring(n8, 1) - 1, True)
                                Next
                                ' The record is put under the node ID, so a node that was
                                ' collected twice, or already constrained by an earlier boundary,
                                ' is written again under that same ID.
                                fef_NodeBC.Put(nCp(n))
                            Next
                            ' Applies .cp and .cd to every node collected for this boundary.
                            FemapNodeCsysSet(ObjFeNode, .cp, .cd, nCpd, nCp)
                        ' Geometry boundaries write one record per curve or surface ID rather than
                        ' per node. Nodes are looked up only when .cd asks for coordinate systems.
                        Case 3, 4
                            'ジオメトリの境界条件を作成する
                            Dim nGemId() As Integer = .p ' ID
                            ' Every geometry record of this boundary goes into set .sid.
                            fef_GeomBC.setID = .sid
                            If .iType = 3 Then
                                fef_GeomBC.geomTYPE = 4 'カーブ
                            ElseIf .iType = 4 Then
                                fef_GeomBC.geomTYPE = 5 'サーフェイス
                            End If
                            '各拘束を解除
                            fef_GeomBC.set_dof(0, False)
                            fef_GeomBC.set_dof(3, False)
                            fef_GeomBC.set_dof(1, False)
                            fef_GeomBC.set_dof(4, False)
                            fef_GeomBC.set_dof(2, False)
                            fef_GeomBC.set_dof(5, False)
                            '指定があるもののみ設定する
                            For n5 As Integer = 0 To .comp.ToString.Length - 1
                                ' Uses the same digit-to-index rule as the node branch; for
                                ' example, comp 2 sets index 1 alone.
                                fef_GeomBC.set_dof(.comp.ToString.Substring(n5, 1) - 1, True)
                            Next
                            '各境界条件カウントループ
                            For n As Integer = 0 To nGemId.Length - 1
                                If .iType = 3 Then
                                    ' InIdx maps an input ID to its Gm entry, and that entry's
                                    ' fidx is what is stored as geomID.
                                    nCd = Gm(InIdx(nGemId(n)).Gm).fidx
                                ElseIf .iType = 4 Then
                                    'サーフェスとライン両方を含む場合に注意
                                    nCd = Gm(InIdx(nGemId(n)).Gm).fidx
                                End If

                                ' Only geomID changes per entry, while setID, geomTYPE and the
                                ' flags stay as they were set before the loop.
                                fef_GeomBC.geomID = nCd
                                ' Each curve or surface gets a new record under the next free ID.
                                ' Node records are instead keyed by node ID, so a node reached
                                ' twice is written again under the same ID.
                                fef_GeomBC.Put(fef_GeomBC.NextEmptyID)
                                '座標系制約ありの場合、各製約点の座標に節点があるかチェックする
                                If .cd <> 0 Then
                                    ' A fresh array and a reset nCpd for each geometry entry keep
                                    ' each FemapNodeCsysSet call limited to the nodes of that one
                                    ' curve or surface.
                                    Dim nGeomCp() As Integer
                                    nCpd = 0
                                    Select Case .iType
                                        Case 3
                                            ' nCd is taken again from the same entry and equals
                                            ' the geomID just written, which is the value the node
                                            ' lookup expects.
                                            nCd = Gm(InIdx(nGemId(n)).Gm).fidx
                                            '節点を検索
                                            temp = GetCurveNode(nCd, nCpd, nGeomCp)
                                            If temp.Length <> 0 Then
                                                Return temp
                                            End If
                                            ' A curve without nodes ends the function, after the
                                            ' records for this curve and for earlier ones have
                                            ' already been written.
                                            If nCpd = 0 Then
                                                Return "拘束条件ID:" & .id & "のカーブID:" & nGemId(n) & "に節点がありませんでした。"
                                            End If
                                        Case 4
                                            nCd = Gm(InIdx(nGemId(n)).Gm).fidx
                                            '節点を検索
                                            temp = GetSurfaceNode(nCd, nCpd, nGeomCp)
                                            If temp.Length <> 0 Then
                                                Return temp
                                            End If
                                            If nCpd = 0 Then
                                                Return "拘束条件ID:" & .id & "のサーフェイスID:" & nGemId(n) & "に節点がありませんでした。"
                                            End If
                                    End Select
                                    ' Applies .cp and .cd to the nodes of this single curve or
                                    ' surface.
                                    FemapNodeCsysSet(ObjFeNode, .cp, .cd, nCpd, nGeomCp)
                                End If
                            Next
                    End Select
                End With
            Next
            ''モデル全体
            '各拘束を解除
            fef_NodeBC.set_dof(0, False)
            fef_NodeBC.set_dof(3, False)
            fef_NodeBC.set_dof(1, False)
            fef_NodeBC.set_dof(4, False)
            fef_NodeBC.set_dof(2, False)
            fef_NodeBC.set_dof(5, False)
            ' Runs over every MPC entry regardless of its iType, and reads only .mid, .sp and
            ' .comp.
            For n1 As Integer = 1 To num.Mpc
                With Mp(n1)
                    ' Only MPCs belonging to the current Main.Mid get records.
                    If Main.Mid = .mid Then
                        Dim nPutId As Integer
                        ' Str() puts a leading space before a positive number, hence Trim. Each
                        ' remaining digit n2 is added to .sp to give the node ID, e.g. sp 100 with
                        ' comp 123 writes records for nodes 101, 102 and 103.
                        For n As Integer = 0 To Str(.comp).Trim.Length - 1
                            ' The single character is converted to Integer implicitly.
                            Dim n2 As Integer = Str(.comp).Trim.Substring(n, 1)
                            'MPC主従節(111の場合は主節)は全拘束とする
                            If Str(.comp).Trim.Length = 1 Then
                                nPutId = .sp
                            Else
                                nPutId = .sp + n2
                            End If
                            fef_NodeBC.Put(nPutId)
                        Next n
                    End If
                End With
            Next n1
            'オブジェクトの解放
            ObjFeNode = Nothing
            fef_BCSet = Nothing
            fef_BCDefinition = Nothing
            fef_NodeBC = Nothing
            fef_GeomBC = Nothing
            '処理終了
            Return ""
        Catch ex As Exception
            ' Any exception becomes a returned message with its stack trace, and nothing is thrown
            ' to the caller.
            Return "拘束条件の作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    '支持解除の条件(Vsの設定後に実行する)
    Public Function FemapSupport() As String
        ' Writes one constraint set, one definition and one node record for each Vs entry from 1
        ' to num.Support, all keyed by the entry's .id, with the DOF flags given by the digits of
        ' .comp. Only num.Support and Vs are read. The result is an empty string on success, or a
        ' message with the exception text and stack trace.
        Try
            '支持がない場合
            If num.Support = 0 Then
                ' With no support entries nothing is written, not even an empty set.
                Return ""
            End If
            'データの設定
            Dim fef_BCSet As femap.BCSet = femap.feBCSet
            Dim fef_BCDefinition As femap.BCDefinition = femap.feBCDefinition
            Dim fef_NodeBC As femap.BCNode = femap.feBCNode
            '境界条件数ループ
            For n As Integer = 1 To num.Support
                With Vs(n)

                    ' The support ID serves as the set ID, definition ID and node ID alike, e.g.
                    ' support 5 constrains node 5 in set 5.
                    fef_BCSet.title = "NASTRAN SUPPORT " & .id.ToString
                    fef_BCSet.Put(.id)

                    'データセットを設定
                    fef_BCDefinition.title = "Pinned On Nodes"
                    fef_BCDefinition.OnType = 7 'ポイント
                    fef_BCDefinition.dataType = 18
                    fef_BCDefinition.Put(.id)

                    'ポイントの境界条件を作成する
                    fef_NodeBC.setID = .id
                    '各拘束を解除
                    fef_NodeBC.set_dof(0, False)
                    fef_NodeBC.set_dof(3, False)
                    fef_NodeBC.set_dof(1, False)
                    fef_NodeBC.set_dof(4, False)
                    fef_NodeBC.set_dof(2, False)
                    fef_NodeBC.set_dof(5, False)
                    '指定があるもののみ設定する
                    For n8 As Integer = 0 To .comp.ToString.Length - 1
                        ' Digits of .comp map to DOF indices as in FemapBoundary; for example,
                        ' comp 456 sets only indices 3, 4 and 5.
                        fef_NodeBC.set_dof(.comp.ToString.Substring(n8, 1) - 1, True)
                    Next
                    ' No Get precedes this Put, so the record holds only the flags from .comp.
                    fef_NodeBC.Put(.id)

                End With
            Next
            'オブジェクトの解放
            fef_BCSet = Nothing
            fef_BCDefinition = Nothing
            fef_NodeBC = Nothing

            '処理終了
            Return ""
        Catch ex As Exception
            ' Any exception becomes a returned message, as in the other functions here.
            Return "支持点の条件作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    '多点拘束
    Public Function FemapMultiPoint(ByRef numSpoint As Integer, ByRef Spoint() As Integer, ByRef nNd As Integer, ByRef ndID() As Integer, ByRef x() As Double, ByRef y() As Double, ByRef z() As Double) As String
        ' For each Mp entry from 1 to num.Mpc, resolves a main node i4 and a follower node ni5
        ' according to .iType and hands them to FemapMultiPoint2 together with .mid, .sp, .comp,
        ' numSpoint and Spoint. Type 1 finds both nodes by coordinates in .cp, type 2 by point or
        ' node IDs, and types 11 and 12 mix one of each. Types 3 and 4 pair the nodes of two
        ' curves or two surfaces and create one link per pair. Each single lookup must yield
        ' exactly one node. The first failure returns its message and leaves links already created
        ' in place, and no filter on Main.Mid is applied here.
        Try
            '多点拘束がない場合
            If num.Mpc = 0 Then
                ' Without MPC entries nothing is created, and numSpoint and Spoint are not passed
                ' anywhere.
                Return ""
            End If
            '変数の定義
            Dim nCnt As Integer
            Dim nX1, nY1, nZ1 As Double
            Dim temp As String = ""
            ' cp, i4 and ni5 live outside the MPC loop and keep their last values until a branch
            ' assigns them again. cp holds a Po index or a geometry fidx depending on the branch,
            ' never a coordinate system.
            Dim cp As Integer = 0
            Dim i4 As Integer = 0
            Dim ni5 As Integer = 0
            ' A single node object serves both the distance search and the coordinate-system calls
            ' in types 3 and 4.
            Dim ObjNode As femap.Node = femap.feNode
            '多点拘束の作成(MODEのままの値を使用し、座標系がある場合は補正する)

            For n As Integer = 1 To num.Mpc
                ' Each MPC resolves i4 as the main node and ni5 as the follower before creating
                ' the RBE2.
                Dim ni(1) As Integer
                With Mp(n)
                    Select Case .iType
                        Case 1
                            Dim ni1() As Integer
                            '直線に乗ってない座標値の場合は誤差をチェック、最も近い座標の節点を探す
                            FemapMoveRotate(Mp(n).cp, 0, Mp(n).x(0), Mp(n).y(0), Mp(n).z(0), nX1, nY1, nZ1)
                            ' nCnt and ni1 are reused for the follower lookup below, so i4 has to
                            ' be taken from ni1 before that call.
                            temp = GetNodeCoord(nNd, ndID, x, y, z, nX1, nY1, nZ1, nCnt, ni1)
                            If temp.Length <> 0 Then
                                Return "多点拘束で" & temp
                            End If
                            If nCnt = 0 Then
                                Return "多点拘束ID:" & .id & "のメイン節点が見つかりませんでした。メインの座標値をチェックして下さい。"
                            Else
                                ' Exactly one match is required, and two or more matches return at
                                ' once, before the follower is looked up.
                                If nCnt = 1 Then
                                    i4 = ni1(0)
                                Else
                                    ' The main node must resolve to exactly one node. Several
                                    ' matches are reported so the user can lower the
                                    ' duplicate-node tolerance option.
                                    Return "多点拘束ID:" & .id & "のメイン節点が複数あります。オプションの二重節点の数値を小さくしてください。"
                                End If
                            End If
                            '従
                            FemapMoveRotate(Mp(n).cp, 0, Mp(n).x(1), Mp(n).y(1), Mp(n).z(1), nX1, nY1, nZ1)
                            ' Performs the same lookup for the second coordinate set, .x(1), .y(1)
                            ' and .z(1), reusing nCnt and ni1.
                            temp = GetNodeCoord(nNd, ndID, x, y, z, nX1, nY1, nZ1, nCnt, ni1)
                            If temp.Length <> 0 Then
                                Return "多点拘束で" & temp
                            End If
                            If nCnt = 0 Then
                                Return "多点拘束ID:" & .id & "の追従節点が見つかりませんでした。追従の座標値をチェックして下さい。"
                            Else
                                If nCnt = 1 Then
                                    ni5 = ni1(0)
                                Else
                                    Return "多点拘束ID:" & .id & "の追従節点が複数あります。オプションの二重節点の数値を小さくしてください。"
                                End If
                            End If
                            'Rbe2で直接作成
                            temp = FemapMultiPoint2(.mid, i4, ni5, .sp, .comp, numSpoint, Spoint)
                            ' A message from FemapMultiPoint2 is returned as it stands and ends
                            ' the MPC loop.
                            If temp.Length <> 0 Then
                                Return temp
                            End If

                        ' Both ends come from .p(0) and .p(1), and each is either a point found by
                        ' its coordinates or a node ID.
                        Case 2
                            Dim ni4() As Integer
                            '主
                            If InIdx(.p(0)).Vs = 0 Then
                                ' Here cp is the point's Po index, and the point's own system
                                ' Po(cp).cp is passed to FemapMoveRotate, whereas point boundaries
                                ' in FemapBoundary pass system 0.
                                cp = InIdx(.p(0)).Po
                                '直線に乗ってない座標値の場合は誤差をチェックし、近い座標の節点を探す
                                FemapMoveRotate(Po(cp).cp, 0, Po(cp).x, Po(cp).y, Po(cp).z, nX1, nY1, nZ1)
                                temp = GetNodeCoord(nNd, ndID, x, y, z, nX1, nY1, nZ1, nCnt, ni4)
                                If temp.Length <> 0 Then
                                    Return "多点拘束で" & temp
                                End If
                                If nCnt = 0 Then
                                    Return "多点拘束ID:" & .id & "のメイン節点が見つかりませんでした。メインのポイントIDと座標値をチェックして下さい。"
                                Else
                                    If nCnt = 1 Then
                                        i4 = ni4(0)
                                    Else
                                        Return "多点拘束ID:" & .id & "のメイン節点が複数あります。オプションの二重節点の数値を小さくしてください。"
                                    End If
                                End If
                            Else
                                ' When InIdx gives a non-zero Vs, the ID itself becomes the main
                                ' node, with no coordinate lookup or count check.
                                i4 = .p(0)
                            End If
                            '従
                            If InIdx(.p(1)).Vs = 0 Then
                                cp = InIdx(.p(1)).Po
                                '直線に乗ってない座標値の場合は誤差をチェックし、近い座標の節点を探す
                                FemapMoveRotate(Po(cp).cp, 0, Po(cp).x, Po(cp).y, Po(cp).z, nX1, nY1, nZ1)
                                temp = GetNodeCoord(nNd, ndID, x, y, z, nX1, nY1, nZ1, nCnt, ni4)
                                If temp.Length <> 0 Then
                                    Return "多点拘束で" & temp
                                End If
                                If nCnt = 0 Then
                                    Return "多点拘束ID:" & .id & "の追従節点が見つかりませんでした。追従のポイントIDと座標値をチェックして下さい。"
                                Else
                                    If nCnt = 1 Then
                                        ni5 = ni4(0)
                                    Else
                                        Return "多点拘束ID:" & .id & "の追従節点が複数あります。オプションの二重節点の数値を小さくしてください。"
                                    End If
                                End If
                            Else
                                ' As with the main node, the follower ID is used directly when
                                ' InIdx gives it a non-zero Vs.
                                ni5 = .p(1)
                            End If

                            'Rbe2で直接作成
                            temp = FemapMultiPoint2(.mid, i4, ni5, .sp, .comp, numSpoint, Spoint)
                            If temp.Length <> 0 Then
                                Return temp
                            End If
                        Case 3, 4
                            Dim ni2() As Integer
                            Dim nNum As Integer = 0
                            ' In this branch ni4 is the follower node count, while ni2 and nNum
                            ' hold the main geometry's nodes.
                            Dim ni4 As Integer = 0
                            Select Case .iType
                                Case 3
                                    ' Only .p(0) and .p(1) are read: the first ID is the main
                                    ' curve or surface, and the second is the follower.
                                    cp = Gm(InIdx(.p(0)).Gm).fidx
                                    '主からテストするので先に節点を取得しておく
                                    temp = GetCurveNode(cp, nNum, ni2)
                                Case 4
                                    cp = Gm(InIdx(.p(0)).Gm).fidx
                                    '主からテストするので先に節点を取得しておく
                                    temp = GetSurfaceNode(cp, nNum, ni2)
                            End Select

                            ' This single check covers whichever lookup ran above.
                            If temp.Length <> 0 Then
                                Return temp
                            End If
                            Dim ni3() As Integer
                            Select Case .iType
                                Case 3
                                    cp = Gm(InIdx(.p(1)).Gm).fidx
                                    temp = GetCurveNode(cp, ni4, ni3)
                                    If temp.Length <> 0 Then
                                        Return temp
                                    End If
                                    ' Main and follower geometry must carry the same number of
                                    ' nodes. When both have none, the pairing loop does not run,
                                    ' and neither a link nor an error results.
                                    If nNum <> ni4 Then
                                        Return "多点拘束のカーブ(ラインを含む)ID:" & .p(0).ToString & "とID:" & .p(1).ToString & "の節点数が異なります。"
                                    End If
                                Case 4
                                    cp = Gm(InIdx(.p(1)).Gm).fidx
                                    temp = GetSurfaceNode(cp, ni4, ni3)
                                    If temp.Length <> 0 Then
                                        Return temp
                                    End If
                                    If nNum <> ni4 Then
                                        Return "多点拘束のサーフェイスID:" & .p(0).ToString & "とID:" & .p(1).ToString & "の節点数が異なります。"
                                    End If
                            End Select

                            ' Each main node is paired with its nearest follower node by
                            ' straight-line distance. dx starts at 1e9, so the first follower is
                            ' taken unless it lies 1e9 or farther away.
                            For n2 As Integer = 0 To nNum - 1
                                ' The main node's coordinates are read once into ix, iy and iz,
                                ' because ObjNode.Get is then reused for each candidate follower.
                                i4 = ni2(n2)
                                ObjNode.Get(i4)
                                Dim dx As Double = 1000000000
                                Dim ix As Double = ObjNode.x
                                Dim iy As Double = ObjNode.y
                                Dim iz As Double = ObjNode.z
                                ni5 = 0
                                For n3 As Integer = 0 To ni4 - 1
                                    ObjNode.Get(ni3(n3))
                                    ' For example, a main node at (0,0,0) with candidates (3,4,0)
                                    ' and then (1,0,0) gives distances 5 and then 1, so ni5 ends
                                    ' as the second candidate. Because the test is strict, the
                                    ' earlier candidate stays on equal distances.
                                    If dx > Math.Sqrt(Math.Abs(ix - ObjNode.x) ^ 2 + Math.Abs(iy - ObjNode.y) ^ 2 + Math.Abs(iz - ObjNode.z) ^ 2) Then
                                        ni5 = ni3(n3)
                                        dx = Math.Sqrt(Math.Abs(ix - ObjNode.x) ^ 2 + Math.Abs(iy - ObjNode.y) ^ 2 + Math.Abs(iz - ObjNode.z) ^ 2)
                                    End If
                                Next n3
                                ' The limit is inclusive: nodes at (0,0,0) and (0,3,4) are 5
                                ' apart, so Opt.ErMpc = 5 rejects the pair. Links for earlier
                                ' pairs of this MPC are already created when this returns.
                                If dx >= Opt.ErMpc Then
                                    'ヘッダー作成
                                    Select Case .iType
                                        Case 3
                                            Return "多点拘束のカーブ(ラインを含む)ID:" & .p(0).ToString & "とID:" & .p(1).ToString & "の節点が" & Opt.ErMpc.ToString & "以上離れています。" & vbLf & "オプションの多点拘束の距離を見直してください。"
                                        Case 4
                                            Return "多点拘束のサーフェイスID:" & .p(0).ToString & "とID:" & .p(1).ToString & "の節点が" & Opt.ErMpc.ToString & "以上離れています。" & vbLf & "オプションの多点拘束の距離を見直してください。"
                                    End Select
                                End If
                                ' With .sp = 0 every pair gets 0; otherwise pair n2 gets .sp + 10
                                ' * n2, so sp 500 gives 500, 510 and 520 for the first three
                                ' pairs.
                                If .sp = 0 Then
                                    'RBE2
                                    temp = FemapMultiPoint2(.mid, i4, ni5, .sp, .comp, numSpoint, Spoint)
                                Else
                                    'RBE2
                                    temp = FemapMultiPoint2(.mid, i4, ni5, .sp + 10 * n2, .comp, numSpoint, Spoint)
                                End If
                                ' A failure here leaves the links and coordinate systems of
                                ' earlier pairs in place.
                                If temp.Length <> 0 Then
                                    Return temp
                                End If
                                ' The coordinate systems are applied to the main node and then the
                                ' follower node, one at a time, through a one-element array.
                                Dim nx(0) As Integer
                                nx(0) = i4
                                FemapNodeCsysSet(ObjNode, .cp, .cd, 1, nx)
                                nx(0) = ni5
                                FemapNodeCsysSet(ObjNode, .cp, .cd, 1, nx)
                            Next n2
                        Case 11
                            Dim ni11() As Integer
                            ' "<MPC>,=> <P1(4)>,<P1(3)>,Mpc節点 がメイン節点<P1(4)>,<P1(3)>は節点座標指定
                            FemapMoveRotate(Mp(n).cp, 0, Mp(n).x(0), Mp(n).y(0), Mp(n).z(0), nX1, nY1, nZ1)
                            ' The main node comes from the first coordinate set in .cp, as in type
                            ' 1.
                            temp = GetNodeCoord(nNd, ndID, x, y, z, nX1, nY1, nZ1, nCnt, ni11)
                            If temp.Length <> 0 Then
                                Return "多点拘束で" & temp
                            End If
                            If nCnt = 0 Then
                                Return "多点拘束ID:" & .id & "のメイン節点が見つかりませんでした。メインの座標値をチェックして下さい。"
                            Else
                                If nCnt = 1 Then
                                    i4 = ni11(0)
                                Else
                                    Return "多点拘束ID:" & .id & "のメイン節点が複数あります。オプションの二重節点の数値を小さくしてください。"
                                End If
                            End If
                            ' The follower comes from .p(1) as in type 2, either a point resolved
                            ' by its coordinates or a node ID used directly, and .p(0) is not
                            ' read.
                            If InIdx(.p(1)).Vs = 0 Then
                                cp = InIdx(.p(1)).Po
                                ' nCnt is zeroed before the second lookup here and in type 12, but
                                ' not in types 1 and 2.
                                nCnt = 0
                                FemapMoveRotate(Po(cp).cp, 0, Po(cp).x, Po(cp).y, Po(cp).z, nX1, nY1, nZ1)
                                temp = GetNodeCoord(nNd, ndID, x, y, z, nX1, nY1, nZ1, nCnt, ni11)
                                If temp.Length <> 0 Then
                                    Return "多点拘束で" & temp
                                End If
                                If nCnt = 0 Then
                                    Return "多点拘束ID:" & .id & "の追従の節点が見つかりませんでした。追従のポイントID:" & .p(1) & "と座標値をチェックして下さい。"
                                Else
                                    If nCnt = 1 Then
                                        ni5 = ni11(0)
                                    Else
                                        Return "多点拘束ID:" & .id & "の追従の節点が複数あります。オプションの二重節点の数値を小さくしてください。"
                                    End If
                                End If
                            Else
                                ni5 = .p(1)
                            End If
                            ' "<MPC>,=> <P1(4)>,<P1(3)>,Mpc節点 がメイン節点<P1(4)>,<P1(3)>は節点座標指定
                            temp = FemapMultiPoint2(.mid, i4, ni5, .sp, .comp, numSpoint, Spoint)
                            If temp.Length <> 0 Then
                                Return temp
                            End If
                        ' Mirrors type 11: the main node comes from .p(0) as a point or node ID,
                        ' and the follower from the second coordinate set .x(1), .y(1), .z(1).
                        Case 12
                            Dim ni6() As Integer
                            ' "<MPC>,=> <P1(2)>,<P1(3)>,Mpc節点 がメイン節点<P1(2)>,<P1(3)>はポイント
                            If InIdx(.p(0)).Vs = 0 Then
                                cp = InIdx(.p(0)).Po
                                '直線に乗ってない座標値の場合は誤差をチェックし、近い座標の節点を探す
                                FemapMoveRotate(Po(cp).cp, 0, Po(cp).x, Po(cp).y, Po(cp).z, nX1, nY1, nZ1)
                                temp = GetNodeCoord(nNd, ndID, x, y, z, nX1, nY1, nZ1, nCnt, ni6)
                                If temp.Length <> 0 Then
                                    Return "多点拘束で" & temp
                                End If
                                If nCnt = 0 Then
                                    Return "多点拘束ID:" & .id & "のメイン節点が見つかりませんでした。メインのポイントID:" & .p(0) & "と座標値をチェックして下さい。"
                                Else
                                    If nCnt = 1 Then
                                        i4 = ni6(0)
                                    Else
                                        Return "多点拘束ID:" & .id & "のメイン節点が複数あります。オプションの二重節点の数値を小さくしてください。"
                                    End If
                                End If
                            Else
                                i4 = .p(0)
                            End If
                            '従は座標指定
                            nCnt = 0
                            FemapMoveRotate(Mp(n).cp, 0, Mp(n).x(1), Mp(n).y(1), Mp(n).z(1), nX1, nY1, nZ1)
                            temp = GetNodeCoord(nNd, ndID, x, y, z, nX1, nY1, nZ1, nCnt, ni6)
                            If temp.Length <> 0 Then
                                Return "多点拘束で" & temp
                            End If
                            If nCnt = 0 Then
                                Return "多点拘束ID:" & .id & "の追従の節点が見つかりませんでした。追従の座標値をチェックして下さい。"
                            Else
                                If nCnt = 1 Then
                                    ni5 = ni6(0)
                                Else
                                    Return "多点拘束ID:" & .id & "の追従の節点が複数あります。オプションの二重節点の数値を小さくしてください1。"
                                End If
                            End If
                            'Rbe2で直接作成
                            temp = FemapMultiPoint2(.mid, i4, ni5, .sp, .comp, numSpoint, Spoint)
                            If temp.Length <> 0 Then
                                Return temp
                            End If
                    End Select
                End With
            Next n
            ' Drops the node reference once every MPC has been handled; early returns skip this
            ' step.
            ObjNode = Nothing

            '処理終了
            Return ""
        Catch ex As Exception
            ' Any exception ends the MPC loop with a message, and links created before it remain.
            Return "多点拘束データ作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
