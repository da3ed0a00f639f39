' File, help and external-application menu handlers for the main form, built on the SprInput grid,
' the OpnDialog/SavDialog common dialogs and a COM object held in the shared femap field. Opening
' an input file runs through FileOpenExec: the path is picked and remembered with
' GetSetting/SaveSetting, .xlsx sheets are found by GetInputSheetName and converted to a temporary
' file by GetExcelCsv, and the model is loaded by GetFileModel and SprSetInputAll. When the caller
' asks for execution, each selected sheet is read back with SprGetInputAll, checked with
' CheckInput and built with FemapCreatModel. MdMain.Main.StepNo decides whether the output menu is
' shown afterwards. Helpers return an empty string on success and message text otherwise.
Imports FarPoint.Win.Spread
Imports System.IO
Imports FarPoint.Win
Imports FarPoint.Excel

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
    Enum INP_FILE_TYPE
        MODEL = 1
        CUI = 2
    End Enum

    ''' <summary>
    ''' Title suffix restored when sheet selection is cancelled; the other title assignments in this
    ''' file write the same text as a literal.
    ''' </summary>
    Private Const APP_MODE As String = "(試用版)"

    ''' <summary>
    ''' Saves the SprInput grid as an .xls workbook at a path chosen by the user, starting from the
    ''' last saved path in the registry.
    ''' </summary>
    Private Sub MnuFileSprSave_Click(sender As Object, e As EventArgs) Handles MnuFileSprSave.Click
        '-------------------------------------------------------------------------------
        '　機能：Excel新ファイル名の選択　メニュー処理
        '　引数：
        '　　　　sender Object       : このメソッドを呼び出したオブジェクト
        '　　　　e      EventArgs    : イベントデータを格納しているオブジェクト
        '　戻値：
        '-------------------------------------------------------------------------------
        Try
            ' SavDialog is a shared form control, so every property used here is set again on each
            ' call rather than relying on earlier state.
            With SavDialog
                .Title = My.Application.Info.ProductName & "ファイルの保存"
                .CheckFileExists = False
                .RestoreDirectory = True
                .Filter = "Excelファイル(*.xls)|*.xls"
                .FilterIndex = 1
                ' GetSetting reads the per-user VB registry store under the product name; the
                ' default "" means no earlier save, and the dialog then opens with an empty name.
                .FileName = GetSetting(My.Application.Info.ProductName, "FrmMain", "Input_xls", "")
                If .FileName.Length <> 0 Then
                    ' その項目のフォルダが存在する場合,CommonDialog1のフォルダ,ファイル名に設定
                    If Directory.Exists(Path.GetDirectoryName(.FileName)) = True Then .InitialDirectory = Path.GetDirectoryName(.FileName)
                    ' The remembered full path is split so the folder becomes InitialDirectory and
                    ' only the file name stays in the box; a folder that no longer exists is
                    ' ignored.
                    .FileName = Path.GetFileName(.FileName)
                End If

                If .ShowDialog() = DialogResult.OK Then
                    ' The extension is checked after the dialog closes because the filter does not
                    ' stop a typed name with another extension; any case such as .XLS passes after
                    ' ToLower.
                    If Path.GetExtension(.FileName).ToLower = ".xls" Then
                        Cursor.Current = Cursors.WaitCursor
                        Me.Text = My.Application.Info.Description & "【" & .FileName & "】"
                        ' The path is stored before SaveExcel runs, so a failed save still becomes
                        ' the next default.
                        SaveSetting(My.Application.Info.ProductName, "FrmMain", "Input_xls", .FileName)
                        ' SaveCustomColumnHeaders keeps the grid's own header text and
                        ' SaveAsViewed writes cells as they appear; a False result shows a message
                        ' and leaves the cursor reset.
                        If SprInput.SaveExcel(.FileName, (ExcelSaveFlags.SaveCustomColumnHeaders Or ExcelSaveFlags.SaveAsViewed)) = False Then
                            Cursor.Current = Cursors.Default
                            MessageBox.Show("Excelファイルに保存できませんでした。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If
                        Cursor.Current = Cursors.Default
                        MessageBox.Show("Excel形式で" & .FileName & _
                                        "に保存しました。", "Excel形式で保存", MessageBoxButtons.OK, MessageBoxIcon.None)
                    Else
                        MessageBox.Show("Excelファイルを指定して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                End If
            End With
        Catch ex As Exception
            ' Any exception is reported with its message and stack trace; nothing else is undone,
            ' so the window title and registry may already be changed.
            MessageBox.Show("予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, _
                        "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Lets the user pick an .inp, .csv, .cui or .xlsx input, loads it into the model and grid, and
    ''' when flagExec is True also builds the model through the femap object for each selected
    ''' sheet. Returns "" on success or cancel and message text on failure; exceptions are shown
    ''' here and also end in "".
    ''' </summary>
    Function FileOpenExec(ByVal flagExec As Boolean, ByVal iFile As Integer) As String
        '-------------------------------------------------------------------------------
        '　機能：開くファイル名の選択　メニュー処理
        '　引数：
        '　戻値：
        '-------------------------------------------------------------------------------
        Dim tempFileName As String = ""
        Try
            Dim strMsg As String = ""
            ' One empty slot, so Length is 1 unless the sheet dialog returns more names; the
            ' execution loop below uses that length to decide how many sheets to process.
            Dim SelSheetName(0) As String
            Dim nInputSheet As Integer
            Dim InputSheetName() As String
            Dim strBuf As String
            With OpnDialog
                .Title = My.Application.Info.ProductName & "ファイルを開く"
                .CheckFileExists = True
                .RestoreDirectory = True
                .ReadOnlyChecked = False
                .ShowReadOnly = False
                ' The last used filter is restored first; its index then chooses which of four
                ' registry keys supplies the starting file name, e.g. index 3 reads Input_cui.
                .FilterIndex = GetSetting(My.Application.Info.ProductName, "FrmMain", "InputType", 1)
                .Filter = "(*.inp)|*.inp|(*.csv)|*.csv|(*.cui)|*.cui|(*.xlsx)|*.xlsx"
                Select Case .FilterIndex
                    Case 1
                        .FileName = GetSetting(My.Application.Info.ProductName, "FrmMain", "Input_inp", "")
                    Case 2
                        .FileName = GetSetting(My.Application.Info.ProductName, "FrmMain", "Input_csv", "")
                    Case 3
                        .FileName = GetSetting(My.Application.Info.ProductName, "FrmMain", "Input_cui", "")
                    Case 4
                        .FileName = GetSetting(My.Application.Info.ProductName, "FrmMain", "Input_xlsx", "")
                End Select
                If .FileName.Length <> 0 Then
                    ' その項目のフォルダが存在する場合,CommonDialog1のフォルダ,ファイル名に設定
                    If Directory.Exists(Path.GetDirectoryName(.FileName)) = True Then .InitialDirectory = Path.GetDirectoryName(.FileName)
                    .FileName = Path.GetFileName(.FileName)
                End If
                If .ShowDialog() = DialogResult.OK Then
                    Cursor.Current = Cursors.WaitCursor
                    ' Exists is checked again because CheckFileExists only applies while the
                    ' dialog is open.
                    If File.Exists(.FileName) = False Then
                        FileOpenExec = "インプットファイル" & .FileName & "は存在しません。"
                        Exit Function
                    End If
                    ' Both the filter index and the file name under that filter's key are saved,
                    ' so each file type remembers its own last path.
                    SaveSetting(My.Application.Info.ProductName, "FrmMain", "InputType", .FilterIndex)
                    Select Case .FilterIndex
                        Case 1
                            SaveSetting(My.Application.Info.ProductName, "FrmMain", "Input_inp", .FileName)
                        Case 2
                            SaveSetting(My.Application.Info.ProductName, "FrmMain", "Input_csv", .FileName)
                        Case 3
                            SaveSetting(My.Application.Info.ProductName, "FrmMain", "Input_cui", .FileName)
                        Case 4
                            SaveSetting(My.Application.Info.ProductName, "FrmMain", "Input_xlsx", .FileName)

                    End Select
                    ' Text inputs go straight to GetFileModel; the extension, not the chosen
                    ' filter, decides the branch, and an extension matching no branch skips
                    ' loading entirely.
                    If Path.GetExtension(.FileName).ToLower = ".inp" Or Path.GetExtension(.FileName).ToLower = ".csv" Or Path.GetExtension(.FileName).ToLower = ".cui" Then
                        Me.Text = My.Application.Info.Title & "(試用版)【" & .FileName & "】"
                        strMsg = GetFileModel(flagExec, .FileName)
                        If strMsg.Length <> 0 Then
                            FileOpenExec = strMsg
                            Exit Function
                        End If
                    ElseIf Path.GetExtension(.FileName).ToLower = ".xlsx" Then
                        ' GetTempFileName creates an empty file immediately; the Finally block
                        ' deletes it whatever way this method leaves.
                        tempFileName = Path.GetTempFileName
                        strMsg = GetInputSheetName(.FileName, nInputSheet, InputSheetName)
                        ' An error message only aborts when no sheet was found; if
                        ' GetInputSheetName failed after finding some sheets, the message is
                        ' dropped and those sheets are used.
                        If strMsg.Length <> 0 AndAlso nInputSheet = 0 Then
                            FileOpenExec = strMsg
                            Exit Function
                        End If
                        ' Zero sheets is an error, one sheet is taken without asking, and two or
                        ' more open DlgSheetName so the user chooses.
                        Select Case nInputSheet
                            Case 0
                                ' シートがなかった時
                                FileOpenExec = "選択されたExcelファイルにはZ-CUIのモデルデータの含まれたシートはありませんでした。"
                                Exit Function
                            Case 1
                                '１枚のシートだけであれば処理する
                                strBuf = InputSheetName(0)
                            ' DlgSheetName gets the candidate names and flagExec; its SelSheetName
                            ' result may hold several names, e.g. three names make the execution
                            ' loop run three times.
                            Case Else
                                Dim Dialog As DlgSheetName
                                Dialog = New DlgSheetName
                                Dialog.FlagSel = flagExec
                                Dialog.InputSheetName = InputSheetName
                                Dialog.SelSheetName = SelSheetName
                                StartPosition = FormStartPosition.CenterScreen
                                Dialog.ShowDialog()
                                Dialog.Dispose()
                                ' Cancel restores the plain title and returns "", which the caller
                                ' treats as no error.
                                If Dialog.DialogResult = DialogResult.OK Then
                                    SelSheetName = Dialog.SelSheetName
                                    strBuf = Dialog.SelSheetName(0)
                                Else
                                    Me.Text = My.Application.Info.Title & APP_MODE
                                    FileOpenExec = ""
                                    Exit Function
                                End If
                        End Select
                        ' inputsheetnameの要素数が０
                        ' inputsheetnameの要素数が1

                        strMsg = GetExcelCsv(.FileName, strBuf, tempFileName)
                        If strMsg.Length <> 0 Then
                            FileOpenExec = strMsg
                            Exit Function
                        Else
                            Me.Text = My.Application.Info.Title & "(試用版)【" & .FileName & "(" & strBuf & ")】"
                            strMsg = GetFileModel(flagExec, tempFileName)
                            If strMsg.Length <> 0 Then
                                FileOpenExec = strMsg
                                Exit Function
                            End If

                        End If
                    End If
                    ' With flagExec False this is a plain load and the message confirms it; with
                    ' True the method continues to model creation without this message.
                    If flagExec = False Then MessageBox.Show("インプットファイルを読込みました。", "終了", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    ' The loaded data is put into SprInput before execution, since the loop below
                    ' reads its input back from the same grid.
                    strMsg = SprSetInputAll(SprInput)
                    If strMsg.Length <> 0 Then
                        FileOpenExec = strMsg
                        Exit Function
                    End If
                Else
                    ' Dialog cancel returns "" so the caller shows no error.
                    FileOpenExec = ""
                    Exit Function
                End If
                If strMsg.Length = 0 Then
                    If flagExec = True Then
                        Dim flag As Boolean = True
                        Cursor.Current = Cursors.WaitCursor
                        Dim intSheetMax As Integer = 0
                        ' intSheetMax is the last index to process: 0 for a text file, one sheet,
                        ' or one selected name; e.g. SelSheetName of length 3 gives 0 To 2.
                        If SelSheetName.Length <> 1 Then
                            intSheetMax = SelSheetName.Length - 1
                        End If
                        For intSheet As Integer = 0 To intSheetMax
                            ' Sheet 0 was already loaded above, so only later sheets replace the
                            ' temporary file, convert their sheet, load it and refill the grid.
                            If intSheet <> 0 Then
                                File.Delete(tempFileName)
                                tempFileName = Path.GetTempFileName
                                strMsg = GetExcelCsv(.FileName, SelSheetName(intSheet), tempFileName)
                                If strMsg.Length <> 0 Then
                                    FileOpenExec = strMsg
                                    Exit Function
                                Else
                                    Me.Text = My.Application.Info.Title & "(試用版)【" & .FileName & "(" & SelSheetName(intSheet) & ")】"
                                    strMsg = GetFileModel(flagExec, tempFileName)
                                    If strMsg.Length <> 0 Then
                                        FileOpenExec = strMsg
                                        Exit Function
                                    End If
                                    strMsg = SprSetInputAll(SprInput)
                                    If strMsg.Length <> 0 Then
                                        FileOpenExec = strMsg
                                        Exit Function
                                    End If
                                End If
                            End If
                            ' Every pass reads the grid back and validates it before building, so
                            ' what is built is what the grid currently holds.
                            strMsg = SprGetInputAll(SprInput)
                            If strMsg.Length <> 0 Then
                                FileOpenExec = strMsg
                                Exit Function
                            End If
                            strMsg = CheckInput()
                            If strMsg.Length <> 0 Then
                                FileOpenExec = strMsg
                                Exit Function
                            End If
                            ' With several sheets a StepNo of 0 is forced to 1 and a notice is
                            ' shown once; flag makes sure the notice appears only on the first
                            ' sheet even though StepNo stays 1 afterwards.
                            If intSheetMax <> 0 Then
                                If MdMain.Main.StepNo = 0 Then
                                    MdMain.Main.StepNo = 1
                                    If flag = True Then
                                        MessageBox.Show("Excel形式の場合に複数シートで解析までの場合はエクスポートの処理までとします。", "確認", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    End If
                                    flag = False
                                End If
                            End If
                            If strMsg.Length = 0 Then
                                ' A new COM reference is created for every sheet; the application
                                ' window is made visible before FemapCreatModel builds the model.
                                femap = CreateObject("femap.model")
                                rc = femap.feAppVisible(True)
                                strMsg = FemapCreatModel()
                                If strMsg.Length <> 0 Then
                                    FileOpenExec = strMsg
                                    Exit Function
                                End If
                                ' Every model except the last is closed without saving so the next
                                ' sheet starts fresh; the last one is left open for the user.
                                If intSheet <> intSheetMax Then
                                    femap.feFileClose(False)
                                End If
                            End If
                        Next
                        Me.Activate()
                        ' StepNo still 0 means a single run ready for analysis and the message
                        ' asks the user to check results; otherwise the message names one or, for
                        ' several, the sheet count, e.g. intSheetMax 2 reports 3 sheets.
                        If MdMain.Main.StepNo = 0 Then
                            MessageBox.Show("Femapの処理を終了しました。" + vbLf + "解析が完了をしたことを確認して解析結果を確認して下さい。", "終了", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        ElseIf intSheetMax = 0 Then
                            MessageBox.Show("Femapの処理を終了しました。", "終了", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            MessageBox.Show(CStr(intSheetMax + 1) & "シートのFemapの処理を終了しました。", "終了", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                        ' AppActivate brings the external application's window forward by its
                        ' title.
                        AppActivate("Femap")
                    End If
                End If
            End With
            ' Normal end: strMsg is "" here, because every failure above already returned its
            ' message.
            Cursor.Current = Cursors.Default ' フォームの Cursor プロパティを元に戻す
            FileOpenExec = strMsg
            Exit Function
        Catch ex As Exception
            MessageBox.Show("予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, _
                        "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            ' Runs on every exit, including the Exit Function paths and after the Catch, so no
            ' temporary workbook conversion is left on disk.
            If tempFileName.Length <> 0 Then File.Delete(tempFileName)
        End Try
        ' Reached only after the Catch, which has already shown the error, so the caller receives
        ' "" and shows nothing more.
        FileOpenExec = ""
    End Function
    ''' <summary>
    ''' Fills InputSheetName with the sheets of FileName for which GetExcelBelvoza reports input
    ''' data and sets nInputSheet to their count; e.g. sheets A, B, C with only B and C matching
    ''' give {B, C} and 2. Returns "" or an error message.
    ''' </summary>
    Function GetInputSheetName(ByVal FileName As String, ByRef nInputSheet As Integer, ByRef InputSheetName() As String) As String
        '   選択されたExcelのシートに　Z-CUIのインプットデータがあるか調べる
        Dim strMsg As String
        ' GetExcelBelvoza sets this text. The comparison with True below converts it to Boolean, so
        ' text that does not convert throws and ends in the Catch as an error message.
        Dim strResult As String = "False"
        Dim sheetName() As String
        Try
            '   シート名称を取得する
            strMsg = GetSheetName(FileName, sheetName)
            ' If the sheet list cannot be read, nInputSheet is left as the caller passed it, not
            ' reset to 0.
            If strMsg.Length <> 0 Then
                GetInputSheetName = strMsg
                Exit Function
            End If
            '   インプットシートの数を０にする
            nInputSheet = 0
            '   すべてのシートを回してインプットデータがあるか調べる
            For ii As Integer = 0 To sheetName.Length - 1
                ' The first sheet that fails to be checked stops the scan; sheets found before it
                ' stay in the outputs.
                strMsg = GetExcelBelvoza(FileName, sheetName(ii), strResult)
                If strMsg.Length <> 0 Then
                    GetInputSheetName = strMsg
                    Exit Function
                Else
                    If strResult = True Then
                        ' The array grows by one slot per match, and the count is used as the
                        ' index before it is incremented, so they always agree.
                        ReDim Preserve InputSheetName(nInputSheet)
                        InputSheetName(nInputSheet) = sheetName(ii)
                        nInputSheet = nInputSheet + 1
                    End If
                End If
            Next
            ' strMsg is "" here because any earlier failure has already returned.
            GetInputSheetName = strMsg
        Catch ex As Exception
            ' Conversion failures of strResult end here, so the caller receives the text instead
            ' of an exception.
            GetInputSheetName = "予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Hides the output menu, clears the grid, and runs FileOpenExec in execution mode; the output
    ''' menu returns only when StepNo is still 0 afterwards.
    ''' </summary>
    Private Sub MnuFileOpenExec_Click(ByVal sender As System.Object, ByVal e As _
        System.EventArgs) Handles MnuFileOpenExec.Click
        Dim strMsg As String = ""
        MnuFemapExeOutput.Visible = False
        ' A clearing error is shown but the open still proceeds.
        strMsg = SprClear(SprInput)
        If strMsg.Length <> 0 Then
            MessageBox.Show(strMsg, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        ' flagExec True means the chosen file is loaded and also built through the femap object.
        strMsg = FileOpenExec(True, 3)
        If strMsg.Length <> 0 Then
            MessageBox.Show(strMsg, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        ' StepNo 0 marks a run where results are viewed later; any other value keeps the output
        ' menu hidden.
        If MdMain.Main.StepNo = 0 Then
            MnuFemapExeOutput.Visible = True
        End If
        Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' The two bar property menu items differ only in the number passed to GetBarPropFileName, 0
    ''' here and 1 below.
    ''' </summary>
    Private Sub MnuFileBarPropJis_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuFileBarPropJis.Click
        Call GetBarPropFileName(0)
    End Sub
    Private Sub MnuFileBarPropUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuFileBarPropUser.Click
        Call GetBarPropFileName(1)
    End Sub
    ''' <summary>
    ''' Lets the user pick a .dat or .nas input file and passes it to ChnPbar, remembering the path
    ''' in its own registry section.
    ''' </summary>
    Private Sub MnuFilePBar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuFilePBar.Click
        '-------------------------------------------------------------------------------
        '　機能：NASTRANファイルの選択　メニュー処理
        '　引数：
        '　　　　sender Object       : このメソッドを呼び出したオブジェクト
        '　　　　e      EventArgs    : イベントデータを格納しているオブジェクト
        '　戻値：
        '-------------------------------------------------------------------------------

        Dim strMsg As String = ""
        Try
            With OpnDialog
                .Title = "PBARに寸法コメントの追加"
                .CheckFileExists = True
                .RestoreDirectory = True
                .ReadOnlyChecked = False
                .ShowReadOnly = False
                .Filter = "すべてのファイル(*.*)|*.*|NASTRANインプットファイル(*.dat)|*.dat|NASTRANインプットファイル(*.nas)|*.nas"
                ' Index 2 starts the dialog on the .dat filter; the all-files filter still allows
                ' any name, which the extension check below then rejects unless it is .dat or
                ' .nas.
                .FilterIndex = 2

                .FileName = GetSetting(My.Application.Info.ProductName, "NASTRAN", "Input", "")
                If .FileName.Length <> 0 Then
                    ' その項目のフォルダが存在する場合,CommonDialog1のフォルダ,ファイル名に設定
                    If Directory.Exists(Path.GetDirectoryName(.FileName)) = True Then .InitialDirectory = Path.GetDirectoryName(.FileName)
                    .FileName = Path.GetFileName(.FileName)
                End If
                If .ShowDialog() = DialogResult.OK Then
                    If Path.GetExtension(.FileName).ToLower = ".dat" Or Path.GetExtension(.FileName).ToLower = ".nas" Then
                        If File.Exists(.FileName) = False Then
                            MessageBox.Show("NASTRANインプットファイル" & .FileName & "は存在しません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If

                        ' The path is saved before ChnPbar runs, so a file that fails processing
                        ' is still offered next time.
                        SaveSetting(My.Application.Info.ProductName, "NASTRAN", "Input", .FileName)
                        Cursor.Current = Cursors.WaitCursor
                        ' ChnPbar changes the chosen file itself; an empty result means success.
                        strMsg = ChnPbar(.FileName)
                        Cursor.Current = Cursors.Default ' フォームの Cursor プロパティを元に戻す
                        If strMsg.Length = 0 Then
                            MessageBox.Show(.FileName & "ファイルのPBARに寸法のコメントを追加しました。", "終了", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            MessageBox.Show(strMsg, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If
                    Else
                        MessageBox.Show("NASTRANインプットファイルを指定して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, _
                        "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
        End Try
    End Sub
    Private Sub MnuFileExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuFileExit.Click
        '-------------------------------------------------------------------------------
        '　機能：終了メニュー処理
        '　引数：
        '　　　　sender Object       : このメソッドを呼び出したオブジェクト
        '　　　　e      EventArgs    : イベントデータを格納しているオブジェクト
        '　戻値：
        '-------------------------------------------------------------------------------
        '   フォーム終了
        Me.Close()
    End Sub
    ''' <summary>
    ''' Reads the grid back into the model, refuses to run without geometry, and builds the model
    ''' through a new femap COM object while the main form is hidden.
    ''' </summary>
    Private Sub MnuFemapExecEexec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuFemapExecEexec.Click
        '-------------------------------------------------------------------------------
        '　機能：Femap実行メニュー処理
        '　引数：
        '　　　　sender Object       : このメソッドを呼び出したオブジェクト
        '　　　　e      EventArgs    : イベントデータを格納しているオブジェクト
        '　戻値：
        '-------------------------------------------------------------------------------
        Try
            Dim strMsg As String = ""

            ' Femapの出力メニューを非表示
            MnuFemapExeOutput.Visible = False
            Cursor.Current = Cursors.WaitCursor
            strMsg = SprGetInputAll(SprInput)
            If strMsg.Length <> 0 Then
                MessageBox.Show(strMsg, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' ジオメトリデータがない場合
            If num.Geometry = 0 Then
                MessageBox.Show("ジオメトリデータが入力されていません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' The form is hidden during the build and shown again on both the normal and the
            ' exception path.
            Me.Hide()
            '   Femapに接続
            If strMsg.Length = 0 Then
                If strMsg.Length = 0 Then
                    femap = CreateObject("femap.model")
                    rc = femap.feAppVisible(True)
                    strMsg = FemapCreatModel()
                End If
            End If
            Me.Show()
            Cursor.Current = Cursors.Default ' フォームの Cursor プロパティを元に戻す
            If strMsg.Length <> 0 Then
                MessageBox.Show(strMsg, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            Else
                ' StepNo 0 offers the output menu for viewing results; other values end with a
                ' completion message instead.
                If MdMain.Main.StepNo = 0 Then
                    MnuFemapExeOutput.Visible = True
                Else
                    MessageBox.Show("Femapの処理を終了しました。", "終了", MessageBoxButtons.OK, MessageBoxIcon.Information)

                End If
                AppActivate("Femap")
            End If
        Catch ex As Exception
            ' Show is repeated here because an exception skips the Show on the normal path.
            Me.Show()
            ' An Err.Number of 5 is not reported; other errors whose message contains the object
            ' reference text are shown as the application failing to start.
            If Err.Number <> 5 Then
                If ex.Message.IndexOf("オブジェクト参照") <> -1 Then
                    MessageBox.Show("Femapを起動できませんでした。メモリーが足りません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    MessageBox.Show("予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, _
                                    "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Attaches to an already running instance, brings it forward, calls FemapViewOutput and
    ''' regenerates the view.
    ''' </summary>
    Private Sub MnuFemapExeOutput_Click(ByVal sender As System.Object, ByVal e As _
        System.EventArgs) Handles MnuFemapExeOutput.Click
        '-------------------------------------------------------------------------------
        '　機能：Femap出力メニュー処理
        '　引数：
        '　　　　sender Object       : このメソッドを呼び出したオブジェクト
        '　　　　e      EventArgs    : イベントデータを格納しているオブジェクト
        '　戻値：
        '-------------------------------------------------------------------------------
        Dim strMsg As String = ""
        Try

            Cursor.Current = Cursors.WaitCursor
            ' GetObject with no path only returns a running instance and does not start a new one.
            femap = GetObject(, "femap.model")
            AppActivate("Femap")
            strMsg = FemapViewOutput()
            rc = femap.feViewRegenerate(0)

            Cursor.Current = Cursors.Default ' フォームの Cursor プロパティを元に戻す

        Catch ex As Exception
            ' Err.Number 429 gets a not-running message; every other failure gets a generic
            ' connection message.
            If Err.Number = 429 Then
                MessageBox.Show("Femapが起動されていません。", "Femap解析結果", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                MessageBox.Show("Femapに接続しようとしましたが接続できませんでした。", "Femap解析結果", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Opens FrmEditProperty only when FemapActive returns text; an empty result is taken to mean
    ''' the application is not running.
    ''' </summary>
    Private Sub MnuFemapEditPropaty_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuFemapEditPropaty.Click
        '-------------------------------------------------------------------------------
        '　機能：プロパティ番号編集　メニュー処理
        '　引数：
        '　　　　sender Object       : このメソッドを呼び出したオブジェクト
        '　　　　e      EventArgs    : イベントデータを格納しているオブジェクト
        '　戻値：
        '-------------------------------------------------------------------------------
        Dim strMsg As String = ""
        strMsg = FemapActive()
        If strMsg.Length = 0 Then
            MessageBox.Show("FEMAPが起動していません。", "警告", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim MyDialog As FrmEditProperty = New FrmEditProperty()
        ' ダイアログを表示する
        ' 条件行列表示
        MyDialog.ShowDialog()
        ' アプリケーション定義のフォームのリソースを解放する
        MyDialog.Dispose()
    End Sub
    ''' <summary>
    ''' Same check as the property editor, then opens FrmFemap as a modal dialog.
    ''' </summary>
    Private Sub MnuFemapInput_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuFemapInput.Click
        '-------------------------------------------------------------------------------
        '　機能：Femapのノードと部材情報の入力
        '　引数：
        '　　　　sender Object       : このメソッドを呼び出したオブジェクト
        '　　　　e      EventArgs    : イベントデータを格納しているオブジェクト
        '　戻値：
        '-------------------------------------------------------------------------------
        Dim strMsg As String = ""
        strMsg = FemapActive()
        If strMsg.Length = 0 Then
            MessageBox.Show("FEMAPが起動していません。", "警告", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim MyDialog As FrmFemap = New FrmFemap()
        ' ダイアログを表示する
        ' 条件行列表示
        MyDialog.ShowDialog()
        ' アプリケーション定義のフォームのリソースを解放する
        MyDialog.Dispose()
    End Sub
    ''' <summary>
    ''' Shows DlgOptSolver modally and disposes it; nothing is read from the result here.
    ''' </summary>
    Private Sub mnuOptionSolver_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptionSolver.Click
        '	ソルバーコントロールカードの設定　メニュー処理
        '-------------------------------------------------------------------------------
        Dim MyDialog As DlgOptSolver = New DlgOptSolver()

        ' ダイアログを表示する
        ' 条件行列表示
        MyDialog.ShowDialog()
        ' アプリケーション定義のフォームのリソースを解放する
        MyDialog.Dispose()
    End Sub
    ''' <summary>
    ''' Redisplays the options on SprInput only when the dialog closes with OK, so Cancel leaves the
    ''' grid unchanged.
    ''' </summary>
    Private Sub mnuOptionCondition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptionCondition.Click
        '-------------------------------------------------------------------------------
        '　機能：設定メニュー処理
        '　引数：
        '　　　　sender Object       : このメソッドを呼び出したオブジェクト
        '　　　　e      EventArgs    : イベントデータを格納しているオブジェクト
        '　戻値：
        '-------------------------------------------------------------------------------
        Dim MyDialog As DlgOptCondition = New DlgOptCondition()
        ' ダイアログを表示する
        ' 条件行列表示
        If MyDialog.ShowDialog() = DialogResult.OK Then
            '　入力表示
            SprSetOption(SprInput)
        End If
        ' アプリケーション定義のフォームのリソースを解放する
        MyDialog.Dispose()
    End Sub
    ''' <summary>
    ''' Shows DlgViewOption modally and disposes it; the result is not used here.
    ''' </summary>
    Private Sub mnuViewOption_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewOption.Click
        '-------------------------------------------------------------------------------
        '　機能：Femapビューメニュー処理
        '　引数：
        '　　　　sender Object       : このメソッドを呼び出したオブジェクト
        '　　　　e      EventArgs    : イベントデータを格納しているオブジェクト
        '　戻値：
        '-------------------------------------------------------------------------------
        Dim MyDialog As DlgViewOption = New DlgViewOption()
        ' ダイアログを表示する
        ' 条件行列表示
        MyDialog.ShowDialog()
        ' アプリケーション定義のフォームのリソースを解放する
        MyDialog.Dispose()
    End Sub
    ''' <summary>
    ''' Process.Start hands the address to the system's default handler; failures such as no
    ''' registered handler are shown as errors.
    ''' </summary>
    Private Sub mnuHtmlMaual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHtmlMaual.Click
        '-------------------------------------------------------------------------------
        '　機能：HTML操作説明書メニュー処理
        '　引数：
        '　　　　sender Object       : このメソッドを呼び出したオブジェクト
        '　　　　e      EventArgs    : イベントデータを格納しているオブジェクト
        '　戻値：
        '-------------------------------------------------------------------------------
        Dim fname As String = "http://docs.example/z-cui_html_manual/z-cui_manual_main.html"
        Try
            ' ヘルプを表示
            System.Diagnostics.Process.Start(fname)
        Catch ex As Exception
            MessageBox.Show("予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Opens the example pages the same way as the manual menu, through the default handler.
    ''' </summary>
    Private Sub mnuHtmlExample_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHtmlExample.Click
        '-------------------------------------------------------------------------------
        '　機能：HTMLモデル作成例メニュー処理
        '　引数：
        '　　　　sender Object       : このメソッドを呼び出したオブジェクト
        '　　　　e      EventArgs    : イベントデータを格納しているオブジェクト
        '　戻値：
        '-------------------------------------------------------------------------------
        Dim fname As String = "http://docs.example/z-cui_example/z-cui_example_main.html"
        Try
            ' ヘルプを表示
            System.Diagnostics.Process.Start(fname)
        Catch ex As Exception
            MessageBox.Show("予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Opens the test pages through the default handler, with the same error handling.
    ''' </summary>
    Private Sub mnuHtmlTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHtmlTest.Click
        '-------------------------------------------------------------------------------
        '　機能：HTML動作試験メニュー処理
        '　引数：
        '　　　　sender Object       : このメソッドを呼び出したオブジェクト
        '　　　　e      EventArgs    : イベントデータを格納しているオブジェクト
        '　戻値：
        '-------------------------------------------------------------------------------
        Dim fname As String = "http://docs.example/z-cui_html_manual/z-cui_test_main.html"
        Try
            ' ヘルプを表示
            System.Diagnostics.Process.Start(fname)
        Catch ex As Exception
            MessageBox.Show("予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' The PDF is expected next to the executable; a missing file gets an install message instead
    ''' of an exception, and an existing one opens in the default viewer.
    ''' </summary>
    Private Sub mnuPdfMaual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPdfMaual.Click
        '-------------------------------------------------------------------------------
        '　機能：PDF操作説明書メニュー処理
        '　引数：
        '　　　　sender Object       : このメソッドを呼び出したオブジェクト
        '　　　　e      EventArgs    : イベントデータを格納しているオブジェクト
        '　戻値：
        '-------------------------------------------------------------------------------
        Dim fname As String
        Try
            ' PDFで使用説明書を開く
            fname = My.Application.Info.DirectoryPath & "\z-cui_manual.pdf"
            If File.Exists(fname) = False Then
                MessageBox.Show("使用説明書のファイル" & vbLf &
                                fname & vbLf &
                                "が存在しません。" & vbLf &
                                "正常にインストールされていない可能性があります。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                System.Diagnostics.Process.Start(fname)
            End If

        Catch ex As Exception
            MessageBox.Show("予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Same check and launch as the manual PDF, for the example exercise file in the application
    ''' folder.
    ''' </summary>
    Private Sub mnuPdfExample_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPdfExample.Click
        '-------------------------------------------------------------------------------
        '　機能：PDFモデル作成例演習圧メニュー処理
        '　引数：
        '　　　　sender Object       : このメソッドを呼び出したオブジェクト
        '　　　　e      EventArgs    : イベントデータを格納しているオブジェクト
        '　戻値：
        '-------------------------------------------------------------------------------
        Dim fname As String
        Try
            ' PDFでモデル作成例演習問題を開く
            fname = My.Application.Info.DirectoryPath & "\z-cui_example_exercise.pdf"
            If File.Exists(fname) = False Then
                MessageBox.Show("モデル作成例のファイル" & vbLf &
                                fname & vbLf &
                                "が存在しません。" & vbLf &
                                "正常にインストールされていない可能性があります。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                System.Diagnostics.Process.Start(fname)
            End If

        Catch ex As Exception
            MessageBox.Show("予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
        End Try
    End Sub

End Class
