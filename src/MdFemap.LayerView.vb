' Assigns Femap points, curves and surfaces to layers, and sets display options on Femap views
' through the Femap API objects. FemapLayerSet walks the layer table Ly and expands each layer's
' id list into ranges. For each id it follows InIdx to a Po or Gm entry, loads that Femap entity
' with Get, changes its layer and writes it back with Put. FemapViewStatic and
' FemapViewModelGeometry load a View, adjust it and pass it to FemapViewWindow, whose string they
' return; FemapViewOutput sets deformation and contour options on the views of a static run and
' then tiles them. CheckType and GetColor are lookups over the Gm kind codes and the ColorId
' table, and the four string functions turn an unexpected exception into a message with its text
' and stack trace.
Partial Module MdFemap


    '****************************************************************************************************/
    '* <summary>
    '* 開始日 2023/9/27
    '* レイヤー設定
    '* </summary>
    '****************************************************************************************************/
    Public Function FemapLayerSet() As String
        ' Returns an empty string when every point and surface it looks up can be loaded;
        ' otherwise it returns a message naming the one that failed. A curve that cannot be loaded
        ' is skipped with no message. Work stops at that failure, so layers already written for
        ' earlier ids stay changed.
        Try
            '入力に一つも図形がないばあいは設定なし
            If num.LayerId = 0 Then
                Return ""
            End If


            ' Checked after each id. Within one id's surface list only the last failing surface is
            ' kept in the message.
            Dim ErrStr As String = ""
            '画面表示インスタンスを設定
            Dim poInstance = femap.fePoint()
            Dim cuInstance = femap.feCurve()
            Dim suInstance = femap.fesurface()

            Dim startId As Integer
            Dim endId As Integer
            'レイヤーごとに処理
            For n As Integer = 1 To num.LayerId
                With Ly(n)
                    '連線単位に処理
                    For i As Integer = 0 To .c.Length - 1
                        ' A positive entry names one id, and a non-positive entry ends a range
                        ' that starts one past the previous entry's magnitude. For c = {3, -7} the
                        ' ids are 3, then 4 to 7. A negative first entry such as -5 gives only id
                        ' 5, and a zero entry after a non-zero one gives an empty range.
                        If 0 < .c(i) Then
                            startId = Math.Abs(.c(i))
                            endId = startId
                        Else
                            If i <> 0 Then
                                startId = Math.Abs(.c(i - 1)) + 1
                            Else
                                startId = Math.Abs(.c(i))
                            End If
                            endId = Math.Abs(.c(i))
                        End If
                        'id単位に処理
                        For k As Integer = startId To endId
                            'カラーIDの設定
                            Select Case .iType
                                ' Layer kind 2 moves points, 3 curves and 4 surfaces; for any
                                ' other kind the ids are walked without changing anything.
                                Case 2
                                    ' A zero Po index means this id has no point entry, so it is
                                    ' passed over.
                                    If InIdx(k).Po = 0 Then
                                        Continue For
                                    End If
                                    '作成済みのポイントであるかチェック
                                    rc = poInstance.Get(Po(InIdx(k).Po).fidx)
                                    ' An rc of zero means the point could not be loaded. The
                                    ' message is finished and returned after the Select.
                                    If 0 = rc Then
                                        'エラーログを書き出し
                                        ErrStr = "ポイントID:" & Po(InIdx(k).Po).id
                                    Else
                                        'レイヤーの設定
                                        poInstance.layer = .Layer
                                        ' Writes the entity back under the id it was loaded with,
                                        ' so only its layer changes.
                                        poInstance.Put(poInstance.id)
                                    End If

                                Case 3
                                    ' Curves use the same InIdx lookup as points, but through the
                                    ' Gm table.
                                    If InIdx(k).Gm = 0 Then
                                        Continue For
                                    End If
                                    ' Only kinds 0 to 79 and 140 to 159 are treated as curves
                                    ' here; other kinds are skipped.
                                    If Not ((0 <= Gm(InIdx(k).Gm).iType AndAlso Gm(InIdx(k).Gm).iType <= 79) OrElse (140 <= Gm(InIdx(k).Gm).iType AndAlso Gm(InIdx(k).Gm).iType <= 159)) Then
                                        Continue For
                                    End If
                                    '作成済みの曲線であるかチェック
                                    rc = cuInstance.Get(Gm(InIdx(k).Gm).fidx)
                                    ' Unlike points and surfaces, a curve that fails to load is
                                    ' passed over silently.
                                    If 0 = rc Then
                                        Continue For
                                    Else
                                        'レイヤーの設定
                                        cuInstance.layer = .Layer
                                        cuInstance.Put(cuInstance.id)
                                    End If

                                Case 4
                                    ' The range 80 to 139 covers both the TYPE_SURFACE band (80 to
                                    ' 129) and the TYPE_SOLID band (130 to 139) that CheckType
                                    ' uses.
                                    If InIdx(k).Gm = 0 OrElse Not (80 <= Gm(InIdx(k).Gm).iType AndAlso Gm(InIdx(k).Gm).iType <= 139) Then
                                        Continue For
                                    End If
                                    '複数サーフェスに対応
                                    If Gm(InIdx(k).Gm).nfidxs = 0 Then
                                        '作成済みのサーフェイスであるかチェック
                                        rc = suInstance.Get(Gm(InIdx(k).Gm).fidx)
                                        If rc = 0 Then
                                            'エラーログを書き出し
                                            ErrStr = "サーフェイスID:" & Gm(InIdx(k).Gm).id
                                        Else
                                            'レイヤーの設定
                                            suInstance.layer = .Layer
                                            suInstance.Put(suInstance.id)
                                        End If
                                    Else
                                        ' When an entry holds several surfaces, fidxs is read from
                                        ' index 0 to nfidxs-1 and each surface is moved
                                        ' separately. Later surfaces are still tried after one
                                        ' fails.
                                        For h As Integer = 1 To Gm(InIdx(k).Gm).nfidxs
                                            '作成済みのサーフェイスであるかチェック
                                            rc = suInstance.Get(Gm(InIdx(k).Gm).fidxs(h - 1))
                                            If rc = 0 Then
                                                'エラーログを書き出し
                                                If Gm(InIdx(k).Gm).nfidxs = 1 Then
                                                    ErrStr = "サーフェイスID:" & Gm(InIdx(k).Gm).id
                                                Else
                                                    ' h is 1-based, so the second of three surfaces is
                                                    ' reported as number 2.
                                                    ErrStr = "サーフェイスID:" & Gm(InIdx(k).Gm).id & "の" & h.ToString & "番目のサーフェイス"
                                                End If
                                            Else
                                                'レイヤーの設定
                                                suInstance.layer = .Layer
                                                suInstance.Put(suInstance.id)
                                            End If
                                        Next
                                    End If

                            End Select
                            ' This check runs after every id, so the first id with an unreadable
                            ' point or surface ends the whole call.
                            If 0 <> ErrStr.Length Then
                                ErrStr = "レイヤ設定の" & ErrStr & "が読み込めませんでした。"

                                poInstance = Nothing
                                cuInstance = Nothing
                                suInstance = Nothing
                                Return ErrStr
                            End If
                        Next
                    Next
                End With
            Next

            poInstance = Nothing
            cuInstance = Nothing
            suInstance = Nothing
            Return ""
        Catch ex As Exception
            ' Any exception becomes a returned message carrying the exception text and stack
            ' trace.
            Return "レイヤーを設定中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' Returns a color for group n and a 1-based id. An n of 1 ignores id; n of 2 to 5 steps
    ''' through ColorId by 4; n of 6 to 10 steps by 2; any other n wraps id over the first 20
    ''' entries. For id 3: n=4 reads ColorId(8), n=7 reads ColorId(4) and n=12 reads ColorId(2). For
    ''' n=12 and id 23, 22 Mod 20 also gives index 2.
    ''' </summary>
    Public Function GetColor(n As Integer, id As Integer) As Integer
        'カラーIDの設定
        Select Case n
            Case 1
                Return UserColor.Elem
            Case 2 To 5
                Return ColorId((id - 1) * 4)
            Case 6 To 10
                Return ColorId((id - 1) * 2)
            Case Else
                Return ColorId((id - 1) Mod 20)
        End Select

    End Function

    '入力がポイント、曲線、サーフェィス、ソリッドかのチェック(true:一致)
    Public Function CheckType(iType As Integer, id As Integer) As Boolean

        ' Compares the kind code of the geometry behind InIdx(id).Gm with the band for the
        ' requested category. The line, curve, circle and spline bands together make 0 to 79,
        ' which TYPE_CURVELALL extends with 140 to 159, 620 to 629 and 641.
        Select Case iType
            Case TYPE_LINE
                Select Case Gm(InIdx(id).Gm).iType
                    Case 0 To 19
                        Return True
                    Case Else
                        Return False
                End Select
            Case TYPE_CURVE
                Select Case Gm(InIdx(id).Gm).iType
                    Case 20 To 39
                        Return True
                    Case Else
                        Return False
                End Select
            Case TYPE_CIRCLE
                Select Case Gm(InIdx(id).Gm).iType
                    Case 40 To 59
                        Return True
                    Case Else
                        Return False
                End Select
            Case TYPE_SPLINE
                Select Case Gm(InIdx(id).Gm).iType
                    Case 60 To 79
                        Return True
                    Case Else
                        Return False
                End Select
            Case TYPE_SURFACE
                Select Case Gm(InIdx(id).Gm).iType
                    Case 80 To 129, 620 To 629, 642
                        Return True
                    Case Else
                        Return False
                End Select
            Case TYPE_SOLID
                Select Case Gm(InIdx(id).Gm).iType
                    Case 130 To 139, 630 To 634, 643
                        Return True
                    Case Else
                        Return False
                End Select

            Case TYPE_EDITCURVE
                Select Case Gm(InIdx(id).Gm).iType
                    Case 140 To 159
                        Return True
                    Case Else
                        Return False
                End Select
            Case TYPE_CURVELALL
                Select Case Gm(InIdx(id).Gm).iType
                    Case 0 To 79, 140 To 159, 620 To 629, 641
                        Return True
                    Case Else
                        Return False
                End Select


        End Select

        ' Reached only when iType matches none of the listed categories.
        Return False

    End Function
    '****************************************************************************************************/
    '* <summary>
    '* 開始日 2023/9/28
    '* 画面表示設定
    '* </summary>
    '****************************************************************************************************/
    Public Function FemapViewModelGeometry() As String
        Try
            Dim Ret As String
            Dim viewInstance As femap.View
            Dim viewId As Integer

            viewInstance = femap.feView()
            ' viewId is never assigned, so Get is called with 0. The loaded view goes unchanged to
            ' FemapViewWindow, whose message becomes this function's result.
            rc = viewInstance.Get(viewId)

            Ret = FemapViewWindow(viewInstance)

            Return Ret
        Catch ex As Exception
            Return "画面表示の設定中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    Public Function FemapViewStatic() As String
        Try
            Dim Ret As String
            '画面表示インスタンスを設定
            Dim FeView As femap.View = femap.feView()
            ' Settings are made through viewInstance, which is assigned from FeView; FeView is the
            ' variable passed to FemapViewWindow at the end.
            Dim viewInstance As femap.View = FeView

            Dim viewId As Integer
            ' As in FemapViewModelGeometry, the view is read with id 0.
            rc = viewInstance.Get(viewId)

            '背景を白にする。
            viewInstance.WindowBackColor = 124
            viewInstance.WindowShadeBack = False
            viewInstance.WindowBackColor2 = 80

            viewInstance.WindowShadeBack = False

            '【表示 / シェーを選択
            viewInstance.Mode = 3
            viewInstance.Draw(22) = True

            'カラーコードを変更する。
            viewInstance.ColorMode(0) = -1
            viewInstance.Color(0) = 0
            viewInstance.ColorMode(31) = -1
            viewInstance.Color(31) = 0
            viewInstance.ColorMode(40) = -1
            viewInstance.Color(40) = 0
            '要素・スプリング名称・各部寸法の表示ON/OFF
            Dim DepViewSts As Boolean = False
            ' DepViewSts is false here, so every Draw and Label switch set from it below is turned
            ' off.
            DepViewSts = False 'サーフェス、ソリッドはそのまま表示にする（要素ID）
            viewInstance.Draw(1) = DepViewSts
            viewInstance.Draw(2) = DepViewSts
            viewInstance.Draw(3) = DepViewSts
            viewInstance.Draw(4) = DepViewSts
            viewInstance.Draw(27) = DepViewSts
            viewInstance.Draw(4) = DepViewSts
            viewInstance.Draw(33) = DepViewSts

            viewInstance.Label(2) = DepViewSts
            viewInstance.Label(3) = DepViewSts

            viewInstance.ColorMode(2) = 1
            viewInstance.Color(2) = 0
            viewInstance.ColorMode(3) = 1
            viewInstance.Color(3) = 0
            viewInstance.ColorMode(34) = 0
            viewInstance.Color(34) = 100

            'シェル・梁の仮想表示の表示ON/OFF(要素)
            Dim ShellBarView As Boolean = False
            ' The virtual shell and bar display is on whenever the model has at least one shell,
            ' bar or mass element.
            If 0 < (num.Shell + num.Bar + num.Mass) Then
                ShellBarView = True
            End If
            viewInstance.Draw(25) = ShellBarView

            '節点表示のON/OFF
            viewInstance.Draw(7) = False '節点をOFF
            viewInstance.Label(7) = False
            '節点表示の色の設定
            viewInstance.ColorMode(7) = 1
            viewInstance.Color(7) = UserColor.Node
            '要素表示のON/OFF
            viewInstance.Draw(9) = True '要素をON
            viewInstance.Label(9) = False

            viewInstance.ColorMode(9) = 3
            '梁要素要素表示の向き色の設定()
            If 0 < (num.Shell + num.Bar) Then
                ' These settings change only for models with shells or bars; otherwise the values
                ' read from the view stay.
                viewInstance.Draw(12) = False '梁・シェル要素の向き：OFF
                viewInstance.Label(12) = 1
                viewInstance.ColorMode(12) = 1
                viewInstance.Color(12) = UserColor.Orient
            End If

            '軸方向表示を選択
            viewInstance.Draw(94) = False
            '軸表示のON/OFF
            viewInstance.Label(94) = False '軸：OFF
            viewInstance.ColorMode(94) = 1
            '境界条件表示のON/OFF
            viewInstance.Draw(20) = False '境界条件をOFF
            viewInstance.Label(20) = 1
            viewInstance.ColorMode(20) = 1
            viewInstance.Color(20) = UserColor.Bound

            '結合条件表示のON/OFF
            viewInstance.Draw(21) = False '結合条件をOFF
            viewInstance.Label(21) = 3    '3：実モデル名・数値有
            viewInstance.ColorMode(21) = 1
            viewInstance.Color(21) = UserColor.Cupling

            ' The view's boundary-condition set comes from Main.Sid.
            viewInstance.BC = Main.Sid
            If 0 <> Main.Load Then '荷重ID
                '荷重一覧のチェックをOFFにする
                For i As Integer = 1 To num.Load
                    ' The search stops at the first load whose id matches. Its kind picks which
                    ' load drawing is turned off. Only the four listed kind groups assign
                    ' viewInstance.Load, so for any other kind the load set read with the view
                    ' stays.
                    If Main.Load = Lo(i).id Then
                        Select Case Lo(i).iType
                            Case 11
                                '加速度荷重（grav）をOFF
                                viewInstance.Draw(100) = False
                                viewInstance.Load = Main.Load
                                Exit For
                            Case 24, 26
                                '速度荷重(ベクトル)をOFF
                                viewInstance.Draw(17) = False
                                viewInstance.Load = Main.Load
                                Exit For
                            Case 31 To 34, 36
                                '角速度(ベクトル)をOFF
                                viewInstance.Draw(14) = False
                                viewInstance.Load = Main.Load
                                Exit For
                            Case 41 To 56
                                '熱伝達率（convect）をOFF
                                viewInstance.Draw(71) = False
                                viewInstance.Load = Main.Load
                                Exit For
                        End Select
                        ' Stops the search even when the load's kind matched none of the cases.
                        Exit For
                    End If
                Next
            End If


            Ret = FemapViewWindow(FeView)


            viewInstance = Nothing
            FeView = Nothing
            Return Ret
        Catch ex As Exception
            Return "画面表示の設定中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    Public Function FemapViewOutput() As String
        Try
            '出力のとき画面設定した物を保存、表示
            If Main.StepNo = 0 Then '静的解析
                ' i_last is the number of loop passes, and i_first is the Femap view id loaded on
                ' each pass.
                Dim i_last As Integer
                Dim i_first As Integer
                '画面表示インスタンスを設定
                Dim FeView As femap.View = femap.feView()

                '5秒停止
                System.Threading.Thread.Sleep(5000)

                ' When num.View is 0, only view 1 is set up. Otherwise each Vi entry from 1 to
                ' num.View is loaded by its id.
                If 0 = num.View Then    '第１表示のみ？
                    i_last = 1
                Else
                    i_last = num.View
                End If
                For iView As Integer = 1 To i_last
                    If 0 = num.View Then    '第１表示のみ？
                        i_first = 1
                    Else
                        i_first = Vi(iView).id    'ビューユニークID
                    End If
                    '設定
                    With FeView
                        rc = .Get(i_first)
                        .OutputSet = 1
                        .Deformed = 2 '変形の表示（無効、実形状、軸方向、物体軸）を指定。使用する場合は Deform - データの定義も必要。
                        .AnimationFrames = 4                       ' アニメーションフレーム数を指定
                        .DeformData = 1                            '変形スケールファクタを指定（スケールは１）
                        .Draw(44) = True
                        ' The contour is set only for analysis types other than 1; type 1 keeps
                        ' only the deformation settings.
                        If Main.AnaType <> 1 Then '解析タイプが固有値解析する以外
                            .Contour = 1  'コンタ―（フルカラー、など）を指定
                            ' The first matching branch chooses the contour data: 2D with shells,
                            ' then shells with bars, then bars alone, then shells alone, then
                            ' solids. A bars-only model also gets Contour 2 and Draw(50) off. A
                            ' model matching none keeps Contour 1 with the view's existing
                            ' ContourData.
                            If 2 = Main.Dimension And num.Shell Then
                                .ContourData = 6032 'コンタ―データ（何を表示するか）を指定
                            ElseIf num.Shell <> 0 And num.Bar <> 0 Then
                                .ContourData = 7033
                            ElseIf num.Bar Then
                                .Draw(50) = False
                                .ContourData = 3109
                                .Contour = 2
                            ElseIf num.Shell Then
                                .ContourData = 7033
                            ElseIf num.Solid Then
                                .ContourData = 60031
                            End If
                        End If

                        '可視モデルに自動スケール
                        rc = .AutoscaleVisible(True)
                        ' Put saves the changes under the same id that was read, and
                        ' feViewRegenerate then redraws that view.
                        rc = .Put(i_first)
                        rc = femap.feViewRegenerate(i_first)
                    End With
                Next
                ' Tiling runs once, after every configured view has been saved.
                rc = femap.feviewTile
            End If

            Return ""
        Catch ex As Exception
            Return "アウトプットのビュー設定中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
