' Builds and runs a folder comparison batch, keeps a registry record of the running version and
' trial start, offers folder and Excel file pickers, imports a drawing file through a COM
' automation model, and fills a spreadsheet control from the imported data. The comparison handler
' lists files in one folder that match a pattern. It writes a batch of fc commands pairing each
' file with the file of the same name in a second folder, then starts that batch. The import and
' sheet routines share one convention: each step returns an empty string on success or a message,
' and the caller stops at the first message and passes it up. VerCheck and GetBarPropFileName
' store values through the VB SaveSetting store, keyed by the product name.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.FileIO
Imports FarPoint.Win.Spread
Imports System.Math
Imports System.IO
Imports System.Text
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "ファイル(F)"

#Region "チェックモード(C)"
    ''' <summary>
    ''' Checks both folders and writes Z-CUI_Check_ALL.bat into the first one, with one fc line per
    ''' matching file. It then starts the batch so the combined fc output goes to Z-CUI_Check.lst
    ''' beside it. Each failure shows a message and returns, and the Finally closes the writer if it
    ''' is still open.
    ''' </summary>
    Private Sub mnuFileAutoFileChack_Click(sender As Object, e As EventArgs) Handles mnuFileAutoFileChack.Click
        Dim strbuf As StreamWriter
        Try
            Dim FolderName1 As String = ""
            Dim FolderName2 As String = ""
            Dim strFolder As String = ""
            Dim MaxSortLength As Integer
            ' Names are stored from index 1 up to MaxDataCount, leaving slot 0 unused, so at most
            ' 9999 names fit.
            Dim SortStr(9999) As String
            Dim MaxDataCount As Integer
            Dim Dlg As DlgFolder = New DlgFolder()
            Dim Ret As DialogResult
            Dlg.iType = 4
            Ret = Dlg.ShowDialog()
            If Ret = DialogResult.OK Then
                FolderName1 = Dlg.Folder1    'テキスト取得
                FolderName2 = Dlg.Folder2    'テキスト取得
                strFolder = Dlg.Ext1
            Else
                Dlg.Dispose()
                Exit Sub
            End If
            Dlg.Dispose()
            If FolderName1.Length = 0 Then
                MessageBox.Show("比較するフォルダ名が入力されていません。")
                Exit Sub
            End If
            If Not Directory.Exists(FolderName1) Then
                MessageBox.Show("比較するフォルダ【" & FolderName1 & "】は存在しません。")
                Exit Sub
            End If
            If FolderName2.Length = 0 Then
                MessageBox.Show("比較されるフォルダ名が入力されていません。")
                Exit Sub
            End If
            If Not Directory.Exists(FolderName2) Then
                MessageBox.Show("比較されるフォルダ【" & FolderName2 & "】は存在しません。")
                Exit Sub
            End If
            ' The batch has a fixed name in the first folder, and the writer opens it with append
            ' False, so each run overwrites the previous batch.
            Dim FileName As String = FolderName1 & "\Z-CUI_Check_ALL.bat"
            Try
                ' Code page 932 (Shift_JIS) is used for the batch text, so Japanese file names are
                ' written in that encoding.
                strbuf = New StreamWriter(FileName, False, System.Text.Encoding.GetEncoding(932))
            Catch ex As Exception
                MessageBox.Show(FileName & "のオープンに失敗しました。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End Try

            Cursor.Current = Cursors.WaitCursor
            MaxSortLength = 0
            ' strFolder comes from the dialog's Ext1 and serves as the GetFiles search pattern, so
            ' only top-level files of FolderName1 that match it are listed. FolderName2 is never
            ' enumerated, and a name missing there shows up only in fc's own output.
            For Each Fn As String In System.IO.Directory.GetFiles(FolderName1, strFolder)
                ' Skips, case-insensitively, the batch and list files this handler writes itself,
                ' so a rerun with a pattern such as *.* does not compare its own output.
                If String.Compare(System.IO.Path.GetFileName(Fn), "Z-CUI_Check_ALL.bat", True) = 0 OrElse String.Compare(System.IO.Path.GetFileName(Fn), "Z-CUI_Check.lst", True) = 0 Then
                    Continue For
                End If
                MaxDataCount = MaxDataCount + 1
                SortStr(MaxDataCount) = System.IO.Path.GetFileName(Fn)
                ' MaxSortLength keeps the largest LenB measure among the names, and the pad width
                ' on each batch line is derived from it.
                If MaxSortLength < LenB(SortStr(MaxDataCount)) Then
                    MaxSortLength = LenB(SortStr(MaxDataCount))
                End If
            Next
            Cursor.Current = Cursors.Default

            ' With no matching files, the opened batch stays empty and is closed by the Finally,
            ' and only the count message is shown.
            If MaxDataCount <> 0 Then
                'バッチファイル内で % が展開されないようにする
                Dim BatFolder1 As String = FolderName1.Replace("%", "%%")
                Dim BatFolder2 As String = FolderName2.Replace("%", "%%")
                ' Worked case: for names a.txt and b.txt, the first line reads fc "F1\a.txt"
                ' "F2\a.txt" > Z-CUI_Check.lst (padding aside), which creates or truncates the
                ' list. The second line uses >> to append, so the list holds only this run's
                ' results.
                For Index As Integer = 1 To MaxDataCount
                    If Index = 1 Then
                        ' Percent signs in the padded name part are doubled here, just as
                        ' BatFolder1 and BatFolder2 were, so cmd does not treat them as variable
                        ' references.
                        strbuf.WriteLine("fc " & """" & BatFolder1 & "\" & PadRightB(MaxSortLength + 2, SortStr(Index) & """").Replace("%", "%%") & " " & """" & BatFolder2 & "\" & PadRightB(MaxSortLength + 2, SortStr(Index) & """").Replace("%", "%%") & " >  Z-CUI_Check.lst")
                    Else
                        strbuf.WriteLine("fc " & """" & BatFolder1 & "\" & PadRightB(MaxSortLength + 2, SortStr(Index) & """").Replace("%", "%%") & " " & """" & BatFolder2 & "\" & PadRightB(MaxSortLength + 2, SortStr(Index) & """").Replace("%", "%%") & " >> Z-CUI_Check.lst")
                    End If
                Next
                ' The writer is closed before cmd starts so the batch is on disk. Setting it to
                ' Nothing keeps the Finally from closing it a second time.
                strbuf.Close()
                strbuf = Nothing

                Dim strdir As String = Directory.GetCurrentDirectory()
                ' The redirect writes to a relative Z-CUI_Check.lst, so the current directory is
                ' switched to FolderName1 around Start. With UseShellExecute False and no
                ' WorkingDirectory set, cmd inherits that directory.
                Directory.SetCurrentDirectory(FolderName1)
                'バッチファイルの実行
                With New System.Diagnostics.Process()
                    ' The batch runs through the command processor, as opening a .bat does.
                    .StartInfo.FileName = "cmd.exe"
                    .StartInfo.Arguments = "/c """ & FileName & """"
                    .StartInfo.UseShellExecute = False
                    ' Start does not wait for cmd to finish, so the directory is restored and the
                    ' completion message appears while the batch may still be running.
                    .Start()
                End With
                Directory.SetCurrentDirectory(strdir)

                MessageBox.Show(CStr(MaxDataCount) & "のファイルを処理しました。" & vbLf & FolderName1 & "\Z-CUI_Check_ALL.batでバッチファイル" & vbLf & FolderName1 & "\ Z-CUI_Check.lstでチェックリストを保存しました。", "終了", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show(CStr(MaxDataCount) & "のファイルを処理しました。", "終了", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show("インプットデータの出力中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            If Not strbuf Is Nothing Then
                strbuf.Close()
                strbuf = Nothing
            End If
        End Try
    End Sub

#End Region

#End Region

#Region "ツール(T)"


#Region "バージョン管理"

    ''' <summary>
    ''' Keeps the registry value Ver/Main in step with the running major.minor version. When the
    ''' form caption contains 試用版, the value carries a trailing dot and the integer OADate day of
    ''' the first run, and the application ends once more than 90 days have passed since that day.
    ''' When the stored version differs from the running one, all of the product's settings are
    ''' deleted before the new value is written.
    ''' </summary>
    Private Function VerCheck()
        Dim Curdate As Date = Date.Now
        Dim strver As String = My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString
        Dim strKey As String = GetSetting(My.Application.Info.ProductName, "Ver", "Main", "")
        Dim strdate As Long
        ' Worked parse: a stored "1.2.NNNNN" gives strdate from the last five characters, and
        ' dropping six characters (the digits plus the dot) leaves strKey as "1.2". A value
        ' shorter than five characters leaves strdate at 0, meaning no date is recorded.
        If Len(strKey) >= 5 Then
            strdate = CLng(Strings.Right(strKey, 5))
            strKey = Mid(strKey, 1, Len(strKey) - 6)
        End If
        If strdate <> 0 And InStr(1, Me.Text, "試用版") <> 0 Then
            ' ToOADate counts days, so the integer difference is the number of whole days since
            ' the recorded first run. End terminates the whole application at once.
            If CInt(Curdate.ToOADate) - strdate > 90 Then
                MessageBox.Show(My.Application.Info.Title & "は試用期間を超えています。" & vbCrLf & "続けて使用する場合は開発者に問い合わせをお願いします。", "警告", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End
            End If
        End If
        ' And does not short-circuit here, so both sides are evaluated. A dated value in a build
        ' whose caption lacks 試用版 is rewritten as the plain version, which drops the date.
        If strdate <> 0 And InStr(1, Me.Text, "試用版") = 0 Then
            SaveSetting(My.Application.Info.ProductName, "Ver", "Main", strver)
        Else
            ' A matching version means nothing more needs doing; strKey has already lost its date
            ' part, so the comparison holds for dated values too.
            If strver = strKey Then
                Exit Function
            Else
                'すべてのレジストリを消去 1999以降
                On Error Resume Next
                ' On Error Resume Next stays in force for the rest of the function, so errors from
                ' this deletion and from the SaveSetting that follows are ignored.
                DeleteSetting(My.Application.Info.ProductName)
            End If
            If InStr(1, Me.Text, "試用版") = 0 Then
                SaveSetting(My.Application.Info.ProductName, "Ver", "Main", strver)
            Else
                ' A trial caption writes today's day number after the version, and that number is
                ' the start of the 90-day count on later checks.
                SaveSetting(My.Application.Info.ProductName, "Ver", "Main", strver & "." & CInt(Curdate.ToOADate))
            End If
        End If
    End Function

#End Region

#End Region

#Region "汎用関数"

#Region "フォルダの取得"

    '*******************************************************************************
    '機能      : フォルダの取得
    '
    'パラメータ: Msg      - メッセージ
    '
    '戻り値    :
    '
    '機能説明  : フォルダの取得
    '
    '備考      :
    '
    '*******************************************************************************
    Function GetFolderName(ByVal Msg As String) As String

        'FolderBrowserダイアログボックスのインスタンスを作成
        Dim fbd As New System.Windows.Forms.FolderBrowserDialog

        'メッセージを指定
        fbd.Description = Msg & "フォルダを指定してください。"
        'ルートフォルダを指定する
        'デフォルトでDesktop
        fbd.RootFolder = Environment.SpecialFolder.Desktop

        'デフォルトで選択されているパスを指定
        fbd.SelectedPath = "C:\"

        '新しいフォルダを作成するボタンを表示する（デフォルトTrue)
        fbd.ShowNewFolderButton = True

        'ダイアログボックスを表示する
        If fbd.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            ' On cancel the return value is never assigned, so the function returns Nothing and
            ' callers must check for it.
            GetFolderName = fbd.SelectedPath
        End If
    End Function
#End Region

#Region "JIS梁部材ファイル名の取得"
    '*******************************************************************************
    '機能      : JIS梁部材ファイル名の取得
    '
    'パラメータ: iType  - 0　梁JIS　1　梁ユーザー定義
    '
    '戻り値    :
    '
    '機能説明  : JIS梁部材ファイル名の取得
    '
    '備考      :
    '
    '*******************************************************************************
    Sub GetBarPropFileName(ByVal iType As Integer)
        ' iType 0 edits FileBarPropJis and iType 1 edits FileBarPropUser. Any other value leaves
        ' OpnDialog's previous FileName in place and saves nothing, even if a file is chosen.
        Try
            With OpnDialog
                If iType = 0 Then
                    .Title = "JIS梁部材ファイル名の選択"
                    .FileName = FileBarPropJis
                ElseIf iType = 1 Then
                    .Title = "ユーザー梁部材ファイル名の選択"
                    .FileName = FileBarPropUser
                End If
                .CheckFileExists = False    'ユーザーが存在しないファイル名を指定した時に警告メッセージを表示する(True)・しない(False・デフォルト)を指定
                .RestoreDirectory = True    '直前に作業をしていたディレクトリを記憶して再現(True)・毎回既定のディレクトリ表示(False・既定)を指定
                .Filter = "すべてのファイル(*.*)|*.*|Excelファイル(*.xlsx)|*.xlsx"    'ファイルの種類を選択。
                ' FilterIndex is 1-based, so 2 preselects the Excel filter.
                .FilterIndex = 2
                'デフォルトディレクトリの指定
                If .FileName.Length <> 0 Then
                    ' The stored full path is split so the dialog opens in its folder, if that
                    ' folder still exists, with only the file name filled in.
                    If Directory.Exists(Path.GetDirectoryName(.FileName)) = True Then
                        .InitialDirectory = System.IO.Path.GetDirectoryName(.FileName)
                    End If
                    .FileName = Path.GetFileName(.FileName)
                End If


                If .ShowDialog() = DialogResult.OK Then
                    ' Only a .xlsx extension, compared in lower case, is accepted and saved under
                    ' the Database section. Any other choice shows a warning and leaves both
                    ' stored paths unchanged.
                    If Path.GetExtension(.FileName).ToLower = ".xlsx" Then
                        If iType = 0 Then
                            FileBarPropJis = .FileName
                            SaveSetting(My.Application.Info.ProductName, "Database", "FileBarPropJis", FileBarPropJis)
                        ElseIf iType = 1 Then
                            FileBarPropUser = .FileName
                            SaveSetting(My.Application.Info.ProductName, "Database", "FileBarPropUser", FileBarPropUser)
                        End If
                    Else
                        MessageBox.Show("Excelファイルを指定して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
#End Region

#Region "DXF/DWG→Femapへのインポート処理"
    '*******************************************************************************
    '機能      : DXF/DWGファイル→Femapのインポート処理
    '
    'パラメータ: GetFile       - 変換ファイル名
    '
    '戻り値    : リターンコード
    '
    '機能説明  : DXF/DWGファイル→Femapのインポート処理
    '
    '備考      :
    '
    '*******************************************************************************
    Function InportDxf(ByVal GetFile As String) As String
        Dim RetStr As String = ""
        Try
            ' The extension is compared upper-cased and without its dot. Every listed format other
            ' than DXF returns a refusal, and an unlisted one returns the generic message, so only
            ' DXF reaches the COM model.
            Select Case Path.GetExtension(GetFile.ToUpper).Replace(".", "")
                Case "SAT"
                    Return "現在ACISのファイルは使用できません。" & vbLf & "システム管理者に相談して下さい。"
                Case "MODEL"
                    Return "現在CATIAのファイルは使用できません。" & vbLf & "システム管理者に相談して下さい。"
                Case "MDL"
                    Return "現在CATIAのファイルは使用できません。" & vbLf & "システム管理者に相談して下さい。"
                Case "EXP"
                    Return "現在CATIAのファイルは使用できません。" & vbLf & "システム管理者に相談して下さい。"
                Case "CATPART"
                    Return "現在CATIAのファイルは使用できません。" & vbLf & "システム管理者に相談して下さい。"
                Case "CATPRODUCT"
                    Return "現在CATIAのファイルは使用できません。" & vbLf & "システム管理者に相談して下さい。"
                Case "IDI"
                    Return "現在I-DEASのファイルは使用できません。" & vbLf & "システム管理者に相談して下さい。"
                Case "IGS"
                    Return "現在IGESのファイルは使用できません。" & vbLf & "システム管理者に相談して下さい。"
                Case "X_T"
                    Return "現在Parasolidのファイルは使用できません。" & vbLf & "システム管理者に相談して下さい。"
                Case "PRT"
                    Return "現在Pro/eのファイルは使用できません。" & vbLf & "システム管理者に相談して下さい。"
                Case "PAR"
                    Return "現在ソリッドエッジのファイルは使用できません。" & vbLf & "システム管理者に相談して下さい。"
                Case "STP"
                    Return "現在STEPのファイルは使用できません。" & vbLf & "システム管理者に相談して下さい。"
                Case "STL"
                    Return "現在Unigraphicsのファイルは使用できません。" & vbLf & "システム管理者に相談して下さい。"
                Case "DXF"    '変換後Femapをインポートする
                    ' Creates the automation model from its ProgID and makes its window visible;
                    ' femap, rc and Opt are members of the form, not locals.
                    femap = CreateObject("femap.model")         'Open API Database...
                    rc = femap.feAppVisible(True)

                    ' Only a DXF file reaches this inner Select, so its first branch is the only
                    ' one that does any work.
                    Select Case Path.GetExtension(GetFile.ToUpper).Replace(".", "")
                        Case "DXF"
                            rc = femap.feFileReadDxf(False, GetFile, False, False, True, False, False, False, False, True, True, Opt.ErDou)
                        Case "SAT"
                            '該当なし ACISファイル
                        Case "MODEL"
                            '該当なし Catia
                        Case "MDL"
                            '該当なし Catia
                        Case "EXP"
                            '該当なし Catia
                        Case "CATPART"
                            '該当なし Catia
                        Case "CATPRODUCT"
                            '該当なし Catia
                        Case "IDI"
                            '該当なし I-DEAS
                        Case "IGS"
                            '該当なし IGES ファイル
                        Case "X_T"
                            '該当なし Parasolid
                        Case "PRT"
                            '該当なし Pro/e
                        Case "PAR"
                            '該当なし Solid Edge
                        Case "STP"
                            '該当なし STEP
                        Case "STL"
                            '該当なし Unigraphics
                    End Select
                Case Else
                    Return "選択したファイル形式は使用できません。"
            End Select
            ' The post-import steps run in a fixed order, and the first non-empty message is
            ' returned at once, skipping the remaining steps.
            RetStr = RenumberPoint()
            If RetStr.Length <> 0 Then
                Return RetStr
            End If
            RetStr = RenumberPointOpt()
            If RetStr.Length <> 0 Then
                Return RetStr
            End If
            RetStr = RenumberCurve()
            If RetStr.Length <> 0 Then
                Return RetStr
            End If
            RetStr = RenumberCurveOpt()
            If RetStr.Length <> 0 Then
                Return RetStr
            End If
            RetStr = FemapViewGeometry()
            If RetStr.Length <> 0 Then
                Return RetStr
            End If
            Return ""

        Catch ex As Exception
            Return "予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

#End Region


#Region "モデル表示(S)"
    '*******************************************************************************
    '機能      : Femapからの汎用データのインポート処理(モデル表示)
    '
    'パラメータ:
    '
    '戻り値    : リターンコード
    '
    '機能説明  : Femapからの汎用データのインポート処理(モデル表示)
    '
    '備考      :
    '
    '*******************************************************************************
    Function InportModelDisplay() As String
        Try
            Dim Buf As String = ""

            'データクリア
            Buf = ClearData()

            ' The text returned by ClearData is overwritten here without being checked, so
            ' GetPointCurve is the first step whose message can stop the display.
            Buf = GetPointCurve()
            If Buf.Length <> 0 Then
                Return Buf
            End If

            ' If no window matches the title, AppActivate throws, and the Catch turns that into
            ' the error message.
            AppActivate("Femap")

            ' When both counts are zero there is nothing to show, so SetInputData is never called.
            If Num.Point = 0 AndAlso Num.Geometry = 0 Then
                Return "インポートしたモデルにデータが存在しませんでした。"
            End If

            'Femapから読み込んだデータのシートへのセット
            Buf = SetInputData(SprInput)
            If Buf.Length <> 0 Then
                Return Buf
            End If

            Return ""

        Catch ex As Exception
            Return "予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
#End Region

#Region "インプットデータのセット処理"
    '*******************************************************************************
    '機能      : 読み込んだインプットデータのセット処理
    '
    'パラメータ: SprObj       - スプレッドシート
    '
    '戻り値    : リターンコード
    '
    '機能説明  : 読み込んだインプットデータのセット処理
    '
    '備考      :
    '
    '*******************************************************************************
    Function SetInputData(ByVal SprObj As Object) As String
        Dim Buf As String = ""
        Try
            ' ResumeLayout(False) resumes layout logic without forcing a pass. The forced pass
            ' comes only from ResumeLayout(True) at the end, and an early return skips it along
            ' with the sheet reset.
            SprObj.ResumeLayout(False)

            'シートのデータをクリアする
            Buf = SprClear(SprObj)

            '解析モード
            Main.StepNo = 3
            ' Main.StepNo is set before the fillers run in this order: analysis, point, line, arc,
            ' circle, spline, option. The first non-empty message is returned, and later sheets
            ' stay unfilled; SprClear's result is not checked.
            Buf = SprSetAnalysis(SprObj)
            If Buf.Length <> 0 Then
                Return Buf
            End If

            '点
            Buf = SprSetPoint(SprObj)
            If Buf.Length <> 0 Then
                Return Buf
            End If

            '直線を追加
            Buf = SprSetLine(SprObj)
            If Buf.Length <> 0 Then
                Return Buf
            End If

            '円弧を追加
            Buf = SprSetCurve(SprObj)
            If Buf.Length <> 0 Then
                Return Buf
            End If

            '円を追加
            Buf = SprSetCircle(SprObj)
            If Buf.Length <> 0 Then
                Return Buf
            End If

            'スプライン曲線を追加
            Buf = SprSetSpline(SprObj)
            If Buf.Length <> 0 Then
                Return Buf
            End If

            'オプション
            Buf = SprSetOption(SprObj)
            If Buf.Length <> 0 Then
                Return Buf
            End If

            ' Index 0 brings the first sheet to the front after filling.
            SprObj.ActiveSheetIndex = 0

            SprObj.ResumeLayout(True)

            Return ""

        Catch ex As Exception
            Return "予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function
#End Region

#End Region

End Class
