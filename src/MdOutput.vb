' Writes the model's input data to a text file as keyed, comma-separated records grouped into
' sections, each headed by "$" comment lines. PutFileModel opens one writer and passes it through
' a fixed sequence of section writers, so the call order there is the section order in the file.
' Each writer returns an empty string on success or an error message, and the first non-empty
' message stops the sequence and is handed back to the caller. The writers read shared
' module-level state such as Main, Output, num, InIdx, Ma, Sh and FmtL. The material and shell
' tables pad titles to a common width and blank any value that repeats the row written just
' before.
Partial Module MdOutput

    ''' <summary>
    ''' インプットデータの出力
    ''' </summary>
    ''' <param name="PutFile">[  ]書込みファイル名(フルパス)</param>
    ''' <returns>エラーメッセージ ないとき＝長さ０の文字列「""」</returns>
    Function PutFileModel(ByVal PutFile As String) As String
        ' Holds each section writer's result, where a zero length means carry on to the next
        ' section.
        Dim wRet As String = ""
        Dim wFile As System.IO.StreamWriter = Nothing

        Try
            ' Append is False, so an existing file at PutFile is replaced, and code page 932
            ' (Shift_JIS) sets how the Japanese header lines and titles are encoded.
            wFile = New System.IO.StreamWriter(PutFile, False, System.Text.Encoding.GetEncoding(932))
        Catch ex As Exception
            ' The writer was never created, so there is nothing to close here, and the open
            ' failure gets its own message apart from the write errors below.
            Return PutFile & "のオープンに失敗しました。"
        End Try

        ' Any non-empty result returns at once and skips every later section, but the Finally
        ' block still closes the writer, so a partial file is left on disk.
        Try
            ' タイトル～計算条件
            wRet = PutFileModelMain(wFile)
            If wRet.Length <> 0 Then Return wRet

            ' アウトプット設定
            wRet = PutFileModelOutput(wFile)
            If wRet.Length <> 0 Then Return wRet

            ' 物性
            wRet = PutFileModelMatetial(wFile)
            If wRet.Length <> 0 Then Return wRet

            ' 要素タイプ
            '２Ｄ軸対称
            wRet = PutFileModelPShell(wFile)       ' プロパティシェル
            If wRet.Length <> 0 Then Return wRet
            wRet = PutFileModelPBar(wFile)         ' プロパティバー
            If wRet.Length <> 0 Then Return wRet
            wRet = PutFileModelPSolid(wFile)       ' プロパティソリッド
            If wRet.Length <> 0 Then Return wRet

            ' ジオメトリ生成
            ' 点
            wRet = PutFileModelPoint(wFile)        ' ポイント
            If wRet.Length <> 0 Then Return wRet
            wRet = PutFileModelLine(wFile)         ' ライン
            If wRet.Length <> 0 Then Return wRet
            wRet = PutFileModelCurve(wFile)        ' カーブ
            If wRet.Length <> 0 Then Return wRet
            wRet = PutFileModelCircle(wFile)       ' サークル
            If wRet.Length <> 0 Then Return wRet
            wRet = PutFileModelSpline(wFile)       ' スプライン
            If wRet.Length <> 0 Then Return wRet
            wRet = PutFileModelEditCurve(wFile)    ' カーブ編集
            If wRet.Length <> 0 Then Return wRet
            wRet = PutFileModelSurface(wFile)      ' サーフェス
            If wRet.Length <> 0 Then Return wRet
            wRet = PutFileModelEditSurface(wFile)  ' サーフェス編集
            If wRet.Length <> 0 Then Return wRet
            wRet = PutFileModelSolid(wFile)        ' ソリッド
            If wRet.Length <> 0 Then Return wRet
            wRet = PutFileModelEditSolid(wFile)    ' ソリッド編集
            If wRet.Length <> 0 Then Return wRet
            wRet = PutFileModelSliceSolid(wFile)   ' ソリッドスライス
            If wRet.Length <> 0 Then Return wRet
            wRet = PutFileModelIdSet(wFile)        ' id整理
            If wRet.Length <> 0 Then Return wRet

            ' メッシュ
            wRet = PutFileModelCurveMesh(wFile)          ' カーブメッシュ
            If wRet.Length <> 0 Then Return wRet
            wRet = PutFileModelSurfaceMeshApproach(wFile)      ' サーフェスメッシュタイプ
            If wRet.Length <> 0 Then Return wRet
            wRet = PutFileModelSurfaceMeshSize(wFile)    ' サーフェスメッシュサイズ
            If wRet.Length <> 0 Then Return wRet
            wRet = PutFileModelSurfaceAutoMesh(wFile)
            If wRet.Length <> 0 Then Return wRet
            wRet = PutFileModelSolidMeshSize(wFile)  ' ソリッドメッシュタイプ
            If wRet.Length <> 0 Then Return wRet
            wRet = PutFileModelSolidAutoMesh(wFile)
            If wRet.Length <> 0 Then Return wRet

            wRet = PutFileModelNodeMass(wFile)
            If wRet.Length <> 0 Then Return wRet

            wRet = PutFileModelRigid(wFile)
            If wRet.Length <> 0 Then Return wRet

            ' 座標系
            wRet = PutFileModelCoordSys(wFile)
            If wRet.Length <> 0 Then Return wRet

            wRet = PutFileModelLocalId(wFile)
            If wRet.Length <> 0 Then Return wRet

            wRet = PutFileModelWorkSys(wFile)
            If wRet.Length <> 0 Then Return wRet

            wRet = PutFileModelWorkId(wFile)
            If wRet.Length <> 0 Then Return wRet

            wRet = PutFileModelLayerSys(wFile)
            If wRet.Length <> 0 Then Return wRet

            wRet = PutFileModelLayerId(wFile)
            If wRet.Length <> 0 Then Return wRet

            ' 接続条件
            wRet = PutFileModelCupling(wFile)
            If wRet.Length <> 0 Then Return wRet

            ' 境界条件トラクション
            wRet = PutFileModelBoundary(wFile)
            If wRet.Length <> 0 Then Return wRet

            ' 境界条件拘束
            wRet = PutFileModelSupport(wFile)
            If wRet.Length <> 0 Then Return wRet

            ' 境界条件荷重
            wRet = PutFileModelLoad(wFile)
            If wRet.Length <> 0 Then Return wRet

            ' Mode
            wRet = PutFileModelMode(wFile)
            If wRet.Length <> 0 Then Return wRet

            ' Dload Factor
            wRet = PutFileModeDload(wFile)
            If wRet.Length <> 0 Then Return wRet

            ' ビュー
            wRet = PutFileModelView(wFile)
            If wRet.Length <> 0 Then Return wRet

            ' オプションデータ
            wRet = PutFileModelOption(wFile)
            If wRet.Length <> 0 Then Return wRet

            ' Reached only when every section writer returned an empty string.
            Return ""

        Catch ex As Exception
            ' Catches exceptions raised while calling the section writers, and the returned
            ' message carries the exception text and stack trace for display.
            Return "インプットデータの出力中に予期しないエラーが発生しました。" & vbLf _
                   & ex.Message & vbLf & ex.StackTrace

        Finally
            ' Runs on every exit, including the early returns above. A section writer that fails
            ' closes the writer itself, but it only sets its own ByVal copy to Nothing, so wFile
            ' here is still set and Close is called on that writer again.
            If Not wFile Is Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' インプットデータの出力 ( タイトル～計算条件 )
    ''' </summary>
    ''' <param name="wFile">[I/ ]書込みファイル(Systemi.IO...)</param>
    ''' <returns>エラーメッセージ ないとき＝長さ０の文字列「""」</returns>
    Public Function PutFileModelMain(ByVal wFile As Object) As String
        ' The writer is typed Object, so each WriteLine below is resolved at run time against
        ' whatever object the caller passed in.
        Dim M As ModelMainData = Main

        Try

            ' タイトル
            If M.Title.Length <> 0 Or M.SubTitle.Length <> 0 Then
                ' Reached only when Title or SubTitle is non-empty, and within the block each line
                ' is written only for a part that is non-empty.
                wFile.WriteLine("$------------------------------------")
                wFile.WriteLine("$　タイトル")
                wFile.WriteLine("$------------------------------------")
                If M.Title.Length <> 0 Then
                    wFile.WriteLine("TI , " & M.Title)
                End If
                If M.SubTitle.Length <> 0 Then
                    wFile.WriteLine("ST , " & M.SubTitle)
                End If
            End If

            ' ファイル設定
            wFile.WriteLine("$------------------------------------")
            wFile.WriteLine("$　ファイル設定")
            wFile.WriteLine("$------------------------------------")
            ' Each file-setting record is written only when its path is non-empty, so the section
            ' header can appear with no records under it.
            If M.FilePath.Length <> 0 Then wFile.WriteLine("FP , " & M.FilePath)
            If M.FileBarPropJis.Length <> 0 Then wFile.WriteLine("FJ , " & M.FileBarPropJis)
            If M.FileBarPropUser.Length <> 0 Then wFile.WriteLine("FU , " & M.FileBarPropUser)
            If M.FileTable.Length <> 0 Then wFile.WriteLine("FT , " & M.FileTable)
            If M.FileExport.Length <> 0 Then wFile.WriteLine("FE , " & M.FileExport)
            If M.FileFemap.Length <> 0 Then wFile.WriteLine("FF , " & M.FileFemap)
            If M.FileCheck.Length <> 0 Then wFile.WriteLine("FC , " & M.FileCheck)

            ' 計算制御データ
            wFile.WriteLine("$----------------------------------------------------")
            wFile.WriteLine("$　計算制御データ")
            wFile.WriteLine("$　anatype   : 解析タイプ番号 0=静解析、1=固有値解析、2=動解析")
            wFile.WriteLine("$　solver    : ソルバー番号 0=MSC/NASTRAN,1=NX/NASTRAN,2=NE/NASTRAN,3=ANSYS,4=ABAQUS,5=LS-Dyna,6=MSC/MARC")
            wFile.WriteLine("$　dimension : 次元 2=2次元、3=3次元")
            wFile.WriteLine("$----------------------------------------------------")
            ' The AN record is always written, with each field turned into text by default string
            ' conversion and joined with " , ".
            wFile.WriteLine("AN , " & M.AnaType & " , " & M.Solver & " , " & M.Dimension)

            ' 計算条件データ
            wFile.WriteLine("$----------------------------------------------------")
            wFile.WriteLine("$　計算条件データ")
            wFile.WriteLine("$　step:処理ステップ№")
            wFile.WriteLine("$　　0 = 解析、1=エクスポート、2=モデル作成、3=ジオメトリ作成")
            wFile.WriteLine("$　sid:拘束id、mid:多点拘束id、load:荷重id、meth:固有値計算id、dload:動解析荷重id")
            wFile.WriteLine("$----------------------------------------------------")
            ' The CN record is always written, with six fields in the order step, sid, mid, load,
            ' meth, dload, matching the header comment above it.
            wFile.WriteLine("CN , " & M.StepNo & " , " & M.Sid & " , " & M.Mid & " , " & M.Load & " , " & _
                            M.Meth & " , " & M.Dload)

            Return ""

        Catch ex As Exception
            ' Closes the shared writer so the failure ends all output, and setting wFile to
            ' Nothing affects only this parameter, not the caller's variable.
            If wFile Is Nothing = False Then
                wFile.Close()
                wFile = Nothing
            End If

            ' The message names the section, so the caller can tell which part of the file failed.
            Return "インプットデータ(タイトル～計算条件)の出力中に予期しないエラーが発生しました。" & vbLf _
                   & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' インプットデータの出力 ( アウトプセット )
    ''' </summary>
    ''' <param name="wFile">[I/ ]書込みファイル(Systemi.IO...)</param>
    ''' <returns>エラーメッセージ ないとき＝長さ０の文字列「""」</returns>
    Public Function PutFileModelOutput(ByVal wFile As Object) As String
        Dim wOUN As String
        Dim o As ModelOutput = Output

        Try

            ' When o.flag is False, the whole section, header included, is skipped and the item
            ' flags are ignored.
            If o.flag = True Then
                wFile.WriteLine("$----------------------------------------------------")
                wFile.WriteLine("$　アウトプセットの設定データ")
                wFile.WriteLine("$----------------------------------------------------")
                ' Each selected item is appended as " , NAME". For example, DISP and SPCF give
                ' "OUN  , DISP , SPCF". A line with no item selected is left out.
                wOUN = "OUN "
                If o.flagDisp = True Then wOUN = wOUN & " , DISP"
                If o.flagOloa = True Then wOUN = wOUN & " , OLOA"
                If o.flagSpcf = True Then wOUN = wOUN & " , SPCF"
                If o.flagMpc = True Then wOUN = wOUN & " , MPCF"
                If o.flagGpfo = True Then wOUN = wOUN & " , GPFO"
                If o.flagVelo = True Then wOUN = wOUN & " , VELO"
                If o.flagAcce = True Then wOUN = wOUN & " , ACCE"
                ' The prefix contains no comma, so a comma shows that at least one item was
                ' appended, and a bare "OUN " line is never written.
                If wOUN.Contains(",") Then wFile.WriteLine(wOUN)
                ' The key of the second record depends on flagAcce. For example, flagAcce with
                ' flagStre gives "OUC  , STRE", while flagStre alone gives "OUE  , STRE". When
                ' flagAcce is set, the OUN line above always holds ACCE and is always written.
                If o.flagAcce = True Then
                    wOUN = "OUC "
                Else
                    wOUN = "OUE "
                End If
                If o.flagForc = True Then wOUN = wOUN & " , FORC"
                If o.flagStre = True Then wOUN = wOUN & " , STRE"
                If o.flagStra = True Then wOUN = wOUN & " , STRA"
                If o.flagEse = True Then wOUN = wOUN & " , ESE"
                ' Uses the same comma test, so the OUC or OUE line is left out when none of FORC,
                ' STRE, STRA or ESE is selected.
                If wOUN.Contains(",") Then wFile.WriteLine(wOUN)
            End If

            Return ""

        Catch ex As Exception
            ' Closes the shared writer in the same way as the other section writers, and the
            ' caller's Finally block then closes it once more.
            If wFile Is Nothing = False Then
                wFile.Close()
                wFile = Nothing
            End If

            Return "インプットデータ(アウトプセット)の出力中に予期しないエラーが発生しました。" & vbLf _
                   & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' インプットデータの出力 ( 物性 )
    ''' </summary>
    ''' <param name="wFile">[I/ ]書込みファイル(Systemi.IO...)</param>
    ''' <returns>エラーメッセージ ないとき＝長さ０の文字列「""」</returns>
    Public Function PutFileModelMatetial(ByVal wFile As Object) As String
        Dim i As Integer
        Dim mat As Integer
        Dim matO As Integer
        Dim sText As String
        Dim wNameL As Integer
        Dim d As ModelMaterial
        Dim bFirst As Boolean

        Try
            ' With no materials, nothing is written, not even the header.
            If num.Material = 0 Then Return ""

            matO = 0
            sText = ""
            wNameL = 0
            bFirst = True
            ' wNameL becomes the largest LenB of any trimmed title in Ma(1..num.Material),
            ' counting materials that InIdx never references, so the title column lines up across
            ' all rows.
            For mat = 1 To num.Material
                If wNameL < LenB(Ma(mat).Title.Trim) Then
                    wNameL = LenB(Ma(mat).Title.Trim)
                End If
            Next

            ' Rows are written in InIdx order, where a non-zero InIdx(i).Ma is an index into Ma
            ' and zero entries are skipped. If no entry is non-zero, even the header is left out.
            For i = 1 To MAX_INDEX
                If InIdx(i).Ma <> 0 Then
                    mat = InIdx(i).Ma
                    d = Ma(mat)
                    ' bFirst stays True only until the first row is written, so the header appears
                    ' once, just above that row.
                    If bFirst = True Then
                        ' 物性値
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　物性値データ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If
                    ' The id and the padded title are always written in full, and only the value
                    ' columns after them may be blanked.
                    sText = "MA    ," & FormInt(FmtL.IntW, d.id)
                    sText &= " , " & PadRightB(wNameL, d.Title.Trim)
                    ' A value is written when this is the first row or when it differs exactly
                    ' from the last written material (matO). Otherwise a blank of the same width
                    ' keeps the column aligned, meaning "same as the row above". For example, Ex
                    ' values 2.0E5, 2.0E5, 7.0E4 leave the second row's Ex blank and print the
                    ' third. OrElse short-circuits, so Ma(matO) with matO = 0 is never read on the
                    ' first row.
                    If bFirst = True OrElse d.Ex <> Ma(matO).Ex Then
                        sText &= " ," & FormExp(FmtL.ExpW, FmtL.ExpD, d.Ex)
                    Else
                        sText &= " ," & Space(FmtL.ExpW)
                    End If
                    If bFirst = True OrElse d.Gx <> Ma(matO).Gx Then
                        sText &= " ," & FormExp(FmtL.ExpW, FmtL.ExpD, d.Gx)
                    Else
                        sText &= " ," & Space(FmtL.ExpW)
                    End If
                    If bFirst = True OrElse d.Nuxy <> Ma(matO).Nuxy Then
                        sText &= " ," & FormDou(FmtL.DouW, FmtL.DouD, d.Nuxy)
                    Else
                        sText &= " ," & Space(FmtL.DouW)
                    End If
                    If bFirst = True OrElse d.den <> Ma(matO).den Then
                        sText &= " ," & FormExp(FmtL.ExpW, FmtL.ExpD, d.den)
                    Else
                        sText &= " ," & Space(FmtL.ExpW)
                    End If

                    wFile.WriteLine(sText)

                    ' matO records the Ma index of the row just written, not the loop index i, so
                    ' the comparisons above always refer to the previous output row.
                    matO = mat
                    bFirst = False
                End If
            Next

            Return ""

        Catch ex As Exception
            If wFile Is Nothing = False Then
                wFile.Close()
                wFile = Nothing
            End If

            ' The section text in the message tells the caller which table failed.
            Return "インプットデータ(物性値)の出力中に予期しないエラーが発生しました。" & vbLf _
                   & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' インプットデータの出力 ( P シェル )
    ''' </summary>
    ''' <param name="wFile">[I/ ]書込みファイル(Systemi.IO...)</param>
    ''' <returns>エラーメッセージ ないとき＝長さ０の文字列「""」</returns>
    Public Function PutFileModelPShell(ByVal wFile As Object) As String
        Dim i As Integer
        Dim iSh As Integer
        Dim shO As Integer
        Dim sText As String
        Dim wNameL As Integer
        Dim d As ModelShell
        Dim bFirst As Boolean

        Try
            ' With no shell properties, the section is skipped entirely.
            If num.Shell = 0 Then Return ""

            shO = 0
            sText = ""
            wNameL = 0
            bFirst = True
            ' Title width is measured across all Sh entries in the same way as the material
            ' titles, so every shell row pads to one width.
            For iSh = 1 To num.Shell
                If wNameL < LenB(Sh(iSh).Title.Trim) Then
                    wNameL = LenB(Sh(iSh).Title.Trim)
                End If
            Next

            ' Rows follow InIdx order through InIdx(i).Sh, with the same first-row header and
            ' skip-zero rules as the material section.
            For i = 1 To MAX_INDEX
                If InIdx(i).Sh <> 0 Then
                    iSh = InIdx(i).Sh
                    d = Sh(iSh)
                    ' Main.Dimension = 2 labels the block as axisymmetric properties, and any
                    ' other value labels it as plate properties. The same test chooses the error
                    ' message below.
                    If bFirst = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        If Main.Dimension = 2 Then
                            wFile.WriteLine("$　軸対称プロパティデータ")
                        Else
                            wFile.WriteLine("$　板プロパティデータ")
                        End If
                        wFile.WriteLine("$----------------------------------------------------")
                    End If
                    sText = "SH    ," & FormInt(FmtL.IntW, d.id)
                    sText &= " , " & PadRightB(wNameL, d.Title.Trim)
                    ' mid, thic, ElemShape and mappedlevel each follow the repeat-blanking rule
                    ' against shO, the last shell written. Integer columns blank to IntW spaces
                    ' and thickness blanks to DouW spaces.
                    If bFirst = True OrElse d.mid <> Sh(shO).mid Then
                        sText &= " ," & FormInt(FmtL.IntW, d.mid)
                    Else
                        sText &= " ," & Space(FmtL.IntW)
                    End If
                    If bFirst = True OrElse d.thic <> Sh(shO).thic Then
                        sText &= " ," & FormDou(FmtL.DouW, FmtL.DouD, d.thic)
                    Else
                        sText &= " ," & Space(FmtL.DouW)
                    End If
                    If bFirst = True OrElse d.ElemShape <> Sh(shO).ElemShape Then
                        sText &= " ," & FormInt(FmtL.IntW, d.ElemShape)
                    Else
                        sText &= " ," & Space(FmtL.IntW)
                    End If
                    If bFirst = True OrElse d.mappedlevel <> Sh(shO).mappedlevel Then
                        sText &= " ," & FormInt(FmtL.IntW, d.mappedlevel)
                    Else
                        sText &= " ," & Space(FmtL.IntW)
                    End If
                    wFile.WriteLine(sText)

                    ' shO takes the Sh index of this row so the next row compares against it, and
                    ' bFirst turns False so later rows may blank repeated values.
                    shO = iSh
                    bFirst = False
                End If
            Next

            Return ""

        Catch ex As Exception
            If wFile Is Nothing = False Then
                wFile.Close()
                wFile = Nothing
            End If

            ' Chooses the error message by the same Dimension test used for the header, so the
            ' message names the section as it was labelled.
            If Main.Dimension = 2 Then
                Return "インプットデータ('軸対称プロパティ)の出力中に予期しないエラーが発生しました。" & vbLf _
                       & ex.Message & vbLf & ex.StackTrace
            Else
                Return "インプットデータ('板プロパティ)の出力中に予期しないエラーが発生しました。" & vbLf _
                       & ex.Message & vbLf & ex.StackTrace
            End If
        End Try

    End Function

End Module
