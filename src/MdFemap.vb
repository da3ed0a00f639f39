' Builds a FEMAP analysis model through the FEMAP API, exports it for a chosen solver, optionally
' runs that solver and saves the model, all from one entry point, FemapCreatModel. Every helper
' returns a message string: an empty string means success, and any non-empty string stops the
' build and is passed back to the caller. Main.StepNo picks how far the build goes: 3 or less
' builds geometry, 2 or less also adds properties, meshing, loads and renumbering, 1 or less also
' exports, and 0 also runs the solver. The module-level colour table, the super-point arrays and
' the shared return code rc are reset or overwritten during that sequence. FemapBoundayExpand,
' FemapLoadExpand and ProcessCheck are standalone helpers that FemapCreatModel does not call.
Option Strict Off
Partial Module MdFemap
    ''' <summary>
    ''' Holds the return code of the most recent FEMAP call that stores one; FemapCreatModel reads
    ''' it after the Nastran export.
    ''' </summary>
    Public rc As Integer
    Public flMessages As Boolean
    ''' <summary>
    ''' Reset to zero at the start of every build that reaches the analysis stage.
    ''' </summary>
    Public numAllNode As Integer
    Public UserColor As UserInputColor
    ''' <summary>
    ''' These constants are declared As Object, so each holds a boxed Integer from 1 to 9 and is
    ''' compared through late binding under Option Strict Off.
    ''' </summary>
    Public TYPE_LINE As Object = 1
    Public TYPE_CURVE As Object = 2
    Public TYPE_CIRCLE As Object = 3
    Public TYPE_SPLINE As Object = 4
    Public TYPE_SURFACE As Object = 5
    Public TYPE_SOLID As Object = 6
    Public TYPE_EDITCURVE As Object = 7
    Public TYPE_CURVELALL As Object = 8
    Public TYPE_ALL As Object = 9
    ''' <summary>
    ''' The super-point arrays have MAX_SPOINT + 1 slots each, because VB array bounds are upper
    ''' indexes, and ColorId has 20 slots, 0 to 19.
    ''' </summary>
    Private numSpoint As Integer = 0, sPointIdx(MAX_SPOINT) As Integer, sPoint(MAX_SPOINT) As Integer, ColorId(19) As Integer
    ''' <summary>
    ''' Fills the 20-entry colour table and the UserColor fields with fixed values. FemapCreatModel
    ''' calls it first, so every build overwrites whatever colours were set before.
    ''' </summary>
    Public Sub InitColor()
        ColorId(0) = 137
        ColorId(1) = 50
        ColorId(2) = 100
        ColorId(3) = 76
        ColorId(4) = 77
        ColorId(5) = 28
        ColorId(6) = 4
        ColorId(7) = 6
        ColorId(8) = 7
        ColorId(9) = 67
        ColorId(10) = 10
        ColorId(11) = 12
        ColorId(12) = 15
        ColorId(13) = 17
        ColorId(14) = 20
        ColorId(15) = 70
        ColorId(16) = 120
        ColorId(17) = 72
        ColorId(18) = 24
        ColorId(19) = 74
        UserColor.Node = 46
        UserColor.Elem = 0
        UserColor.Bound = 4
        UserColor.Cupling = 100
        UserColor.Rigd = 114
        UserColor.Elas = 120
        UserColor.Orient = 0
    End Sub
    ''' <summary>
    ''' Each call is checked on the spot, so the first helper to fail decides the message returned
    ''' and nothing after it runs.
    ''' </summary>
    Public Function FemapCreatModel() As String
        Dim msg As String = ""
        Dim jj As Integer = 0
        Dim i1Id(), i2Id() As Integer
        Dim xc(), yc(), zc() As Double
        Try
            InitColor()
            ' The coordinate system and work plane are set up on every step, before any StepNo
            ' check.
            msg = FemapCreateCsys() : If msg.Length Then Return msg
            msg = SetWorkPlane() : If msg.Length Then Return msg
            ' Geometry, curve sizing and layers are built only when StepNo is 3 or less.
            If Main.StepNo <= 3 Then
                If msg.Length = 0 Then
                    msg = FemapGeometry() : If msg.Length Then Return msg
                End If
                msg = FemapViewModelGeometry() : If msg.Length Then Return msg
                If msg.Length = 0 Then
                    msg = FemapCurveSizeAll() : If msg.Length Then Return msg
                End If
                If msg.Length = 0 Then
                    msg = FemapCreateLayer() : If msg.Length Then Return msg
                End If
                If msg.Length = 0 Then
                    msg = FemapLayerSet() : If msg.Length Then Return msg
                End If
            End If
            ' The node arrays filled by GetNodeXYZ (count jj, IDs and coordinates) are shared by
            ' the mass, rigid, boundary, load and multi-point steps that follow.
            If Main.StepNo <= 2 Then
                numAllNode = 0
                msg = FemapAnalysis() : If msg.Length Then Return msg
                msg = FemapMaterial() : If msg.Length Then Return msg
                msg = FemapPropatyShell() : If msg.Length Then Return msg
                msg = FemapPropatyBar() : If msg.Length Then Return msg
                msg = FemapPropatySolid() : If msg.Length Then Return msg
                msg = FemapCurveMesh() : If msg.Length Then Return msg
                msg = FemapSuefaceMeshApproach() : If msg.Length Then Return msg
                msg = FemapSurfaceMeshSize() : If msg.Length Then Return msg
                msg = FemapSurfaceAutoMesh() : If msg.Length Then Return msg
                msg = FemapSolidMeshSize() : If msg.Length Then Return msg
                msg = FemapElement() : If msg.Length Then Return msg
                If num.Solid Then
                    ' The element-type argument is passed to FemapElementTypeDelete as it stands,
                    ' and only when the model has solids.
                    msg = FemapElementTypeDelete(32) : If msg.Length Then Return msg
                End If
                msg = FemapCheckModel() : If msg.Length Then Return msg
                msg = GetNodeXYZ(jj, i1Id, i2Id, xc, yc, zc) : If msg.Length Then Return msg
                msg = FemapMass(jj, i1Id, xc, yc, zc) : If msg.Length Then Return msg
                msg = FemapPropatyElass() : If msg.Length Then Return msg
                Dim eMode As Integer = 0
                msg = FemapRigid1(eMode, jj, i1Id, xc, yc, zc) : If msg.Length Then Return msg
                msg = FemapRigid2(eMode, jj, i1Id, xc, yc, zc) : If msg.Length Then Return msg
                msg = FemapCheckModel() : If msg.Length Then Return msg
                ' Nodes and elements are renumbered after the second model check. GetNodeXYZ then
                ' refills the node arrays, so the steps after it get IDs and coordinates as they
                ' stand after renumbering.
                msg = RenumberNode() : If msg.Length Then Return msg
                If msg.Length Then Return msg
                msg = RenumberElemment() : If msg.Length Then Return msg
                If msg.Length Then Return msg
                msg = GetNodeXYZ(jj, i1Id, i2Id, xc, yc, zc) : If msg.Length Then Return msg
                msg = FemapNodeInOutCsys(jj, i1Id, xc, yc, zc) : If msg.Length Then Return msg
            End If
            If Main.StepNo <= 2 Then
                msg = FemapBoundary(jj, i1Id, xc, yc, zc) : If msg.Length Then Return msg
                If msg.Length Then Return msg
                msg = FemapSupport() : If msg.Length Then Return msg
                msg = FemapLoad(jj, i1Id, i2Id, xc, yc, zc) : If msg.Length Then Return msg
                msg = FemapDload() : If msg.Length Then Return msg
                msg = FemapTable() : If msg.Length Then Return msg
                ' The super-point count and both arrays are cleared before FemapMultiPoint, so
                ' nothing is left over from an earlier build in the same session.
                numSpoint = 0
                Array.Clear(sPoint, 0, sPoint.Length)
                Array.Clear(sPointIdx, 0, sPointIdx.Length)
                msg = FemapMultiPoint(numSpoint, sPoint, jj, i1Id, xc, yc, zc) : If msg.Length Then Return msg
            End If
            ' StepNo picks the final view: 0 gives the static view, 1 or 2 the model view, 3 the
            ' geometry view. Any other value leaves the view unchanged.
            Select Case Main.StepNo
                Case 0
                    msg = FemapViewStatic() : If msg.Length Then Return msg
                Case 1, 2
                    msg = FemapViewModel() : If msg.Length Then Return msg
                Case 3
                    msg = FemapViewGeometry() : If msg.Length Then Return msg
            End Select
            If Main.FileCheck.Length Then
                msg = CheckOutputList(Main.FileCheck) : If msg.Length Then Return msg
            End If
            ' Solvers 0 to 2 all write Nastran format with different fType codes, for example
            ' Solver 2 gives fType 1. Solvers 3 to 6 pass the default fType of 8 to their own
            ' writers.
            If Main.StepNo <= 1 AndAlso Main.FileExport.Trim.Length Then
                Dim fType As Integer = 8
                Select Case Main.Solver
                    Case 0 To 2
                        If Main.Solver = 0 Then
                            fType = 0
                        ElseIf Main.Solver = 1 Then
                            fType = 8
                        ElseIf Main.Solver = 2 Then
                            fType = 1
                        End If
                        rc = femap.feFileWriteNastran(fType, Main.FileExport.Trim)
                        ' Only a return code of 3 from the Nastran writer is treated as failure.
                        If rc = 3 Then Return "FEMAPモデルデータからのエクスポートに失敗しました。"
                        ' The CMASS2 and PBAR post-processing edits the file just written, so it
                        ' has to follow feFileWriteNastran.
                        If num.Support Then
                            msg = PutCmass2(Main.FileExport.Trim) : If msg.Length Then Return msg
                        End If
                        msg = ChnPbar(Main.FileExport.Trim) : If msg.Length Then Return msg
                    Case 3
                        femap.feFileWriteAnsys(fType, Main.FileExport.Trim)
                    Case 4
                        femap.feFileWriteAbaqus(fType, Main.FileExport.Trim)
                    Case 5
                        femap.feFileWriteDyna(fType, Main.FileExport.Trim)
                    Case 6
                        femap.feFileWriteMarc(fType, Main.FileExport.Trim)
                End Select
            End If
            ' The solver is run only at step 0, after the export above has written
            ' Main.FileExport.
            If Main.StepNo <= 0 AndAlso Main.FileExport.Trim.Length Then
                Dim Commandname As String = Opt.CommandName : If Commandname Is Nothing Then Commandname = ""
                Dim CommandPara As String = Opt.CommandPara : If CommandPara Is Nothing Then CommandPara = ""
                Select Case SolVerName(Main.Solver)
                    Case "NX/NASTRAN"
                    Case "MSC/NASTRAN"
                        ' Blank options fall back to registry values stored under the
                        ' application's product name, section "Option", with keys built from the
                        ' solver name plus "_Com" or "_Para".
                        If Commandname.Length = 0 Then Commandname = GetSetting(My.Application.Info.ProductName, "Option", SolVerName(Main.Solver) + "_Com", "C:\Users\user01\AppData\Roaming\MSC.Software\MSC_Nastran\bin\nastranw.exe")
                        If CommandPara.Length = 0 Then CommandPara = GetSetting(My.Application.Info.ProductName, "Option", SolVerName(Main.Solver) + "_Para", "&INPUT bat=no")
                        If Commandname.Length = 0 Then Return "DOSコマンド名が入力されていません｢オプション｣→｢ソルバー｣メニューをクリックしてDOSコマンドを入力して下さい。"
                        If CommandPara.Length = 0 Then Return "パラメータが入力されていません｢オプション｣→｢ソルバー｣メニューをクリックしてパラメータを入力して下さい。"
                        If CommandPara.ToUpper.IndexOf("&INPUT") = -1 Then Return "DOSコマンドのパラメータに&INPUTが入力されていません。｢オプション｣→｢ソルバー｣メニューをクリックしてパラメータに&INPUTを入力して下さい。"
                    Case Else
                        ' In this branch an empty parameter string also fails the &INPUT check
                        ' below, because IndexOf on an empty string returns -1.
                        If Commandname.Length = 0 Then Commandname = GetSetting(My.Application.Info.ProductName, "Option", SolVerName(Main.Solver) + "_Com", "")
                        If Commandname.Length = 0 Then Return "DOSコマンド名が入力されていません｢オプション｣→｢ソルバー｣メニューをクリックしてDOSコマンドを入力して下さい。"
                        If CommandPara.Length = 0 Then CommandPara = GetSetting(My.Application.Info.ProductName, "Option", SolVerName(Main.Solver) + "_Para", "")
                        If CommandPara.ToUpper.IndexOf("&INPUT") = -1 Then Return "DOSコマンドのパラメータに&INPUTが入力されていません。｢オプション｣→｢ソルバー｣メニューをクリックしてパラメータに&INPUTを入力して下さい。"
                End Select
                Select Case SolVerName(Main.Solver)
                    Case "NX/NASTRAN"
                        ' This solver runs through FEMAP's analysis manager, so the command-name
                        ' and file checks above and below do not apply to it.
                        CType(femap.feAnalysisMgr, Global.femap.AnalysisMgr).Analyze(1)
                    Case Else
                        If Commandname.Length AndAlso Not IO.File.Exists(Commandname) Then Return "DOSコマンドの" + Commandname + "は存在しません。"
                        Dim ParaCommand As String = CommandPara
                        ' The whole parameter string is upper-cased. &INPUT matches in any case,
                        ' and the remaining parameters reach the solver upper-case. The file is
                        ' quoted, so a path with spaces stays one argument.
                        ParaCommand = ParaCommand.ToUpper.Replace("&INPUT", """" & Main.FileExport & """")
                        ' The working directory is switched to the export file's folder for the
                        ' run and restored on both the success path and the failure path. The call
                        ' blocks until the solver process exits.
                        Dim defaultDir As String = IO.Directory.GetCurrentDirectory
                        Try
                            IO.Directory.SetCurrentDirectory(IO.Path.GetDirectoryName(Main.FileExport))
                            Dim p1 As Process = Process.Start(Commandname, ParaCommand)
                            p1.WaitForExit() : p1.Close() : p1.Dispose()
                        Catch ex As Exception
                            IO.Directory.SetCurrentDirectory(defaultDir)
                            Return SolVerName(Main.Solver) + "の実行に失敗しました。" + vbLf + "オプションのDOSコマンドとパラメータをチェックして下さい。"
                        End Try
                        IO.Directory.SetCurrentDirectory(defaultDir)
                End Select
            End If
            ' The model is saved only when a FEMAP file name is set, and this happens after any
            ' solver run.
            If Main.FileFemap.Trim.Length Then
                rc = femap.fefilesaveas(False, Main.FileFemap)
            End If
            Return ""
        Catch ex As Exception
            ' Unexpected exceptions come back as a message holding the exception text and stack
            ' trace instead of being thrown.
            Return "解析モデルの作成及び実行中に予期しないエラーが発生しました。" + vbLf + ex.Message + vbLf + ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' Sets Flag to False when a running process matches ProcName, ignoring case, and True
    ''' otherwise. Process.ProcessName has no ".exe" extension, so ProcName has to be given without
    ''' it.
    ''' </summary>
    Public Function ProcessCheck(ByVal ProcName As String, ByRef Flag As Boolean) As String
        Try
            Dim p As Process() = Process.GetProcesses()
            Flag = True
            For Each p1 As Process In p
                If ProcName.ToUpper = p1.ProcessName.ToUpper Then
                    Flag = False
                    Exit For
                End If
            Next
            Return ""
        Catch ex As Exception
            Return "解析コード実行終了のチェック中に予期しないエラーが発生しました。" + vbLf + ex.Message + vbLf + ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' Visits every node constraint in every constraint set and leaves each one with expanded set
    ''' to True. An entry that is already expanded is first written back collapsed and then written
    ''' again expanded.
    ''' </summary>
    Public Function FemapBoundayExpand() As String
        Try
            Dim BCSets = femap.feBCSet()
            Dim bcs = femap.feBCNode()
            While BCSets.Next
                ' Setting ID to -1 restarts the Next walk at the beginning of the current set.
                bcs.setID = BCSets.ID : bcs.ID = -1
                While bcs.next
                    If bcs.expanded Then
                        bcs.expanded = False
                        bcs.Put(bcs.ID)
                    End If
                    bcs.expanded = True
                    bcs.Put(bcs.ID)
                End While
            End While
            Return ""
        Catch ex As Exception
            Return "拘束条件を展開中に予期しないエラーが発生しました。" + vbLf + ex.Message + vbLf + ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' Has no declared return type, so under Option Strict Off it returns Object holding the
    ''' message string. It walks every mesh load in every load set and writes back with expanded set
    ''' to False any load that was expanded.
    ''' </summary>
    Public Function FemapLoadExpand()
        Try
            Dim BCSets = femap.feBCSet()
            Dim bcs = femap.feBCNode()
            Dim loadSets = femap.feLoadSet()
            Dim loads = femap.feLoadMesh()
            While loadSets.Next
                loads.setID = loadSets.ID : loads.ID = -1

                While loads.next
                    If (loads.expanded) Then
                        loads.expanded = False
                        loads.Put(loads.ID)
                    End If
                End While
            End While
            Return ""
        Catch ex As Exception
            Return "静荷重条件を展開中に予期しないエラーが発生しました。" + vbLf + ex.Message + vbLf + ex.StackTrace
        End Try
    End Function

    Public Function FemapGeometry() As String
        Try
            Dim msg As String = ""
            ' At step 2 or less, geometry is skipped entirely when the model has no materials,
            ' bars or shells. At step 3 it is always built.
            If Main.StepNo <= 2 AndAlso num.Material = 0 AndAlso num.Bar = 0 AndAlso num.Shell = 0 Then Return ""
            ' Points are created in their own pass ahead of curves, surfaces and solids, and a
            ' failure there prevents the second pass.
            msg = FemapGeometryPoint() : If msg.Length Then Return msg
            msg = FemapGeometryCurveSurfaceSolid() : If msg.Length Then Return msg
            Return ""
        Catch ex As Exception
            Return "モデルの形状データ作成中に予期しないエラーが発生しました。" + vbLf + ex.Message + vbLf + ex.StackTrace
        End Try
    End Function
End Module
