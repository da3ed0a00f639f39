' Splits geometry where the surfaces listed under .p1 and .p2 meet, then carries curve sizing onto
' the curves that step creates. FemapGeometryEditSufaceIntersect records the next free point,
' curve and surface IDs and both sides' curve lists, then intersects the solid that
' GetSolidIdSurface1 returns for each surface of one side with that of each surface of the other.
' Every entity at or above the recorded IDs is treated as created by that step. New curves are
' sized through FemapCurveSize, either with the edit's .dv or with the value of an original curve
' that SharesOneEndPoint pairs them with. GetSurfaceDividId pairs original surfaces with new ones
' through a shared curve, and FemapGeometySurfaceEditDel keeps one of each pair by area, or the
' new IDs are appended to the side's list. Failures come back as message text rather than
' exceptions, and an empty string means success.
Option Strict Off
Option Explicit On
Imports Femap
Imports System.Runtime.InteropServices.Marshal
Imports System.Math

Partial Module MdFemap


    ''' <summary>
    ''' Returns the empty string on success; every failure path returns a message naming the edit's
    ''' .id, and geometry already created in the model stays in place on those early exits.
    ''' </summary>
    Public Function FemapGeometryEditSufaceIntersect(ByVal idx As Integer) As String
        Try

            Dim rBuf As String
            Dim fe_curve As Object
            Dim nCus() As Integer
            Dim Cus(,) As Integer
            Dim nCus2() As Integer
            Dim Cus2(,) As Integer
            Dim nCurve2Max As Integer
            Dim nCurve2Min() As Integer
            Dim nCurve2MinSub() As Integer
            Dim Curve2PointSub(,) As Integer
            Dim ipot1() As Integer
            Dim ip1() As Integer
            Dim ip2 As Integer
            Dim FinSame As Boolean
            Dim TF1 As Boolean
            Dim TF2 As Boolean
            Dim Cur1() As Integer
            Dim Cur2() As Integer
            Dim Cur1sub(,) As Integer
            Dim Cur2sub(,) As Integer
            Dim Cur1Dv(,) As Integer
            Dim Cur2Dv(,) As Integer
            Dim nAdd As Integer
            Dim Adds() As Integer
            Dim IdS1(,) As Integer
            Dim IdS2(,) As Integer
            Dim id_solid1 As Long
            Dim id_solid2 As Long

            rBuf = ""
            With Gm(idx)
                Dim iS1 As Integer
                Dim iS2 As Integer
                ' iS1 and iS2 are the counts of surface IDs held by the entries reached through
                ' .p1 and .p2; a count of 0 stops the edit before anything is created.
                iS1 = Gm(InIdx(.p1).Gm).nfidxs
                iS2 = Gm(InIdx(.p2).Gm).nfidxs
                If iS1 = 0 Then
                    rBuf = "サーフェイス編集ID:" & .id & "で処理に失敗しました。" & ControlChars.Lf
                    rBuf = rBuf & "サーフェイスID:" & .p1 & "は存在しませんでした。"
                    FemapGeometryEditSufaceIntersect = rBuf
                    Exit Function
                End If
                If iS2 = 0 Then
                    rBuf = "サーフェイス編集ID:" & .id & "で処理に失敗しました。" & ControlChars.Lf
                    rBuf = rBuf & "サーフェイスID:" & .p2 & "は存在しませんでした。"
                    FemapGeometryEditSufaceIntersect = rBuf
                    Exit Function
                End If

                fe_curve = femap.feCurve
                Dim id_curve1 As Integer
                Dim id_curve2 As Integer
                Dim id_curveAs As Integer
                ' Next free IDs taken before the intersection: id_curve1 holds the point
                ' threshold, id_curve2 the curve threshold and id_curveAs the surface threshold,
                ' and entities created afterwards get IDs at or above these, which is how the code
                ' tells new from original.
                id_curve1 = femap.Info_NextID(zDataType.FT_POINT)
                id_curve2 = femap.Info_NextID(zDataType.FT_CURVE)
                id_curveAs = femap.Info_NextID(zDataType.FT_SURFACE)
                ' Each surface row has room for 100 curve IDs (columns 0 to 99); a surface with
                ' more curves makes GetSurfaceCurves throw internally and the edit ends with that
                ' message.
                ReDim Cur1(iS1 - 1)
                ReDim Cur2(iS2 - 1)
                ReDim Cur1sub(iS1 - 1, 99)
                ReDim Cur2sub(iS2 - 1, 99)
                ReDim Cur1Dv(iS1 - 1, 99)
                ReDim Cur2Dv(iS2 - 1, 99)
                ReDim nCus(iS1 - 1)
                ReDim nCus2(iS2 - 1)
                ReDim Cus(iS1 - 1, 99)
                ReDim Cus2(iS2 - 1, 99)
                ' Adds(0) exists from the start, so the first ReDim Preserve Adds(0) keeps one
                ' slot and each later one grows the array by one per added curve.
                nAdd = 0
                ReDim Adds(0)
                ' TF1 is True when any Dvs entry of the .p1 entry is nonzero; it decides whether
                ' .p1's original curves are read for sizing values and searched as match sources
                ' later.
                TF1 = False
                For ic = 0 To Gm(InIdx(.p1).Gm).nDv - 1
                    If Gm(InIdx(.p1).Gm).Dvs(ic) <> 0 Then
                        TF1 = True
                        Exit For
                    End If
                Next
                ' Same test for the .p2 entry, setting TF2.
                TF2 = False
                For ic = 0 To Gm(InIdx(.p2).Gm).nDv - 1
                    If Gm(InIdx(.p2).Gm).Dvs(ic) <> 0 Then
                        TF2 = True
                        Exit For
                    End If
                Next
                ' Both curve lists are read here, before the intersection, so Cur1sub and Cur2sub
                ' keep the original curves that new curves are later matched against; moving this
                ' after the intersection would mix new curves into them.
                rBuf = GetSurfaceCurves(iS1, Gm(InIdx(.p1).Gm).fidxs, Cur1, Cur1sub)
                If rBuf.Length <> 0 Then
                    rBuf = "サーフェイス編集ID:" & .id & "で処理に失敗しました。" & ControlChars.Lf & rBuf
                    FemapGeometryEditSufaceIntersect = rBuf
                    Exit Function
                End If
                rBuf = GetSurfaceCurves(iS2, Gm(InIdx(.p2).Gm).fidxs, Cur2, Cur2sub)
                If rBuf.Length <> 0 Then
                    rBuf = "サーフェイス編集ID:" & .id & "で処理に失敗しました。" & ControlChars.Lf & rBuf
                    FemapGeometryEditSufaceIntersect = rBuf
                    Exit Function
                End If

                ' Sizing values of the original curves are gathered only when DradL is 1; for any
                ' other nonzero DradL, Cur1Dv and Cur2Dv stay 0 and matched curves are sized with
                ' 0.
                If .DradL = 1 Then
                    If TF1 = True Then

                        For ic = 0 To iS1 - 1
                            For ic1 = 0 To Cur1(ic) - 1
                                ' Cur1Dv(ic, ic1) lines up with Cur1sub(ic, ic1) and holds
                                ' GetCurveParam's result less one, so a later match found by index
                                ' reads the value of that same curve.
                                Cur1Dv(ic, ic1) = GetCurveParam(Cur1sub(ic, ic1)) - 1
                            Next
                        Next

                    End If
                    If TF2 = True Then

                        For ic = 0 To iS2 - 1
                            For ic1 = 0 To Cur2(ic) - 1
                                Cur2Dv(ic, ic1) = GetCurveParam(Cur2sub(ic, ic1)) - 1
                            Next
                        Next

                    End If
                End If
                FinSame = False
                ' Every surface on one side is intersected with every surface on the other, so 2
                ' and 3 surfaces give six calls; both solid IDs are looked up again on each pass.
                For i = 0 To iS1 - 1
                    For j = 0 To iS2 - 1
                        Dim idbrep As Integer
                        idbrep = Gm(InIdx(.p1).Gm).fidxs(i)
                        rBuf = GetSolidIdSurface1(idbrep, id_solid1)
                        If rBuf.Length <> 0 Then
                            FemapGeometryEditSufaceIntersect = "サーフェイス編集ID:" & .id & "で処理に失敗しました。" & ControlChars.Lf
                            FemapGeometryEditSufaceIntersect = FemapGeometryEditSufaceIntersect & rBuf
                            Exit Function
                        End If
                        idbrep = Gm(InIdx(.p2).Gm).fidxs(j)
                        rBuf = GetSolidIdSurface1(idbrep, id_solid2)
                        If rBuf.Length <> 0 Then
                            FemapGeometryEditSufaceIntersect = "サーフェイス編集ID:" & .id & "で処理に失敗しました。" & ControlChars.Lf
                            FemapGeometryEditSufaceIntersect = FemapGeometryEditSufaceIntersect & rBuf
                            Exit Function
                        End If
                        rc = femap.feCurveIntersectSolids(id_solid1, id_solid2)

                        ' With DradL other than 1, FinSame is set on the first pass; with DradL 1,
                        ' it is set only when some call returns a nonzero rc.
                        If .DradL <> 1 OrElse rc <> 0 Then
                            FinSame = True

                        End If
                    Next
                Next
                ' If no pair qualified, the edit ends with a message and the Gm entries are left
                ' unchanged.
                If FinSame = False Then
                    FemapGeometryEditSufaceIntersect = "サーフェイス編集ID:" & .id & "の交差でカーブが作成できませんでした。"
                    Exit Function
                End If

                ' DradL 0: every curve ID from the recorded threshold up to the current next ID
                ' that Get loads (returns -1) is added to Adds and sized with .dv, so gaps in the
                ' ID range are skipped.
                If .DradL = 0 Then
                    For ic As Integer = id_curve2 To femap.Info_NextID(zDataType.FT_CURVE) - 1
                        rc = fe_curve.get(ic)
                        If rc = -1 Then
                            ReDim Preserve Adds(nAdd)
                            Adds(nAdd) = ic
                            nAdd = nAdd + 1
                            rBuf = FemapCurveSize(ic, .dv)

                        End If
                    Next
                Else
                    ' New surfaces are the ID range from id_curveAs up; with id_curveAs 50 and a
                    ' next ID of 53, nCurve2Max is 3 and nCurve2Min becomes {50, 51, 52}, whose
                    ' curves then fill Curve2PointSub.
                    nCurve2Max = femap.Info_NextID(zDataType.FT_SURFACE) - id_curveAs
                    ReDim nCurve2Min(nCurve2Max - 1)
                    ReDim nCurve2MinSub(nCurve2Max - 1)
                    ReDim Curve2PointSub(nCurve2Max - 1, 99)
                    For ic As Integer = id_curveAs To femap.Info_NextID(zDataType.FT_SURFACE) - 1
                        nCurve2Min(ic - id_curveAs) = ic
                    Next
                    rBuf = GetSurfaceCurves(nCurve2Max, nCurve2Min, nCurve2MinSub, Curve2PointSub)
                    If rBuf.Length <> 0 Then
                        FemapGeometryEditSufaceIntersect = "サーフェイス編集ID:" & .id & "で処理に失敗しました。" & ControlChars.Lf
                        FemapGeometryEditSufaceIntersect = FemapGeometryEditSufaceIntersect & rBuf
                        Exit Function
                    End If

                    ' Both sides' curves are read again after the intersection into nCus/Cus and
                    ' nCus2/Cus2, so these include curves created on the original surfaces, while
                    ' Cur1sub/Cur2sub still hold the earlier lists.
                    rBuf = GetSurfaceCurves(iS1, Gm(InIdx(.p1).Gm).fidxs, nCus, Cus)
                    If rBuf.Length <> 0 Then
                        FemapGeometryEditSufaceIntersect = "サーフェイス編集ID:" & .id & "で処理に失敗しました。" & ControlChars.Lf
                        FemapGeometryEditSufaceIntersect = FemapGeometryEditSufaceIntersect & rBuf
                        Exit Function
                    End If
                    rBuf = GetSurfaceCurves(iS2, Gm(InIdx(.p2).Gm).fidxs, nCus2, Cus2)
                    If rBuf.Length <> 0 Then
                        FemapGeometryEditSufaceIntersect = "サーフェイス編集ID:" & .id & "で処理に失敗しました。" & ControlChars.Lf
                        FemapGeometryEditSufaceIntersect = FemapGeometryEditSufaceIntersect & rBuf
                        Exit Function
                    End If
                    ReDim ip1(1)
                    ReDim ipot1(1)
                    ' For curves of the new surfaces, a curve whose two end IDs are both at or
                    ' above the point threshold lies wholly on new points and takes .dv; a new
                    ' curve with exactly one new end takes the value of a matching original curve.
                    For ic = 0 To nCurve2Max - 1
                        For ic1 = 0 To nCurve2MinSub(ic) - 1
                            ' GetCurveEndPoint fills ip1 with the two IDs that are compared
                            ' against the point threshold and passed to SharesOneEndPoint.
                            rBuf = MdFemapModel.GetCurveEndPoint(Curve2PointSub(ic, ic1), ip2, ip1)
                            If ip1(0) >= id_curve1 AndAlso ip1(1) >= id_curve1 Then
                                rBuf = FemapCurveSize(Curve2PointSub(ic, ic1), .dv)

                            Else
                                If Curve2PointSub(ic, ic1) >= id_curve2 Then
                                    'プラスの作成データ
                                    If (ip1(0) < id_curve1 AndAlso ip1(1) >= id_curve1) Or (ip1(1) < id_curve1 AndAlso ip1(0) >= id_curve1) Then
                                        'まず1番目の断面の点を探す
                                        FinSame = False
                                        ' FinSame is reused as a found flag: the .p1 side is
                                        ' searched first, the guard stops further .p1 rows after a
                                        ' match, and the .p2 search runs only when nothing
                                        ' matched, so the first match wins.
                                        For ic3 = 0 To iS1 - 1
                                            If TF1 = True AndAlso FinSame = False Then

                                                For ic4 = 0 To Cur1(ic3) - 1
                                                    rBuf = MdFemapModel.GetCurveEndPoint(Cur1sub(ic3, ic4), ip2, ipot1)
                                                    ' A match needs the original curve to share one end
                                                    ' point of the new curve and to differ at the other end,
                                                    ' so an original curve spanning the same two points is
                                                    ' not taken.
                                                    If SharesOneEndPoint(ip1, ipot1) Then
                                                        ' The new curve takes the value stored for the
                                                        ' matched original curve; a failure here ends the
                                                        ' whole edit.
                                                        rBuf = FemapCurveSize(Curve2PointSub(ic, ic1), Cur1Dv(ic3, ic4))
                                                        If rBuf.Length <> 0 Then
                                                            FemapGeometryEditSufaceIntersect = "サーフェイス編集ID:" & .id & "で処理に失敗しました。" & ControlChars.Lf
                                                            FemapGeometryEditSufaceIntersect = FemapGeometryEditSufaceIntersect & rBuf
                                                            Exit Function
                                                        End If

                                                        FinSame = True
                                                        Exit For

                                                    End If
                                                Next
                                            End If
                                        Next
                                        ' Searched only when .p1 gave no match and TF2 is set; if
                                        ' neither side matches, the curve keeps whatever sizing it
                                        ' had.
                                        For ic3 = 0 To iS2 - 1
                                            If FinSame = False Then
                                                If TF2 = True Then

                                                    For ic4 = 0 To Cur2(ic3) - 1
                                                        rBuf = MdFemapModel.GetCurveEndPoint(Cur2sub(ic3, ic4), ip2, ipot1)
                                                        If SharesOneEndPoint(ip1, ipot1) Then
                                                            rBuf = FemapCurveSize(Curve2PointSub(ic, ic1), Cur2Dv(ic3, ic4))
                                                            If rBuf.Length <> 0 Then
                                                                FemapGeometryEditSufaceIntersect = "サーフェイス編集ID:" & .id & "で処理に失敗しました。" & ControlChars.Lf
                                                                FemapGeometryEditSufaceIntersect = FemapGeometryEditSufaceIntersect & rBuf
                                                                Exit Function
                                                            End If
                                                            FinSame = True

                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                            End If

                                        Next
                                    End If

                                End If
                            End If
                        Next
                    Next

                    ' Curves now on the original .p1 surfaces with IDs at or above the curve
                    ' threshold are handled like those on the new surfaces, but wholly new ones
                    ' are also appended to Adds, and matching looks only at the earlier curves of
                    ' the same surface index ic.
                    If TF1 = True Then

                        For ic = 0 To iS1 - 1
                            For ic1 = 0 To nCus(ic) - 1
                                If Cus(ic, ic1) >= id_curve2 Then
                                    rBuf = MdFemapModel.GetCurveEndPoint(Cus(ic, ic1), ip2, ip1)
                                    If ip1(0) >= id_curve1 AndAlso ip1(1) >= id_curve1 Then
                                        ReDim Preserve Adds(nAdd)
                                        Adds(nAdd) = Cus(ic, ic1)
                                        nAdd = nAdd + 1
                                        rBuf = FemapCurveSize(Cus(ic, ic1), .dv)
                                    ElseIf ip1(0) < id_curve1 Or ip1(1) < id_curve1 Then
                                        For ic3 = 0 To Cur1(ic) - 1
                                            rBuf = MdFemapModel.GetCurveEndPoint(Cur1sub(ic, ic3), ip2, ipot1)
                                            If SharesOneEndPoint(ip1, ipot1) Then
                                                rBuf = FemapCurveSize(Cus(ic, ic1), Cur1Dv(ic, ic3))
                                                If rBuf.Length <> 0 Then
                                                    FemapGeometryEditSufaceIntersect = "サーフェイス編集ID:" & .id & "で処理に失敗しました。" & ControlChars.Lf
                                                    FemapGeometryEditSufaceIntersect = FemapGeometryEditSufaceIntersect & rBuf
                                                    Exit Function
                                                End If

                                                FinSame = True
                                                Exit For

                                            End If
                                        Next

                                    End If

                                End If

                            Next
                        Next

                    End If
                    ' Same handling for the .p2 surfaces, except that curves wholly on new points
                    ' are sized with .dv but not appended to Adds.
                    If TF2 = True Then
                        For ic = 0 To iS2 - 1
                            For ic1 = 0 To nCus2(ic) - 1
                                If Cus2(ic, ic1) >= id_curve2 Then
                                    rBuf = MdFemapModel.GetCurveEndPoint(Cus2(ic, ic1), ip2, ip1)

                                    If ip1(0) >= id_curve1 AndAlso ip1(1) >= id_curve1 Then
                                        rBuf = FemapCurveSize(Cus2(ic, ic1), .dv)
                                    ElseIf ip1(0) < id_curve1 Or ip1(1) < id_curve1 Then
                                        For ic3 = 0 To Cur2(ic) - 1
                                            rBuf = MdFemapModel.GetCurveEndPoint(Cur2sub(ic, ic3), ip2, ipot1)
                                            If SharesOneEndPoint(ip1, ipot1) Then
                                                rBuf = FemapCurveSize(Cus2(ic, ic1), Cur2Dv(ic, ic3))
                                                If rBuf.Length <> 0 Then
                                                    FemapGeometryEditSufaceIntersect = "サーフェイス編集ID:" & .id & "で処理に失敗しました。" & ControlChars.Lf
                                                    FemapGeometryEditSufaceIntersect = FemapGeometryEditSufaceIntersect & rBuf
                                                    Exit Function
                                                End If
                                                FinSame = True
                                                Exit For
                                            End If
                                        Next
                                    End If

                                End If
                            Next
                        Next

                    End If

                    ' Row 0 receives an original surface ID and row 1 the new surface paired with
                    ' it; columns of surfaces with no pairing stay 0 from this ReDim, which the
                    ' loops below use to skip them.
                    ReDim IdS1(1, iS1 - 1)
                    ReDim IdS2(1, iS2 - 1)
                    rBuf = GetSurfaceDividId(iS1, Gm(InIdx(.p1).Gm).fidxs, id_curveAs, Cur1, Cur1sub, nCurve2Max,
                                             nCurve2MinSub, Curve2PointSub, IdS1)
                    If rBuf.Length <> 0 Then
                        FemapGeometryEditSufaceIntersect = rBuf
                        Exit Function

                    End If
                    rBuf = GetSurfaceDividId(iS2, Gm(InIdx(.p2).Gm).fidxs, id_curveAs, Cur2, Cur2sub, nCurve2Max,
                                             nCurve2MinSub, Curve2PointSub, IdS2)

                    If rBuf.Length <> 0 Then
                        FemapGeometryEditSufaceIntersect = rBuf
                        Exit Function

                    End If
                    ' A .t1 of 0 keeps both surfaces and appends each paired new ID to the .p1
                    ' list: with nfidxs 2 and one pairing to 40, ids grows to three slots, ids(2)
                    ' = 40 and nfidxs becomes 3. The loop bound iS1 was fixed earlier, so the
                    ' growth does not extend the loop.
                    If .t1 = 0 Then
                        Dim ids() As Integer
                        ids = Gm(InIdx(.p1).Gm).fidxs
                        For i = 0 To iS1 - 1
                            If IdS1(1, i) <> 0 Then
                                ReDim Preserve ids(Gm(InIdx(.p1).Gm).nfidxs)
                                ids(Gm(InIdx(.p1).Gm).nfidxs) = IdS1(1, i)
                                Gm(InIdx(.p1).Gm).nfidxs += 1
                            End If
                        Next
                        Gm(InIdx(.p1).Gm).fidxs = ids

                    Else

                        ' Otherwise .t1 is the deletion mode; IdS1(0, i) goes in ByRef, so if the
                        ' original surface is the one deleted it comes back holding the new ID,
                        ' and fidx and the list slot are set to the survivor.
                        For i = 0 To iS1 - 1
                            If IdS1(0, i) <> 0 Then
                                If IdS1(0, i) <> 0 Then
                                    rBuf = FemapGeometySurfaceEditDel(IdS1(0, i), IdS1(1, i), .t1)
                                    If rBuf.Length <> 0 Then
                                        FemapGeometryEditSufaceIntersect = "サーフェイス編集ID:" & .id & "で処理に失敗しました。" & ControlChars.Lf & rBuf
                                        Exit Function
                                    End If
                                    Gm(InIdx(.p1).Gm).fidx = IdS1(0, i)
                                    Gm(InIdx(.p1).Gm).fidxs(i) = IdS1(0, i)

                                End If
                            End If
                        Next
                    End If

                    ' Same as for .p1, driven by .t2 and IdS2.
                    If .t2 = 0 Then
                        Dim ids() As Integer
                        ids = Gm(InIdx(.p2).Gm).fidxs
                        For i = 0 To iS2 - 1
                            If IdS2(1, i) <> 0 Then
                                ReDim Preserve ids(Gm(InIdx(.p2).Gm).nfidxs)
                                ids(Gm(InIdx(.p2).Gm).nfidxs) = IdS2(1, i)
                                Gm(InIdx(.p2).Gm).nfidxs += 1
                            End If
                        Next
                        Gm(InIdx(.p2).Gm).fidxs = ids
                    Else
                        For i = 0 To iS2 - 1
                            If IdS2(0, i) <> 0 Then
                                rBuf = FemapGeometySurfaceEditDel(IdS2(0, i), IdS2(1, i), .t2)
                                If rBuf.Length <> 0 Then
                                    FemapGeometryEditSufaceIntersect = "サーフェイス編集ID:" & .id & "で処理に失敗しました。" & ControlChars.Lf & rBuf
                                    Exit Function
                                End If
                                Gm(InIdx(.p2).Gm).fidx = IdS2(0, i)
                                Gm(InIdx(.p2).Gm).fidxs(i) = IdS2(0, i)

                            End If
                        Next
                    End If

                End If
                ' The edit's own entry takes the collected curves as its ID list, with fidx set to
                ' the first; if none were collected, those fields keep their previous values.
                If nAdd <> 0 Then
                    .fidx = Adds(0)
                    .nfidxs = nAdd
                    .fidxs = Adds

                End If

            End With
            fe_curve = Nothing
            ' Reached only when no step returned early.
            FemapGeometryEditSufaceIntersect = ""

        Catch ex As Exception
            FemapGeometryEditSufaceIntersect = "サーフェイス編集ID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & ControlChars.Lf &
            ex.Message & ControlChars.Lf & ex.StackTrace

        End Try

    End Function

    ''' <summary>
    ''' 複数のサーフェイスに含まれているカーブ番号1と2を取得する関数
    ''' </summary>
    ''' <param name="nSurf">サーフェイスの数</param>
    ''' <param name="fidxs">確認するサーフィスID　配列</param>
    ''' <param name="nCus">返り値　サーフェイスに含まれるカーブの数</param>
    ''' <param name="cus">返り値　サーフェイスに含まれるカーブの配列</param>
    ''' <returns>エラーメッセージ（正常時は空文字）</returns>
    Public Function GetSurfaceCurves(ByVal nSurf As Integer, ByVal fidxs() As Integer,
                                    ByRef nCus() As Integer, ByRef cus(,) As Integer)
        ' Fills nCus(ic) and row ic of cus from GetSurfaceCurve for each of the first nSurf IDs in
        ' fidxs; callers size both arrays. The first failing surface stops the loop, leaving later
        ' rows as they were.
        Try
            Dim rBuf As String
            Dim nc As Integer
            Dim id() As Integer
            rBuf = ""
            For ic = 0 To nSurf - 1
                rBuf = GetSurfaceCurve(fidxs(ic), nc, id)
                If rBuf.Length <> 0 Then
                    GetSurfaceCurves = rBuf
                    Exit Function

                End If
                nCus(ic) = nc
                For ic1 = 0 To nc - 1
                    cus(ic, ic1) = id(ic1)
                Next
            Next
            GetSurfaceCurves = ""
        Catch ex As Exception
            GetSurfaceCurves = ex.Message & ControlChars.Lf & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' サーフェイス編集中で作成されるサーフェイスのIDを求める関数
    ''' </summary>
    ''' <param name="nSurf">サーフェイスの数</param>
    ''' <param name="fidxs">確認するサーフェイスの配列</param>
    ''' <param name="StartId">作成されたサーフェイスの開始ID</param>
    ''' <param name="nCurve">サーフェイスに含まれるカーブの数　配列</param>
    ''' <param name="IdCurve">サーフェイスに含まれるカーブID　配列</param>
    ''' <param name="nAddSuface">　作成されたサーフェイスの数</param>
    ''' <param name="nCurveAdd">作成されたサーフェイスを構成するカーブID(整理されていない)（配列数）  </param>
    ''' <param name="IdCurveAdd">作成されたサーフェイスを構成するカーブID(整理されていない)（配列）  </param>
    ''' <param name="IdSurf">     半分にカットされた編集前のサーフェイスのID 1列目,カットした後の2つあるサーフェイスのうち一つのID　2列目</param>
    ''' <returns>エラーメッセージ（正常時は空文字）</returns>
    Public Function GetSurfaceDividId(ByVal nSurf As Integer, ByVal fidxs() As Integer, ByVal StartId As Integer, nCurve() As Integer,
                                      IdCurve(,) As Integer, ByVal nAddSuface As Integer, nCurveAdd() As Integer,
                                      IdCurveAdd(,) As Integer, ByRef IdSurf(,) As Integer) As String
        ' For each original surface i, takes the first of its curves that also appears in any new
        ' surface's list; that surface's ID is StartId plus its index, which holds because the
        ' caller built the list from consecutive IDs starting at StartId. At most one pairing is
        ' stored per original surface, and with none both rows keep their prior values.
        Try
            Dim TF As Boolean
            TF = False
            For i = 0 To nSurf - 1
                TF = False
                For ic = 0 To nCurve(i) - 1
                    For ic1 = 0 To nAddSuface - 1
                        For ic2 = 0 To nCurveAdd(ic1) - 1
                            If IdCurve(i, ic) = IdCurveAdd(ic1, ic2) Then '同じカーブを含んでいる場合
                                TF = True
                                ' This leaves only the innermost loop; the TF checks after it
                                ' carry the exit outward.
                                Exit For
                            End If

                        Next
                        If TF = True Then
                            IdSurf(0, i) = fidxs(i) '編集元のサーフェイスIDを記録  
                            IdSurf(1, i) = StartId + ic1 '作成されたサーフェイスを記録 (1つしかない)

                            Exit For
                        End If
                    Next
                    If TF = True Then
                        Exit For
                    End If
                Next
            Next
            GetSurfaceDividId = ""

        Catch ex As Exception
            GetSurfaceDividId = "プログラムエラーをGetSurfaceDividIdで予期しないエラーが発生しました。" & ControlChars.Lf & ex.Message & ControlChars.Lf & ex.StackTrace

        End Try

    End Function
    ''' <summary>
    ''' Femapモデルデータのサーフェイスの削除
    ''' </summary>
    ''' <param name="Id1"> サーフェイス1つめのID（1つめを削除した場合は2つめのIDに置き換える）</param>
    ''' <param name="Id2"> サーフェイス2つめのID</param>
    ''' <param name="iDel">1の位が1なら面積の大きいサーフェイスを残して小さいサーフェイスを削除
    '''                   1の位が2なら面積の小さいサーフェイスを残して大きいサーフェイスを削除
    '''                   10の位は面積の取得に渡す
    ''' </param>
    ''' <returns>エラーメッセージ（正常時は空文字）</returns>
    Public Function FemapGeometySurfaceEditDel(ByRef Id1 As Integer, ByVal Id2 As Integer, ByVal iDel As Integer)
        Try

            Dim fe_surface As Object

            Dim area1 As Double
            Dim area2 As Double
            fe_surface = femap.fesurface
            ' Both areas are measured with the tens digit of iDel: iDel 21 passes Int(2.1) = 2 and
            ' uses last digit 1. If either measurement reports an error, nothing is deleted and
            ' the function still returns an empty string.
            If GetSurfaceMeasure(Id1, Int(iDel / 10), area1).Length = 0 AndAlso
                    GetSurfaceMeasure(Id2, Int(iDel / 10), area2).Length = 0 Then

                ' Last digit 1 keeps the larger surface and 2 the smaller; on equal areas both
                ' delete Id2. With area1 3 and area2 5 under 1, Id1 is deleted and set to Id2 so
                ' the caller gets the survivor. Other digits delete nothing.
                If (iDel Mod 10) = 1 Then
                    If area1 < area2 Then
                        fe_surface.delete(Id1)

                        Id1 = Id2
                    Else
                        fe_surface.delete(Id2)

                    End If
                ElseIf (iDel Mod 10) = 2 Then
                    If area1 > area2 Then
                        fe_surface.delete(Id1)
                        Id1 = Id2
                    Else
                        fe_surface.delete(Id2)

                    End If

                End If
            End If

            fe_surface = Nothing
            FemapGeometySurfaceEditDel = ""

        Catch ex As Exception
            FemapGeometySurfaceEditDel = "Femapモデルデータのサーフェイスの断面特性D読込み中に予期しないエラーが発生しました。" & ControlChars.Lf &
            ex.Message & ControlChars.Lf & ex.StackTrace

        End Try

    End Function
    Public Function FemapGeometryEditSufaceSlice(ByVal idx As Integer) As String
        Try
            Dim fe_curve As Object
            Dim fe_surface As Object

            fe_curve = femap.fecurve
            fe_surface = femap.fesurface
            With Gm(idx)


            End With
            FemapGeometryEditSufaceSlice = ""

        Catch ex As Exception
            FemapGeometryEditSufaceSlice = "サーフェイス編集ID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & ControlChars.Lf &
            ex.Message & ControlChars.Lf & ex.StackTrace

        End Try

    End Function

    Public Function FemapGeometryEditSufacOffsetCurveWasher(ByVal idx As Integer) As String
        Try

            With Gm(idx)

            End With

            FemapGeometryEditSufacOffsetCurveWasher = ""

        Catch ex As Exception
            FemapGeometryEditSufacOffsetCurveWasher = "サーフェイス編集ID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & ControlChars.Lf &
            ex.Message & ControlChars.Lf & ex.StackTrace

        End Try

    End Function

    ' True when the two curves, given by their end point IDs, share one end point and differ at
    ' the other, so a curve spanning the same two points does not count.
    Private Function SharesOneEndPoint(ByVal a() As Integer, ByVal b() As Integer) As Boolean
        ' For ends (5, 9): (5, 12) or (12, 5) match, (9, 5) does not because it spans the same two
        ' points, and (7, 8) does not because nothing is shared.
        Return (a(0) = b(0) AndAlso a(1) <> b(1)) Or (a(0) = b(1) AndAlso a(1) <> b(0)) Or
            (a(1) = b(1) AndAlso a(0) <> b(0)) Or (a(1) = b(0) AndAlso a(0) <> b(1))
    End Function

End Module
