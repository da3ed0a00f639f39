' Replicates surface auto-mesh, solid mesh size, solid auto-mesh, nodal mass, rigid element and
' multi-point constraint records according to the repeat definitions in CopySup, CopySom, CopySop,
' CopyMs, CopyRe and CopyMp. Each function walks its definitions in order and shifts each source
' ID in the range idf..idl by an increment times the repetition j. It appends the new record after
' the current count held in num and registers it in the shared InIdx lookup, so later steps and
' later definitions find it by ID. After the first stage of a definition, the range end moves to
' the last generated ID, so later stages repeat the copies as well as the originals. Each function
' returns an empty string on success, or a message on the first conflict or exception; records
' added before that point stay in place.
Partial Module MdInput

    '--------------------------------------------------------------------------------
    '　機能：MDBに入力された形状データから、データをコピーしする
    '　引数：なし
    '　戻値：コピーデータ作成中にエラーが発生した場合はエラーメッセージ
    '　　　　その他は空文字
    '--------------------------------------------------------------------------------
    Function ModelCopySurfaceAutoMesh() As String

        Dim idf As Integer
        Dim idl As Integer
        Dim inc() As Integer
        Dim incs() As Integer

        Dim i As Integer, j As Integer, k As Integer
        Dim l As Integer, iinc As Integer, iCount As Integer
        Dim idd As Integer, id As Integer, iSum As Integer

        Try

            ' Definitions run from 1 to num.CopySup in order. Because InIdx is updated as copies
            ' are made, a later definition whose range covers IDs created by an earlier one copies
            ' those too.
            For iCount = 1 To num.CopySup

                idf = CopySup(iCount).idf
                idl = CopySup(iCount).idl
                inc = CopySup(iCount).inc
                incs = CopySup(iCount).incs

                ' Each index l of n is one repeat stage with its own count n(l), ID increment
                ' inc(l) and range shift incs(l). inc and incs need at least as many entries as n,
                ' or the out-of-range access is caught below.
                For l = 0 To CopySup(iCount).n.Length - 1
                    ' From the second stage on, the range end becomes the last generated ID, so
                    ' the stage repeats the originals plus everything produced so far. Example:
                    ' idf=1, idl=3, n(0)=2, inc(0)=10 creates 11..13 and 21..23, so stage 1 scans
                    ' 1..23. If stage 0 created nothing, iSum keeps whatever value it last had.
                    If l <> 0 Then idl = iSum
                    iinc = CopySup(iCount).n(l)
                    For j = 1 To iinc
                        For k = idf To idl
                            ' IDs with no surface auto-mesh record are gaps in the range and are
                            ' skipped. InIdx holds the slot index in Sup, and 0 means the ID is
                            ' absent.
                            If InIdx(k).Sup = 0 Then Continue For
                            ' The new ID is the source ID plus inc(l) per repetition; repetition j
                            ' of ID 5 with inc 100 gets ID 5+100*j.
                            iSum = k + inc(l) * j
                            ' A target ID already in use stops the whole copy with a message
                            ' naming the source and target. Copies made earlier in this call are
                            ' not removed.
                            If InIdx(iSum).Sup <> 0 Then
                                Return "サーフェイスオートメッシュデータのコピーID:" & k.ToString & "が既存ID:" & iSum.ToString & "データと重複しました。" & vbLf & _
                                    "最初のID:" & CopySup(iCount).idf.ToString & "と最後のID:" & CopySup(iCount).idl.ToString & "の形状の繰り返しデータの増分値をチェックして下さい。"
                            End If
                            ' The record is appended at the next free slot, and the count doubles
                            ' as that slot's index.
                            num.SurfAutoMesh += 1
                            ' idd is the slot of the source record. It is read after the slot
                            ' count grows but before the new slot is filled.
                            idd = InIdx(k).Sup
                            With Sup(num.SurfAutoMesh)
                                .id = iSum
                                ' The new ID is registered at once, so a later iteration aiming at
                                ' the same ID is reported as a duplicate.
                                InIdx(iSum).Sup = num.SurfAutoMesh
                                .iType = Sup(idd).iType
                                ' Only iType 0 carries the range and mesher settings; for any
                                ' other type the copy gets just id and iType.
                                Select Case .iType
                                    Case 0
                                        ' The record's own ID range moves by incs(l) per
                                        ' repetition, separately from the record ID increment
                                        ' inc(l). For example, idf 200 with incs 50 and j=2 gives
                                        ' 300.
                                        .idf = Sup(idd).idf + incs(l) * j
                                        .idl = Sup(idd).idl + incs(l) * j
                                        ' The range step inc is kept as is, so only the range
                                        ' start and end move.
                                        .inc = Sup(idd).inc
                                        .ElemShape = Sup(idd).ElemShape
                                        .Mesher = Sup(idd).Mesher
                                        .MidsideGeom = Sup(idd).MidsideGeom
                                        .MidsideAngle = Sup(idd).MidsideAngle
                                        .ConnectEdgeNodeTol = Sup(idd).ConnectEdgeNodeTol
                                        .SmoothLaplacian = Sup(idd).SmoothLaplacian
                                        .SmoothIter = Sup(idd).SmoothIter
                                        .SmoothTolerance = Sup(idd).SmoothTolerance
                                        .OffsetFrom = Sup(idd).OffsetFrom
                                        .Offset = Sup(idd).Offset
                                        .MapPedLevel = Sup(idd).MapPedLevel
                                        .MapAngleDeviation = Sup(idd).MapAngleDeviation
                                        .MapMinCornerAngle = Sup(idd).MapMinCornerAngle
                                        .MapEqualOnly = Sup(idd).MapEqualOnly
                                        .MapSubdivisions = Sup(idd).MapSubdivisions
                                        .MapSplitQuads = Sup(idd).MapSplitQuads
                                        .MapAltTri = Sup(idd).MapAltTri
                                        .MapRightBias = Sup(idd).MapRightBias
                                        .PostMeshCleanup = Sup(idd).PostMeshCleanup
                                        .QuadMeshLayers = Sup(idd).QuadMeshLayers
                                        .QuadCutAngle = Sup(idd).QuadCutAngle
                                        .MinBetween = Sup(idd).MinBetween
                                        .MaxAspect = Sup(idd).MaxAspect
                                        .QuickCutNodes = Sup(idd).QuickCutNodes
                                End Select
                            End With
                        Next
                    Next
                Next
            Next
            ' An empty string tells the caller every definition was applied.
            Return ""

        Catch ex As Exception
            ' Any runtime error, such as an index past an array bound, is returned as text with
            ' the exception message and stack trace instead of being thrown.
            Return "｢サーフェイスオートメッシュ｣データのコピー中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    '--------------------------------------------------------------------------------
    '　機能：MDBに入力されたソリッドメッシュサイズデータから、データをコピーしする
    '　引数：なし
    '　戻値：コピーデータ作成中にエラーが発生した場合はエラーメッセージ
    '　　　　その他は空文字
    '--------------------------------------------------------------------------------
    Function ModelCopySolidMeshSize() As String

        Dim idf As Integer
        Dim idl As Integer
        Dim inc() As Integer
        Dim incs() As Integer

        Dim i As Integer, j As Integer, k As Integer
        Dim l As Integer, iinc As Integer, iCount As Integer
        Dim idd As Integer, id As Integer, iSum As Integer

        Try

            ' Uses the same stage and range logic as the surface auto-mesh copy, applied to the
            ' solid mesh size table Som through InIdx(...).Som and the CopySom definitions.
            For iCount = 1 To num.CopySom

                idf = CopySom(iCount).idf
                idl = CopySom(iCount).idl
                inc = CopySom(iCount).inc
                incs = CopySom(iCount).incs

                For l = 0 To CopySom(iCount).n.Length - 1
                    ' Stage l>0 scans up to the last ID generated. With IDs 1..2 and two stages of
                    ' n=1, inc 10 then 100, stage 0 gives 11 and 12, and stage 1 scans 1..12,
                    ' giving 101, 102, 111 and 112.
                    If l <> 0 Then idl = iSum
                    iinc = CopySom(iCount).n(l)
                    For j = 1 To iinc
                        For k = idf To idl
                            ' A 0 in InIdx(k).Som means there is no solid mesh size record with
                            ' that ID.
                            If InIdx(k).Som = 0 Then Continue For
                            iSum = k + inc(l) * j
                            ' A duplicate target ID aborts with a message; earlier copies stay in
                            ' Som.
                            If InIdx(iSum).Som <> 0 Then
                                Return "ソリッドメッシュサイズデータのコピーID:" & k.ToString & "が既存ID:" & iSum.ToString & "データと重複しました。" & vbLf & _
                                    "最初のID:" & CopySom(iCount).idf.ToString & "と最後のID:" & CopySom(iCount).idl.ToString & "の形状の繰り返しデータの増分値をチェックして下さい。"
                            End If
                            ' num.SolidMeshSize is both the new count and the slot written next.
                            num.SolidMeshSize += 1
                            idd = InIdx(k).Som
                            With Som(num.SolidMeshSize)
                                .id = iSum
                                InIdx(iSum).Som = num.SolidMeshSize
                                .iType = Som(idd).iType
                                Select Case .iType
                                    Case 0
                                        ' For iType 0 the range start and end move by incs(l)*j;
                                        ' other types get only id and iType.
                                        .idf = Som(idd).idf + incs(l) * j
                                        .idl = Som(idd).idl + incs(l) * j
                                        .inc = Som(idd).inc
                                        .hexmesh = Som(idd).hexmesh
                                        .meshsize = Som(idd).meshsize
                                        .replaceall = Som(idd).replaceall
                                        .minedge = Som(idd).minedge
                                        .maxangle = Som(idd).maxangle
                                        .maxonsmall = Som(idd).maxonsmall
                                        .smallsize = Som(idd).smallsize
                                        .vertexaspect = Som(idd).vertexaspect
                                        .mappedrefinement = Som(idd).mappedrefinement
                                        .growthfactor = Som(idd).growthfactor
                                        .refineratio = Som(idd).refineratio
                                        .refinesurf = Som(idd).refinesurf
                                        .matchadjacent = Som(idd).matchadjacent
                                        .adjustcolor = Som(idd).adjustcolor
                                End Select
                            End With
                        Next
                    Next
                Next
            Next
            Return ""

        Catch ex As Exception
            ' Exceptions become the returned message, so callers detect failure by a non-empty
            ' string.
            Return "｢ソリッドメッシュサイズ｣データのコピー中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    '--------------------------------------------------------------------------------
    '　機能：MDBに入力されたソリッドオートメッシュデータから、データをコピーしする
    '　引数：なし
    '　戻値：コピーデータ作成中にエラーが発生した場合はエラーメッセージ
    '　　　　その他は空文字
    '--------------------------------------------------------------------------------
    Function ModelCopySolidAutoMesh() As String

        Dim idf As Integer
        Dim idl As Integer
        Dim inc() As Integer
        Dim incs() As Integer

        Dim i As Integer, j As Integer, k As Integer
        Dim l As Integer, iinc As Integer, iCount As Integer
        Dim idd As Integer, id As Integer, iSum As Integer

        Try

            ' Mirrors the two preceding copies for the solid auto-mesh table Sop, counted by
            ' num.SolidAutoMesh and indexed through InIdx(...).Sop.
            For iCount = 1 To num.CopySop

                idf = CopySop(iCount).idf
                idl = CopySop(iCount).idl
                inc = CopySop(iCount).inc
                incs = CopySop(iCount).incs

                For l = 0 To CopySop(iCount).n.Length - 1
                    ' Widening idl to the last generated ID lets each later stage repeat earlier
                    ' copies too.
                    If l <> 0 Then idl = iSum
                    iinc = CopySop(iCount).n(l)
                    For j = 1 To iinc
                        For k = idf To idl
                            ' Absent IDs in the range are skipped without error.
                            If InIdx(k).Sop = 0 Then Continue For
                            iSum = k + inc(l) * j
                            ' Any target ID already present aborts the copy with a message naming
                            ' both IDs.
                            If InIdx(iSum).Sop <> 0 Then
                                Return "最後のソリッドオートメッシュのコピーID:" & k.ToString & "が既存ID:" & iSum.ToString & "データと重複しました。" & vbLf & _
                                    "最初のID:" & CopySop(iCount).idf.ToString & "と最後のID:" & CopySop(iCount).idl.ToString & "の形状の繰り返しデータの増分値をチェックして下さい。"
                            End If
                            num.SolidAutoMesh += 1
                            ' The new slot is num.SolidAutoMesh after the increment; the source
                            ' slot idd comes from the old ID's lookup.
                            idd = InIdx(k).Sop
                            With Sop(num.SolidAutoMesh)
                                .id = iSum
                                InIdx(iSum).Sop = num.SolidAutoMesh
                                .iType = Sop(idd).iType
                                Select Case .iType
                                    Case 0
                                        ' For iType 0 the range shifts by incs(l)*j, while the
                                        ' element and midside settings are copied unchanged.
                                        .idf = Sop(idd).idf + incs(l) * j
                                        .idl = Sop(idd).idl + incs(l) * j
                                        .inc = Sop(idd).inc
                                        .elemshape = Sop(idd).elemshape
                                        .surfacemeshonly = Sop(idd).surfacemeshonly
                                        .tetgrowth = Sop(idd).tetgrowth
                                        .checksurfelem = Sop(idd).checksurfelem
                                        .deleteSurfElem = Sop(idd).deleteSurfElem
                                        .midsidegeom = Sop(idd).midsidegeom
                                        .midsideangle = Sop(idd).midsideangle
                                End Select
                            End With
                        Next
                    Next
                Next
            Next

            ' Reached only when every stage of every definition finished without conflict.
            Return ""

        Catch ex As Exception
            Return "｢ソリッドオートメッシュ｣データのコピー中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function
    '--------------------------------------------------------------------------------
    '　機能：MDBに入力された節点質量データから、データをコピーしする
    '　引数：なし
    '　戻値：コピーデータ作成中にエラーが発生した場合はエラーメッセージ
    '　　　　その他は空文字
    '--------------------------------------------------------------------------------
    Public Function ModelCopyMass() As String

        Dim idf As Integer
        Dim idl As Integer
        Dim n() As Integer
        Dim incM() As Integer
        Dim incP() As Integer
        Dim x() As Double
        Dim y() As Double
        Dim z() As Double

        Dim i As Integer, j As Integer, k As Integer
        Dim l As Integer, iinc As Integer, iCount As Integer
        Dim idBase As Integer, iSum As Integer


        Try

            ' Each CopyMs definition carries per-stage coordinate offsets x, y, z and a point
            ' increment incP, in addition to the ID increment incM.
            For iCount = 1 To num.CopyMs

                idf = CopyMs(iCount).idf
                idl = CopyMs(iCount).idl
                n = CopyMs(iCount).n
                incM = CopyMs(iCount).incM
                incP = CopyMs(iCount).incP
                x = CopyMs(iCount).x
                y = CopyMs(iCount).y
                z = CopyMs(iCount).z

                For l = 0 To n.Length - 1
                    ' From the second stage the range end is the last generated mass ID. For
                    ' example, IDs 1..2 with n(0)=3 and incM(0)=10 end at 32, so stage 1 scans
                    ' 1..32.
                    If l <> 0 Then idl = iSum
                    iinc = n(l)
                    For j = 1 To iinc
                        For k = idf To idl
                            idBase = InIdx(k).Ms
                            ' IDs without a mass record are skipped.
                            If idBase <> 0 Then
                                ' Only masses whose input type matches the definition's iType are
                                ' copied; others in the range are left out without any message.
                                If CopyMs(iCount).iType = Ms(idBase).iType Then
                                    iSum = k + incM(l) * j
                                    ' A target ID already holding a mass aborts the copy; masses
                                    ' added before it remain.
                                    If InIdx(iSum).Ms <> 0 Then
                                        Return "節点質量データのコピー中にコピーID:" & k.ToString & "が既存ID:" & iSum.ToString & "データと重複しました。" & vbLf & _
                                            "最初のID:" & CopyMs(iCount).idf.ToString & "と最後のID:" & CopyMs(iCount).idl.ToString & "の形状の繰り返しデータの増分値をチェックして下さい。"
                                    End If
                                    num.Mass += 1
                                    With Ms(num.Mass)
                                        .id = iSum
                                        InIdx(iSum).Ms = num.Mass
                                        ' Type 1 masses are placed by coordinates, which move by
                                        ' (x(l), y(l), z(l)) per repetition; x 0.0 with x(l)=2.5
                                        ' and j=2 gives 5.0. Type 2 masses refer to a point whose
                                        ' number grows by incP(l)*j. For any other type neither
                                        ' coordinates nor p are set.
                                        If Ms(idBase).iType = 1 Then
                                            .x = Ms(idBase).x + x(l) * j
                                            .y = Ms(idBase).y + y(l) * j
                                            .z = Ms(idBase).z + z(l) * j
                                        ElseIf Ms(idBase).iType = 2 Then
                                            .p = Ms(idBase).p + incP(l) * j
                                        End If
                                        ' The mass value and the three offsets are the same for
                                        ' every copy.
                                        .Mass = Ms(idBase).Mass
                                        .Offx = Ms(idBase).Offx
                                        .Offy = Ms(idBase).Offy
                                        .Offz = Ms(idBase).Offz
                                        .iType = Ms(idBase).iType
                                    End With
                                End If
                            End If
                        Next
                    Next
                Next
            Next
            Return ""

        Catch ex As Exception
            Return "｢節点質量｣データのコピー中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    '--------------------------------------------------------------------------------
    '　機能：MDBに入力された剛体要素データから、データをコピーする
    '　引数：なし
    '　戻値：コピーデータ作成中にエラーが発生した場合はエラーメッセージ
    '　　　　その他は空文字
    '--------------------------------------------------------------------------------
    Function ModelCopyRigid() As String

        Dim idf As Integer
        Dim idl As Integer
        Dim n() As Integer
        Dim incR() As Integer
        Dim incP() As Integer
        Dim incS() As Integer
        Dim x() As Double
        Dim y() As Double
        Dim z() As Double

        Dim i As Integer, j As Integer, k As Integer
        Dim l As Integer, iinc As Integer, iCount As Integer
        Dim idBase As Integer, iSum As Integer

        Try

            ' Rigid definitions carry four increment sets: incR for the element ID, incP for main
            ' point numbers, incC (held locally as incS) for sub point numbers, and x, y, z for
            ' coordinates.
            For iCount = 1 To num.CopyRe

                idf = CopyRe(iCount).idf
                idl = CopyRe(iCount).idl
                n = CopyRe(iCount).n
                incR = CopyRe(iCount).incR
                incP = CopyRe(iCount).incP
                incS = CopyRe(iCount).incC
                x = CopyRe(iCount).x
                y = CopyRe(iCount).y
                z = CopyRe(iCount).z

                For l = 0 To n.Length - 1
                    ' Later stages again extend the range to the last generated ID.
                    If l <> 0 Then idl = iSum
                    iinc = n(l)
                    For j = 1 To iinc
                        For k = idf To idl
                            idBase = InIdx(k).Rb
                            If idBase <> 0 Then
                                ' Only elements whose MainType matches the definition's MainType
                                ' are copied; others are passed over without a message.
                                If CopyRe(iCount).MainType = Rb(idBase).MainType Then
                                    iSum = k + incR(l) * j
                                    If InIdx(iSum).Rb <> 0 Then
                                        Return "剛体要素データのコピー中にコピーID:" & k.ToString & "が既存ID:" & iSum.ToString & "データと重複しました。" & vbLf & _
                                            "最初のID:" & CopyRe(iCount).idf.ToString & "と最後のID:" & CopyRe(iCount).idl.ToString & "の形状の繰り返しデータの増分値をチェックして下さい。"
                                    End If
                                    num.Rigid += 1
                                    With Rb(num.Rigid)
                                        .id = iSum
                                        InIdx(iSum).Rb = num.Rigid
                                        ' MainType 1 places the main point by coordinates shifted
                                        ' by (x(l), y(l), z(l))*j. Any other value shifts the main
                                        ' point number MainId by incP(l)*j.
                                        Select Case Rb(idBase).MainType
                                            Case 1
                                                .MainX = Rb(idBase).MainX + x(l) * j
                                                .MainY = Rb(idBase).MainY + y(l) * j
                                                .MainZ = Rb(idBase).MainZ + z(l) * j
                                            Case Else
                                                .MainId = Rb(idBase).MainId + incP(l) * j
                                        End Select
                                        ' SubType 1 means the sub side is a list of coordinates;
                                        ' any other value means a list of point numbers in Subp.
                                        Select Case Rb(idBase).SubType
                                            Case 1
                                                ' New arrays are built instead of assigning the
                                                ' source arrays, because arrays are reference types
                                                ' and sharing them would tie the copy to its source.
                                                ' All three are sized from x, so a y or z shorter
                                                ' than x raises an exception that is caught below.
                                                Dim kakox(Rb(idBase).x.Length - 1) As Double
                                                Dim kakoy(Rb(idBase).x.Length - 1) As Double
                                                Dim kakoz(Rb(idBase).x.Length - 1) As Double
                                                For i = 0 To Rb(idBase).x.Length - 1
                                                    kakox(i) = Rb(idBase).x(i) + x(l) * j
                                                    kakoy(i) = Rb(idBase).y(i) + y(l) * j
                                                    kakoz(i) = Rb(idBase).z(i) + z(l) * j
                                                Next
                                                .x = kakox
                                                .y = kakoy
                                                .z = kakoz
                                            Case Else
                                                Dim kakop(Rb(idBase).Subp.Length - 1) As Integer
                                                For i = 0 To Rb(idBase).Subp.Length - 1
                                                    ' Sub point numbers step by incP when the main point
                                                    ' is given by coordinates and SubType is 2, 3 or 4,
                                                    ' and by incS otherwise. For example, MainType 1,
                                                    ' SubType 2, Subp 7, incP 100 and j=1 give 107.
                                                    If Rb(idBase).MainType = 1 AndAlso _
                                                        (Rb(idBase).SubType = 2 Or Rb(idBase).SubType = 3 Or Rb(idBase).SubType = 4) Then
                                                        kakop(i) = Rb(idBase).Subp(i) + incP(l) * j
                                                    Else
                                                        kakop(i) = Rb(idBase).Subp(i) + incS(l) * j
                                                    End If
                                                Next
                                                .Subp = kakop
                                        End Select
                                        ' Element type, components and factor are copied
                                        ' unchanged, so each copy has its source's settings.
                                        .Type = Rb(idBase).Type
                                        .MainType = Rb(idBase).MainType
                                        .SubType = Rb(idBase).SubType
                                        .comp1 = Rb(idBase).comp1
                                        .Factor = Rb(idBase).Factor
                                        .comp2 = Rb(idBase).comp2
                                    End With
                                End If
                            End If
                        Next
                    Next
                Next
            Next

            Return ""

        Catch ex As Exception
            Return "｢剛体要素｣データのコピー中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    '--------------------------------------------------------------------------------
    '　機能：MDBに入力された多点拘束データから、データをコピーする
    '　引数：なし
    '　戻値：コピーデータ作成中にエラーが発生した場合はエラーメッセージ
    '　　　　その他は空文字
    '--------------------------------------------------------------------------------
    Public Function ModelCopyCoupling() As String

        ' This is the upper limit for constraint IDs, and a generated ID above it aborts the copy.
        ' For example, source 99990 with incM 10 and j=1 gives 100000.
        Const iIdMax As Integer = 99999

        Dim idf As Integer
        Dim idl As Integer
        Dim n() As Integer
        Dim incM() As Integer
        Dim incS() As Integer
        Dim incP1() As Integer
        Dim incP2() As Integer
        Dim x() As Double
        Dim y() As Double
        Dim z() As Double

        Dim i As Integer, j As Integer, k As Integer, iResult As Integer, i1 As Integer, i2 As Integer
        Dim l As Integer, iinc As Integer, iCount As Integer
        Dim idBase As Integer, iSum As Integer

        Try

            ' Unlike the other copies, the source range is found by scanning every existing Mp
            ' record for an id within idf..idl, not by walking IDs through InIdx.
            For iCount = 1 To num.CopyMp

                idf = CopyMp(iCount).idf
                idl = CopyMp(iCount).idl
                n = CopyMp(iCount).n
                incM = CopyMp(iCount).incM
                incS = CopyMp(iCount).incS
                incP1 = CopyMp(iCount).incP1
                incP2 = CopyMp(iCount).incP2
                x = CopyMp(iCount).x
                y = CopyMp(iCount).y
                z = CopyMp(iCount).z

                For l = 0 To n.Length - 1
                    If l <> 0 Then idl = iSum
                    iinc = n(l)
                    For j = 1 To iinc
                        ' The For limit num.Mpc is read once when the loop starts, so records
                        ' appended during this pass are not scanned until the next repetition j or
                        ' stage.
                        For k = 1 To num.Mpc
                            If Mp(k).id >= idf And Mp(k).id <= idl Then
                                ' idBase is the slot under which this ID is registered in InIdx.
                                idBase = InIdx(Mp(k).id).Mp

                                ' The definition's input form has to equal the source's, except
                                ' that a type 11 definition also accepts type 12 sources. Any
                                ' other mismatch returns an error naming the definition's range.
                                If CopyMp(iCount).iType <> Mp(idBase).iType Then
                                    If CopyMp(iCount).iType = 11 And Mp(idBase).iType = 12 Then
                                    Else
                                        Return "多点拘束データのコピーデータの" & vbLf & _
                                            "最初のID:" & CopyMp(iCount).idf.ToString & "と最後のID:" & CopyMp(iCount).idl.ToString & "の入力形式が異なります。"
                                    End If
                                End If

                                ' Each input form shifts different fields; sources whose iType is
                                ' not 1, 2, 3, 4, 11 or 12 are passed over without a copy.
                                Select Case Mp(idBase).iType
                                    Case 1
                                        ' The new ID is the source ID plus incM(l)*j. It is
                                        ' checked against the limit before the duplicate test.
                                        iSum = Mp(k).id + CopyMp(iCount).incM(l) * j
                                        If iSum > iIdMax Then
                                            Return "多点拘束データのIDは" & iIdMax.ToString & "までになるように入力してください。" & vbLf & _
                                            "ID:" & iSum.ToString & "、繰り返し回数n:" & CopyMp(iCount).n(l).ToString & _
                                            "と増分値incb:" & CopyMp(iCount).incM(l).ToString & "をチェックして下さい。"
                                        End If
                                        If InIdx(iSum).Mp <> 0 Then
                                            Return "多点拘束データのコピー中にコピーID:" & iSum.ToString & "が既存ID:" & Mp(k).id.ToString & "データと重複しました。" & vbLf & _
                                            "最初のID:" & CopyMp(iCount).idf.ToString & "と最後のID:" & CopyMp(iCount).idl.ToString & "の形状の繰り返しデータの増分値をチェックして下さい。"
                                        End If
                                        num.Mpc += 1
                                        With Mp(num.Mpc)
                                            .id = iSum
                                            InIdx(iSum).Mp = num.Mpc
                                            .mid = Mp(idBase).mid
                                            ' An sp of 0 stays 0 in every copy; any other value
                                            ' moves by incS(l)*j, so 5 with incS 10 and j=3 gives
                                            ' 35.
                                            If Mp(idBase).sp = 0 Then
                                                .sp = Mp(idBase).sp
                                            Else
                                                .sp = Mp(idBase).sp + CopyMp(iCount).incS(l) * j
                                            End If
                                            .comp = Mp(idBase).comp
                                            .iType = Mp(idBase).iType
                                            ' Both coordinate entries 0 and 1 move by the same
                                            ' offset (x(l), y(l), z(l))*j. They go into fresh
                                            ' two-element arrays, so the copy does not share
                                            ' arrays with its source.
                                            Dim kakox(1) As Double
                                            Dim kakoy(1) As Double
                                            Dim kakoz(1) As Double
                                            iResult = 0
                                            Do Until iResult > 1
                                                kakox(iResult) = Mp(idBase).x(iResult) + CopyMp(iCount).x(l) * j
                                                kakoy(iResult) = Mp(idBase).y(iResult) + CopyMp(iCount).y(l) * j
                                                kakoz(iResult) = Mp(idBase).z(iResult) + CopyMp(iCount).z(l) * j
                                                iResult += 1
                                            Loop
                                            .x = kakox
                                            .y = kakoy
                                            .z = kakoz
                                        End With
                                    ' Forms 2 to 4 refer to two point numbers that shift
                                    ' independently: p(0) by incP1(l)*j and p(1) by incP2(l)*j.
                                    Case 2, 3, 4
                                        iSum = Mp(k).id + CopyMp(iCount).incM(l) * j
                                        If iSum > iIdMax Then
                                            Return "多点拘束データのIDは" & iIdMax.ToString & "までになるように入力してください。" & vbLf & _
                                            "ID:" & iSum.ToString & "、繰り返し回数n:" & CopyMp(iCount).n(l).ToString & _
                                            "と増分値incb:" & CopyMp(iCount).incM(l).ToString & "をチェックして下さい。"
                                        End If
                                        If InIdx(iSum).Mp <> 0 Then
                                            Return "多点拘束データのコピー中にコピーID:" & iSum.ToString & "が既存ID:" & Mp(k).id.ToString & "データと重複しました。" & vbLf & _
                                                  "最初のID:" & CopyMp(iCount).idf.ToString & "と最後のID:" & CopyMp(iCount).idl.ToString & "の形状の繰り返しデータの増分値をチェックして下さい。"
                                        End If
                                        num.Mpc += 1
                                        With Mp(num.Mpc)
                                            .id = iSum
                                            InIdx(iSum).Mp = num.Mpc
                                            .mid = Mp(idBase).mid
                                            If Mp(idBase).sp = 0 Then
                                                .sp = Mp(idBase).sp
                                            Else
                                                .sp = Mp(idBase).sp + CopyMp(iCount).incS(l) * j
                                            End If
                                            .comp = Mp(idBase).comp
                                            .iType = Mp(idBase).iType

                                            Dim kakop(1) As Integer
                                            kakop(0) = Mp(idBase).p(0) + CopyMp(iCount).incP1(l) * j
                                            kakop(1) = Mp(idBase).p(1) + CopyMp(iCount).incP2(l) * j
                                            .p = kakop
                                        End With
                                    ' Forms 11 and 12 mix one point number with one coordinate
                                    ' entry.
                                    Case 11, 12
                                        iSum = Mp(k).id + CopyMp(iCount).incM(l) * j
                                        If iSum > iIdMax Then
                                            Return "多点拘束データのIDは" & iIdMax.ToString & "までになるように入力してください。" & vbLf & _
                                            "ID:" & iSum.ToString & "、繰り返し回数n:" & CopyMp(iCount).n(l).ToString & _
                                            "と増分値incb:" & CopyMp(iCount).incM(l).ToString & "をチェックして下さい。"
                                        End If
                                        If InIdx(iSum).Mp <> 0 Then
                                            Return "多点拘束データのコピー中にコピーID:" & iSum.ToString & "が既存ID:" & Mp(k).id.ToString & "データと重複しました。" & vbLf & _
                                                  "最初のID:" & CopyMp(iCount).idf.ToString & "と最後のID:" & CopyMp(iCount).idl.ToString & "の形状の繰り返しデータの増分値をチェックして下さい。"
                                        End If
                                        num.Mpc += 1
                                        With Mp(num.Mpc)
                                            .id = iSum
                                            InIdx(iSum).Mp = num.Mpc
                                            .mid = Mp(idBase).mid
                                            If Mp(idBase).sp = 0 Then
                                                .sp = Mp(idBase).sp
                                            Else
                                                .sp = Mp(idBase).sp + CopyMp(iCount).incS(l) * j
                                            End If
                                            .comp = Mp(idBase).comp
                                            .iType = Mp(idBase).iType

                                            Dim kakop(1) As Integer
                                            Dim kakox(1) As Double
                                            Dim kakoy(1) As Double
                                            Dim kakoz(1) As Double

                                            ' Form 11 keeps the point number in entry 1 and
                                            ' coordinates in entry 0, and form 12 swaps them. For
                                            ' example, form 11 with p(1)=40, incP1 5 and j=2 gives
                                            ' p(1)=50, with x(0) shifted by 2*x(l).
                                            Select Case .iType
                                                Case 11
                                                    i2 = 0
                                                    i1 = 1
                                                Case 12
                                                    i2 = 1
                                                    i1 = 0
                                            End Select
                                            ' Only the chosen point entry is shifted by incP1; the
                                            ' other p entry and the other coordinate entry stay at
                                            ' 0 in the new arrays.
                                            kakop(i1) = Mp(idBase).p(i1) + CopyMp(iCount).incP1(l) * j
                                            iResult = 0
                                            Do Until iResult > 1
                                                kakox(i2) = Mp(idBase).x(i2) + CopyMp(iCount).x(l) * j
                                                kakoy(i2) = Mp(idBase).y(i2) + CopyMp(iCount).y(l) * j
                                                kakoz(i2) = Mp(idBase).z(i2) + CopyMp(iCount).z(l) * j
                                                iResult += 1
                                            Loop
                                            .p = kakop
                                            .x = kakox
                                            .y = kakoy
                                            .z = kakoz
                                        End With
                                End Select
                            End If
                        Next
                    Next
                Next
            Next

            ' An empty string signals success to the caller.
            Return ""

        Catch ex As Exception
            Return "｢多点拘束｣データのコピー中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


End Module
