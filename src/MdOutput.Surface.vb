' Writes the model's surface definitions (geometry types 80 to 127) and surface edit definitions
' (types 160 to 179) to a text writer as comma-separated command lines. Both functions walk InIdx
' from 1 to MAX_INDEX, follow each nonzero entry into the Gm array and write a three-line header
' before the first matching record. Each line is built from a keyword, the id, the pid and fields
' that depend on the type. To shorten the output, a field that equals the same field of an earlier
' written record is replaced by spaces; the earlier record is either the previous line or the last
' line of a related type, tracked in local index variables. Each function returns an empty string
' on success, or closes the writer and returns an error text on failure.
Partial Module MdOutput
    ''-------------------------------------------------------------------------------
    ''   サーフェイスデータ出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelSurface(wFile) As String

        Dim iLin As Integer
        Dim LinPre As Integer
        Dim Cmd As String

        Dim i As Integer
        ' iGm_Cen is chosen per record as the earlier record that centre coordinates are compared
        ' against. The other iGm_ variables hold the Gm index of the last written record of one
        ' type: iGm_Pls for 103, iGm_Elp for 104, iGm_Cir for 107 and iGm_Syl for 108. A value of
        ' 0 means no such record has been written yet, because Integer locals start at 0.
        Dim iGm_Cen As Integer
        Dim iGm_Cir As Integer
        Dim iGm_Pls As Integer
        Dim iGm_Syl As Integer
        Dim iGm_Elp As Integer
        ' Reference indices for single-value fields: Gm_Pls is the last written 103, 104 or 107
        ' record (compared on iRota), Gm_Elp the last 104 (Ang), Gm_Cir the last 107 (Rad, RadT),
        ' Gm_Syl the last 108 (Rad) and Gm_Box the last 106 or 126 (Width, Hei).
        Dim Gm_Cir As Integer
        Dim Gm_Pls As Integer
        Dim Gm_Syl As Integer
        Dim Gm_Elp As Integer
        Dim Gm_Box As Integer
        ' GmPre is the Gm index of the previously written line and is used for the pid comparison;
        ' it is not read while Flg is still True.
        Dim GmPre As Integer
        ' Flg stays True until the first line is written; while it is True it triggers the header
        ' and forces every optional field to be written in full.
        Dim Flg As Boolean


        Try

            ' With no geometry at all nothing is written, not even the header, and the empty
            ' return reports success.
            If num.Geometry = 0 Then Return ""

            LinPre = 0
            Cmd = ""
            Flg = True
            ' Records come out in InIdx order, not in Gm order; an InIdx entry of 0 is an empty
            ' slot and is skipped.
            For iLin = 1 To MAX_INDEX
                If InIdx(iLin).Gm = 0 Then Continue For
                LinPre = InIdx(iLin).Gm

                With Gm(LinPre)
                    ' Only surface types 80 to 127 are written by this function; every other type
                    ' is skipped here.
                    If .iType < 80 OrElse .iType > 127 Then Continue For
                    ' The header goes out only before the first surface line, so a model that has
                    ' geometry but no surface records gets no header.
                    If Flg = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　サーフェイスデータ")
                        wFile.WriteLine("$----------------------------------------------------")

                    End If

                    Cmd = ""
                    ' Types in range that have no case here, such as 92 to 99, leave Cmd empty, so
                    ' their line starts directly with the id.
                    Select Case .iType
                        Case 80                                         '円
                            Cmd = "SUBC  ,"

                        Case 81                                         'だ円
                            Cmd = "SUBP  ,"

                        Case 82                                         'すりこぎ
                            Cmd = "SUBS  ,"

                        Case 83                                         '円弧
                            Cmd = "SUBA  ,"

                        Case 100                                        '円
                            Cmd = "SUC4  ,"

                        Case 101                                        '円筒
                            Cmd = "SUAC  ,"

                        Case 102                                        '円錐台
                            Cmd = "SURU  ,"

                        Case 103                                        'トロイダル
                            Cmd = "SUEX  ,"

                        Case 104                                        '楕円体リング
                            Cmd = "SUER  ,"

                        Case 105                                        '線分回転
                            Cmd = "SUSW  ,"

                        Case 106                                        '平板
                            Cmd = "SUPP  ,"

                        Case 107                                        '円柱
                            Cmd = "SUCY  ,"

                        Case 108                                        '球
                            Cmd = "SUSP  ,"

                        Case 91                                         '放物線
                            Cmd = "SUBN  ,"

                        Case 126                                        '平面
                            Cmd = "SUNP  ,"

                        Case 92 To 99

                    End Select

                    '節点座標点
                    Cmd = Cmd & FormInt(FmtL.IntW, .id)
                    ' pid is blanked when it repeats the previous written line: pid 3 after pid 3
                    ' gives FmtL.IntW spaces, while pid 4 after pid 3 is written out.
                    If Flg = True OrElse .pid <> Gm(GmPre).pid Then
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .pid)
                    Else
                        Cmd = Cmd & " ," & Space(FmtL.IntW)
                    End If

                    '
                    Select Case .iType
                        ' Circle and cylinder write their whole lid list, of any length, and close
                        ' it with END.
                        Case 80,
                             101                 '円,円筒
                            For i = 0 To .lid.Length - 1
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .lid(i))
                            Next i
                            Cmd = Cmd & " , END"

                        ' These two types write every lid entry but add no END terminator.
                        Case 82,
                             83                                    'すりこぎ,円弧
                            For i = 0 To .lid.Length - 1
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .lid(i))
                            Next i

                        ' When lid has three entries a blank field follows them, so the line still
                        ' has four point positions; other lengths are written unchanged.
                        Case 81,
                             100                                   'だ円,円
                            For i = 0 To .lid.Length - 1
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .lid(i))
                            Next i
                            '円(SUC4)において節点座標点3番目は空欄
                            If .lid.Length = 3 Then
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            End If

                        ' Only the first two lid entries are written, so lid must hold at least
                        ' two; otherwise the index error is handled by the Catch below.
                        Case 102                                    '円錐台
                            For i = 0 To 1
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .lid(i))
                            Next i

                        Case 103                                    'トロイダル
                            ' iRota is compared with the last 103, 104 or 107 record (Gm_Pls), not
                            ' only with the last toroidal record; Gm_Pls = 0 means none of those
                            ' types has been written yet.
                            If Flg = True OrElse Gm_Pls = 0 OrElse .iRota <> Gm(Gm_Pls).iRota Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .iRota)
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            End If

                        Case 104                                    '楕円体リング
                            ' Ang is compared only with the last ellipsoid ring, while iRota below
                            ' uses the shared Gm_Pls reference.
                            If Flg = True OrElse Gm_Elp = 0 OrElse .Ang <> Gm(Gm_Elp).Ang Then
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Ang)
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.DouW)
                            End If
                            If Flg = True OrElse Gm_Pls = 0 OrElse .iRota <> Gm(Gm_Pls).iRota Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .iRota)
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            End If

                        Case 105                                    '線分回転
                            For i = 0 To .nId - 1
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .lid(i))
                            Next i
                            Cmd = Cmd & " , END"

                            For i = 0 To .nId2 - 1
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .lid2(i))
                            Next i
                            Cmd = Cmd & " , END"

                        Case 106                                    '平板
                            ' Width passes through CInt, so it is printed as a rounded integer
                            ' (CInt rounds halves to even, so 2.5 gives 2), but the unrounded
                            ' values are compared; Hei is printed with FmtL.DouD decimals.
                            If Flg = True OrElse Gm_Box = 0 OrElse .Width <> Gm(Gm_Box).Width Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, CInt(.Width))
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            End If

                            If Flg = True OrElse Gm_Box = 0 OrElse .Hei <> Gm(Gm_Box).Hei Then
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Hei)
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.DouW)
                            End If
                            ' The flat plate then takes exactly three node ids from lid, so lid
                            ' needs at least three entries.
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .lid(i))
                            Next i

                        Case 107                                    '円柱
                            ' Rad and RadT are compared with the last cylinder (Gm_Cir); Rad is
                            ' printed as an integer through CInt and RadT with decimals.
                            If Flg = True OrElse Gm_Cir = 0 OrElse .Rad <> Gm(Gm_Cir).Rad Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, CInt(.Rad))
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            End If
                            If Flg = True OrElse Gm_Cir = 0 OrElse .RadT <> Gm(Gm_Cir).RadT Then
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .RadT)
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.DouW)
                            End If
                            ' The cylinder's iRota uses the same shared reference as the toroidal
                            ' and ellipsoid ring records.
                            If Flg = True OrElse Gm_Pls = 0 OrElse .iRota <> Gm(Gm_Pls).iRota Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .iRota)
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            End If

                        Case 108                                    '球
                            ' The sphere radius is compared with the last written sphere (Gm_Syl)
                            ' and printed through CInt.
                            If Flg = True OrElse .Rad <> Gm(Gm_Syl).Rad Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, CInt(.Rad))
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            End If

                        Case 126                                    '平面
                            ' The plane writes Width and Hei in the same way as the flat plate and
                            ' shares the Gm_Box reference, so a plane that follows a plate with
                            ' the same Width gets spaces there.
                            If Flg = True OrElse Gm_Box = 0 OrElse .Width <> Gm(Gm_Box).Width Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, CInt(.Width))
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            End If

                            If Flg = True OrElse Gm_Box = 0 OrElse .Hei <> Gm(Gm_Box).Hei Then
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Hei)
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.DouW)
                            End If
                    End Select

                    '中心ポイント
                    Select Case .iType
                        ' Only these six types carry centre and axis coordinates; the inner Select
                        ' sets iGm_Cen to the earlier record of the same type whose values they
                        ' are compared with.
                        Case 91, 103, 104, 107, 108, 126
                            Select Case .iType
                                Case 103
                                    'トロイダル
                                    iGm_Cen = iGm_Pls
                                Case 104
                                    '楕円体リング
                                    iGm_Cen = iGm_Elp
                                Case 107
                                    '円柱
                                    iGm_Cen = iGm_Cir
                                Case 108
                                    '球
                                    iGm_Cen = iGm_Syl
                                Case 120, 127
                                    Flg = True
                                ' For parabola and plane the reference is 0, so all of their
                                ' coordinates are always written in full.
                                Case 91, 126
                                    iGm_Cen = 0
                                Case 105, 106
                            End Select

                            ' c1 and c2 have three components each, and each component is blanked
                            ' on its own: c1 = (0,0,5) after (0,0,3) with the same reference gives
                            ' two blanks and then 5.
                            For i = 0 To 2
                                If Flg = True OrElse iGm_Cen = 0 OrElse .c1(i) <> Gm(iGm_Cen).c1(i) Then
                                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c1(i))
                                Else
                                    Cmd = Cmd & " ," & Space(FmtL.DouW)
                                End If
                            Next i
                            For i = 0 To 2
                                If Flg = True OrElse iGm_Cen = 0 OrElse .c2(i) <> Gm(iGm_Cen).c2(i) Then
                                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c2(i))
                                Else
                                    Cmd = Cmd & " ," & Space(FmtL.DouW)
                                End If
                            Next i

                            Select Case .iType
                                ' c3 is written only for these four types, and parabola and plane
                                ' always print it in full even when a reference exists.
                                Case 91, 107, 108,
                                     126
                                    '放物線、円柱、球、平面
                                    For i = 0 To 2
                                        If Flg = True OrElse iGm_Cen = 0 OrElse
                                           .iType = 91 OrElse .iType = 126 OrElse
                                           .c3(i) <> Gm(iGm_Cen).c3(i) Then
                                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c3(i))
                                        Else
                                            Cmd = Cmd & " ," & Space(FmtL.DouW)
                                        End If
                                    Next i
                                    Select Case .iType
                                        ' c4 is added only for parabola, cylinder and sphere; the
                                        ' parabola again never blanks it.
                                        Case 91, 107, 108                         '放物線,円柱,球であれば
                                            For i = 0 To 2
                                                If .iType = 120 AndAlso .nId = 3 Then
                                                    Cmd = Cmd & " ," & Space(FmtL.DouW)
                                                ElseIf Flg = True OrElse iGm_Cen = 0 OrElse
                                                   .iType = 91 OrElse
                                                   .c4(i) <> Gm(iGm_Cen).c4(i) Then
                                                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c4(i))
                                                Else
                                                    Cmd = Cmd & " ," & Space(FmtL.DouW)
                                                End If
                                            Next i
                                    End Select
                            End Select
                    End Select

                    'IDの配列がある場合
                    Select Case .iType
                        ' Toroid and ellipsoid ring place their lid list after the coordinates and
                        ' close it with END, unlike the types above that list their ids before the
                        ' coordinates.
                        Case 103, 104   'トロイダル,楕円体リング
                            For i = 0 To .lid.Length - 1
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .lid(i))
                            Next
                            Cmd = Cmd & " , END"
                    End Select

                    '分割数
                    Select Case .iType
                        Case 80, 81,
                             100 To 126
                            ' Division counts are appended only when the first one is nonzero, so
                            ' a leading 0 suppresses the whole list; Dvs must have at least one
                            ' element, otherwise the index error is handled by the Catch.
                            If .Dvs(0) <> 0 Then
                                For i = 0 To .Dvs.Length - 1
                                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .Dvs(i))
                                Next
                            End If
                    End Select

                    ' Each surface record becomes exactly one line.
                    wFile.WriteLine(Cmd)

                    ' References are updated only after the line is written, so a record is
                    ' compared with earlier records and never with itself.
                    GmPre = LinPre
                    Select Case .iType
                        Case 103
                            Gm_Pls = LinPre
                            iGm_Pls = LinPre
                        Case 104
                            Gm_Pls = LinPre
                            Gm_Elp = LinPre
                            iGm_Elp = LinPre
                        Case 106, 126
                            Gm_Box = LinPre
                        Case 107
                            Gm_Pls = LinPre
                            Gm_Cir = LinPre
                            iGm_Cir = LinPre
                        Case 108
                            Gm_Syl = LinPre
                            iGm_Syl = LinPre
                    End Select

                    ' Clearing Flg switches off the header and turns on blank compression for
                    ' every following record.
                    Flg = False
                End With

            Next iLin

            ' An empty string tells the caller that the output succeeded.
            PutFileModelSurface = ""

        Catch ex As Exception
            ' On any exception the writer is closed and the returned text holds a fixed message,
            ' the exception message and the stack trace, so the caller must not write to that
            ' writer again.
            If wFile IsNot Nothing Then
                wFile.Close()
                ' wFile is passed ByVal, so this clears only the local reference; the caller's
                ' variable still refers to the closed writer.
                wFile = Nothing
            End If
            Return "インプットデータ(サーフェイス)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    ''-------------------------------------------------------------------------------
    ''   サーフェイス編集出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelEditSurface(wfile) As String

        Dim iLin As Integer                                 'データ行数
        Dim LinPre As Integer
        Dim Cmd As String                                   '出力文字列
        Dim i As Integer

        ' Reference indices into Gm, where 0 means none written yet: iGm_Cir is the last 160, 161
        ' or 162 record (DradL), iGm_Ivc the last 160, 161, 162, 166, 167, 176 or 177 (t2),
        ' iGm_Ign the last 162, 166, 167, 176 or 177 (p1), iGm_Pat the last 162 (p2) and iGm_Arc
        ' the last 161 (t1).
        Dim iGm_Ign As Integer
        Dim iGm_Ivc As Integer
        Dim iGm_Cir As Integer
        Dim iGm_Pat As Integer
        Dim iGm_Arc As Integer

        ' Gm_Ign is the last 160 record (compared on t1) and Gm_Ivc the last 161 record (compared
        ' on sVe1).
        Dim Gm_Ign As Integer
        Dim Gm_Ivc As Integer

        Dim GmPre As Integer

        Dim Flg As Boolean


        Try

            ' As in the surface output, an empty model writes nothing and reports success.
            If num.Geometry = 0 Then Return ""

            LinPre = 0
            ' GmPre starts at 0, but Flg keeps it from being read for the first line.
            GmPre = 0
            Cmd = ""
            Flg = True
            For iLin = 1 To MAX_INDEX
                If InIdx(iLin).Gm = 0 Then Continue For
                LinPre = InIdx(iLin).Gm

                With Gm(LinPre)
                    ' Only edit types 160 to 179 are written by this function.
                    If .iType < 160 OrElse .iType > 179 Then Continue For
                    If Flg = True Then
                        wfile.WriteLine("$----------------------------------------------------")
                        wfile.WriteLine("$　サーフェイス編集")
                        wfile.WriteLine("$----------------------------------------------------")
                    End If
                    Cmd = ""
                    ' Types without a keyword here (164, 165 and any other value up to 179) leave
                    ' Cmd empty, while 163 produces no line at all.
                    Select Case .iType
                        Case 160                                    'サーフェイス編集 円フィレット
                            Cmd = "ESUCI  ,"
                            .iType = 160
                        Case 161                                    '線形補間
                            Cmd = "ESUSU  ,"
                        Case 162                                    '平行
                            Cmd = "ESUPA  ,"
                        Case 163                                    '座標変換
                            ' Skipping here also skips the updates at the end of the loop, so
                            ' GmPre, the references and Flg keep their previous values.
                            Continue For
                        Case 166                                    'サーフェイス平滑化 平面
                            Cmd = "ESUPS  ,"
                        Case 167                                    '編集
                            Cmd = "ESUEP  ,"
                        Case 176                                    'サーフェイス抽出(含...サーフェイス) 平面
                            Cmd = "ESUPN  ,"
                        Case 177                                    '編集(含...サーフェイス)
                            Cmd = "ESUEN  ,"
                        Case 164, 165
                    End Select

                    '節点座標点
                    Cmd = Cmd & FormInt(FmtL.IntW, .id)
                    ' pid is blanked when it equals the previous line's pid, in the same way as in
                    ' the surface output.
                    If Flg = True OrElse .pid <> Gm(GmPre).pid Then
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .pid)
                    Else
                        Cmd = Cmd & " ," & Space(FmtL.IntW)
                    End If


                    '
                    Select Case .iType
                        Case 160                                                    '曲面
                            ' These comparisons have no Flg test; only a reference of 0 forces the
                            ' value to be written, e.g. the first fillet always prints DradL
                            ' because iGm_Cir is still 0.
                            If iGm_Cir = 0 OrElse .DradL <> Gm(iGm_Cir).DradL Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .DradL)
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            End If

                            ' A fillet's t1 is compared only with the last fillet (Gm_Ign),
                            ' whereas DradL and t2 are compared with references shared by other
                            ' edit types.
                            If Gm_Ign = 0 OrElse .t1 <> Gm(Gm_Ign).t1 Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .t1)
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            End If

                            If iGm_Ivc = 0 OrElse .t2 <> Gm(iGm_Ivc).t2 Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .t2)
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            End If
                            ' p1 and p2 of a fillet are always written in full.
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p1) &
                                        " ," & FormInt(FmtL.IntW, .p2)


                        Case 161                                                    'サーフェイス編集 線形補間
                            If iGm_Cir = 0 OrElse .DradL <> Gm(iGm_Cir).DradL Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .DradL)
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            End If

                            ' The t1 of a linear interpolation is compared only with the last
                            ' interpolation (iGm_Arc).
                            If iGm_Arc = 0 OrElse .t1 <> Gm(iGm_Arc).t1 Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .t1)
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            End If

                            If iGm_Ivc = 0 OrElse .t2 <> Gm(iGm_Ivc).t2 Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .t2)
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            End If

                            For i = 0 To 2
                                ' Each sVe1 component is compared on its own with the last
                                ' interpolation (Gm_Ivc).
                                If Gm_Ivc = 0 OrElse .sVe1(i) <> Gm(Gm_Ivc).sVe1(i) Then
                                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .sVe1(i))
                                Else
                                    Cmd = Cmd & " ," & Space(FmtL.DouW)
                                End If
                            Next i


                            ' Two id lists of nId and nId2 entries follow, each closed by END; a
                            ' count of 0 gives just " , END" for that list.
                            For i = 0 To .nId - 1
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .lid(i))
                            Next i
                            Cmd = Cmd & " , END"

                            For i = 0 To .nId2 - 1
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .lid2(i))
                            Next i
                            Cmd = Cmd & " , END"

                        Case 162                                                    '平行
                            If iGm_Cir = 0 OrElse .DradL <> Gm(iGm_Cir).DradL Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .DradL)
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            End If

                            If iGm_Ivc = 0 OrElse .t2 <> Gm(iGm_Ivc).t2 Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .t2)
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            End If

                            ' p1 is compared with the last 162, 166, 167, 176 or 177 record and p2
                            ' only with the last 162; c1 is always written in full.
                            If iGm_Ign = 0 OrElse .p1 <> Gm(iGm_Ign).p1 Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p1)
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            End If

                            If iGm_Pat = 0 OrElse .p2 <> Gm(iGm_Pat).p2 Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p2)
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            End If

                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c1(i))
                            Next i


                        Case 166, 167                                               '曲面条件, 曲面

                            ' Smoothing types compare t2 and p1 with the shared references, while
                            ' p2 and p3 are always written.
                            If iGm_Ivc = 0 OrElse .t2 <> Gm(iGm_Ivc).t2 Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .t2)
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            End If
                            If iGm_Ign = 0 OrElse .p1 <> Gm(iGm_Ign).p1 Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p1)
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            End If
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p2) &
                            " ," & FormInt(FmtL.IntW, .p3)

                        Case 176                                                    '曲面条件(含...サーフェイス)
                            ' This type writes c1 and c2 in full, with no blank compression for
                            ' these coordinates.
                            If iGm_Ivc = 0 OrElse .t2 <> Gm(iGm_Ivc).t2 Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .t2)
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            End If

                            If iGm_Ign = 0 OrElse .p1 <> Gm(iGm_Ign).p1 Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p1)
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            End If

                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c1(i))
                            Next i
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c2(i))
                            Next i

                        Case 177                                                    '曲面(含...サーフェイス)
                            ' This type writes c1 and p3 in full after the t2 and p1 comparisons.
                            If iGm_Ivc = 0 OrElse .t2 <> Gm(iGm_Ivc).t2 Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .t2)
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            End If
                            If iGm_Ign = 0 OrElse .p1 <> Gm(iGm_Ign).p1 Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p1)
                            Else
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            End If
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c1(i))
                            Next i
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p3)

                        Case 163, 164, 165                                          '変換
                    End Select

                    '座標系番号とポイント
                    If Flg = True OrElse .dv <> Gm(GmPre).dv Then
                        ' dv and the x, y, z point are compared with the previous written line
                        ' (GmPre), not with a reference of the same type.
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .dv)
                    Else
                        Cmd = Cmd & " ," & Space(FmtL.IntW)
                    End If

                    ' The x, y, z group is added only if at least one component differs from the
                    ' previous line; when all three match, no coordinate fields are written at all
                    ' rather than blanks. For example, (1,2,4) after (1,2,3) gives two blanks and
                    ' then 4, while (1,2,3) after (1,2,3) ends the line after dv.
                    If Flg = True OrElse .x <> Gm(GmPre).x OrElse
                        .y <> Gm(GmPre).y OrElse
                        .z <> Gm(GmPre).z Then

                        If Flg = True OrElse .x <> Gm(GmPre).x Then
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .x)
                        Else
                            Cmd = Cmd & " ," & Space(FmtL.DouW)
                        End If

                        If Flg = True OrElse .y <> Gm(GmPre).y Then
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .y)
                        Else
                            Cmd = Cmd & " ," & Space(FmtL.DouW)
                        End If

                        If Flg = True OrElse .z <> Gm(GmPre).z Then
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .z)
                        Else
                            Cmd = Cmd & " ," & Space(FmtL.DouW)
                        End If

                    End If


                    ' Each edit record becomes one line, even when Cmd started empty.
                    wfile.WriteLine(Cmd)

                    ' GmPre and the type references are set after writing, so the next record is
                    ' compared with this one.
                    GmPre = LinPre

                    '
                    Select Case .iType
                        Case 160                                                    'サーフェイス編集 円フィレット
                            iGm_Cir = GmPre
                            Gm_Ign = GmPre
                            iGm_Ivc = GmPre

                        Case 161                                                    '線形補間
                            iGm_Cir = GmPre
                            iGm_Arc = GmPre
                            iGm_Ivc = GmPre
                            Gm_Ivc = GmPre

                        Case 162                                                    '平行
                            iGm_Cir = GmPre
                            iGm_Ivc = GmPre
                            iGm_Ign = GmPre
                            iGm_Pat = GmPre

                        Case 163
                            iGm_Ivc = GmPre
                            iGm_Ign = GmPre

                        Case 166, 167                                               '平滑化
                            iGm_Ivc = GmPre
                            iGm_Ign = GmPre

                        Case 176, 177
                            iGm_Ivc = GmPre
                            iGm_Ign = GmPre

                        Case 164, 165
                    End Select


                    ' From here on the header is suppressed and the pid, dv and coordinate fields
                    ' can be blanked.
                    Flg = False
                End With
            Next iLin


            ' An empty string reports success to the caller.
            PutFileModelEditSurface = ""

        Catch ex As Exception
            ' As in the surface output, the writer is closed and the error text is returned;
            ' because the parameter is ByVal, clearing it affects only this function.
            If wfile IsNot Nothing Then
                wfile.Close()
                wfile = Nothing
            End If
            Return "インプットデータ(サーフェイス編集)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try
    End Function


End Module
