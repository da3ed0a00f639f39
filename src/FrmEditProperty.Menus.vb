' Drives the property editor window. On load it restores the window geometry from the user's
' settings and builds the spreadsheet's sheets with SprPropatyAll, and on close it saves the
' geometry again. File menu items rebuild the sheets from a running Femap session, clear all cell
' data, load an .xls workbook through GetExcelPropaty and SprSetPropatyValue, or write the
' spreadsheet to .xls. Open and Save share one settings key for the last path. Edit menu items
' pass a code from 0 to 5 to SprEditPropaty and report its result. The helpers called here return
' an error message, and the callers treat an empty string as success.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports FarPoint.Excel
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports System
Imports System.Drawing.Color
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Partial Public Class FrmEditProperty
    Inherits System.Windows.Forms.Form

    '変更検知用フラグ（シート毎)

    Private Sub FrmEditPropaty_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Holds the text of the first failure from SprPropatyAll; it is shown only after the form
        ' is visible and the wait cursor is cleared.
        Dim ErrorMessage As String = ""

        ' The form stays hidden while its geometry is restored and the sheets are built, and is
        ' shown once after that.
        Me.Hide()
        Me.Text = "Femapマテリアル及びプロパティの編集"

        ' Settings are stored as strings, and with Option Strict Off they convert implicitly to
        ' Integer. On a first run the defaults place the form at 0,0 with a size of 1000 by 1000.
        Me.Top = GetSetting(My.Application.Info.ProductName, "FrmEditPropaty", "Top", CStr(0))
        Me.Left = GetSetting(My.Application.Info.ProductName, "FrmEditPropaty", "Left", CStr(0))
        Me.Height = GetSetting(My.Application.Info.ProductName, "FrmEditPropaty", "Height", CStr(1000))
        Me.Width = GetSetting(My.Application.Info.ProductName, "FrmEditPropaty", "Width", CStr(1000))
        ' CStr of the enum gives its numeric text, so both the default and the value saved on
        ' close convert back to FormWindowState. With nothing saved, the window opens maximized.
        Me.WindowState = GetSetting(My.Application.Info.ProductName, "FrmEditPropaty", "WindowState", CStr(FormWindowState.Maximized))
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Both branches pass a value of 1 or less, so SprPropatyAll resets the spreadsheet through
        ' SprEditPropatyInit in either case. The argument only records whether FemapActive
        ' returned an empty string.
        If FemapActive().Length = 0 Then
            ErrorMessage = SprPropatyAll(1)
        Else
            ErrorMessage = SprPropatyAll(0)
        End If
        ' The form is shown before Contents fills the status bar. Contents is given the text "0"
        ' as the sheet name and cell 0,0 rather than a real sheet name.
        Me.Show()
        'ステータスバーにショートカットキー説明を記載
        Contents(SprPropaty, Content, CStr(0), 0, 0)
        Cursor.Current = System.Windows.Forms.Cursors.Default
        If ErrorMessage.Length = 0 Then
        Else
            MessageBox.Show(ErrorMessage, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub FrmMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            ' Geometry is saved only when the window is not minimized, because a minimized window
            ' reports an off-screen position and a size that would otherwise be restored on the
            ' next load. A maximized window saves its maximized bounds along with the state.
            If Me.WindowState = FormWindowState.Minimized Then
            Else
                SaveSetting(My.Application.Info.ProductName, "FrmEditPropaty", "Top", CStr(Me.Top))
                SaveSetting(My.Application.Info.ProductName, "FrmEditPropaty", "Left", CStr(Me.Left))
                SaveSetting(My.Application.Info.ProductName, "FrmEditPropaty", "Height", CStr(Me.Height))
                SaveSetting(My.Application.Info.ProductName, "FrmEditPropaty", "Width", CStr(Me.Width))
                SaveSetting(My.Application.Info.ProductName, "FrmEditPropaty", "WindowState", CStr(Me.WindowState))
            End If
        Catch winExcept As Exception
            ' Any failure while saving settings is shown with its stack trace and does not stop
            ' the form from closing.
            MessageBox.Show("予期しないエラーが発生しました。" & ControlChars.Lf _
                            & winExcept.Message & ControlChars.Lf _
                            & winExcept.StackTrace, _
                            "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds every sheet from the running Femap session. Without a session it reports the fact
    ''' and leaves the sheets untouched.
    ''' </summary>
    Private Sub MnuFileFemap_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MnuFileFemap.Click
        Dim ErrorMessage As String = ""
        If FemapActive().Length = 0 Then
            MessageBox.Show("Femapが起動されていません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Cursor.Current = Cursors.WaitCursor
        ' FemapActive is queried again after the guard, so a session that has gone away in between
        ' reaches the branch that passes 1. Both branches rebuild through SprEditPropatyInit and
        ' discard edits not yet sent or saved.
        If FemapActive().Length = 0 Then
            ErrorMessage = SprPropatyAll(1)
        Else
            ErrorMessage = SprPropatyAll(0)
        End If
        If ErrorMessage.Length = 0 Then
        Else
            MessageBox.Show(ErrorMessage, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Empties the cells of every sheet while keeping the sheets themselves with their row and
    ''' column counts and their setup.
    ''' </summary>
    Private Sub MnuFileNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MnuFileNew.Click
        'マテリアル及びプロパティのデータを消去
        With SprPropaty
            Dim I As Integer
            Dim sheet As SheetView
            For I = 0 To .Sheets.Count - 1
                ' ClearData spans from 0,0 over RowCount by ColumnCount, so every cell of the
                ' sheet is emptied. The cast requires the sheet's data model to be a
                ' DefaultSheetDataModel; any other model would make CType throw.
                sheet = .Sheets(I)
                'データのクリア
                CType(sheet.Models.Data, DefaultSheetDataModel).ClearData(0, 0, sheet.RowCount, sheet.ColumnCount)
                sheet = Nothing
            Next I
        End With
    End Sub

    ''' <summary>
    ''' Loads an .xls workbook chosen by the user. A cancelled dialog does nothing, and any
    ''' exception is shown with its stack trace instead of escaping the handler.
    ''' </summary>
    Private Sub MnuFileOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MnuFileOpen.Click
        Try
            Dim strErrorMessage As String = ""
            With OpnDialog
                .Title = "マテリアル及びプロパティファイルを開く"   'タイトル名
                .CheckFileExists = True   'ファイルの存在を確認する
                .RestoreDirectory = True  'ダイアログボックス閉じる前に現在の作業ディレクトリ復元
                .ReadOnlyChecked = False
                .ShowReadOnly = False
                .Filter = "Excelファイル(*.xls)|*.xls" & "|" _
                 & "すべてのファイル(*.*)|*.*"   'ファイルフィルタ
                .FilterIndex = 1               'フィルタインデックス設定
                ' The last path used by either Open or Save is split below into a start folder and
                ' a bare file name for the dialog.
                .FileName = GetSetting(My.Application.Info.ProductName, "Propaty", "Excel", "")  'プロパティからファイル名を読み込み
                ' With Option Strict Off a non-zero Length counts as True, so an empty stored path
                ' skips the split.
                If .FileName.Length Then
                    ' A stored bare name such as "a.xls" gives an empty directory, which
                    ' Directory.Exists rejects, so InitialDirectory is left unset. A folder that
                    ' no longer exists is skipped the same way.
                    If IO.Directory.Exists(IO.Path.GetDirectoryName(.FileName)) Then
                        .InitialDirectory = IO.Path.GetDirectoryName(.FileName)
                    End If
                    .FileName = IO.Path.GetFileName(.FileName)
                End If
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    ' The extension check ignores case, so "Data.XLS" passes. The check is needed
                    ' because the all-files filter lets any file through the dialog.
                    If IO.Path.GetExtension(.FileName).ToLower = ".xls" Then
                        Cursor.Current = Cursors.WaitCursor
                        ' SprSetPropatyValue runs only when GetExcelPropaty returned no error, so
                        ' a failed read never reaches the sheets through it.
                        strErrorMessage = GetExcelPropaty(.FileName)
                        If strErrorMessage.Length = 0 Then
                            strErrorMessage = SprSetPropatyValue()
                            If strErrorMessage.Length Then
                                MessageBox.Show(strErrorMessage, "エラー", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                            End If
                        Else
                            MessageBox.Show(strErrorMessage, "エラー", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                        End If
                        ' The path is remembered even when reading or applying the file failed, so
                        ' the next Open and Save both start from that file.
                        SaveSetting(My.Application.Info.ProductName, "Propaty", "Excel", .FileName)
                        Cursor.Current = Cursors.Default
                    Else
                        MessageBox.Show("Excelファイルを指定して下さい。", "エラー", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                        ' Choosing a non-Excel file hides the Save menu item as well as showing
                        ' the warning.
                        MnuFileSave.Visible = False
                        Exit Sub
                    End If
                End If
            End With
        Catch winExcept As Exception
            MessageBox.Show("ファイルを読み込み中に予期しないエラーが発生しました。" & ControlChars.Lf _
                            & winExcept.Message & ControlChars.Lf _
                            & winExcept.StackTrace, _
                            "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the whole spreadsheet to an .xls file and remembers the path only after SaveExcel
    ''' reports success.
    ''' </summary>
    Private Sub MnuFileSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MnuFileSave.Click
        Try
            With SavDialog
                .Title = "マテリアル及びプロパティを保存"    'タイトル名
                .CheckFileExists = False
                .RestoreDirectory = True
                .Filter = "すべてのファイル(*.*)|*.*" & "|" _
                          & "Excelファイル(*.xls)|*.xls"
                ' FilterIndex is 1-based, so 2 preselects the Excel filter, which is second in
                ' this list.
                .FilterIndex = 2              'ファイルフィルタインデックス設定
                .FileName = GetSetting(My.Application.Info.ProductName, "Propaty", "Excel", "")  'プロパティから、ファイル名を読み込み
                If .FileName.Length Then
                    If IO.Directory.Exists(IO.Path.GetDirectoryName(.FileName)) Then
                        .InitialDirectory = IO.Path.GetDirectoryName(.FileName)
                    End If
                    .FileName = IO.Path.GetFileName(.FileName)   'ファイル名設定
                End If
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' A name without .xls is rejected before any write, so choosing the all-files
                    ' filter with another extension saves nothing.
                    If IO.Path.GetExtension(.FileName).ToLower = ".xls" Then
                        Cursor.Current = Cursors.WaitCursor
                        ' The flag value is cast straight from the integer 6 and passed to
                        ' SaveExcel unchanged. A False result leaves the remembered path as it
                        ' was.
                        If SprPropaty.SaveExcel(.FileName, CType(6, ExcelSaveFlags)) Then
                            SaveSetting(My.Application.Info.ProductName, "Propaty", "Excel", .FileName)  'プロパティに記憶
                        Else
                            ' The wait cursor is cleared before this failure message, and the
                            ' handler then exits without the success message.
                            Cursor.Current = Cursors.Default
                            MessageBox.Show("Excelファイルに保存できませんでした。", "エラー", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If
                        Cursor.Current = Cursors.Default
                        MessageBox.Show("Excel形式で" & .FileName & "に保存しました。", "Excel形式で保存", MessageBoxButtons.OK, MessageBoxIcon.None)
                    Else
                        MessageBox.Show("Excelファイルを指定して下さい。", "エラー", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                End If
            End With
        Catch winExcept As Exception
            MessageBox.Show("ファイルを保存中に予期しないエラーが発生しました。" & ControlChars.Lf _
                            & winExcept.Message & ControlChars.Lf _
                            & winExcept.StackTrace, _
                            "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub MnuFileExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MnuFileExit.Click
        Try
            ' Closing raises FormClosed, which saves the window geometry. An exception from Close
            ' is shown rather than rethrown.
            Me.Close()
        Catch winExcept As Exception
            MessageBox.Show("予期しないエラーが発生しました。" & ControlChars.Lf _
                            & winExcept.Message & ControlChars.Lf _
                            & winExcept.StackTrace, _
                            "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub MnuEditAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MnuEditAll.Click
        Dim ErrorMessage As String = ""
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' The Edit handlers differ only in the code passed to SprEditPropaty: 0 here for
        ' everything, 1 for materials, 2 for shell, 3 for bar, 4 for solid and 5 for mass,
        ' matching their menu names and success texts. An empty result shows the success text;
        ' anything else is shown as an error.
        ErrorMessage = SprEditPropaty(0)
        If ErrorMessage.Length = 0 Then
            MessageBox.Show("物性値とプロパティの全てを修正しました。", "終了", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            MessageBox.Show(ErrorMessage, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub MnuEditMaterial_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MnuEditMaterial.Click
        Dim ErrorMessage As String = ""
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Code 1 limits the edit to material values. The same empty-string test decides between
        ' the success and error boxes.
        ErrorMessage = SprEditPropaty(1)
        If ErrorMessage.Length = 0 Then
            MessageBox.Show("物性値を修正しました。", "終了", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            MessageBox.Show(ErrorMessage, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub MnuEditShell_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MnuEditShell.Click
        Dim ErrorMessage As String = ""
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Code 2 selects the shell property edit.
        ErrorMessage = SprEditPropaty(2)
        If ErrorMessage.Length = 0 Then
            MessageBox.Show("板プロパティを修正しました。", "終了", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            MessageBox.Show(ErrorMessage, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub MnuEditBar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MnuEditBar.Click
        Dim ErrorMessage As String = ""
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Code 3 selects the bar property edit.
        ErrorMessage = SprEditPropaty(3)
        If ErrorMessage.Length = 0 Then
            MessageBox.Show("梁プロパティを修正しました。", "終了", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            MessageBox.Show(ErrorMessage, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub MnuEditSolid_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MnuEditSolid.Click
        Dim ErrorMessage As String = ""
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Code 4 selects the solid bar property edit.
        ErrorMessage = SprEditPropaty(4)
        If ErrorMessage.Length = 0 Then
            MessageBox.Show("ソリッド梁プロパティを修正しました。", "終了", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            MessageBox.Show(ErrorMessage, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub MnuEditMass_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MnuEditMass.Click
        Dim ErrorMessage As String = ""
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Code 5 selects the mass property edit.
        ErrorMessage = SprEditPropaty(5)
        If ErrorMessage.Length = 0 Then
            MessageBox.Show("質量プロパティを修正しました。", "終了", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            MessageBox.Show(ErrorMessage, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Any edit marks the active sheet as changed. The indexing needs flagSheeetChange to hold an
    ''' entry for each sheet index.
    ''' </summary>
    Private Sub SprPropaty_Change(ByVal sender As Object, ByVal e As FarPoint.Win.Spread.ChangeEventArgs) Handles SprPropaty.Change
        '変更フラグを立てる
        flagSheeetChange(SprPropaty.ActiveSheetIndex) = True
        ' On sheet index 2, a change in column index 3 clears the rest of that row from column
        ' index 4 to the last column. With 10 columns, ColumnCount - 4 gives 6 cells, indices 4
        ' through 9. Earlier columns of the row are kept.
        If SprPropaty.ActiveSheetIndex = 2 Then
            '板プロパティのプロパティ（２列目）が選ばれたとき、３列目と４列目のデータをクリアする
            If e.Column = 3 Then
                CType(SprPropaty.ActiveSheet.Models.Data, DefaultSheetDataModel).ClearData(e.Row, 4, 1, SprPropaty.ActiveSheet.ColumnCount - 4)
            End If
        End If
    End Sub

    ''' <summary>
    ''' This handler is bound to SprPropaty through its Handles clause, whatever its name says.
    ''' Every key press, including arrow and other navigation keys, marks the active sheet as
    ''' changed.
    ''' </summary>
    Private Sub SprRoadl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SprPropaty.KeyDown
        '変更フラグを立てる
        flagSheeetChange(SprPropaty.ActiveSheetIndex) = True

        ' Delete clears the current selection through RangeClear.
        If e.KeyCode = Keys.Delete Then
            RangeClear(SprPropaty)
        End If
    End Sub

    ''' <summary>
    ''' Character keys reach both this handler and the KeyDown one, so the flag is set twice with
    ''' the same result.
    ''' </summary>
    Private Sub SprPropaty_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles SprPropaty.KeyPress
        '変更フラグを立てる
        flagSheeetChange(SprPropaty.ActiveSheetIndex) = True
    End Sub

    ''' <summary>
    ''' Updates the status bar for the cell being entered. The text is the row count followed by the
    ''' 1-based new row, so with 50 rows and e.NewRow 9 it reads "50 / 10". Contents then gets the
    ''' sheet name and the new cell. The -1 test skips the work when no sheet is active.
    ''' </summary>
    Private Sub SprPropaty_LeaveCell(ByVal sender As Object, ByVal e As FarPoint.Win.Spread.LeaveCellEventArgs) Handles SprPropaty.LeaveCell
        '現在選択しているセルが存在しているときだけ内容を処理する
        If SprPropaty.ActiveSheetIndex <> -1 Then
            '全行数と選択している行数をステータスバーに表示する
            StaLabel.Text = SprPropaty.ActiveSheet.Rows.Count.ToString & " / " & (e.NewRow + 1).ToString
            '項目の説明をステータスバーに表示
            Contents(SprPropaty, Content, CStr(SprPropaty.ActiveSheet.SheetName), e.NewRow, e.NewColumn)
        End If
    End Sub

    ''' <summary>
    ''' Does the same status bar update as LeaveCell, but after a sheet switch. It uses the newly
    ''' active sheet's own active row and column, since no cell event supplies them.
    ''' </summary>
    Private Sub SprPropaty_ActiveSheetChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SprPropaty.ActiveSheetChanged
        '現在選択しているセルが存在しているときだけ内容を処理する
        If SprPropaty.ActiveSheetIndex <> -1 Then
            '全行数と選択している行数をステータスバーに表示する
            StaLabel.Text = SprPropaty.ActiveSheet.Rows.Count.ToString & " / " & (SprPropaty.ActiveSheet.ActiveRowIndex + 1).ToString
            Contents(SprPropaty, Content, SprPropaty.ActiveSheet.SheetName, SprPropaty.ActiveSheet.ActiveRowIndex, SprPropaty.ActiveSheet.ActiveColumnIndex)
        End If
    End Sub

#Region "自作関数"

    ''' <summary>
    ''' シートの作成
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SprPropatyAll(ByVal iSet As Integer) As String
        ' Builds the five sheets in a fixed order, each with an init call followed by a fill call.
        ' The first non-empty message is returned at once, leaving the sheets built so far in
        ' place and the later ones absent.
        Dim ErrorMessage As String = ""
        With SprPropaty
            ' The input map file name is relative, so it is resolved against the process's current
            ' directory.
            .LoadXmlInputMapFile("ExcelCompatibility.imp")
            .ResumeLayout(False)
            ' Only iSet values of 0 or 1 reset the spreadsheet. A larger value skips
            ' SprEditPropatyInit, so the existing sheets are not removed before the builders run.
            If iSet <= 1 Then
                ErrorMessage = SprEditPropatyInit()
                If ErrorMessage.Length Then
                    Return ErrorMessage
                End If
            End If
            '物性値
            ErrorMessage = SprInitEditMaterial(SprPropaty)                    'デフォルトシートの初期化
            ' The tab colour is set right after the init call, before its result is checked. The
            ' tab index matches the sheet's position in this build order, 0 through 4.
            .TabStrip(0).BackColor = LightGreen
            If ErrorMessage.Length Then
                Return ErrorMessage
            End If
            ErrorMessage = SprSetPropatyMaterial(SprPropaty)                  '物性値データをシートに書き込む
            If ErrorMessage.Length Then
                Return ErrorMessage
            End If
            '板プロパティ
            ErrorMessage = SprInitEditPShell(SprPropaty)                      'デフォルトシートの初期化
            .TabStrip(1).BackColor = LightBlue
            If ErrorMessage.Length Then
                Return ErrorMessage
            End If
            ErrorMessage = SprSetPropatyShell(SprPropaty)                     '板プロパティデータをシートに書き込む
            If ErrorMessage.Length Then
                Return ErrorMessage
            End If
            '梁プロパティ
            ErrorMessage = SprInitEditPBar(SprPropaty)                        'デフォルトシートの初期化
            .TabStrip(2).BackColor = LightCyan
            If ErrorMessage.Length Then
                Return ErrorMessage
            End If
            ErrorMessage = SprSetPropatyBar(SprPropaty)                       '梁プロパティデータをシートに書き込む
            If ErrorMessage.Length Then
                Return ErrorMessage
            End If
            'ソリッド梁プロパティ
            ErrorMessage = SprInitEditPSolid(SprPropaty)
            .TabStrip(3).BackColor = LightCyan
            If ErrorMessage.Length Then
                Return ErrorMessage
            End If
            ErrorMessage = SprSetPropatySolid(SprPropaty)
            If ErrorMessage.Length Then
                Return ErrorMessage
            End If
            'プロパティのマス
            ErrorMessage = SprInitEditPropatyMass(SprPropaty)                 'デフォルトシートの初期化
            .TabStrip(4).BackColor = LightYellow
            If ErrorMessage.Length Then
                Return ErrorMessage
            End If
            ErrorMessage = SprSetPropatyMass(SprPropaty)                      'プロパティのマスデータをシートに書き込む
            If ErrorMessage.Length Then
                Return ErrorMessage
            End If
            ' This is reached only when all ten init and fill calls succeed. Sheet 0, the material
            ' sheet, becomes active, and layout resumes with a layout pass.
            .ActiveSheetIndex = 0 'アクティブシートを0番目にする
            .ResumeLayout(True)
        End With

        Return ""
    End Function

    ''' <summary>
    ''' マテリアルとプロパティのエディットのためのスプレッドの初期化
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SprEditPropatyInit() As String
        ' Resets the spreadsheet before SprPropatyAll builds its sheets: it sets the tab strip
        ' placement and look, turns on replace-on-type editing, and removes every sheet. Failures
        ' come back as message text instead of an exception, matching the string convention of its
        ' callers.
        Try
            With SprPropaty
                .TabStripPlacement = TabStripPlacement.Top
                ' The button policy is cast from the integer 2 and used as given.
                .TabStrip.ButtonPolicy = CType(2, TabStripButtonPolicy)
                .TabStrip.ActiveSheetTab.BackColor = OrangeRed
                ' テキストのディフォルト置換(新しく入力された文字で上書き)モードを設定
                .EditModeReplace = True
                ' Setting Sheets.Count to 0 discards all sheets together with their data, so the
                ' builders in SprPropatyAll add to an empty spreadsheet.
                .Sheets.Count = 0
            End With
            Return ""
        Catch winExcept As Exception
            Return "スプレッドシートの初期設定中に予期しないエラーが発生しました。" & ControlChars.Lf _
                            & winExcept.Message & ControlChars.Lf _
                            & winExcept.StackTrace
        End Try
    End Function

#End Region

End Class
