' Fills the workbook's sheets with the current model data, one sheet-setting function per sheet,
' and reports failure as a returned message rather than an exception. SprSetInputAll pauses the
' control's layout and runs the sheet functions in a fixed order. It stops at the first one that
' returns a non-empty message, so the sheets after it keep their previous contents. The beam,
' solid, support, analysis-control and temperature-load sheets are filled only when
' MdMain.Main.Dimension is 3. SprSetAnalysis shows the per-sheet pattern: select the sheet by
' name, clear its cells, then write values into column 0 at fixed row indexes.
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model

Partial Module MdSprSet

    ''' <summary>
    ''' シート表示(ALL)
    ''' </summary>
    ''' <param name="SprObj">Spreadのオブジェクト</param>
    ''' <returns>エラーメッセージ</returns>
    Public Function SprSetInputAll(SprObj As Object) As String
        ' The flag records whether SuspendLayout actually ran, so the Finally block resumes layout
        ' only when it was paused; if SuspendLayout itself throws, ResumeLayout is not called.
        Dim Suspended As Boolean = False
        Try
            '変数宣言
            Dim Msg As String = ""

            'スプレッド変更中開始
            SprObj.SuspendLayout()
            Suspended = True

            '解析セット
            Msg = SprSetAnalysis(SprObj)
            ' An empty string means success; any other text is an error message passed straight to
            ' the caller, skipping every later sheet while the Finally block still resumes layout.
            If Msg.Length <> 0 Then Return Msg

            'モデルファイル
            Msg = SprSetFile(SprObj)
            If Msg.Length <> 0 Then Return Msg

            'マテリアル
            Msg = SprSetMaterial(SprObj)
            If Msg.Length <> 0 Then Return Msg

            'シェル要素
            Msg = SprSetPShell(SprObj)
            If Msg.Length <> 0 Then Return Msg

            'ビーム要素(3D時のみ)
            If MdMain.Main.Dimension = 3 Then
                ' When Dimension is not 3 this sheet is skipped and keeps whatever it held before.
                Msg = SprSetPBar(SprObj)
                If Msg.Length <> 0 Then Return Msg
            End If

            'ソリッド要素(3D時のみ)
            If MdMain.Main.Dimension = 3 Then
                Msg = SprSetPSolid(SprObj)
                If Msg.Length <> 0 Then Return Msg
            End If

            'ポイント
            Msg = SprSetPoint(SprObj)
            If Msg.Length <> 0 Then Return Msg

            'ライン
            Msg = SprSetLine(SprObj)
            If Msg.Length <> 0 Then Return Msg

            '曲線
            Msg = SprSetCurve(SprObj)
            If Msg.Length <> 0 Then Return Msg

            '円
            Msg = SprSetCircle(SprObj)
            If Msg.Length <> 0 Then Return Msg

            'スプライン
            Msg = SprSetSpline(SprObj)
            If Msg.Length <> 0 Then Return Msg

            '曲線編集
            Msg = SprSetEditCurve(SprObj)
            If Msg.Length <> 0 Then Return Msg

            'サーフェス
            Msg = SprSetSurface(SprObj)
            If Msg.Length <> 0 Then Return Msg

            'サーフェス編集
            Msg = SprSetEditSurface(SprObj)
            If Msg.Length <> 0 Then Return Msg

            'ソリッド
            Msg = SprSetSolid(SprObj)
            If Msg.Length <> 0 Then Return Msg

            'ポリゴン編集
            Msg = SprSetEditSolid(SprObj)
            If Msg.Length <> 0 Then Return Msg

            'スライス
            Msg = SprSetSliceSolid(SprObj)
            If Msg.Length <> 0 Then Return Msg

            'ID調整
            Msg = SprSetIdSet(SprObj)
            If Msg.Length <> 0 Then Return Msg

            'メッシュサイズ（曲線）
            Msg = SprSetCurveMesh(SprObj)
            If Msg.Length <> 0 Then Return Msg

            'メッシュタイプ（面）
            Msg = SprSetSurfaceMeshApproach(SprObj)
            If Msg.Length <> 0 Then Return Msg

            'メッシュサイズ（面）
            Msg = SprSetSurfaceMeshSize(SprObj)
            If Msg.Length <> 0 Then Return Msg

            '自動メッシュ分割（面）
            Msg = SprSetSurfaceAutoMesh(SprObj)
            If Msg.Length <> 0 Then Return Msg

            'メッシュサイズ（ソリッド）
            Msg = SprSetSolidMeshSize(SprObj)
            If Msg.Length <> 0 Then Return Msg

            '自動メッシュ分割（ソリッド）
            Msg = SprSetSolidAutoMesh(SprObj)
            If Msg.Length <> 0 Then Return Msg

            'マス
            Msg = SprSetMass(SprObj)
            If Msg.Length <> 0 Then Return Msg

            '剛体要素
            Msg = SprSetRigid(SprObj)
            If Msg.Length <> 0 Then Return Msg

            '座標系定義
            Msg = SprSetCoordSys(SprObj)
            If Msg.Length <> 0 Then Return Msg

            'ローカルID定義
            Msg = SprSetLocalId(SprObj)
            If Msg.Length <> 0 Then Return Msg

            'ワーク面/軸定義
            Msg = SprSetWorkSys(SprObj)
            If Msg.Length <> 0 Then Return Msg

            'ワークID設定
            Msg = SprSetWorkId(SprObj)
            If Msg.Length <> 0 Then Return Msg

            'レイヤ設定
            Msg = SprSetLayerSys(SprObj)
            If Msg.Length <> 0 Then Return Msg

            'レイヤID設定
            Msg = SprSetLayerId(SprObj)
            If Msg.Length <> 0 Then Return Msg

            '結合点
            Msg = SprSetCupling(SprObj)
            If Msg.Length <> 0 Then Return Msg

            '支持点(3D時のみ)
            If MdMain.Main.Dimension = 3 Then
                Msg = SprSetSupport(SprObj)
                If Msg.Length <> 0 Then Return Msg
            End If

            '境界条件
            Msg = SprSetBoundary(SprObj)
            If Msg.Length <> 0 Then Return Msg

            '荷重・環境
            Msg = SprSetLoad(SprObj)
            If Msg.Length <> 0 Then Return Msg

            '解析・制御条件(3D時のみ)
            If MdMain.Main.Dimension = 3 Then
                Msg = SprSetMode(SprObj)
                If Msg.Length <> 0 Then Return Msg
            End If

            '温度荷重を追加(3D時のみ)
            If MdMain.Main.Dimension = 3 Then
                Msg = SprSetDload(SprObj)
                If Msg.Length <> 0 Then Return Msg
            End If

            '表示設定
            Msg = SprSetView(SprObj)
            If Msg.Length <> 0 Then Return Msg

            'オプション
            Msg = SprSetOption(SprObj)
            If Msg.Length <> 0 Then Return Msg

            'シート最初へ戻す
            SprObj.ActiveSheetIndex = 0

            ' Reached only when every called sheet function returned an empty string, with the
            ' first sheet made active just before.
            Return ""
        Catch ex As Exception
            ' Exceptions thrown here, including failed late-bound member lookups on SprObj, become
            ' a message holding the exception text and stack trace.
            Return "シートに表示中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        Finally
            'スプレッド変更終了
            If Suspended Then SprObj.ResumeLayout(True)
        End Try
    End Function


    ''' <summary>
    ''' シート表示(解析セット)
    ''' </summary>
    ''' <returns>エラーメッセージ</returns>
    Public Function SprSetAnalysis(ByVal SprObj As Object) As String
        Try
            ' SprObj is typed as Object, so ActiveSheetIndex, ActiveSheet and the other members
            ' are resolved at run time.
            With SprObj
                'アクティブシート設定
                .ActiveSheetIndex = GetSheetIndex(SprObj, "解析セット")
                ' Values go through the data model. The sheet's whole row and column range is
                ' cleared first, so nothing from an earlier display remains.
                Dim model As DefaultSheetDataModel = .ActiveSheet.Models.Data
                'セルクリア
                model.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)

                ' Each row of column 0 holds one setting. The row numbers must match the sheet's
                ' fixed layout, so inserting a row means shifting every later index.
                With Main
                    model.SetValue(0, 0, .Version)
                    model.SetValue(1, 0, .Title)
                    model.SetValue(2, 0, .SubTitle)
                    model.SetValue(3, 0, .Solver)
                    model.SetValue(4, 0, .Dimension)
                    ' Called right after the dimension is written to row 4, column 0, and passed
                    ' that cell's position.
                    ChangeDimension(SprObj, 4, 0)               '解析セット次元切換え
                    ' A non-negative AnaType is written as is. Otherwise the value is derived from
                    ' the flags, with Dload checked first. With AnaType -1 and Dload True, row 5
                    ' gets 2 even if Meth is also True. With Dload False and Meth True it gets 1,
                    ' and with both False it gets 0.
                    If .AnaType >= 0 Then
                        model.SetValue(5, 0, .AnaType)
                    Else
                        If .Dload Then
                            model.SetValue(5, 0, 2)
                        ElseIf .Meth Then
                            model.SetValue(5, 0, 1)
                        Else
                            model.SetValue(5, 0, 0)
                        End If
                    End If
                    model.SetValue(6, 0, .StepNo)
                    model.SetValue(7, 0, .Sid)
                    model.SetValue(8, 0, .Mid)
                    model.SetValue(9, 0, .Load)
                    ' Meth and Dload are also written to their own rows 10 and 11, separately from
                    ' the value derived for row 5.
                    model.SetValue(10, 0, .Meth)
                    model.SetValue(11, 0, .Dload)

                    ' Rows 12 to 23 take the twelve output flags in the order listed.
                    With Output
                        model.SetValue(12, 0, .flagDisp)
                        model.SetValue(13, 0, .flagOloa)
                        model.SetValue(14, 0, .flagSpcf)
                        model.SetValue(15, 0, .flagMpc)
                        model.SetValue(16, 0, .flagGpfo)
                        model.SetValue(17, 0, .flagVelo)
                        model.SetValue(18, 0, .flagAcce)
                        model.SetValue(19, 0, .flagCorner)
                        model.SetValue(20, 0, .flagForc)
                        model.SetValue(21, 0, .flagStre)
                        model.SetValue(22, 0, .flagStra)
                        model.SetValue(23, 0, .flagEse)
                    End With
                End With

            End With
            ' The empty string tells SprSetInputAll this sheet succeeded, so it moves on to the
            ' next one.
            Return ""
        Catch ex As Exception
            ' The message names the sheet, so the caller can tell which sheet failed.
            Return "｢解析セット｣シートの表示中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
