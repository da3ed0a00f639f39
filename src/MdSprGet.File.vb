' Reads the sheet titled "ファイル名" from a spreadsheet into the shared MdMain.Main file settings, one
' row at a time from row 0 to row 6, checking each entry. Row 0 is a folder and is read first
' because each later name, when both the folder and that name are non-empty, is rebuilt as folder
' + "\" + the bare file name. At the first failed check, the code selects the offending cell,
' builds a message from that row's header text and jumps to SprGetFile_Error, so any rows after it
' are not read. The function returns an empty string on success and the message otherwise. Option
' Strict Off lets the code call spreadsheet members late-bound on SprObj, which is typed as
' Object.
Option Strict Off
Option Explicit On
Imports FarPoint.Win.Spread
Partial Module MdSprGet
#Region "シート情報→データ変換処理"

    ''--------------------------------------------------------------------------------
    '	機能：｢ファイル名｣シートの読込み処理
    '	返値：String型 空文字=正常,それ以外=エラーメッセージ
    ''--------------------------------------------------------------------------------
    Public Function SprGetFile(ByVal SprObj As Object) As String

        ' The empty result only survives on the success path, because every error path overwrites
        ' it at the label below.
        SprGetFile = String.Empty
        Dim r As Integer
        ' Holds the message returned at SprGetFile_Error; each GoTo and the Catch block set it
        ' before control reaches the label.
        Dim e As String

        Try
            With SprObj
                'シートをアクティブにする
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "ファイル名")
                With .ActiveSheet

                    '-------------------------------------------------------------------------------
                    '   ﾌｧｲﾙの読込み
                    '-------------------------------------------------------------------------------

                    'ファイルパス 行目 
                    r = 0 : MdMain.Main.FilePath = .Cells(r, 0).Text.Trim()
                    ' An empty folder is allowed; every later name is then kept exactly as typed,
                    ' with no folder prefix.
                    If MdMain.Main.FilePath.Length <> 0 Then
                        If Not System.IO.Directory.Exists(MdMain.Main.FilePath) Then
                            '指定フォルダが存在しない場合はエラー
                            .SetActiveCell(r, 0)
                            ' The message starts with the row header's text, so the header label
                            ' names the item that failed.
                            e = .RowHeader.Cells(r, 0).Text & "は存在しません。"
                            GoTo SprGetFile_Error
                        End If
                    End If

                    'Export名 行目 
                    r = 1 : MdMain.Main.FileExport = .Cells(r, 0).Text.Trim()
                    If MdMain.Main.FileExport.Length <> 0 Then
                        ' The character check runs on the text as typed, before the folder is
                        ' joined in.
                        If MdInput.IsValidFileName(MdMain.Main.FileExport) = False Then
                            'ファイル名に使用できない文字がある場合はエラー
                            .SetActiveCell(r, 0)
                            e = .RowHeader.Cells(r, 0).Text & "名に使用できない文字が使われています。"
                            GoTo SprGetFile_Error
                        End If
                    End If
                    ' GetFileName drops any directory part the cell held, so a folder of "C:\work"
                    ' and a name of "a.txt" become "C:\work\a.txt".
                    If MdMain.Main.FilePath.Length <> 0 AndAlso MdMain.Main.FileExport.Length <> 0 Then
                        MdMain.Main.FileExport = MdMain.Main.FilePath + "\" + System.IO.Path.GetFileName(MdMain.Main.FileExport)
                    End If


                    'Femap名 行目 
                    r = 2 : MdMain.Main.FileFemap = .Cells(r, 0).Text.Trim()
                    If MdMain.Main.FileFemap.Length <> 0 Then
                        If MdInput.IsValidFileName(MdMain.Main.FileFemap) = False Then
                            'ファイル名に使用できない文字がある場合はエラー
                            .SetActiveCell(r, 0)
                            e = .RowHeader.Cells(r, 0).Text & "名に使用できない文字が使われています。"
                            GoTo SprGetFile_Error
                        End If
                    End If
                    If MdMain.Main.FilePath.Length <> 0 AndAlso MdMain.Main.FileFemap.Length <> 0 Then
                        MdMain.Main.FileFemap = MdMain.Main.FilePath + "\" + System.IO.Path.GetFileName(MdMain.Main.FileFemap)
                    End If

                    'Table名 行目 
                    r = 3 : MdMain.Main.FileTable = .Cells(r, 0).Text.Trim()
                    ' The table row is only checked when StepNo is 1 or less and AnaType is 2. In
                    ' every other case the typed value is stored as is, with no folder prefix and
                    ' no check.
                    If MdMain.Main.StepNo <= 1 Then
                        If MdMain.Main.AnaType = 2 Then
                            If MdMain.Main.FileTable.Length = 0 Then
                                '動解析で床応答ファイル名の指定なしはエラー
                                .SetActiveCell(r, 0)
                                e = "動解析の場合は床応答ファイル名を必ず入力して下さい。"
                                GoTo SprGetFile_Error
                            ElseIf MdMain.Main.FileTable.Length <> 0 Then
                                If MdMain.Main.FilePath.Length <> 0 AndAlso MdMain.Main.FileTable.Length <> 0 Then
                                    MdMain.Main.FileTable = MdMain.Main.FilePath + "\" + System.IO.Path.GetFileName(MdMain.Main.FileTable)
                                End If

                                ' Extensions are compared upper-cased, so ".Tbl" and ".TBL" both
                                ' match. Joining the folder first does not change the extension.
                                If System.IO.Path.GetExtension(MdMain.Main.FileTable).ToUpper = ".TBL" Or
                                     System.IO.Path.GetExtension(MdMain.Main.FileTable).ToUpper = ".DAT" Then
                                    'テキスト床応答の場合

                                    If MdMain.Main.FileTable.Length <> 0 Then
                                        ' Existence is tested on the joined path, so when a folder
                                        ' is given, the file must be inside that folder.
                                        If System.IO.File.Exists(MdMain.Main.FileTable) = False Then
                                            .SetActiveCell(r, 0)
                                            e = "テキスト形式の" &
                                                    .RowHeader.Cells(r, 0).Text &
                                                    MdMain.Main.FileTable &
                                                    "は存在しません。"
                                            GoTo SprGetFile_Error
                                        End If
                                    End If

                                ElseIf System.IO.Path.GetExtension(MdMain.Main.FileTable).ToUpper = ".XLS" Or
                                         System.IO.Path.GetExtension(MdMain.Main.FileTable).ToUpper = ".XLSX" Then
                                    'excel床応答の場合

                                    If MdMain.Main.FileTable.Length <> 0 Then
                                        If System.IO.File.Exists(MdMain.Main.FileTable) = False Then
                                            .SetActiveCell(r, 0)
                                            e = "Excel形式の" &
                                                    .RowHeader.Cells(r, 0).Text &
                                                    MdMain.Main.FileTable &
                                                    "は存在しません。"
                                            GoTo SprGetFile_Error
                                        End If
                                    End If

                                Else
                                    '拡張子誤り
                                    .SetActiveCell(r, 0)
                                    ' Any other extension, including none at all, ends reading
                                    ' here.
                                    e = .RowHeader.Cells(r, 0).Text &
                                            MdMain.Main.FileTable &
                                            "の拡張子を確認して下さい。" & vbLf &
                                            "*.tbl,*.dat,*.xls,*.xlsx以外は使用できません。"
                                    GoTo SprGetFile_Error
                                End If
                            End If
                        End If
                    End If

                    'プロパティ{JIS}の設定用Excel名 行目 
                    r = 4 : MdMain.Main.FileBarPropJis = .Cells(r, 0).Text.Trim()
                    ' Unlike rows 1, 2 and 6, this row gets no character check. The folder is
                    ' joined before the existence test, and with no folder given, a relative name
                    ' is resolved by File.Exists against the process's current directory.
                    If MdMain.Main.FilePath.Length <> 0 AndAlso MdMain.Main.FileBarPropJis.Length <> 0 Then
                        MdMain.Main.FileBarPropJis = MdMain.Main.FilePath + "\" + System.IO.Path.GetFileName(MdMain.Main.FileBarPropJis)
                    End If
                    If MdMain.Main.FileBarPropJis.Length <> 0 Then
                        If System.IO.File.Exists(MdMain.Main.FileBarPropJis) = False Then
                            .SetActiveCell(r, 0)
                            e = .RowHeader.Cells(r, 0).Text &
                                    MdMain.Main.FileBarPropJis &
                                    "は存在しません。"
                            GoTo SprGetFile_Error
                        End If

                    End If

                    'プロパティ{ユーザー指定}の設定用Excel名 行目 
                    r = 5 : MdMain.Main.FileBarPropUser = .Cells(r, 0).Text.Trim()
                    If MdMain.Main.FilePath.Length <> 0 AndAlso MdMain.Main.FileBarPropUser.Length <> 0 Then
                        MdMain.Main.FileBarPropUser = MdMain.Main.FilePath + "\" + System.IO.Path.GetFileName(MdMain.Main.FileBarPropUser)
                    End If
                    ' Same rule as row 4: the folder is joined first, then the file must exist.
                    If MdMain.Main.FileBarPropUser.Length <> 0 Then
                        If System.IO.File.Exists(MdMain.Main.FileBarPropUser) = False Then
                            .SetActiveCell(r, 0)
                            e = .RowHeader.Cells(r, 0).Text &
                                    MdMain.Main.FileBarPropUser &
                                    "は存在しません。"
                            GoTo SprGetFile_Error
                        End If
                    End If

                    '絞込み設定値ファイル名 行目 
                    r = 6 : MdMain.Main.FileCheck = .Cells(r, 0).Text.Trim()
                    ' This row gets the character check of rows 1 and 2 but no existence check.
                    If MdMain.Main.FileCheck.Length <> 0 Then
                        If MdInput.IsValidFileName(MdMain.Main.FileCheck) = False Then
                            'ファイル名に使用できない文字がある場合はエラー
                            .SetActiveCell(r, 0)
                            e = .RowHeader.Cells(r, 0).Text & "名に使用できない文字が使われています。"
                            GoTo SprGetFile_Error
                        End If
                    End If
                    If MdMain.Main.FilePath.Length <> 0 AndAlso MdMain.Main.FileCheck.Length <> 0 Then
                        MdMain.Main.FileCheck = MdMain.Main.FilePath + "\" + System.IO.Path.GetFileName(MdMain.Main.FileCheck)
                    End If

                End With
            End With

            '読み込み成功
            SprGetFile = String.Empty
            ' Exit Function skips the label, so the empty result stands.
            Exit Function
        Catch ex As Exception
            ' The message includes the exception text and stack trace. Control then falls through
            ' to the label, which returns it.
            e = "｢ファイル名｣シートの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
SprGetFile_Error:
        ' Reached from every GoTo and after the Catch block; the returned text is whichever
        ' message was set last.
        SprGetFile = e

    End Function

#End Region

End Module
