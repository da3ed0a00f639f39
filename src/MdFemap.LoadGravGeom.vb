' Creates loads in FEMAP through its API. FemapLoadGrav writes a body acceleration load set.
' FemapLoadGeom adds pressure, force, moment and other loads to geometry listed by ID. Both read
' the shared MdMain.Main.Dimension and the Gm and InIdx tables. Both return an empty string on
' success and a message otherwise.
Option Strict Off
Option Explicit On
Partial Module MdFemap

#Region "荷重"
    ''' <summary>
    ''' Stores a body acceleration in load set IdLoad, each component being the direction value
    ''' times Grav; for example Grav 9.8 with LoadZ -1 gives BodyAccel(2) = -9.8. The set is written
    ''' with Put, so whatever set already had that ID is replaced by these values.
    ''' </summary>
    Function FemapLoadGrav(IdLoad As Integer, Title As String, Grav As Double, LoadX As Double, LoadY As Double, LoadZ As Double) As String
        Try

            Dim pLoadSet As femap.LoadSet
            pLoadSet = femap.feLoadSet

            pLoadSet.title = Title

            pLoadSet.IsCombination = False

            pLoadSet.IsCombination = False
            pLoadSet.CombinedScaleFactor = 0
            pLoadSet.BodyAccelOn = True

            pLoadSet.BodyAccel(0) = LoadX * Grav
            pLoadSet.BodyAccel(1) = LoadY * Grav
            pLoadSet.BodyAccel(2) = LoadZ * Grav

            pLoadSet.Put(IdLoad)

            Return ""
        Catch ex As Exception
            ' An exception is turned into a returned message that includes the stack trace, so
            ' callers must check the string rather than catch.
            Return "加速度荷重の作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    Function FemapLoadGeom(Type As String, IdLoad As Integer, Title As String,
                           sc As Double, LoadX As Double, LoadY As Double, LoadZ As Double, nGeom As Integer, IdGeom() As Integer) As String

        Try
            Dim Id As Integer
            Dim Flg As Integer, jj As Integer
            ' An empty geometry list returns success at once, before any load set is read or
            ' created.
            If nGeom = 0 Then Return ""

            Dim pPoint As Object
            Dim pCurve As Object
            Dim pSurface As Object

            Dim GeomType As Integer
            Dim LoadType As Integer

            pPoint = femap.fePoint
            pCurve = femap.feCurve
            pSurface = femap.feSurface

            Dim pLoadSet As femap.LoadSet
            pLoadSet = femap.feLoadSet


            With pLoadSet
                ' If the set does not exist yet, its ID reads -1 after Get, and it is created
                ' under Title so that the load definitions and loads below have a set to belong
                ' to.
                .Get(IdLoad)
                If .ID = -1 Then
                    .title = Title
                    .Put(IdLoad)
                End If
            End With

            Dim pLoadGeom As femap.LoadGeom
            pLoadGeom = femap.feLoadGeom
            GeomType = 0
            LoadType = 0
            Dim DefineType As Integer

            Select Case Type

                Case "P_SURFACE"
                    ' The P_SURFACE codes depend on the model dimension; any dimension other than
                    ' 2 or 3 leaves both codes at 0.
                    If MdMain.Main.Dimension = 2 Then
                        GeomType = 4
                        LoadType = 138
                    ElseIf MdMain.Main.Dimension = 3 Then
                        GeomType = 5
                        LoadType = 178
                    End If
                Case "F_POINT", "F_CURVE", "F_SURFACE", "M_POINT", "M_CURVE", "M_SURFACE", "D_POINT", "D_CURVE", "D_SURFACE", "R_POINT", "R_CURVE", "R_SURFACE"
                    'ジオメトリタイプ
                    Select Case Type
                        ' POINT types map to 3, CURVE to 4 and SURFACE to 5, regardless of whether
                        ' the load is F, M, D or R.
                        Case "F_POINT" : GeomType = 3
                        Case "F_CURVE" : GeomType = 4
                        Case "F_SURFACE" : GeomType = 5
                        Case "M_POINT" : GeomType = 3
                        Case "M_CURVE" : GeomType = 4
                        Case "M_SURFACE" : GeomType = 5
                        Case "D_POINT" : GeomType = 3
                        Case "D_CURVE" : GeomType = 4
                        Case "D_SURFACE" : GeomType = 5
                        Case "R_POINT" : GeomType = 3
                        Case "R_CURVE" : GeomType = 4
                        Case "R_SURFACE" : GeomType = 5
                        Case Else
                            Return "静荷重をジオメトリに作成中にプログラムエラーが発生しました。" & vbLf & "荷重タイプに" & Type & "はありません。"
                    End Select

                    '荷重形態
                    Select Case Type
                        Case "F_POINT" : LoadType = 81
                        Case "F_CURVE" : LoadType = 121
                        Case "F_SURFACE" : LoadType = 161
                        Case "M_POINT" : LoadType = 82
                        Case "M_CURVE" : LoadType = 124
                        Case "M_SURFACE" : LoadType = 164
                        Case "D_POINT" : LoadType = 83
                        Case "D_CURVE" : LoadType = 127
                        Case "D_SURFACE" : LoadType = 167
                        Case "R_POINT" : LoadType = 84
                        Case "R_CURVE" : LoadType = 128
                        Case "R_SURFACE" : LoadType = 168
                        Case Else
                            Return "静荷重をジオメトリに作成中にプログラムエラーが発生しました。" & vbLf & "荷重タイプに" & Type & "はありません。"
                    End Select

                    ' DefineType is set only on this branch, so P_SURFACE and unknown types keep
                    ' 0.
                    DefineType = 14
            End Select

            ' An unknown Type matches no case here, so nothing is written, Id stays 0 and the
            ' zero-count message is returned.
            Select Case Type
                Case "P_SURFACE", "F_POINT", "F_CURVE", "F_SURFACE", "M_POINT", "M_CURVE", "M_SURFACE", "D_POINT", "D_CURVE", "D_SURFACE", "R_POINT", "R_CURVE", "R_SURFACE"
                    ' A blank Title does not overwrite the title already on the set, but the set
                    ' is still put again.
                    If Not Title.Trim.Length = 0 Then pLoadSet.title = Title
                    pLoadSet.Put(IdLoad)
                    pLoadGeom.setID = IdLoad

                    Select Case Type
                        Case "P_SURFACE"
                            pLoadGeom.geomTYPE = GeomType
                            pLoadGeom.type = LoadType
                            ' For pressure, sc is the pressure value, and LoadDefinitionID is set
                            ' to the load set ID rather than to a newly created definition.
                            pLoadGeom.Pressure = sc
                            pLoadGeom.CornerPressure = False
                            pLoadGeom.LoadDefinitionID = IdLoad
                            pLoadGeom.expanded = False
                            If MdMain.Main.Dimension = 2 Then
                            ElseIf MdMain.Main.Dimension = 3 Then
                                pLoadGeom.FaceNumber = 1
                            End If
                        Case "F_POINT", "F_CURVE", "F_SURFACE", "M_POINT", "M_CURVE", "M_SURFACE", "D_POINT", "D_CURVE", "D_SURFACE", "R_POINT", "R_CURVE", "R_SURFACE"
                            Dim pLoadDef As femap.LoadDefinition
                            pLoadDef = femap.feLoadDefinition

                            pLoadDef.setID = IdLoad
                            pLoadDef.loadType = LoadType
                            pLoadDef.dataType = DefineType

                            ' Each call creates one new load definition at the next free ID, and
                            ' every load written below refers to it.
                            Dim LoadDefId As Integer = femap.Info_NextID(14)
                            pLoadDef.Put(LoadDefId)

                            pLoadGeom.geomTYPE = GeomType
                            pLoadGeom.type = LoadType
                            ' sc is the magnitude and LoadX, LoadY and LoadZ are its components,
                            ' with all three components switched on.
                            pLoadGeom.LoadValue = sc
                            pLoadGeom.x = LoadX
                            pLoadGeom.y = LoadY
                            pLoadGeom.z = LoadZ
                            pLoadGeom.LoadDefinitionID = LoadDefId
                            pLoadGeom.FaceNumber = 1
                            pLoadGeom.XOn = True
                            pLoadGeom.YOn = True
                            pLoadGeom.ZOn = True
                            pLoadGeom.dirmode = 0
                            pLoadGeom.dirID = 0
                            pLoadGeom.variation = 0
                            pLoadGeom.expanded = False
                    End Select

                    For jj = 0 To nGeom - 1
                        '既にジオメトリは存在しているか確認
                        Dim Exist As Boolean = False
                        Dim ist As Integer, ied As Integer
                        ' IdGeom lists IDs in a compact form. The first entry is always taken as a
                        ' single ID, using its absolute value. A later positive entry is also a
                        ' single ID. A later negative entry continues a range from the previous
                        ' end plus one up to its absolute value. For example, {5, -8, 12} visits
                        ' 5, then 6 to 8, then 12.
                        If jj = 0 Then
                            ied = Math.Abs(IdGeom(jj))
                            ist = ied
                        ElseIf 0 < IdGeom(jj) Then
                            ied = IdGeom(jj)
                            ist = ied
                        Else
                            ' This works because a VB local declared inside a loop without an
                            ' initializer keeps its value from the previous pass; ied still holds
                            ' the last ID visited.
                            ied = ied + 1
                            ist = Math.Abs(IdGeom(jj))
                        End If

                        ' Despite the names, ied is the start of the range and ist is its end.
                        For ii = ied To ist
                            ' Entries whose fidx is 0 are skipped with no load written.
                            If 0 <> Gm(InIdx(ii).Gm).fidx Then
                                '既にジオメトリは存在している
                                If Type.IndexOf("POINT") <> -1 Then
                                    Flg = pPoint.Get(Gm(InIdx(ii).Gm).fidx)
                                    If -1 = Flg Then Exist = True
                                ElseIf Type.IndexOf("CURVE") <> -1 Then
                                    Flg = pCurve.Get(Gm(InIdx(ii).Gm).fidx)
                                    If -1 = Flg Then Exist = True
                                ElseIf Type.IndexOf("SURFACE") <> -1 Then
                                    ' In a 2D model a SURFACE load is checked against a curve,
                                    ' since the surface code used is the curve's code 4.
                                    If MdMain.Main.Dimension = 2 Then
                                        Flg = pCurve.Get(Gm(InIdx(ii).Gm).fidx)
                                    Else
                                        Flg = pSurface.Get(Gm(InIdx(ii).Gm).fidx)
                                    End If
                                    If -1 = Flg Then Exist = True
                                End If
                                If Exist Then
                                    ' An entry with several fidxs gets one load per entry;
                                    ' otherwise a single load goes on fidx.
                                    If Gm(InIdx(ii).Gm).nfidxs <= 1 Then
                                        pLoadGeom.geomID = Gm(InIdx(ii).Gm).fidx
                                        ' Every load gets a new ID from NextEmptyID, so repeated
                                        ' or overlapping ranges write duplicate loads rather than
                                        ' overwrite.
                                        pLoadGeom.Put(pLoadGeom.NextEmptyID())
                                        Id = Id + 1
                                    Else
                                        For kk = 0 To Gm(InIdx(ii).Gm).nfidxs - 1
                                            pLoadGeom.geomID = Gm(InIdx(ii).Gm).fidxs(kk)
                                            pLoadGeom.Put(pLoadGeom.NextEmptyID())
                                            Id = Id + 1
                                        Next
                                    End If
                                End If
                            End If
                        Next
                    Next
                    pLoadGeom = Nothing

            End Select

            ' Only 2D models expand the load set after the loads are added.
            If MdMain.Main.Dimension = 2 Then
                pLoadSet.Expand()
            End If

            pLoadSet = Nothing
            pLoadGeom = Nothing
            pPoint = Nothing
            pCurve = Nothing
            pSurface = Nothing

            ' Writing no load at all is reported as a message, so an empty return means at least
            ' one load was created.
            If Id = 0 Then
                Return "荷重の設定数が0でした。"
            Else
                Return ""
            End If
        Catch ex As Exception
            Return "ジオメトリから静荷重データの作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

#End Region


End Module
