' Writes model data into FEMAP through the femap API object: properties for solids, node masses
' and DOF springs, geometry points, plus helpers that choose, keep or delete solids after a slice
' and fill FEMAP sets. Every function returns an empty string on success; some return a message
' holding the exception text and stack trace on failure. Shared state lives in module-level
' arrays: num holds counts, So, Ms, Rb, El and Po hold input records, Gm holds geometry entries
' with fidx, fidxs and nfidxs, and InIdx maps input numbers to array slots. FemapSliceSolidId
' relies on FemapVolumeMaxMin to rank solids before it reassigns or deletes them.
Imports femap

Partial Module MdFemap

    ''' <summary>
    ''' One feProp object is reused for every So entry, so a field not set in the loop keeps its
    ''' value from the previous entry. An Elemshape other than 4 to 7 therefore leaves Type
    ''' unchanged.
    ''' </summary>
    Public Function FemapPropatySolid() As String
        Try
            If num.Solid = 0 Then
                FemapPropatySolid = ""
                Exit Function
            End If
            Dim feProp As Object     'プロパティ
            Dim prop(99) As Double   'プロパテ定数
            feProp = femap.feProp()

            For i = 1 To num.Solid
                With So(i)
                    feProp.ID = .ID
                    feProp.Title = .Title
                    feProp.MatlID = .MID
                    Select Case .Elemshape
                        Case 4, 5
                            feProp.Type = zElementType.FET_L_SOLID
                        Case 6, 7
                            feProp.Type = zElementType.FET_P_SOLID
                    End Select
                    ' prop is never filled, so PMat always receives 100 zero constants.
                    feProp.PMat = prop
                    feProp.Color = GetColor(num.Solid, i)
                    ' The property is stored under the So entry's own ID, not a newly allocated
                    ' one.
                    rc = feProp.Put(.ID)
                End With
            Next
            feProp = Nothing
            FemapPropatySolid = ""
        Catch ex As Exception
            FemapPropatySolid = "ソリッドプロパティ作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' Builds one mass property per Ms entry. pval(7) holds the mass and pval(8) to pval(10) the
    ''' offsets.
    ''' </summary>
    Public Function FemapPropatyMass() As String
        Try
            If num.Mass = 0 Then
                FemapPropatyMass = ""
                Exit Function
            End If
            Dim feProp As Object     'プロパティ
            Dim prop(99) As Double   'プロパテ定数
            feProp = femap.feProp()

            For i = 1 To num.Mass
                With Ms(i)
                    feProp.ID = .ID
                    feProp.Type = zElementType.FET_L_MASS
                    feProp.pval(7) = .Mass
                    feProp.pval(8) = .Offx
                    feProp.pval(9) = .Offy
                    feProp.pval(10) = .Offz
                    ' pval(11) and pval(12) copy the value just put in pval(7), so the same mass
                    ' is written three times.
                    feProp.pval(11) = feProp.pval(7)
                    feProp.pval(12) = feProp.pval(7)
                    feProp.color = GetColor(num.Mass, i)

                    rc = feProp.Put(.ID)
                End With
            Next
            feProp = Nothing
            FemapPropatyMass = ""
        Catch ex As Exception
            FemapPropatyMass = "節点質量プロパティ作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' Creates DOF spring properties for rigid entries and records each one in El, so a factor and
    ''' DOF pair already present in El gets no second property.
    ''' </summary>
    Public Function FemapPropatyElass() As String
        Try
            If num.Rigid = 0 Then
                FemapPropatyElass = ""
                Exit Function
            End If
            Dim feProp As Object     'プロパティ
            Dim prop(99) As Double   'プロパテ定数
            feProp = femap.feProp()

            For i = 1 To num.Rigid
                With Rb(i)
                    ' Only Type values ending in 1 are processed. Other rigid entries produce
                    ' nothing.
                    If .Type Mod 10 = 1 Then   'N:従属節点の自由度(Gm N-6,N 6自由度)　　N/10*10+1（形状係数1）MEF-3Dの場合
                        For j = 0 To .comp1.ToString.Length - 1
                            Dim cmp As Boolean = False
                            Dim f1 As Integer = 0   '従属自由度
                            ' Digits of comp1 and comp2 at the same position are paired. For
                            ' example, comp1=123 and comp2=456 give f1=14, 25 and 36. comp2 must
                            ' have at least as many digits as comp1, or Substring throws and the
                            ' error message is returned.
                            f1 = .comp1.ToString.Substring(j, 1)
                            f1 = f1 * 10 + CInt(.comp2.ToString.Substring(j, 1))
                            ' The loop does not stop at a match. cmp only records whether any El
                            ' entry has both the same factor and the same pair.
                            For e1 = 1 To num.Elas    '同じEクラスに存在しているかチェック
                                If .Factor = El(e1).Factor AndAlso El(e1).Comp = f1 Then
                                    cmp = True
                                End If
                            Next
                            If cmp = False Then  '追加
                                ' The count is raised first so that El(num.Elas) is the new, empty
                                ' slot. El must already be large enough.
                                num.Elas += 1
                                With El(num.Elas)
                                    ' Each new spring property takes the next free FEMAP property
                                    ' ID.
                                    feProp.ID = femap.Info_NextID(zDataType.FT_PROP)
                                    feProp.Type = 7
                                    feProp.title = "DOFｽﾌﾟﾘﾝｸﾞﾌﾟﾛﾊﾟﾃｨ"
                                    feProp.flag(2) = True  '1桁目の表示
                                    feProp.flag(3) = True  '2桁目の表示
                                    ' For f1=14 this gives (14-4)/10=1, and the next line gives 4.
                                    feProp.flagi(2) = (f1 - f1 Mod 10) / 10 '1桁目の自由度
                                    feProp.flagi(3) = f1 Mod 10  '2桁目の自由度
                                    ' Inside With El(...), the Rb entry must be named explicitly,
                                    ' so the factor comes from Rb(i).
                                    feProp.pval(0) = Rb(i).Factor
                                    feProp.Color = UserColor.Elas
                                    rc = feProp.Put(feProp.ID)
                                    ' Saving the ID, pair and factor lets later digits and later
                                    ' rigid entries find this property in the duplicate check.
                                    .Id = feProp.ID
                                    .Comp = f1
                                    .Factor = Rb(i).Factor
                                End With
                            End If
                        Next
                    End If
                End With
            Next

            feProp = Nothing
            FemapPropatyElass = ""
        Catch ex As Exception
            FemapPropatyElass = "ばねプロパティ作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    Public Function FemapGeometryPoint() As String

        Try
            If num.Point = 0 Then
                FemapGeometryPoint = ""
                Exit Function
            End If
            Dim i As Integer    'カウンター
            Dim feId As Integer
            Dim feGeom As Object '幾何データに問い合わせ用のオブジェクト

            feGeom = femap.fePoint()
            Dim X, Y, Z As Double

            ' All InIdx slots from 1 to 99999 are scanned, and num.Point is used only for the
            ' empty check. FEMAP point IDs are therefore assigned in ascending slot order.
            For i = 1 To 99999
                If InIdx(i).Po <> 0 Then
                    feId = InIdx(i).Po
                    With Po(feId)
                        ' The converted coordinates come back in X, Y and Z. The stored .X, .y and
                        ' .z are the input values.
                        FemapMoveRotate(.CP, 0, .X, .y, .z, X, Y, Z)  '座標変換
                        .Fidx = femap.Info_NextID(zDataType.FT_POINT)
                        feGeom.ID = .Fidx
                        feGeom.X = X
                        feGeom.Y = Y
                        feGeom.Z = Z

                        feGeom.put(.Fidx)
                        ' Po now holds the converted coordinates, so later readers see FEMAP
                        ' coordinates, not the input values.
                        .X = X
                        .Y = Y
                        .Z = Z

                    End With
                End If
            Next
            feGeom = Nothing
            FemapGeometryPoint = ""
        Catch ex As Exception
            FemapGeometryPoint = "ポイントデータ作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function


    ''' <summary>
    ''' Ranks all solids of the base entry, then either splits them between idBase and iDSlice or
    ''' keeps one and deletes one. The tens digit of |iDel| picks the measure, the sign picks split
    ''' or keep, and the ones digit picks which side goes where.
    ''' </summary>
    Public Function FemapSliceSolidId(ByVal idBase As Integer, ByVal iDSlice As Integer, ByVal NextSolidId As Integer, ByVal iDel As Integer) As String
        Dim fSobdSu = Gm(idBase).fidxs.Length  '既存ソリッド個数
        Dim fSobd() = Gm(idBase).fidxs '既存ソリッドIdの配列
        Dim ReV, [ReM], MinMaxV As Double '最大・最小値
        Dim MinMaxId, MinMaxM As Integer '最大・最小値を持つｿﾘｯﾄﾞID

        Dim id As Integer
        '追加ソリッド
        For id = NextSolidId To femap.Info_NextID(zDataType.FT_SOLID) - 1
            ReDim Preserve fSobd(fSobdSu)
            fSobd(fSobdSu) = id
            fSobdSu += 1
        Next
        Dim i As Integer
        For i = 0 To fSobdSu - 1
            ' With iDel=-22, Int(22/10)*10=20, so options 21 and 22 find the largest and smallest
            ' Y centroid. MinMaxV and ReM start at 0, which FemapVolumeMaxMin treats as unset.
            FemapVolumeMaxMin(Int(Math.Abs(iDel) / 10) * 10 + 1, fSobd(i), MinMaxId, MinMaxV)
            FemapVolumeMaxMin(Int(Math.Abs(iDel) / 10) * 10 + 2, fSobd(i), MinMaxM, [ReM])
        Next

        Dim sl(), sr() As Integer
        ' A negative iDel keeps both solids. A ones digit of 1 gives the maximum to the base and
        ' the minimum to the slice, and 2 gives the reverse.
        If iDel < 0 Then  'Gxiの時、ExnとExn-1による分割
            ReDim sl(0)
            ReDim sr(0)
            Select Case Math.Abs(iDel) Mod 10
                Case 1
                    sl(0) = MinMaxId
                    sr(0) = MinMaxM
                Case 2
                    sl(0) = MinMaxM
                    sr(0) = MinMaxId
            End Select
            Gm(idBase).nfidxs = 1
            Gm(idBase).fidx = sl(0)
            Gm(idBase).fidxs = sl

            Gm(iDSlice).nfidxs = 1
            Gm(iDSlice).fidx = sr(0)
            Gm(iDSlice).fidxs = sr

        Else  '最大・最小 1
            ' Zero or positive iDel keeps only one solid, deletes the other, and points both
            ' entries at the same single-element array.
            ReDim sl(0)
            Select Case iDel Mod 10
                Case 1
                    sl(0) = MinMaxId
                    rc = femap.feDelete(zDataType.FT_SOLID, -MinMaxM)
                Case 2
                    sl(0) = MinMaxM
                    rc = femap.feDelete(zDataType.FT_SOLID, -MinMaxId)
            End Select

            Gm(idBase).nfidxs = 1
            Gm(idBase).fidx = sl(0)
            Gm(idBase).fidxs = sl

            Gm(iDSlice).nfidxs = 1
            Gm(iDSlice).fidx = sl(0)
            Gm(iDSlice).fidxs = sl

        End If

        Return ""
    End Function
    ''' <summary>
    ''' The tens digit of iOption picks volume (0) or centroid X, Y or Z (1 to 3), and the ones
    ''' digit picks maximum (1) or minimum (2). Any other option leaves prop at 0, so nothing
    ''' changes.
    ''' </summary>
    Public Function FemapVolumeMaxMin(ByVal iOption As Integer, ByVal SolidId As Integer, ByRef IdCompa As Integer, ByRef MinMaxCompa As Double) As String
        Try
            Dim prop As Double
            Dim fm, vol As Double, cg(), mi() As Double
            rc = femap.feMeasureSolidMassProp(SolidId, fm, vol, cg, mi)


            Select Case iOption
                Case 1, 2
                    prop = vol
                Case 11, 12
                    prop = cg(0)
                Case 21, 22
                    prop = cg(1)
                Case 31, 32
                    prop = cg(2)
            End Select
            ' A solid whose measured value is exactly 0 is never chosen.
            If prop = 0 Then Return ""
            If iOption Mod 10 = 1 Then   '最大値を求める
                ' A running value of 0 counts as unset and is replaced by a sentinel before
                ' comparing.
                If MinMaxCompa = 0 Then MinMaxCompa = -1.0E+99

                If MinMaxCompa < prop Then
                    IdCompa = SolidId
                    MinMaxCompa = prop
                End If
            ElseIf iOption Mod 10 = 2 Then
                If MinMaxCompa = 0 Then MinMaxCompa = 1.0E+99

                ' Using >= means a tie goes to the later solid. For volumes 5, 8 and 3, IdCompa
                ' ends at the third solid.
                If MinMaxCompa >= prop Then
                    IdCompa = SolidId
                    MinMaxCompa = prop
                End If
            End If
            Return ""
        Catch ex As Exception
            Return "プログラムエラー(FemapVolumeMaxMin)です。最大または最小体積を求めるルーチンでエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function


    ''' <summary>
    ''' Deletes every solid in the first nfidxs entries of lid except IdCompa. lid must hold at
    ''' least that many entries.
    ''' </summary>
    Public Function FemapVolumeDelete(ByVal SoId As Integer, ByVal IdCompa As Integer, ByRef lid() As Integer) As String
        Try
            Dim i As Integer
            For i = 0 To Gm(InIdx(SoId).Gm).nfidxs - 1
                If IdCompa <> lid(i) Then
                    rc = femap.feDelete(zDataType.FT_SOLID, -lid(i))
                End If
            Next
            ' lid is ByRef, so the caller's array also shrinks to the single kept ID.
            ReDim Preserve lid(0)
            lid(0) = IdCompa

            Gm(InIdx(SoId).Gm).nfidxs = 1
            Gm(InIdx(SoId).Gm).fidx = IdCompa
            Gm(InIdx(SoId).Gm).fidxs = lid
            Return ""
        Catch ex As Exception
            Return "プログラムエラー(FemapVolumeDelet)です。複数のソリッドのリストから指定したソリッド以外を削除するルーチンでエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' Fills feSet with the primary solid ID (fidx) of each listed input number. A negative value
    ''' after the first marks a range end.
    ''' </summary>
    Public Function FemapGeometrySetFemapId(ByVal Id() As Integer, ByRef feSet As Object) As String
        feSet.clear()
        For i = 0 To Id.Length - 1
            ' For Id={3,-6}, this adds the solids of 3, then of 4, 5 and 6. A negative first value
            ' is treated as an ordinary number.
            If i <> 0 And Id(i) < 0 Then
                For n = Math.Abs(Id(i - 1)) + 1 To Math.Abs(Id(i))  '接続部材
                    feSet.add(Gm(InIdx(n).Gm).fidx)
                Next
            Else  '通常
                feSet.add(Gm(InIdx(Math.Abs(Id(i))).Gm).fidx)
            End If
        Next

        Return ""
    End Function
    ''' <summary>
    ''' Adds the IDs unchanged, with no lookup through InIdx or Gm.
    ''' </summary>
    Public Function FemapGeometrySetId(ByVal Id() As Integer, ByRef feSet As Object) As String
        feSet.clear()
        For i = 0 To Id.Length - 1

            feSet.add(Id(i))
        Next

        Return ""
    End Function

End Module
