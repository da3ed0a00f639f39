' Splits FEMAP surfaces and keeps the program's geometry records (Gm) in step with the FEMAP
' entities that result. It also deletes unwanted pieces of an ellipse and fills in per-edge
' division counts for surface drag editing. Both split functions follow the same path. They
' resolve the source surface record through InIdx(.p1), pick a split start and end for each FEMAP
' surface, and call the FEMAP split. They detect new curves and surfaces by comparing FEMAP's next
' free IDs before and after each call, then write the new IDs back into the edit record and the
' source record. Every function returns an empty string or a Japanese error message and never
' throws.
Option Strict Off
Option Explicit On
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread
Imports FarPoint.Excel
Imports femap

Partial Module MdFemap

    ''サーフェイスをポイント間で分割
    Public Function FemapGeometryEditSufaceSplitPointToPoint(ByVal idx As Integer) As String
        ' Splits each FEMAP surface of the source record between two points. On success the edit
        ' record Gm(idx) receives the IDs of the created curves, and the source record receives
        ' its original surface IDs plus any new surfaces.
        Try
            Dim sRet As String = ""
            Dim iDel As Integer
            Dim Dels() As Integer, iAdd, cDels As Object
            Dim Adds() As Integer, cSurface As Integer
            Dim idSurface As Integer
            With Gm(idx)
                Dim iSurface As Integer
                ' Number of FEMAP surface IDs held by the source record; with none there is
                ' nothing to split, so the function returns the error at once.
                iSurface = Gm(InIdx(.p1).Gm).nfidxs
                If iSurface = 0 Then ''元サーフェイスが存在しない
                    sRet = "サーフェイス編集ID:" & .id & "で処理に失敗しました。" & vbLf &
                        "サーフェイスID:" & .p1 & "は存在しませんでした。"
                    FemapGeometryEditSufaceSplitPointToPoint = sRet
                    Exit Function
                End If

                Dim oCurve As Object = femap.fecurve
                Dim oSurface As Object = femap.fesurface

                ' Snapshots of the next free curve and surface IDs; any later difference from
                ' Info_NextID means the split created entities starting at these IDs.
                iAdd = femap.Info_NextID(zDataType.FT_CURVE)
                cDels = femap.Info_NextID(zDataType.FT_SURFACE)

                ' One start and one end point ID per surface, indexed like the source record's
                ' fidxs; a zero entry makes the split loop skip that surface.
                Dim cp1(iSurface), cp2(iSurface) As Integer
                Select Case .iType
                    Case 166 ''サーフェイス上のポイント間でスプリット
                        For i = 0 To iSurface - 1
                            ' In the point form every surface gets the same two existing point
                            ' IDs, taken from the point records referenced by .p2 and .p3.
                            cp1(i) = Po(InIdx(.p2).Po).fidx ''1番めのポイントのID
                            cp2(i) = Po(InIdx(.p3).Po).fidx ''2番めのポイントのID
                        Next
                    Case 176 ''サーフェイス上の座標間でスプリット
                        For i = 0 To iSurface - 1
                            ' In the coordinate form a point is obtained on each surface for .c1
                            ' and for .c2; if both resolve to the same nonzero ID the split would
                            ' be degenerate, so the function reports it.
                            sRet = GetSurfaceCoordPoint(Gm(InIdx(.p1).Gm).fidxs(i), .c1(0), .c1(1), .c1(2), cp1(i))
                            sRet = GetSurfaceCoordPoint(Gm(InIdx(.p1).Gm).fidxs(i), .c2(0), .c2(1), .c2(2), cp2(i))
                            If cp1(i) = cp2(i) And cp1(i) <> 0 Then
                                FemapGeometryEditSufaceSplitPointToPoint = "サーフェイス編集ID:" & Gm(idx).id.ToString &
                                    "をチェックして下さい。" & vbLf &
                                    "入力した座標値1と座標値2のポイントが同じでした。"
                                Exit Function
                            End If
                        Next
                End Select

                ''サーフェイスの指定
                ReDim Preserve Adds(Gm(InIdx(.p1).Gm).nfidxs - 1)

                cSurface = Gm(InIdx(.p1).Gm).nfidxs
                For i = 0 To cSurface - 1
                    Adds(i) = Gm(InIdx(.p1).Gm).fidxs(i)
                Next i

                ' Stops at the first surface for which GetSurfaceSurfaceIdPoint2 reports a nonzero
                ' ID; if every surface gives zero, the function returns an empty string without
                ' splitting or changing any record.
                For i = 0 To iSurface - 1
                    sRet =
                        GetSurfaceSurfaceIdPoint2(Gm(InIdx(.p1).Gm).fidxs(i), cp1(i), cp2(i), idSurface)
                    If idSurface <> 0 Then Exit For
                Next i
                If idSurface = 0 Then
                    FemapGeometryEditSufaceSplitPointToPoint = "" ''関数=""
                    Exit Function
                End If

                '' カーブを作成
                For iCurve = 0 To iSurface - 1
                    If cp1(iCurve) <> 0 And cp2(iCurve) <> 0 Then
                        ' The return code is not checked; success is judged only by whether the
                        ' next-ID counters moved.
                        rc = femap.feCurveSplitPointToPoint(cp1(iCurve), cp2(iCurve))
                        If iAdd <> femap.Info_NextID(zDataType.FT_CURVE) Then ''同じポイント_カーブIDにならない場合
                            ' Records only the first new curve ID of each split (the old next ID),
                            ' then re-snapshots so the following surface's split is measured from
                            ' the new counter.
                            ReDim Preserve Dels(iDel) : Dels(iDel) = iAdd : iDel = iDel + 1
                            iAdd = femap.Info_NextID(zDataType.FT_CURVE)
                        End If
                        If cDels <> femap.Info_NextID(zDataType.FT_SURFACE) Then
                            If .t2 = 0 Then
                                ' Appends every surface ID created by this split; e.g. with Adds =
                                ' {10, 11}, cDels = 20 and a next ID now 22, Adds becomes {10, 11,
                                ' 20, 21} and cSurface becomes 4.
                                For i As Integer = cDels To femap.Info_NextID(zDataType.FT_SURFACE) - 1
                                    ReDim Preserve Adds(cSurface) : Adds(cSurface) = i
                                    cSurface = cSurface + 1
                                Next
                            Else
                                ' With .t2 set, the new surfaces are handed to
                                ' FemapGeometySurfaceEditDel together with the original surface at
                                ' the same index; its first error stops the loop.
                                sRet = FemapGeometySurfaceEditDel(Adds(iCurve), cDels, .t2)
                                If sRet.Length <> 0 Then Exit For
                            End If
                            cDels = femap.Info_NextID(zDataType.FT_SURFACE)
                        End If
                    End If
                Next iCurve

                ' Any message left in sRet takes priority, then the case of no curve being
                ' created; records are only updated when neither applies.
                If sRet.Length <> 0 Then
                    sRet = "サーフェイス編集ID:" & Gm(idx).id.ToString &
                        "をチェックして下さい。" & vbLf & sRet
                ElseIf iDel = 0 Then
                    sRet = "サーフェイス編集ID:" & Gm(idx).id.ToString &
                        "をチェックして下さい。" & vbLf & "ポイント間スプリットのカーブは作成されませんでした。"
                Else ''成功の場合
                    ' The edit record now owns the new curve IDs (fidx is the first), and the
                    ' source record is replaced by the original plus appended surface IDs.
                    .nfidxs = iDel : .fidx = Dels(0) : .fidxs = Dels
                    If cSurface <> 0 Then
                        Gm(InIdx(.p1).Gm).nfidxs = cSurface : Gm(InIdx(.p1).Gm).fidx = Adds(0) : Gm(InIdx(.p1).Gm).fidxs = Adds
                    End If
                End If
                FemapGeometryEditSufaceSplitPointToPoint = sRet
            End With
        Catch ex As Exception
            ' Any exception becomes a message carrying the edit record ID, text and stack trace,
            ' so callers only ever receive a string.
            FemapGeometryEditSufaceSplitPointToPoint = "サーフェイス編集ID:" & Gm(idx).id & "の処理中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''サーフェイスをポイントとエッジ間で分割
    Public Function FemapGeometryEditSufaceSplitPointToEdge(ByVal idx As Integer) As String
        ' Works like the point-to-point split, except the end of each split is an edge curve of
        ' the surface rather than a second point.
        Try
            Dim sRet As String = ""
            Dim iDel As Integer
            Dim Dels() As Integer, iAdd, cDels As Object
            Dim Adds() As Integer, cSurface As Integer
            With Gm(idx)
                Dim iSurface As Integer
                iSurface = Gm(InIdx(.p1).Gm).nfidxs
                If iSurface = 0 Then ''元サーフェイスが存在しない
                    sRet = "サーフェイス編集ID:" & .id & "で処理に失敗しました。" & vbLf &
                        "サーフェイスID:" & .p1 & "は存在しませんでした。"
                End If

                Dim oCurve As Object = femap.fecurve
                Dim oSurface As Object = femap.fesurface

                iAdd = femap.Info_NextID(zDataType.FT_CURVE)
                cDels = femap.Info_NextID(zDataType.FT_SURFACE)

                Dim cp1(iSurface), cp2(iSurface) As Integer
                Select Case .iType
                    Case 167 ''サーフェイス上のポイントとエッジ間でスプリット
                        For i = 0 To iSurface - 1
                            ' Type 167 uses one existing point, from the point record referenced
                            ' by .p2, for every surface.
                            cp1(i) = Po(InIdx(.p2).Po).fidx ''ポイントのID
                        Next
                    Case 177 ''サーフェイス上座標とエッジ間でスプリット
                        '' サーフェイス上に点座標を作成
                        For i = 0 To iSurface - 1
                            ' Type 177 obtains a point on each surface at coordinate .c1; the
                            ' message of this call is overwritten by the edge search below.
                            sRet =
                                GetSurfaceCoordPoint(Gm(InIdx(.p1).Gm).fidxs(i), .c1(0), .c1(1), .c1(2), cp1(i))
                        Next
                End Select

                ''サーフェイスのエッジから対象のカーブを探す
                Dim nCurve, j As Integer, idCurve() As Integer
                ' For each surface, its edge curves are listed and cp2 is set only if the curve of
                ' the record referenced by .p3 is one of them; surfaces without that edge keep
                ' zero and are not split.
                For i = 0 To iSurface - 1
                    sRet =
                        GetSurfaceCurve(Gm(InIdx(.p1).Gm).fidxs(i), nCurve, idCurve)
                    ' A failing edge lookup aborts the whole edit before any split is made.
                    If sRet.Length <> 0 Then ''エラー
                        FemapGeometryEditSufaceSplitPointToEdge = "サーフェイス編集ID:" & Gm(idx).id.ToString &
                            "を処理中にが発生しました。" & vbLf & sRet
                        Exit Function
                    End If
                    For j = 0 To nCurve - 1
                        If Gm(InIdx(.p3).Gm).fidx = idCurve(j) Then ''エッジが一致
                            cp2(i) = Gm(InIdx(.p3).Gm).fidx
                            Exit For
                        End If
                    Next
                Next

                ''サーフェイスの指定
                ReDim Preserve Adds(Gm(InIdx(.p1).Gm).nfidxs - 1)
                cSurface = Gm(InIdx(.p1).Gm).nfidxs
                For i = 0 To cSurface - 1
                    Adds(i) = Gm(InIdx(.p1).Gm).fidxs(i)
                Next

                For iCurve = 0 To iSurface - 1
                    If cp1(iCurve) <> 0 And cp2(iCurve) <> 0 Then
                        ' As in the point-to-point split, the outcome is read from the curve and
                        ' surface ID counters rather than from rc.
                        rc = femap.feCurveSplitPointToEdge(cp1(iCurve), cp2(iCurve))
                        If iAdd <> femap.Info_NextID(zDataType.FT_CURVE) Then ''同じポイント_カーブIDにならない場合
                            ReDim Preserve Dels(iDel) : Dels(iDel) = iAdd : iDel = iDel + 1
                            iAdd = femap.Info_NextID(zDataType.FT_CURVE)
                        End If
                        If cDels <> femap.Info_NextID(zDataType.FT_SURFACE) Then
                            If .t2 = 0 Then
                                For i As Integer = cDels To femap.Info_NextID(zDataType.FT_SURFACE) - 1
                                    ReDim Preserve Adds(cSurface) : Adds(cSurface) = i
                                    cSurface = cSurface + 1
                                Next
                            Else
                                ' Adds(iCurve) is still the original surface being split here,
                                ' because new surface IDs are only ever appended after the
                                ' originals.
                                sRet = FemapGeometySurfaceEditDel(Adds(iCurve), cDels, .t2)
                                If sRet.Length <> 0 Then Exit For
                            End If
                            cDels = femap.Info_NextID(zDataType.FT_SURFACE)
                        End If
                    End If
                Next iCurve

                If sRet.Length <> 0 Then
                    sRet = "サーフェイス編集ID:" & Gm(idx).id.ToString &
                        "をチェックして下さい。" & vbLf & sRet
                ElseIf iDel = 0 Then
                    sRet = "サーフェイス編集ID:" & Gm(idx).id.ToString &
                        "をチェックして下さい。" & vbLf & "ポイントとエッジ間スプリットのカーブは作成されませんでした。"
                Else ''成功の場合
                    ' Same write-back as the point-to-point split: curve IDs go to the edit
                    ' record, and surface IDs go to the source record.
                    .nfidxs = iDel : .fidx = Dels(0) : .fidxs = Dels
                    If cSurface <> 0 Then
                        Gm(InIdx(.p1).Gm).nfidxs = cSurface : Gm(InIdx(.p1).Gm).fidx = Adds(0) : Gm(InIdx(.p1).Gm).fidxs = Adds
                    End If
                End If
                FemapGeometryEditSufaceSplitPointToEdge = sRet
            End With
        Catch ex As Exception
            FemapGeometryEditSufaceSplitPointToEdge = "サーフェイス編集ID:" & Gm(idx).id & "を処理中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''カーブを消去
    Function FemapGeometryEllipseDelete(ByVal idx As Integer) As String
        ' Assumes the ellipse was just created as the last four curves with consecutive IDs, and
        ' deletes those not listed in .DradL.
        Try
            Dim fe1 As Object = femap.feCurve
            With Gm(idx)
                fe1.last()
                ' The cursor is moved to the last curve, so the first of the four curves is its ID
                ' minus 3.
                .fidx = fe1.id - 3
                If .DradL <> 0 Then
                    Dim DradLArry(3) As Boolean, k As Integer
                    ' Each decimal digit of DradL, from 1 to 4, marks a curve to keep; e.g. DradL
                    ' = 13 keeps fidx and fidx+2 and deletes fidx+1 and fidx+3. A digit 0 or above
                    ' 4 indexes outside the array and lands in the Catch.
                    For i = 0 To .DradL.ToString.Length - 1
                        k = CInt(.DradL.ToString.Substring(i, 1)) - 1
                        DradLArry(k) = True
                    Next i
                    For i = 0 To 3
                        If DradLArry(i) = False Then
                            ' Curves not flagged are removed by passing the negated ID to
                            ' fedelete.
                            rc = femap.fedelete(4, (-(.fidx + i)))
                        End If
                    Next
                End If
            End With
            fe1 = Nothing
            FemapGeometryEllipseDelete = "" ''関数=""
        Catch ex As Exception
            FemapGeometryEllipseDelete = "スプラインID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。11" & vbLf &
            ex.Message & vbLf & ex.StackTrace
        End Try
    End Function


    ''サーフェイスのドラッグ編集でライン分割数を設定する
    Function FemapGeometrySurfaceDivid(ByVal idx As Integer, ByVal nDv As Integer, ByRef nid As Integer, ByVal nid2 As Integer, ByVal id() As Integer, ByRef Dvs() As Integer) As String
        ' Builds Dvs, the division count for every line of surface Gm(idx). The first nDv values
        ' come from the record and the rest are filled from earlier entries by a per-type pattern.
        ' On entry nid is a count supplied by the caller; it is replaced by the number of lines.
        Try
            With Gm(idx)
                Select Case .iType
                    Case 81, 91, 100 '' iFemapLineISurface を省く
                        ' Types 81, 91 and 100 take the line count from the record's nId.
                        nid = .nId
                    Case 101, 102 ''一体化面と面
                        nid = 4
                    Case 103 ''Rectangle
                        ' Rectangle: nid lines expand to 2*nid+1, e.g. 3 becomes 7.
                        nid = nid + (nid + 1)
                    Case 104 ''Skin
                        ' Skin: nid expands to 3*nid+1, e.g. 2 becomes 7.
                        nid = nid + (nid * 2 + 1)
                    Case 105 ''Slined
                        ' Slined: nid expands to 2*nid+nid2.
                        nid = nid + (nid + nid2)
                    Case 106, 126 ''EdgeRev, Lined_ILine
                        nid = 4
                    Case 107 ''Triangle
                        nid = 3
                    Case 108 ''Polygon
                        nid = 12
                    ' Types 80 and 92 to 99 keep the nid passed in by the caller.
                    Case 92, 93, 94, 95, 96, 97, 98, 99
                End Select
                ' More entered values than lines is rejected, and the limit is reported in the
                ' message.
                If nid < nDv Then
                    FemapGeometrySurfaceDivid = "サーフェイスID:" & .id & "の分割数が最大入力数を超えています。" & vbLf &
                        "最大数は" & nid & "で入力数は" & nDv & "です。"
                    Exit Function
                End If
                ' Dvs is resized to exactly nid entries, and every slot past the entered values is
                ' zeroed so the fill rules below can spot it.
                ReDim Preserve Dvs(nid - 1)
                For i = 0 To nDv - 1
                    Dvs(i) = .Dvs(i)
                Next
                For i = nDv To nid - 1
                    Dvs(i) = 0
                Next

                Select Case .iType
                    Case 80, 105
                        ' Forward fill: each unset count copies the one before it, so {4, 0, 6, 0}
                        ' becomes {4, 4, 6, 6}.
                        For i = 1 To Dvs.Length - 1
                            If Dvs(i) = 0 Then Dvs(i) = Dvs(i - 1)
                        Next
                    Case 81, 91, 100
                        ' For three or four edges, edges 2 and 3 default to edge 1, and a fourth
                        ' edge defaults to edge 2.
                        If .nId = 3 Or .nId = 4 Then
                            If Dvs(1) = 0 Then Dvs(1) = Dvs(0)
                            If Dvs(2) = 0 Then Dvs(2) = Dvs(0)
                            If .nId = 4 Then
                                If Dvs(3) = 0 Then Dvs(3) = Dvs(1) ''4辺目は2辺目に一致
                            End If
                        End If
                    Case 101, 102 ''一体化面と面
                        If Dvs(1) = 0 Then Dvs(1) = Dvs(0)
                        If Dvs(2) = 0 Then Dvs(2) = Dvs(0)
                        If Dvs(3) = 0 Then Dvs(3) = Dvs(1) ''4辺目は2辺目に一致
                    Case 103 ''Rectangle 最初のライン両側
                        ' With id.Length = 3 and nid = 7, entries 1 to 3 forward-fill, and entries
                        ' 4 to 6 copy entries 0 to 2, so the opposite side mirrors the first.
                        For i = 1 To id.Length
                            If Dvs(i) = 0 Then Dvs(i) = Dvs(i - 1)
                        Next
                        For i = id.Length + 1 To nid - 1
                            If Dvs(i) = 0 Then Dvs(i) = Dvs(i - id.Length - 1)
                        Next
                    Case 104 '' Skin
                        For i = 1 To id.Length * 2
                            If Dvs(i) = 0 Then Dvs(i) = Dvs(i - 1)
                        Next
                        ' Skin mirrors the same way, but across the first 2*id.Length+1 entries;
                        ' e.g. with id.Length = 2, entries 5 and 6 copy entries 0 and 1.
                        For i = id.Length * 2 + 1 To nid - 1
                            If Dvs(i) = 0 Then Dvs(i) = Dvs(i - id.Length * 2 - 1)
                        Next
                    Case 106, 126 ''EdgeRev, Lined_ILine
                        If Dvs(1) = 0 Then Dvs(1) = Dvs(0)
                        If Dvs(2) = 0 Then Dvs(2) = Dvs(0)
                        If Dvs(3) = 0 Then Dvs(3) = Dvs(1) ''4辺目は2辺目に一致
                    Case 107 ''Triangle
                        If Dvs(1) = 0 Then Dvs(1) = Dvs(0)
                        If Dvs(2) = 0 Then Dvs(2) = Dvs(0)
                    Case 108 ''Polygon
                        ' Polygon forward-fills all twelve entries from the first one entered.
                        For i = 1 To nid - 1
                            If Dvs(i) = 0 Then Dvs(i) = Dvs(i - 1)
                        Next
                End Select

            End With
            FemapGeometrySurfaceDivid = "" ''関数=""
        Catch ex As Exception
            FemapGeometrySurfaceDivid = "サーフェイスID:" & Gm(idx).id & "のライン分割数の設定中に予期しないエラーが発生しました。" & vbLf &
            ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
End Module
