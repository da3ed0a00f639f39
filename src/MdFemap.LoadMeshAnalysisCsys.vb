' Writes FEMAP model data through the femap object: static loads on meshes or nodes, one
' analysis-manager entry, coordinate systems, and node coordinate-system assignments. Every public
' function runs inside Try and returns an empty string on success, or a Japanese message on
' failure, with exception text and stack trace when an exception was caught, so callers test the
' returned string's length. FemapLoadMesh takes its data as arguments, while the other three read
' module-level state such as num, Main, Output, Cs, Ln, InIdx, Gm, Po, Eg, Dl and Vs.
' FemapNodeInOutCsys turns each Ln entry into node lookups through MdFemapModel and hands each
' result to FemapNodeCsysSet.
Partial Module MdFemap

    '*******************************************************
    '*   FEMAP静荷重データの作成
    '*******************************************************
    Public Function FemapLoadMesh(ByVal Type As String, ByVal IdLoad As Integer, ByVal Title As String, ByVal sc As Double,
                                  ByVal LoadX As Double, ByVal LoadY As Double, ByVal LoadZ As Double, ByVal IdMesh As Integer()) As String
        ' Declared outside Try and assigned only for P_LINE types, so every other load type leaves
        ' face at 0.
        Dim face As Integer
        Try
            Dim Fx As Femap.LoadSet
            Dim Fm As Femap.LoadMesh
            Dim Fd As Femap.LoadDefinition
            Dim nID As Integer
            Dim Call_Method As Integer
            Dim call_type As Integer

            ' An empty mesh list returns success without writing anything, not even the load set
            ' or the load definition.
            If IdMesh.Length = 0 Then Return ""

            Fx = femap.feLoadSet()
            Fm = femap.feLoadMesh()
            Fd = femap.feLoadDefinition()

            Call_Method = 0
            call_type = 0
            ' A Type shorter than six characters makes Substring throw, and the Catch below turns
            ' that into the unexpected-error message.
            If Type.Substring(0, 6) = "P_LINE" Then
                ' Line loads carry a two-letter suffix at index 7, after a separator at index 6;
                ' for example "P_LINE_FY" yields "FY" and face 5. A suffix not listed leaves face
                ' at 0.
                Select Case Type.Substring(7, 2)
                    Case "FX" : face = 4
                    Case "FY" : face = 5
                    Case "FZ" : face = 6
                    Case "XE" : face = 1
                    Case "YE" : face = 2
                    Case "ZE" : face = 3
                End Select
                ' Cutting the suffix off lets the following Select blocks treat every line variant
                ' as the single "P_LINE" case.
                Type = Type.Substring(0, 6)
            End If
            ' call_type becomes the load definition's loadType; an unknown type returns a message
            ' here, before any FEMAP object is created or written.
            Select Case Type
                Case "P_LINE" : call_type = 41
                Case "P_PLATE" : call_type = 42
                Case "F_NODE" : call_type = 1
                Case "M_NODE" : call_type = 2
                Case "D_NODE" : call_type = 3
                Case "R_NODE" : call_type = 8
                Case Else
                    Return "静荷重データを要素または節点に作成中にプログラムエラーが発生しました。" & vbLf &
                           "荷重タイプに" & Type & "はありません。"
            End Select

            Select Case Type
                ' Line loads get dataType 14 and all other accepted types get 13, matching the
                ' code list in the comment on Fd.dataType.
                Case "P_LINE" : Call_Method = 14
                Case "P_PLATE" : Call_Method = 13
                Case "F_NODE", "M_NODE", "D_NODE", "R_NODE" : Call_Method = 13
                Case Else
                    Return "静荷重データを要素または節点に作成中にプログラムエラーが発生しました。" & vbLf &
                           "荷重タイプに" & Type & "はありません。"
            End Select

            ' Each call stores one new load definition, and every mesh load written below points
            ' to it through LoadDefinitionID = nID.
            Fd.setID = IdLoad                                        '荷重ID
            Fd.loadType = call_type                                  '荷重タイプ Enum ZLoadType
            Fd.dataType = Call_Method                              '入力データ 12:ユニット、13:節点、14:節点/7th Ord、15:コーナー、16:コーナー/7th Ord
            ' The next free load-definition ID is taken just before Put, so this definition never
            ' overwrites an existing one.
            nID = femap.Info_NextID(Global.femap.zDataType.FT_LOAD_DEFINITION)
            Fd.Put(nID)

            Select Case Type
                Case "P_LINE", "P_PLATE", "F_NODE", "M_NODE", "D_NODE", "R_NODE"
                    With Fx
                        ' The load set is created with Title only when ID reads -1 after Get; when
                        ' a set with IdLoad already exists, its title is kept and new loads are
                        ' added to it.
                        .Get(IdLoad)
                        If .ID = -1 Then
                            .title = Title
                            .Put(IdLoad)
                        End If
                    End With
                    With Fm
                        .setID = IdLoad
                        Select Case Type
                            Case "P_LINE"
                                Dim dPress As Double
                                Dim dPressY As Double
                                ' When both components are zero, sc alone is used as the magnitude
                                ' for both values. For example, LoadX=2, LoadY=0 and sc=1.5 give
                                ' dPress=3.0 and dPressY=0.0, while LoadX=LoadY=0 with sc=1.5 give
                                ' 1.5 for both. LoadZ is never used for lines.
                                If LoadX = 0.0 AndAlso LoadY = 0.0 Then
                                    dPress = sc
                                    dPressY = sc
                                Else
                                    dPress = LoadX * sc
                                    dPressY = LoadY * sc
                                End If
                                .type = call_type
                                .Pressure = dPress
                                .FaceNumber = face
                                .expanded = False
                                .LoadDefinitionID = nID
                                ' The face code is repeated in dof(0), and the two pressures are
                                ' repeated in load(0), load(1), y and LoadValue, so every one of
                                ' these fields carries the same values.
                                .dof(0) = face
                                .dof(1) = 0
                                .dof(2) = 0
                                .load(0) = dPress
                                .load(1) = dPressY
                                .load(2) = 0.0
                                .load(3) = 0.0
                                .x = 0
                                .y = dPressY
                                .z = 0
                                .LoadValue = dPress
                                ' The With object is reused, so every property set above applies
                                ' to each record; only meshID changes, and each mesh gets its own
                                ' record under NextEmptyID.
                                For i = 0 To IdMesh.Length - 1
                                    .meshID = IdMesh(i)
                                    .Put(.NextEmptyID)
                                Next
                            Case "P_PLATE"
                                .type = call_type                               '荷重タイプ Enum ZLoadType
                                ' Plate pressure is sc itself; LoadX, LoadY and LoadZ are not used
                                ' for this type.
                                .Pressure = sc
                                .FaceNumber = 1
                                .CornerPressure = False
                                .expanded = False
                                .LoadDefinitionID = nID
                                For i = 0 To IdMesh.Length - 1
                                    .meshID = IdMesh(i)
                                    .Put(.NextEmptyID)
                                Next
                            Case "F_NODE", "M_NODE", "D_NODE", "R_NODE"
                                .type = call_type           '荷重タイプ Enum ZLoadType
                                ' Each node-load component is scaled by sc; for example, LoadX=10
                                ' with sc=0.5 gives x=5.0. All three components are switched on,
                                ' even when one of them is zero.
                                .x = LoadX * sc
                                .y = LoadY * sc
                                .z = LoadZ * sc
                                .FaceNumber = 1
                                .CornerPressure = False
                                .XOn = True
                                .YOn = True
                                .ZOn = True
                                .expanded = False
                                .LoadDefinitionID = nID
                                For i = 0 To IdMesh.Length - 1
                                    .meshID = IdMesh(i)
                                    .Put(.NextEmptyID)
                                Next
                        End Select
                    End With
            End Select

            ' The COM references are released before the success return; on the exception path
            ' they are left for the runtime to release.
            Fx = Nothing
            Fm = Nothing
            Fd = Nothing

            Return ""
        Catch ex As Exception
            Return "静荷重データを要素または節点データの作成中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    '*******************************************************
    '*   FEMAP解析条件を設定
    '*******************************************************
    Public Function FemapAnalysis() As String
        ' This local is always True, so the output block near the end of the function runs whether
        ' or not Output.flag is set.
        Dim flag As Boolean = True        '0=Non output , 1=Normal output
        Try

            Dim am_mgr As Femap.AnalysisMgr

            'Analysis mgr settup
            am_mgr = femap.feAnalysisMgr()
            ' A single manager object collects every setting and is stored once at the end with
            ' Put.
            am_mgr.Solver = SolVerType(Main.Solver)
            If Main.Title.Trim.Length <> 0 Then am_mgr.title = Main.Title      'TITLE

            If Main.SubTitle.Trim.Length <> 0 Then am_mgr.CaseTitle = Main.SubTitle       'SUBTITLE

            am_mgr.Active = 1                                   'Active 0=INACTIVE/1=ACTIVE
            ' AnaType 0 selects AnalysisType 1 and any other value selects 2, including the
            ' AnaType 2 branch below.
            If Main.AnaType = 0 Then
                am_mgr.AnalysisType = 1                         '解析型　0=Other / 1=Static / 2=Statbilty / 3=Modes / 4=Frequency / 5=Heat
            Else
                am_mgr.AnalysisType = 2                         '解析型　0=Other / 1=Static / 2=Statbilty / 3=Modes / 4=Frequency / 5=Heat
            End If
            ' Boundary sets, solver options and output requests are applied only when StepNo is 2
            ' or less; otherwise the manager is saved with only the solver, titles, Active and
            ' analysis type.
            Select Case Main.StepNo
                Case Is <= 2
                    ''境界条件
                    If num.Boundary <> 0 Then am_mgr.BCSet(0) = Main.Sid             '境界条件
                    If num.Mpc <> 0 Then am_mgr.BCSet(1) = Main.Mid
                    ' The static branch needs AnaType 0, a nonzero Main.Load and at least one
                    ' counted load. The three branches are exclusive, so at most one of them sets
                    ' BCSet(2), the eigen settings or the spectrum settings.
                    If (Main.AnaType = 0) And (Main.Load <> 0) And (num.Load <> 0) Then             '静的荷重条件
                        am_mgr.BCSet(2) = Main.Load
                        ' When Output.flag is off, a fixed default group of Output indices is
                        ' switched on (-1) for the static case.
                        If Not Output.flag Then
                            am_mgr.Output(0) = -1
                            am_mgr.Output(1) = -1
                            am_mgr.Output(2) = -1
                            am_mgr.Output(15) = -1
                            am_mgr.Output(16) = -1
                        End If
                        am_mgr.Destination = 0                  '出力方向　0=Master database / 1,2,3=Alternate folder 1,2,3
                        am_mgr.Echo = "UNSORT"                 '計算データの並び順
                        am_mgr.StartText = 2                    '計算データの項目開始列
                        am_mgr.CornerOutput = 0                 'コーナーを出力するか

                    ElseIf Main.AnaType = 1 And Main.Dload = 0 And Main.Meth <> 0 And num.Eigen <> 0 Then
                        If Not Output.flag Then
                            am_mgr.Output(2) = -1
                        End If
                        am_mgr.Destination = 0                  '出力方向　0=Master database / 1,2,3=Alternate folder 1,2,3
                        am_mgr.Echo = "UNSORT"                  '計算データの並び順
                        am_mgr.NasModeEigrSet = Main.Meth
                        am_mgr.NasModeMethod = 6                'NasModeMethod
                        am_mgr.NasModeSolutionType = True       '0=Modes / 1=Buncklibg
                        am_mgr.NasModeFreqRange(0) = 0
                        ' Eg is searched from index 1 for the entry whose Id equals Main.Meth, and
                        ' the first match supplies the upper frequency bound. With no match,
                        ' NasModeFreqRange(1) keeps its prior value.
                        For i = 1 To num.Eigen
                            If Main.Meth = Eg(i).Id Then
                                am_mgr.NasModeFreqRange(1) = Eg(i).FreqMax
                                Exit For
                            End If
                        Next i
                        am_mgr.NasModeFreqRange(2) = 0
                        am_mgr.NasModeEstRoots = 0
                        am_mgr.NasModeDesiredRoots = 0
                    ElseIf Main.AnaType = 2 And Main.Dload <> 0 And num.Dload <> 0 Then
                        am_mgr.BCSet(5) = Vs(1).ID
                        If Not Output.flag Then
                            am_mgr.Output(1) = -1
                            am_mgr.Output(2) = -1
                            am_mgr.Output(4) = -1
                            am_mgr.Output(16) = -1
                        End If
                        am_mgr.Destination = 0                  '出力方向　0=Master database / 1,2,3=Alternate folder 1,2,3
                        am_mgr.Echo = "UNSORT"                  '計算データの並び順
                        am_mgr.StartText = 2                    '計算データの項目開始列
                        am_mgr.NasModeOn = True
                        am_mgr.NasModeEigrSet = Main.Meth
                        am_mgr.NasModeMethod = 6
                        am_mgr.NasModeSolutionType = True       '0=Modes / 1=Buncklibg
                        am_mgr.NasModeFreqRange(0) = 0
                        For i = 1 To num.Eigen
                            If Main.Meth = Eg(i).Id Then
                                am_mgr.NasModeFreqRange(1) = Eg(i).FreqMax
                                Exit For
                            End If
                        Next i
                        am_mgr.NasModeFreqRange(2) = 0
                        ' The first Dl entry whose Id equals Main.Dload supplies both the spectrum
                        ' scale (Sc2) and the function ID; with no match, both keep their prior
                        ' values.
                        For i = 1 To num.Dload
                            If Main.Dload = Dl(i).Id Then
                                am_mgr.NasAppSpecScale = Dl(i).Sc2
                                am_mgr.NasAppSpecFunction = Dl(i).Id
                                Exit For
                            End If
                        Next i
                        am_mgr.NasAppSpecOn = True
                        am_mgr.NasAppSpecType = 1
                        am_mgr.NasAppSpecMethod = 1
                        am_mgr.NasAppSpecClose = 1
                        am_mgr.NasAppSpecSuport = 0
                    End If
                    ' Destination is set to 0 on every StepNo ≤ 2 path, including when none of the
                    ' three branches matched.
                    am_mgr.Destination = 0                  '出力方向　0=Master database / 1,2,3=Alternate folder 1,2,3
                    With Output
                        am_mgr.CornerOutput = .flagCorner           'コーナーを出力するか
                        ' Each Output flag can only switch its index on (-1); nothing here sets an
                        ' index back off, so requests made in the branches above stay in place.
                        If .flag Or flag Then
                            If .flagDisp Then am_mgr.Output(2) = -1           '節点変位
                            If .flagOloa Then
                                am_mgr.Output(0) = -1
                            End If
                            If .flagSpcf Then am_mgr.Output(1) = -1           '拘束力
                            If .flagMpc Then am_mgr.Output(7) = -1           'MPC力
                            If .flagGpfo Then am_mgr.Output(8) = -1
                            If .flagVelo Then am_mgr.Output(3) = -1
                            If .flagAcce Then am_mgr.Output(4) = -1
                            If .flagForc Then am_mgr.Output(15) = -1
                            If .flagStre Then am_mgr.Output(16) = -1
                            If .flagStra Then am_mgr.Output(17) = -1
                            If .flagEse Then am_mgr.Output(19) = -1
                        End If
                    End With
            End Select
            ' Saving under NextEmptyID adds a new analysis manager on every call instead of
            ' replacing an earlier one; rc holds the return code.
            rc = am_mgr.Put(am_mgr.NextEmptyID)
            am_mgr = Nothing
            Return ""
        Catch ex As Exception
            Return "解析条件の作成中に予期しないエラーが発生しました。" & vbLf &
                   ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    '*******************************************************
    '*   FEMAPに座標系を設定
    '*******************************************************
    Public Function FemapCreateCsys() As String
        ' One feCsys object is reused for Cs(1) through Cs(num.Csys), with every field set again
        ' before each Put; a count of 0 writes nothing and returns success.
        Try
            ' Declared as Object, so the property names below are resolved at run time rather than
            ' at compile time.
            Dim ocsys As Object
            Dim lop As Integer
            ocsys = femap.feCsys
            For lop = 1 To num.Csys
                With Cs(lop)
                    ocsys.id = .id                     ' Set the coordinate ID
                    ocsys.Title = .Title         ' Set the title
                    ocsys.x = .x                         ' Set the origin
                    ocsys.y = .y
                    ocsys.z = .z
                    ocsys.rotx = .rotx                     ' Set the rotation angles
                    ocsys.roty = .roty
                    ocsys.rotz = .rotz
                    ocsys.type = .type            ' type, 0=Rect / 1=Cylin / 2=Sphere ...
                    ' Each system is stored under its own id, so an id already in the model is
                    ' overwritten; rc keeps only the last Put's result.
                    rc = ocsys.Put(.id)
                End With
            Next
            ocsys = Nothing
            Return ""
        Catch ex As Exception
            Return "座標系の設定中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    '*******************************************************
    '*   FEMAP節点に出力座標系設定
    '*******************************************************
    Public Function FemapNodeInOutCsys(ByRef nNd As Integer, ByRef ndID() As Integer, ByRef x() As Double,
                                   ByRef y() As Double, ByRef z() As Double) As String
        ' flag starts as the entry's iType and selects the branch below; it is changed only for
        ' the iType 6 case.
        Dim flag As Integer
        Dim err As String
        Try

            err = ""
            Dim ptr As Integer
            Dim fno As Integer = 0
            Dim flagb As Integer = 0
            Dim si As Integer
            Dim ei As Integer

            Dim fenode As Object
            Dim feSet As Object
            fenode = femap.fenode
            feSet = femap.feSet
            ' Ln is walked from index 1 to num.LocalId, and the first failed lookup returns its
            ' message at once, leaving later entries unprocessed.
            For i As Integer = 1 To num.LocalId
                With Ln(i)                                                                'Local coordinate
                    flag = .iType
                    ' For iType 6, only the Gm entry reached through p(0) is checked: types 600,
                    ' 601, 602 and 640 send the entry to the node branch (flag 2), and any other
                    ' type keeps flag 6 and uses the branch for cases 3 to 6.
                    If .iType = 6 Then
                        ptr = InIdx(.p(0)).Gm
                        Select Case Gm(ptr).iType
                            Case 600, 601, 602, 640 : flag = 2
                        End Select
                    End If
                    ' An entry is processed only when defCsys is negative or outCsys is positive;
                    ' all other entries are skipped.
                    If .defCsys < 0 Or .outCsys > 0 Then
                        Select Case flag
                            Case -1, -2, -3                                 '局所座標軸、局所座標軸（解析表示）
                                Dim pAxis() As Integer
                                ' flagb is reset to 0 before every lookup because the lookup takes
                                ' it by reference and pAxis is filled along with it.
                                flagb = 0
                                err = MdFemapModel.GetPlaneNode(nNd, ndID, x, y, z, .defCsys, .axis, .coord, flagb, pAxis)
                                If err.Length <> 0 Then Return err
                                FemapNodeCsysSet(fenode, .defCsys, .outCsys, flagb, pAxis)
                            Case 1                                          '座標点
                                Dim pAxis() As Integer
                                ' One lookup is made per point, indexing y and z with the same p
                                ' as x.
                                For p As Integer = 0 To (.x.Length - 1)
                                    flagb = 0
                                    err = MdFemapModel.GetNodeCoord(nNd, ndID, x, y, z, .x(p), .y(p), .z(p), flagb, pAxis)
                                    If err.Length <> 0 Then Return err
                                    FemapNodeCsysSet(fenode, .defCsys, .outCsys, flagb, pAxis)
                                Next
                            Case 2                                          '節点
                                Dim pAxis() As Integer
                                ' p holds single indices and ranges: a positive value stands for
                                ' itself, and a value of zero or below closes a range that starts
                                ' after the previous entry. For example, p = {3, -7} visits 3,
                                ' then 4 to 7. A non-positive first entry such as {-5} visits only
                                ' 5.
                                For j As Integer = 0 To .p.Length - 1
                                    If 0 < .p(j) Then
                                        si = Math.Abs(.p(j))
                                        ei = si
                                    Else
                                        If j <> 0 Then
                                            si = Math.Abs(.p(j - 1)) + 1
                                        Else
                                            si = Math.Abs(.p(j))
                                        End If
                                        ei = Math.Abs(.p(j))
                                    End If
                                    For i1 As Integer = si To ei
                                        ' Indices whose InIdx Po is 0 are skipped without error;
                                        ' the others are looked up by their Po coordinates.
                                        If InIdx(i1).Po <> 0 Then
                                            flagb = 0
                                            fno = InIdx(i1).Po
                                            err = MdFemapModel.GetNodeCoord(nNd, ndID, x, y, z, Po(fno).x, Po(fno).y, Po(fno).z, flagb, pAxis)
                                            If err.Length <> 0 Then Return err
                                            FemapNodeCsysSet(fenode, .defCsys, .outCsys, flagb, pAxis)
                                        End If
                                    Next
                                Next
                            Case 3, 4, 5, 6                                 '線
                                Dim pAxis() As Integer
                                ' Uses the same decoding of single values and ranges as the node
                                ' branch above.
                                For j As Integer = 0 To .p.Length - 1
                                    If 0 < .p(j) Then
                                        si = Math.Abs(.p(j))
                                        ei = si
                                    Else
                                        If j <> 0 Then
                                            si = Math.Abs(.p(j - 1)) + 1
                                        Else
                                            si = Math.Abs(.p(j))
                                        End If
                                        ei = Math.Abs(.p(j))
                                    End If
                                    For i1 As Integer = si To ei
                                        flagb = 0
                                        ' This Select tests the referenced geometry's type for an
                                        ' iType 6 entry, and the entry's own iType for all other
                                        ' entries.
                                        Select Case If(.iType = 6, Gm(InIdx(i1).Gm).iType, .iType)
                                            ' These entries use a single fidx with GetCurveNode; a
                                            ' fidx of 0 skips the index.
                                            Case 3, 610 To 615, 641
                                                If Gm(InIdx(i1).Gm).fidx <> 0 Then
                                                    fno = Gm(InIdx(i1).Gm).fidx
                                                    err = MdFemapModel.GetCurveNode(fno, flagb, pAxis)
                                                    FemapNodeCsysSet(fenode, .defCsys, .outCsys, flagb, pAxis)
                                                End If
                                            Case 4, 620 To 628, 642
                                                ' With no fidxs list, the single fidx is used when
                                                ' it is nonzero; otherwise each of the nfidxs
                                                ' entries is looked up in turn.
                                                If Gm(InIdx(i1).Gm).nfidxs = 0 Then
                                                    If Gm(InIdx(i1).Gm).fidx <> 0 Then
                                                        fno = Gm(InIdx(i1).Gm).fidx
                                                        err = MdFemapModel.GetSurfaceNode(fno, flagb, pAxis)
                                                        FemapNodeCsysSet(fenode, .defCsys, .outCsys, flagb, pAxis)
                                                    End If
                                                Else
                                                    For p As Integer = 0 To Gm(InIdx(i1).Gm).nfidxs - 1
                                                        fno = Gm(InIdx(i1).Gm).fidxs(p)
                                                        err = MdFemapModel.GetSurfaceNode(fno, flagb, pAxis)
                                                        If err.Length <> 0 Then Return err
                                                        FemapNodeCsysSet(fenode, .defCsys, .outCsys, flagb, pAxis)
                                                    Next
                                                End If
                                            ' Solid entries follow the same single-fidx or
                                            ' fidxs-list rule as surfaces, but use GetSolidNode.
                                            Case 5, 630 To 633, 643
                                                If Gm(InIdx(i1).Gm).nfidxs = 0 Then
                                                    If Gm(InIdx(i1).Gm).fidx <> 0 Then
                                                        fno = Gm(InIdx(i1).Gm).fidx
                                                        err = MdFemapModel.GetSolidNode(fno, flagb, pAxis)
                                                        FemapNodeCsysSet(fenode, .defCsys, .outCsys, flagb, pAxis)
                                                    End If
                                                Else
                                                    For p As Integer = 0 To Gm(InIdx(i1).Gm).nfidxs - 1
                                                        fno = Gm(InIdx(i1).Gm).fidxs(p)
                                                        err = MdFemapModel.GetSolidNode(fno, flagb, pAxis)
                                                        If err.Length <> 0 Then Return err
                                                        FemapNodeCsysSet(fenode, .defCsys, .outCsys, flagb, pAxis)
                                                    Next
                                                End If
                                        End Select
                                        ' The error is checked once per index, after
                                        ' FemapNodeCsysSet has already been called with the lookup
                                        ' result. The fidxs loops return at the first failed lookup.
                                        If err.Length <> 0 Then Return err
                                    Next
                                Next
                        End Select
                    End If
                End With
            Next
            ' Only fenode is cleared before the success return.
            fenode = Nothing

            Return ""
        Catch ex As Exception
            ' Any exception raised in the loops, including a bad array index, ends up here as a
            ' message with the stack trace.
            Return "節点の座標系設定中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
End Module
