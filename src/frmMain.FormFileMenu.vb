' Runs the main form's lifetime and its File menu. On load it restores window geometry, database
' paths and display flags from per-user settings, then builds the input grid SprInput. On closing
' it writes the geometry back and ends the application. The New, Open and SpreadSheet-open
' commands reset the grid before ClearData or FileOpenExec fills it; Save first pulls the grid
' into data with SprGetInputAll and then writes it with PutFileModel; Import reads a chosen file
' through InportDxf and then InportModelDisplay. Called routines report failure as a non-empty
' message string, which the handlers show in a message box, usually stopping the remaining steps.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    '------------------------------------------------------------------------------------------------
    '  実行区分
    '------------------------------------------------------------------------------------------------

    '------------------------------------------------------------------------------------------------
    '  フォームロード
    '------------------------------------------------------------------------------------------------
    Private Sub FrmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any exception in the load sequence is caught below and reported, so the form still
        ' opens; steps after the one that threw are skipped.
        Try
            Dim ErrMsg As String = ""
            ' The title is the assembly title followed by APP_MODE; New resets it to this same
            ' text, while Save replaces it with one showing the chosen file.
            Me.Text = My.Application.Info.Title & APP_MODE
            '----------------------------------------------------------------
            'バージョンのチェック
            Call VerCheck()
            '----------------------------------------------------------------
            'エクセル関数用スプレッドシートインポート形式ファイルのロード
            Me.SprInput.LoadXmlInputMapFile("ExcelCompatibility.imp")
            '----------------------------------------------------------------
            'フォームのサイズの取得
            Me.Top = GetSetting(My.Application.Info.ProductName, "FrmMain", "Top", 0)
            ' GetSetting reads from the per-user VB settings store under the product name and
            ' returns a string, converted to the property's type on assignment; on first run the
            ' defaults given here apply, e.g. position 0,0 and a size of 1000 by 1000.
            Me.Left = GetSetting(My.Application.Info.ProductName, "FrmMain", "Left", 0)
            Me.Height = GetSetting(My.Application.Info.ProductName, "FrmMain", "Height", 1000)
            Me.Width = GetSetting(My.Application.Info.ProductName, "FrmMain", "Width", 1000)
            ' WindowState was saved as the enum's numeric value, so the stored text converts back
            ' to the same state; with nothing stored the form opens maximized.
            Me.WindowState = GetSetting(My.Application.Info.ProductName, "FrmMain", "WindowState", FormWindowState.Maximized)
            '----------------------------------------------------------------
            '合成断面データベース
            FileBarPropJis = GetSetting(My.Application.Info.ProductName, "Database", "FileBarPropJis", My.Application.Info.DirectoryPath & "\部材合成_JIS.xlsx")
            ' Both composite-section database paths default to workbooks in the application's own
            ' folder, so a first run finds them without any stored setting.
            FileBarPropUser = GetSetting(My.Application.Info.ProductName, "Database", "FileBarPropUser", My.Application.Info.DirectoryPath & "\部材合成_USER.xlsx")
            '----------------------------------------------------------------
            '表示オプションの取得
            With vFlag
                ' Each display flag is kept as text in the ViewOption section and defaults to
                ' "False"; the string is converted as needed for the vFlag field it is assigned
                ' to.
                .Material = GetSetting(My.Application.Info.ProductName, "ViewOption", "Material", "False")
                .PShell = GetSetting(My.Application.Info.ProductName, "ViewOption", "PShell", "False")
                .PBar = GetSetting(My.Application.Info.ProductName, "ViewOption", "PBar", "False")
                .PSolid = GetSetting(My.Application.Info.ProductName, "ViewOption", "PSolid", "False")
                .Point = GetSetting(My.Application.Info.ProductName, "ViewOption", "Point", "False")
                .Line = GetSetting(My.Application.Info.ProductName, "ViewOption", "Line", "False")
                .Curve = GetSetting(My.Application.Info.ProductName, "ViewOption", "Curve", "False")
                .Circle = GetSetting(My.Application.Info.ProductName, "ViewOption", "Circle", "False")
                .Spline = GetSetting(My.Application.Info.ProductName, "ViewOption", "Spline", "False")
                .EditCurve = GetSetting(My.Application.Info.ProductName, "ViewOption", "EditCurve", "False")
                .Surface = GetSetting(My.Application.Info.ProductName, "ViewOption", "Surface", "False")
                .EditSurface = GetSetting(My.Application.Info.ProductName, "ViewOption", "EditSurface", "False")
                .Solid = GetSetting(My.Application.Info.ProductName, "ViewOption", "Solid", "False")
                .EditSolid = GetSetting(My.Application.Info.ProductName, "ViewOption", "EditSolid", "False")
                .SliceSolid = GetSetting(My.Application.Info.ProductName, "ViewOption", "SliceSolid", "False")
                .IdSet = GetSetting(My.Application.Info.ProductName, "ViewOption", "IdSet", "False")
                .CurveMeshSize = GetSetting(My.Application.Info.ProductName, "ViewOption", "CurveMeshSize", "False")
                .SurfaceMeashApproach = GetSetting(My.Application.Info.ProductName, "ViewOption", "SurfaceMeashApproach", "False")
                .SurfaceMeshSize = GetSetting(My.Application.Info.ProductName, "ViewOption", "SurfaceMeshSize", "False")
                .SurfaceAutoMesh = GetSetting(My.Application.Info.ProductName, "ViewOption", "SurfaceAutoMesh", "False")
                .SolidMeshSize = GetSetting(My.Application.Info.ProductName, "ViewOption", "SolidMeshSize", "False")
                .SolidAutoMesh = GetSetting(My.Application.Info.ProductName, "ViewOption", "SolidAutoMesh", "False")
                .CoordSys = GetSetting(My.Application.Info.ProductName, "ViewOption", "CoordSys", "False")
                .LocalId = GetSetting(My.Application.Info.ProductName, "ViewOption", "LocalId", "False")
                .WorkSys = GetSetting(My.Application.Info.ProductName, "ViewOption", "WorkSys", "False")
                .WorkId = GetSetting(My.Application.Info.ProductName, "ViewOption", "WorkId", "False")
                .NodeMass = GetSetting(My.Application.Info.ProductName, "ViewOption", "NodeMass", "False")
                .Rigid = GetSetting(My.Application.Info.ProductName, "ViewOption", "Rigid", "False")
                .Cupling = GetSetting(My.Application.Info.ProductName, "ViewOption", "Cupling", "False")
                .Support = GetSetting(My.Application.Info.ProductName, "ViewOption", "Support", "False")
                .Boundary = GetSetting(My.Application.Info.ProductName, "ViewOption", "Boundary", "False")
                .Load = GetSetting(My.Application.Info.ProductName, "ViewOption", "Load", "False")
                .Mode = GetSetting(My.Application.Info.ProductName, "ViewOption", "Mode", "False")
                .Dload = GetSetting(My.Application.Info.ProductName, "ViewOption", "Dload", "False")
            End With
            '----------------------------------------------------------------
            'データファイルオプションの取得
            ErrMsg = InitOption()
            ' InitOption must succeed before the grid is built; on failure the grid initialization
            ' and the options below are skipped entirely.
            If ErrMsg.Length <> 0 Then
                MessageBox.Show(ErrMsg, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            '----------------------------------------------------------------
            'スプレッドの初期化処理
            ErrMsg = SprInitAll(SprInput)
            If ErrMsg.Length <> 0 Then
                MessageBox.Show(ErrMsg, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' Options are applied only after SprInitAll has built the sheets, and the same order
            ' is used by New.
            ErrMsg = SprSetOption(SprInput)
            ' Sheet 0 is made active before the error check, so the first sheet is shown even when
            ' applying options failed; that failure is only reported, since it is the last step
            ' anyway.
            SprInput.ActiveSheetIndex = 0
            If ErrMsg.Length <> 0 Then
                MessageBox.Show(ErrMsg, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            ' The stack trace goes into the message so a start-up failure can be located from the
            ' dialog alone.
            MessageBox.Show("予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------
    '   終了処理
    '------------------------------------------------------------------------------------------------
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Application.Exit below closes this form again; that second closing has nothing to do.
        If e.CloseReason = CloseReason.ApplicationExitCall Then Exit Sub
        Try
            'フォームのサイズの保存
            If Me.WindowState <> FormWindowState.Minimized Then
                ' A minimized window reports off-screen placeholder coordinates, so geometry is
                ' saved only in normal or maximized state; when maximized, the current bounds are
                ' saved along with the Maximized state.
                SaveSetting(My.Application.Info.ProductName, "FrmMain", "Top", Me.Top)
                SaveSetting(My.Application.Info.ProductName, "FrmMain", "Left", Me.Left)
                SaveSetting(My.Application.Info.ProductName, "FrmMain", "Height", Me.Height)
                SaveSetting(My.Application.Info.ProductName, "FrmMain", "Width", Me.Width)
                SaveSetting(My.Application.Info.ProductName, "FrmMain", "WindowState", Me.WindowState)
            End If
            ' The femap reference is cleared before the application ends, so this form no longer
            ' holds it.
            femap = Nothing
            ' Application.Exit closes every open form, which raises this event again with
            ' ApplicationExitCall and hits the early return above.
            System.Windows.Forms.Application.Exit()
        Catch ex As Exception
            MessageBox.Show("予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' No code runs on resize; window geometry is captured only when the form closes.
    ''' </summary>
    Private Sub FrmMain_Resize(sender As Object, e As EventArgs) Handles Me.Resize

    End Sub

    '------------------------------------------------------------------------------------------------
    '   イベント名 FrmMain_Activated
    '   引    数 （Object,EventArgs)
    '     sender : 発生元
    '     e      : イベント
    '------------------------------------------------------------------------------------------------
    Private Sub FrmMain_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' FemapKill runs on every activation, including each time focus comes back to this form
        ' from another window, not only once at start-up.
        FemapKill()
    End Sub

    '▼------------------------------------------------------------------------------------------------
    '   イベント名 MnuFileNew_Click
    '   引    数 （Object, EventArgs)
    '     sender : 発生元
    '     e      : イベント
    '------------------------------------------------------------------------------------------------
    Private Sub MnuFileNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuFileNew.Click
        Dim ret As String = ""
        ' The title goes back to the start-up text, dropping any file name shown after a save.
        Me.Text = My.Application.Info.Title & APP_MODE
        'Femap出力メニュー非表示
        MnuFemapExeOutput.Visible = False
        'スプレッド初期化処理
        ret = SprInitAll(SprInput)
        ' The steps run in order and each failure stops the rest, so a failed grid reset means
        ' ClearData is never reached.
        If ret.Length <> 0 Then
            MessageBox.Show(ret, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        'データのクリア
        ret = ClearData()
        If ret.Length <> 0 Then
            MessageBox.Show(ret, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' After clearing, the first sheet is seeded with fixed starting values in column index 0,
        ' row indexes 3 to 6 (1, 3, 0 and 2), so every new model begins from the same values.
        With Me.SprInput
            'シート１をアクティブにする
            .ActiveSheetIndex = 0
            Dim shSht As FarPoint.Win.Spread.SheetView = .ActiveSheet
            shSht.Cells(3, 0).Value = 1
            shSht.Cells(4, 0).Value = 3
            shSht.Cells(5, 0).Value = 0
            shSht.Cells(6, 0).Value = 2
        End With
        ' Options are applied last, after seeding, matching the load order where options follow
        ' grid initialization.
        ret = SprSetOption(SprInput)
        If ret.Length <> 0 Then
            MessageBox.Show(ret, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

    End Sub

    '------------------------------------------------------------------------------------------------
    '   イベント名 MnuFileOpen_Click
    '   引    数 （Object,EventArgs)
    '     sender : 発生元
    '     e      : イベント
    '------------------------------------------------------------------------------------------------
    Private Sub MnuFileOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuFileOpen.Click
        Dim ret As String = ""
        'Femap出力メニュー非表示
        MnuFemapExeOutput.Visible = False
        'スプレッド初期化処理
        ret = SprInitAll(SprInput)
        ' Unlike New, a failed grid reset is reported here but does not stop the open;
        ' FileOpenExec still runs.
        If ret.Length <> 0 Then
            MessageBox.Show(ret, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        'ファイルオープン処理
        ret = FileOpenExec(False, INP_FILE_TYPE.MODEL)
        ' FileOpenExec is called with False and INP_FILE_TYPE.MODEL; the SpreadSheet-open command
        ' uses the same routine with INP_FILE_TYPE.CUI.
        If ret.Length <> 0 Then
            MessageBox.Show(ret, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        ' The cursor is put back to the default whether or not the open succeeded.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    '------------------------------------------------------------------------------------------------
    '   イベント名 MnuFileSave_Click
    '   引    数 （Object,EventArgs)
    '     sender : 発生元
    '     e      : イベント
    '------------------------------------------------------------------------------------------------
    Private Sub MnuFileSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuFileSave.Click
        Try
            Dim ErrMsg As String = ""
            '入力データ取得処理
            ErrMsg = SprGetInputAll(SprInput)
            ' The grid is read into the model data first, so an input error is reported before any
            ' dialog appears and nothing is written.
            If ErrMsg.Length <> 0 Then
                MessageBox.Show(ErrMsg, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            '-----------------------------------------------------------------
            'ファイルダイアログの設定変更
            With Me.SavDialog
                .Title = My.Application.Info.ProductName & "ファイルの保存"
                .CheckFileExists = False
                .RestoreDirectory = True
                ' The last filter choice is restored from InputType, defaulting to the first
                ' entry, and it selects which remembered file name is offered below.
                .FilterIndex = GetSetting(My.Application.Info.ProductName, "FrmMain", "InputType", 1)
                .Filter = "(*.inp)|*.inp|(*.csv)|*.csv|(*.cui)|*.cui|" & _
                          "すべてのファイル(*.*)|*.*"

                'ファイル名の設定
                Select Case .FilterIndex
                    ' Each filter index has its own remembered file name key, so a later save
                    ' offers the last file used with that type; for example index 2 reads
                    ' Input_csv.
                    Case 1
                        .FileName = GetSetting(My.Application.Info.ProductName, "FrmMain", "Input_inp", "")
                    Case 2
                        .FileName = GetSetting(My.Application.Info.ProductName, "FrmMain", "Input_csv", "")
                    Case 3
                        .FileName = GetSetting(My.Application.Info.ProductName, "FrmMain", "Input_cui", "")
                    Case 4
                        .FileName = GetSetting(My.Application.Info.ProductName, "FrmMain", "Input_txt", "")
                    Case 5
                        .FileName = GetSetting(My.Application.Info.ProductName, "FrmMain", "Input_dat", "")
                    Case 6
                        .FileName = GetSetting(My.Application.Info.ProductName, "FrmMain", "Input_xls", "")
                    Case 7
                        .FileName = GetSetting(My.Application.Info.ProductName, "FrmMain", "Input_any", "")
                End Select
                'ファイル名が指定のフォルダに存在する場合初期表示ファイル名を変更する
                If .FileName.Length <> 0 Then
                    ' A remembered full path is split: its folder becomes InitialDirectory when
                    ' that folder still exists, and only the bare name stays in FileName, e.g.
                    ' D:\data\a.inp opens in D:\data with a.inp filled in.
                    If System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(.FileName)) Then
                        '初期表示フォルダの設定
                        .InitialDirectory = System.IO.Path.GetDirectoryName(.FileName)
                    End If
                    .FileName = System.IO.Path.GetFileName(.FileName)
                End If
                If .FileName.Length <> 0 Then
                    If System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(.FileName)) Then
                        '初期表示フォルダの設定
                        .InitialDirectory = System.IO.Path.GetDirectoryName(.FileName)
                    End If
                    .FileName = System.IO.Path.GetFileName(.FileName)
                End If
                'ダイアログのオープン
                If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    ' After OK, FileName holds the full chosen path again, and that full path is
                    ' what gets shown in the title and stored.
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                    Me.Text = My.Application.Info.Title & "(試用版)【" & .FileName & "】"
                    'レジストリに記録：ファイル名
                    SaveSetting(My.Application.Info.ProductName, "FrmMain", "InputType", .FilterIndex)
                    ' The chosen filter index and full path go back under the same keys read
                    ' above, so the next save starts from this file.
                    Select Case .FilterIndex
                        Case 1
                            SaveSetting(My.Application.Info.ProductName, "FrmMain", "Input_inp", .FileName)
                        Case 2
                            SaveSetting(My.Application.Info.ProductName, "FrmMain", "Input_csv", .FileName)
                        Case 3
                            SaveSetting(My.Application.Info.ProductName, "FrmMain", "Input_cui", .FileName)
                        Case 4
                            SaveSetting(My.Application.Info.ProductName, "FrmMain", "Input_txt", .FileName)
                        Case 5
                            SaveSetting(My.Application.Info.ProductName, "FrmMain", "Input_dat", .FileName)
                        Case 6
                            SaveSetting(My.Application.Info.ProductName, "FrmMain", "Input_xls", .FileName)
                        Case 7
                            SaveSetting(My.Application.Info.ProductName, "FrmMain", "Input_any", .FileName)
                    End Select
                    ' PutFileModel receives only the path; on a non-empty result the handler
                    ' returns before the success message.
                    ErrMsg = PutFileModel(.FileName)
                    If ErrMsg.Length <> 0 Then
                        MessageBox.Show(ErrMsg, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                    ' The cursor returns to the default just before the confirmation that names
                    ' the saved path.
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                    MessageBox.Show("CSV形式で" & .FileName & "に保存しました。", "CSV形式で保存", MessageBoxButtons.OK, MessageBoxIcon.None)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    '▼------------------------------------------------------------------------------------------------
    '   イベント名 MnuInport_Click
    '   引    数 （Object, EventArgs)
    '     sender : 発生元
    '     e      : イベント
    '------------------------------------------------------------------------------------------------
    Private Sub MnuInport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuInport.Click
        Dim ret As String = ""
        Try
            'ファイルダイアログの設定変更
            With OpnDialog
                .Title = "インポートファイルを開く"
                .CheckFileExists = False
                .RestoreDirectory = True
                .Filter = "すべてのファイル(*.*)|*.*|" &
                          "AUTOCAD(*.DXF)|*.DXF|" &
                          "ACIS(*.SAT)|*.SAT|" &
                          "CATIA(*.model)|*.model|" &
                          "CATIA(*.mdl)|*.mdl|" &
                          "CATIA(*.exp)|*.exp|" &
                          "I-DEAS(*.IDI)|*.IDI|" &
                          "CATIA V5(*.CATpart)|*.CATpart|" &
                          "CATIA V5(*.CATproduct)|*.CATproduct|" &
                          "IGES(*.IGS)|*.IGS|" &
                          "Parasolid(*.X_T)|*.X_T|" &
                          "Pro/e(*.PRT)|*.PRT|" &
                          "ソリッドエッジ(*.PAR)|*.PAR|" &
                          "Step(*.STP)|*.STP|" &
                          "Unigraphics(*.STL)|*.STL"
                ' The last imported path and filter live in the Inport section, separate from the
                ' save dialog's keys, so the two dialogs remember different folders.
                .FileName = GetSetting(My.Application.Info.ProductName, "Inport", "File", "")
                .FilterIndex = GetSetting(My.Application.Info.ProductName, "Inport", "Filter", 1)
                'ファイル名が指定のフォルダに存在する場合初期表示ファイル名を変更する
                If .FileName.Length <> 0 Then
                    ' Same split as in Save: an existing folder becomes InitialDirectory and
                    ' FileName keeps only the bare name.
                    If System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(.FileName)) Then
                        '初期表示フォルダの設定
                        .InitialDirectory = System.IO.Path.GetDirectoryName(.FileName)
                    End If
                    .FileName = System.IO.Path.GetFileName(.FileName)
                End If
                'ダイアログのオープン
                If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                    ' The full path returned by the dialog and the chosen filter are stored before
                    ' reading, so they are remembered even if the import then fails.
                    SaveSetting(My.Application.Info.ProductName, "Inport", "File", .FileName)
                    SaveSetting(My.Application.Info.ProductName, "Inport", "Filter", .FilterIndex)

                    'DXFファイル読込
                    ret = InportDxf(.FileName)
                    ' InportDxf is called whichever filter was chosen; the display step runs only
                    ' when reading returned an empty message, so after a read failure it is
                    ' skipped and the read error is shown below.
                    If ret.Length = 0 Then
                        ret = InportModelDisplay()
                    End If
                    ' The wait cursor is cleared before either message box, so neither dialog
                    ' appears under a busy cursor.
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                    If ret.Length = 0 Then
                        MessageBox.Show("インポートしたモデルファイルからデータを読み込みました。" & vbLf &
                                        "スプレッドのポイントとカーブデータを確認して下さい。", "終了", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        ' AppActivate brings the window titled Femap to the front after success;
                        ' if no such window exists it throws, which lands in the Catch below as an
                        ' unexpected error.
                        Call AppActivate("Femap")
                    Else
                        MessageBox.Show(ret, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                    '-----------------------------------------------------------------
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------
    '   イベント名 MnuFileSprOpen_Click
    '   引    数 （Object,EventArgs)
    '     sender : 発生元
    '     e      : イベント
    '------------------------------------------------------------------------------------------------
    Private Sub MnuFileSprOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuFileSprOpen.Click
        Dim ret As String = ""
        'スプレッド初期化処理
        ret = SprClear(SprInput)
        ' This command clears the grid with SprClear rather than rebuilding it with SprInitAll,
        ' and like Open it goes on to FileOpenExec even when clearing reports an error.
        If ret.Length <> 0 Then
            MessageBox.Show(ret, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        'ファイルオープン処理
        ret = FileOpenExec(False, INP_FILE_TYPE.CUI)
        ' Here the cursor is reset before the error check, so any message box appears with the
        ' normal cursor.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        If ret.Length <> 0 Then
            MessageBox.Show(ret, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

End Class
