Option Strict Off
Option Explicit On

Imports System.IO
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "ファイル(F)"

#Region "一括処理(T)"
    '-------------------------------------------------------------------------------
    '　機能：フォルダ内のインプットデータの全実行　メニュー処理
    '　　　　ファイルを開いて実行と同じ処理をフォルダ内のファイル毎に行い、最後のモデル以外は閉じる
    '-------------------------------------------------------------------------------
    Private Sub mnuAutoExce_Click(sender As Object, e As EventArgs) Handles mnuAutoExce.Click
        ' Any exception in the batch, including from a Femap call, ends the run in the Catch
        ' below, so files after the failing one are not processed.
        Try
            Dim FolderName1 As String = ""
            Dim strFile As String = ""
            Dim strMsg As String = ""
            Dim MaxDataCount As Integer
            ' Mode 1 asks for one folder only; strFile is the file pattern from the dialog, and
            ' GetFiles searches only that folder, not its subfolders.
            If Not AskFolder(1, "実行する", "", FolderName1, "", strFile) Then Exit Sub
            Dim FileNames() As String = Directory.GetFiles(FolderName1, strFile)
            ' Files are processed in sorted name order, so the model left open in Femap belongs to
            ' the last name in that order.
            Array.Sort(FileNames)

            ' The output menu stays hidden during the run and comes back only if at least one file
            ' was built and StepNo is 0.
            MnuFemapExeOutput.Visible = False
            Cursor.Current = Cursors.WaitCursor
            For Each Fn As String In FileNames
                strMsg = ReadInputFile(True, Fn)
                ' Each step runs only while the message is still empty, so the first error skips
                ' the remaining steps for this file.
                If strMsg.Length = 0 Then strMsg = CheckInput()
                If strMsg.Length = 0 Then
                    ' A new Femap model object is created for every file, and the previous file's
                    ' model has already been closed.
                    femap = CreateObject("femap.model")
                    rc = femap.feAppVisible(True)
                    strMsg = FemapCreatModel()
                End If
                If strMsg.Length <> 0 Then
                    Cursor.Current = Cursors.Default
                    MessageBox.Show("インプットファイル【" & Fn & "】" & vbLf & strMsg, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ' The first failing file stops the whole batch without the summary message.
                    ' Models built for earlier files are already closed.
                    Exit Sub
                End If
                ' Counts only files whose model was built; comparing it with the file count finds
                ' the last file, e.g. the third of three files is not closed.
                MaxDataCount = MaxDataCount + 1
                ' The last model stays open in Femap, as after ファイルを開いて実行.
                If MaxDataCount <> FileNames.Length Then
                    femap.feFileClose(False)
                End If
            Next
            Cursor.Current = Cursors.Default

            Me.Activate()
            ' With no matching files, the count reads 0 and Femap is not brought forward.
            MessageBox.Show(CStr(MaxDataCount) & "のファイルのFemapの処理を終了しました。", "終了", MessageBoxButtons.OK, MessageBoxIcon.Information)
            If MaxDataCount <> 0 Then
                If MdMain.Main.StepNo = 0 Then
                    MnuFemapExeOutput.Visible = True
                End If
                AppActivate("Femap")
            End If
        Catch ex As Exception
            MessageBox.Show("インプットデータの実行中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            ' Also restores the cursor after the early Exit Sub paths above.
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    '-------------------------------------------------------------------------------
    '　機能：フォルダ内のインプットデータのパス名変更　メニュー処理
    '　　　　フォルダとサブフォルダのインプットデータのFp,Fe,Ff,Fc行を書き換える
    '-------------------------------------------------------------------------------
    Private Sub mnuAutoPathChange_Click(sender As Object, e As EventArgs) Handles mnuAutoPathChange.Click
        Try
            Dim FolderName1 As String = ""
            Dim strFile As String = ""
            Dim strMsg As String = ""
            Dim numFolder As Integer
            Dim numFile As Integer
            ' Mode 2 asks for one folder; EditInput then covers that folder and all of its
            ' subfolders.
            If Not AskFolder(2, "パス名を変更する", "", FolderName1, "", strFile) Then Exit Sub

            Cursor.Current = Cursors.WaitCursor
            ' numFolder and numFile are filled by EditInput. A cancel at a read-only prompt also
            ' returns an empty message, so the summary below shows the counts reached so far.
            strMsg = EditInput(FolderName1, strFile, numFolder, numFile)
            Cursor.Current = Cursors.Default
            If strMsg.Length <> 0 Then
                MessageBox.Show(strMsg, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            MessageBox.Show(CStr(numFolder) & "のフォルダの" & CStr(numFile) & "のファイルのパス名を変更しました。", "終了", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("インプットデータのパス名変更中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    '-------------------------------------------------------------------------------
    '　機能：フォルダ内のインプットデータを読み込み保存　メニュー処理
    '　　　　読み込むフォルダのファイルを読み込み、保存するフォルダに同じ名前で保存する
    '-------------------------------------------------------------------------------
    Private Sub mnuAutoInputOutput_Click(sender As Object, e As EventArgs) Handles mnuAutoInputOutput.Click
        Try
            Dim FolderName1 As String = ""
            Dim FolderName2 As String = ""
            Dim strFile As String = ""
            Dim strMsg As String = ""
            Dim MaxDataCount As Integer
            ' Mode 3 checks both folders: the one to read from and the one to save into.
            If Not AskFolder(3, "読み込む", "保存する", FolderName1, FolderName2, strFile) Then Exit Sub
            Dim FileNames() As String = Directory.GetFiles(FolderName1, strFile)
            Array.Sort(FileNames)

            Cursor.Current = Cursors.WaitCursor
            For Each Fn As String In FileNames
                ' False loads the file into the grid without building a Femap model.
                strMsg = ReadInputFile(False, Fn)
                ' The saved file keeps the input's name, e.g. C:\in\a.inp is written as a.inp in
                ' FolderName2.
                If strMsg.Length = 0 Then strMsg = PutFileModel(Path.Combine(FolderName2, Path.GetFileName(Fn)))
                If strMsg.Length <> 0 Then
                    Cursor.Current = Cursors.Default
                    MessageBox.Show("インプットファイル【" & Fn & "】" & vbLf & strMsg, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                MaxDataCount = MaxDataCount + 1
            Next
            Cursor.Current = Cursors.Default

            MessageBox.Show(CStr(MaxDataCount) & "のファイルを読み込み" & FolderName2 & "に保存しました。", "終了", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("インプットデータの読み込み保存中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    '-------------------------------------------------------------------------------
    '　機能：フォルダ指定ダイアログ(DlgFolder)を表示し、入力されたフォルダを確認する
    '　引数：iType         : 処理区分
    '　　　　Name1, Name2  : メッセージに使うフォルダの名称 (Name2 が空ならフォルダ2は確認しない)
    '　戻値：True=OK、False=キャンセルまたはフォルダ名が無い・存在しない(メッセージ表示済み)
    '-------------------------------------------------------------------------------
    Private Function AskFolder(ByVal iType As Integer, ByVal Name1 As String, ByVal Name2 As String,
                               ByRef FolderName1 As String, ByRef FolderName2 As String, ByRef strFile As String) As Boolean
        ' Returns True only when the dialog was closed with OK and the required folders are
        ' non-empty and exist.
        Dim Dlg As DlgFolder = New DlgFolder()
        Dlg.iType = iType
        If Dlg.ShowDialog() <> DialogResult.OK Then Return False
        ' The dialog's values are copied out before Dispose.
        FolderName1 = Dlg.Folder1    'テキスト取得
        FolderName2 = Dlg.Folder2    'テキスト取得
        strFile = Dlg.Ext1
        Dlg.Dispose()
        ' AndAlso stops at the first failing folder, so only one message is shown. An empty Name2
        ' skips the second folder, as in modes 1 and 2.
        Return FolderExists(Name1, FolderName1) AndAlso (Name2.Length = 0 OrElse FolderExists(Name2, FolderName2))
    End Function

    ''' <summary>
    ''' Shows its own message for an empty or missing folder, so callers only need to stop on False.
    ''' </summary>
    Private Function FolderExists(ByVal Name As String, ByVal FolderName As String) As Boolean
        If FolderName.Length = 0 Then
            MessageBox.Show(Name & "フォルダ名が入力されていません。")
            Return False
        End If
        If Not Directory.Exists(FolderName) Then
            MessageBox.Show(Name & "フォルダ【" & FolderName & "】は存在しません。")
            Return False
        End If
        Return True
    End Function

    '-------------------------------------------------------------------------------
    '　機能：インプットファイルを読み込み、シートに表示してシートから読み直す(ファイルを開くと同じ)
    '-------------------------------------------------------------------------------
    Private Function ReadInputFile(ByVal flagExec As Boolean, ByVal Fn As String) As String
        ' The title names the file being processed, so it shows where a batch stopped.
        Me.Text = My.Application.Info.Title & APP_MODE & "【" & Fn & "】"
        ' Same order as opening a file: clear the grid, load the file, write it to the grid, then
        ' read it back. The data used by CheckInput and FemapCreatModel therefore comes from the
        ' grid.
        Dim strMsg As String = SprClear(SprInput)
        If strMsg.Length = 0 Then strMsg = GetFileModel(flagExec, Fn)
        If strMsg.Length = 0 Then strMsg = SprSetInputAll(SprInput)
        If strMsg.Length = 0 Then strMsg = SprGetInputAll(SprInput)
        Return strMsg
    End Function
#End Region

#End Region

End Class
