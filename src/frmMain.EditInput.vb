' Rewrites input files in the Shift-JIS code page (932) so that their Fp line holds the path of
' the folder that contains them, and their Fe, Ff and Fc lines hold the file's own base name.
' EditInput walks the chosen folder and every subfolder below it and copies each rewritten file to
' a temporary file. It calls ReleaseReadOnly on each file before touching it, so the user can
' unlock, skip or abort. The temporary copy replaces the original only when at least one of those
' lines was found. The caller receives an error message and counts of changed folders and files.
Imports System.IO
Imports FarPoint.Win.Spread.Model


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "インプットファイル修正"
    '-------------------------------------------------------------------------------
    '　機能：インプットファイルを修正する(Febodykit対応)
    '-------------------------------------------------------------------------------
    '　引数：FolderName　　：フォルダ名
    '　　　：ExtName　　　：拡張子
    '　　　：numFolder　　：修正したフォルダ数 [o]
    '　　　：numFile　　　：修正したファイル数 [o]
    '  戻値：エラーメッセージ
    '-------------------------------------------------------------------------------
    Public Function EditInput(ByVal FolderName As String, ByVal ExtName As String, ByRef numFolder As Integer, ByRef numFile As Integer) As String
        Dim extFp As String
        Dim cols() As String
        Dim ret As Integer
        Dim i As Integer
        Dim buf As String
        ' Becomes true at the first Fp, Fe, Ff or Fc line and is never reset within a file, so it
        ' decides both early stopping and whether the original gets replaced.
        Dim isEdit As Boolean

        ' The counts are ByRef outputs, so they keep their values when the function exits early on
        ' an abort or an error.
        numFolder = 0
        numFile = 0

        'サブフォルダ取得
        Dim dirs() As String = Directory.GetDirectories(FolderName, "*", SearchOption.AllDirectories)
        ' VB arrays are sized by upper bound, so this holds dirs.Length + 1 slots: the root goes
        ' in slot 0 and the subfolders in slots 1 to dirs.Length.
        Dim dirsAll(dirs.Length) As String

        '全フォルダ取得
        dirsAll(0) = FolderName
        For i = 1 To dirs.Length
            dirsAll(i) = dirs(i - 1)
        Next

        For iDir As Integer = 0 To dirsAll.Length - 1
            ' Records the file count before this folder, so the folder counts as changed only if
            ' at least one of its files was rewritten.
            Dim numFileBefore As Integer = numFile

            'Febodykitファイル取得
            For Each itemPath As String In Directory.GetFiles(dirsAll(iDir), ExtName)

                '読み取り専用属性解除
                ret = ReleaseReadOnly(itemPath)
                ' A result of -1 means the user chose Cancel, and the function returns an empty
                ' message with the counts reached so far. A result of 1 means No, and only this
                ' file is skipped.
                If (ret = -1) Then
                    '中止
                    EditInput = ""
                    Exit Function
                ElseIf (ret = 1) Then
                    '次のファイル
                    Continue For
                End If

                'インプットファイルオープン
                Dim inp As StreamReader
                Try
                    inp = New StreamReader(itemPath, System.Text.Encoding.GetEncoding(932))
                Catch ex As Exception
                    EditInput = "インプットファイルのオープンに失敗しました。"
                    Exit Function
                End Try

                'テンポラリファイルオープン
                Dim fileTmp As String = Path.GetTempFileName()
                Dim tmp As StreamWriter
                Try
                    tmp = New StreamWriter(fileTmp, False, System.Text.Encoding.GetEncoding(932))
                Catch ex As Exception
                    EditInput = "テンポラリファイルのオープンに失敗しました。"
                    File.Delete(fileTmp)
                    Exit Function
                End Try

                Try

                    ' Reset for each file because isEdit is declared once for the whole function.
                    isEdit = False
                    Dim count As Integer = 0
                    While Not inp.EndOfStream
                        '1行読み込み
                        buf = inp.ReadLine()
                        count += 1
                        ' A file with none of the marker lines within its first 50 lines is
                        ' abandoned unchanged. Once a marker is seen, the rest of the file is
                        ' always copied.
                        If (Not isEdit And count > 50) Then
                            Exit While
                        End If

                        ' Only lines longer than two characters are checked, and the prefix test
                        ' ignores case, so "fp" matches. Shorter lines pass through as they are.
                        If buf.Length > 2 Then
                            If (buf.Substring(0, 2).ToUpper() = "FP") Then
                                '"Fp"行
                                isEdit = True
                                buf = "Fp , " + dirsAll(iDir)
                            ElseIf (buf.Substring(0, 2).ToUpper() = "FE") Then
                                '"Fe"行
                                If (Not isEdit) Then
                                    isEdit = True
                                    ' When no Fp line comes before this line, one is inserted
                                    ' ahead of it, so the rewritten file always gains an Fp line.
                                    tmp.WriteLine("Fp , " + dirsAll(iDir))
                                End If
                                cols = Split(buf, ",")
                                '拡張子
                                If (cols.Length > 1) Then
                                    ' For example, with itemPath C:\w\model.fbk and the line "Fe ,
                                    ' old.dat", cols(1) is " old.dat". That gives extFp ".dat",
                                    ' and the line becomes "Fe , model.dat". A line with no comma
                                    ' keeps no extension.
                                    extFp = Path.GetExtension(cols(1))
                                Else
                                    extFp = ""
                                End If
                                buf = "Fe , " + Path.GetFileNameWithoutExtension(itemPath) + extFp
                            ElseIf (buf.Substring(0, 2).ToUpper() = "FF") Then
                                '"Ff"行
                                If (Not isEdit) Then
                                    isEdit = True
                                    tmp.WriteLine("Fp , " + dirsAll(iDir))
                                End If
                                cols = Split(buf, ",")
                                '拡張子
                                If (cols.Length > 1) Then
                                    extFp = Path.GetExtension(cols(1))
                                Else
                                    extFp = ""
                                End If
                                buf = "Ff , " + Path.GetFileNameWithoutExtension(itemPath) + extFp
                            ElseIf (buf.Substring(0, 2).ToUpper() = "FC") Then
                                '"Fc"行
                                If (Not isEdit) Then
                                    isEdit = True
                                    tmp.WriteLine("Fp , " + dirsAll(iDir))
                                End If
                                cols = Split(buf, ",")
                                '拡張子
                                If (cols.Length > 1) Then
                                    extFp = Path.GetExtension(cols(1))
                                Else
                                    extFp = ""
                                End If
                                buf = "Fc , " + Path.GetFileNameWithoutExtension(itemPath) + extFp
                            End If
                        End If

                        '書き込み
                        tmp.WriteLine(buf)
                    End While

                Catch exInfo As Exception
                    ' Sets the return message, which the Finally block tests to decide whether to
                    ' delete the temporary file.
                    EditInput = "Z-CUIのインプットデータの修正中に予期しないエラーが発生しました。" & ControlChars.Lf & exInfo.Message & ControlChars.Lf & exInfo.StackTrace
                    Exit Function
                Finally
                    If (tmp IsNot Nothing) Then
                        tmp.Close()
                        tmp = Nothing
                    End If
                    If (inp IsNot Nothing) Then
                        inp.Close()
                        tmp = Nothing
                    End If
                    ' EditInput stays Nothing on the normal path, so the temporary file survives
                    ' here to be copied below. It is deleted only when an error message has been
                    ' set.
                    If (EditInput IsNot Nothing) Then
                        File.Delete(fileTmp)
                    End If
                End Try

                ' Overwrites the original only when a marker line was seen, and counts only those
                ' files.
                If (isEdit) Then
                    'インプットファイル書き込み
                    File.Copy(fileTmp, itemPath, True)
                    numFile += 1
                End If
                File.Delete(fileTmp)

            Next itemPath

            ' Counts a folder once, however many of its files changed.
            If (numFile <> numFileBefore) Then
                numFolder += 1
            End If

        Next iDir

        ' An empty string signals success to the caller.
        EditInput = ""
    End Function
#End Region

#Region "読み取り専用属性解除"
    '-------------------------------------------------------------------------------
    '　機能：読み取り専用属性を解除する
    '-------------------------------------------------------------------------------
    '　引数：Filename　：ファイル名
    '　戻値：1   : 次のファイル
    '        0   : 終了
    '      : other : 中断
    '-------------------------------------------------------------------------------
    Public Function ReleaseReadOnly(ByVal FileName As String) As Integer

        Try
            Dim atr As System.IO.FileAttributes
            '現在の属性を取得
            atr = File.GetAttributes(FileName)
            ' Tests only the ReadOnly bit. Files without it return 0 and are edited without
            ' asking.
            If (atr And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                ' The default button is Button2 (No), so pressing Enter skips the file instead of
                ' unlocking it.
                Dim result As DialogResult = MessageBox.Show("インプットファイル:" + FileName + "属性が読み取り専用になっています。" + ControlChars.Lf + "書き込みする場合は｢はい｣、書き込みしない場合は｢いいえ｣、終了する場合は｢キャンセル｣を選択してください。",
                                "質問",
                                MessageBoxButtons.YesNoCancel,
                                MessageBoxIcon.Warning,
                                MessageBoxDefaultButton.Button2)
                '何が選択されたか調べる
                If result = DialogResult.Yes Then
                    '読み取り専用を解除する
                    File.SetAttributes(FileName, atr And (Not FileAttributes.ReadOnly))
                ElseIf result = DialogResult.No Then
                    ' No leaves the attribute as it is and asks the caller to skip this file.
                    Return 1
                ElseIf result = DialogResult.Cancel Then
                    ' Cancel asks the caller to stop processing all remaining files.
                    Return -1
                End If
            End If

            ' Reached after Yes clears the ReadOnly bit while keeping the other attributes, or
            ' when the file was not read-only.
            Return 0

        Catch ex As Exception
            ' Errors from reading or setting attributes are passed on to EditInput's caller,
            ' because this call sits outside that function's Try blocks.
            Throw
        End Try

    End Function
#End Region


End Class
