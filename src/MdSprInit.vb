' Initializes a spreadsheet-style control, passed in as a late-bound object, by running a general
' appearance step and then one setup function per tab page in a fixed order. Every step returns a
' string that is empty on success, and the first non-empty string is handed straight back to the
' caller. Layout is suspended for the whole run and resumed in a Finally block, so it is resumed
' whether a step returns early or throws. With Option Strict Off, the untyped SprObj parameter is
' an Object whose members are resolved at run time.
Option Strict Off
Option Explicit On

Partial Module MdSprInit

    ''' <summary>
    ''' SprObj has no declared type, so it is Object. Calls such as SuspendLayout and
    ''' ActiveSheetIndex bind at run time and fail only when reached if the object lacks them. The
    ''' result is the empty string on success, otherwise the message from the first failing step.
    ''' </summary>
    Public Function SprInitAll(ByVal SprObj) As String

        Dim Str As String = ""


        ' Layout is resumed on every return; only a full run makes the panel visible.
        SprObj.SuspendLayout()
        Try

            'Spread体裁の設定
            Str = MdSprChange.SprInit(SprObj)
            ' Str.Length is an Integer used as a condition, so any length other than 0 counts as
            ' failure; for example, a step returning "x" gives 1 and stops the chain. A step
            ' returning Nothing would raise a NullReferenceException here instead of returning.
            If Str.Length Then Return Str

            'Tabーページ「解析」初期設定
            Str = SprInitAnalysis(SprObj)
            ' Each remaining step follows the same pattern, so once an earlier step reports a
            ' message, later tabs are never initialized and are left untouched.
            If Str.Length Then Return Str

            'Tabーページ「ファイル」初期設定
            Str = SprInitFile(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「該当材料」初期設定
            Str = SprInitMaterial(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「該当板要素特性値」初期設定
            Str = SprInitPShell(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「該当棒要素特性値」初期設定
            Str = SprInitPBar(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「該当体要素特性値」初期設定
            Str = SprInitPSolid(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「全点」初期設定
            Str = SprInitPoint(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「全線」初期設定
            Str = SprInitLine(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「曲線を作る」初期設定
            Str = SprInitCurve(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「円」初期設定
            Str = SprInitCircle(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「スプライン(自由曲線)」初期設定
            Str = SprInitSpline(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「曲線の編集」初期設定
            Str = SprInitEditCurve(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「面」初期設定
            Str = SprInitSurface(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「面の編集」初期設定
            Str = SprInitEditSurface(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「体」初期設定
            Str = SprInitSolid(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「体の編集」初期設定
            Str = SprInitEditSolid(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「面で切る」初期設定
            Str = SprInitSliceSolid(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「ID確認」初期設定
            Str = SprInitIdSet(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「メッシュサイズ(線)」初期設定
            Str = SprInitCurveMesh(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「メッシュアプローチ(面)」初期設定
            Str = SprInitSurfaceMeshApproach(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「メッシュサイズ(面)」初期設定
            Str = SprInitSurfaceMeshSize(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「自動メッシュ(面)」初期設定
            Str = SprInitSurfaceAutoMesh(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「メッシュサイズ(体)」初期設定
            Str = SprInitSolidMeshSize(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「自動メッシュ(体)」初期設定
            Str = SprInitSolidAutoMesh(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「集中質量」初期設定
            Str = SprInitMass(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「剛体」初期設定
            Str = SprInitRigid(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「座標系」初期設定
            Str = SprInitCoordSys(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「自由方向」初期設定
            Str = SprInitLocalSys(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「作業面」初期設定
            Str = SprInitWorkSys(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「作業面ID確認」初期設定
            Str = SprInitWorkId(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「レイヤー設定」初期設定
            Str = SprInitLayerSys(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「レイヤーID確認」初期設定
            Str = SprInitLayerID(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「カップリング」初期設定
            Str = SprInitCupling(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「変位拘束」初期設定
            Str = SprInitSupport(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「境界条件」初期設定
            Str = SprInitBoundary(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「荷重」初期設定
            Str = SprInitLoad(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「モードID」初期設定
            Str = SprInitMode(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「モード荷重」初期設定
            Str = SprInitDLoad(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「ビュー」初期設定
            Str = SprInitView(SprObj)
            If Str.Length Then Return Str

            'Tabーページ「オプション」初期設定
            Str = SprInitOption(SprObj)
            If Str.Length Then Return Str

            '初期アクティブシートの設定
            SprObj.ActiveSheetIndex = 0
        Finally
            ' Passing True makes the control immediately carry out the layout deferred since
            ' SuspendLayout.
            SprObj.ResumeLayout(True)
        End Try

        ' This line is reached only when the Try block completes without a Return, meaning every
        ' step produced an empty string and the first sheet was made active.
        SprObj.Visible = True
        ' An empty string signals success to the caller, matching the convention of every step
        ' above.
        Return ""

    End Function

End Module
