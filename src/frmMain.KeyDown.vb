' Handles keystrokes in the SprInput grid, testing each shortcut on its own key, modifier and
' active sheet name, so at most one block acts per keystroke. Ctrl+T reveals mnuAuto, Delete hands
' the grid to RangeClear, F9 copies the row above on a sheet whose first column header reads TYPE,
' and Ctrl+Tab on the サーフェイス sheet jumps between fixed column groups. F5 on the ファイル名 sheet opens
' a folder or file picker chosen by the active row. The picker starts from the cell's text or from
' the per-user settings that GetSetting and SaveSetting keep under the product name and section
' File. Option Strict Off is needed because that sheet is reached through a late-bound Object
' variable.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports GrapeCity.Spreadsheet.Data
Imports System.IO

Partial Public Class frmMain
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' None of the branches sets e.Handled, so the grid still receives each key after the branch
	''' has run.
	''' </summary>
	Private Sub SprInput_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SprInput.KeyDown

        'Ctrl+Tで，右クリックメニューを表示する
        If e.Control = True AndAlso e.KeyCode = Keys.T Then
            ' Only sets Visible to True; nothing in this handler hides the menu again.
            mnuAuto.Visible = True
        End If

        'KeyDeleteで，選択領域の入力内容を削除する
        If e.KeyCode = Keys.Delete Then
            ' Delete is checked without looking at modifiers, so Ctrl+Delete or Shift+Delete also
            ' reach RangeClear.
            RangeClear(SprInput)
        End If

        'KeyF9で上のセルをコピー
        If e.KeyCode = Keys.F9 Then
            With SprInput.ActiveSheet
                Dim iRow As Integer
                Dim iCol As Integer
                iRow = .ActiveRowIndex
                iCol = .ActiveColumnIndex
                ' The iRow <> 0 test comes before the row-above lookup and AndAlso short-circuits,
                ' so row 0 never reads row -1. An empty TYPE cell above leaves the row untouched.
                If .ColumnHeader.Cells(0, 0).Text = "TYPE" AndAlso iRow <> 0 AndAlso .Cells(iRow - 1, 0).Text.Length <> 0 Then
                    ' Only column 0 receives a value. For example, on active row 5 the TYPE of row
                    ' 4 is copied, while columns 1 onward of row 5 keep their own values.
                    .Cells(iRow, 0).Value = .Cells(iRow - 1, 0).Value
                    .ActiveColumnIndex = 1
                    ' Copies cell type, back colour and CanFocus from the row above for every
                    ' column after the first, so the row gets the same editors, colours and
                    ' unfocusable cells as its neighbour.
                    For iColumn As Integer = 1 To .ColumnCount - 1
                        .Cells(iRow, iColumn).CellType = .Cells(iRow - 1, iColumn).CellType
                        .cells(iRow, iColumn).BackColor = .cells(iRow - 1, iColumn).BackColor
                        .cells(iRow, iColumn).CanFocus = .cells(iRow - 1, iColumn).CanFocus
                    Next iColumn
                End If
            End With
        End If

        '2022/07/08 Tab Swap
        If e.Control = True AndAlso e.KeyCode = Keys.Tab AndAlso SprInput.ActiveSheet.SheetName = "サーフェイス" Then
            Dim iRow As Integer
            Dim iCol As Integer
            Dim iColNext As Integer
            With SprInput.ActiveSheet
                iRow = .ActiveRowIndex
                iCol = .ActiveColumnIndex

                'CUI
                If e.Shift = False Then
                    '前方
                    Select Case iCol
                        ' Columns 0, 6, 18 and 117 start groups, and a forward jump lands on the
                        ' start of the next group. For example, column 10 goes to 18 and column
                        ' 120 goes to the last column.
                        Case 0 To 5
                            iColNext = 6
                        Case 6 To 17
                            iColNext = 18
                        Case 18 To 116
                            iColNext = 117
                        ' In either direction a column above 999 matches no case, leaving iColNext
                        ' at its default of 0.
                        Case 117 To 999
                            iColNext = .ColumnCount - 1
                    End Select
                    .SetActiveCell(iRow, iColNext)
                Else
                    '後方
                    Select Case iCol
                        ' A column sitting on a group start counts as part of the group before it,
                        ' so column 18 goes back to 6, column 19 goes to 18, and column 6 goes to
                        ' 0.
                        Case 0 To 6
                            iColNext = 0
                        Case 7 To 18
                            iColNext = 6
                        Case 19 To 117
                            iColNext = 18
                        Case 118 To 999
                            iColNext = 117
                    End Select
                    .SetActiveCell(iRow, iColNext)

                End If

                ' Scrolls the first viewport so the target column becomes its leftmost visible
                ' column, whichever direction was taken.
                SprInput.SetViewportLeftColumn(0, iColNext)
            End With
        End If

        If e.KeyCode = Keys.F5 AndAlso SprInput.ActiveSheet.SheetName = "ファイル名" Then
            ' Each row keeps its path in column 0, and the active row decides which path this F5
            ' press edits.
            Dim objSheet As Object = SprInput.ActiveSheet
            Dim iRow As Integer
            iRow = objSheet.ActiveRowIndex
            Select Case iRow
                Case 0
                    'フォルダ選択（汎用）
                    Dim frmDialog As New FolderBrowserDialog
                    With frmDialog
                        '上部に表示する説明テキストを指定する
                        .Description = "フォルダを指定してください。"
                        'ルートとなるフォルダを指定する
                        '（デフォルトでデスクトップ）
                        .RootFolder = System.Environment.SpecialFolder.Desktop
                        '最初に選択するフォルダを指定する
                        If objSheet.Cells(iRow, 0).Text.Trim.Length = 0 Then
                            .SelectedPath = GetSetting(My.Application.Info.ProductName, "File", "FilePath", "")
                        Else
                            .SelectedPath = SprInput.ActiveSheet.Cells(iRow, 0).Text.Trim
                        End If
                        ' When neither the cell nor the setting yields a path, the browser opens
                        ' at C:\.
                        If .SelectedPath.Length = 0 Then
                            .SelectedPath = "C:\"
                        Else
                            If IsValidFileName(Main.FilePath) = False Then .SelectedPath = "C:\"
                        End If

                        'ユーザーが新しいフォルダを作成できるようにする
                        'デフォルトでTrue
                        .ShowNewFolderButton = False
                        'ダイアログを表示する
                        If frmDialog.ShowDialog(Me) = DialogResult.OK Then
                            objSheet.Cells(iRow, 0).Text = .SelectedPath
                            '終了処理
                            SaveSetting(My.Application.Info.ProductName, "File", "FilePath", .SelectedPath)
                        End If

                    End With
                    ' Returns at once because row 0 needs none of the file-dialog handling below.
                    Exit Sub

                ' Rows 1 to 6 each get their own filter, accepted extensions and settings key
                ' below. Rows from 7 on fall through to Case Else, so F5 there does nothing.
                Case 1 To 6 '1:FileExport 2:FileFemap 3:FileTable 4:FileBarPropJis 5:FileBarPropUser 6:FileCheck

                    ' OpnDialog is one dialog object shared by all six rows, so each property that
                    ' differs between rows is assigned again on every press. This keeps one row's
                    ' settings from carrying over into the next.
                    With OpnDialog '@20131202
                        ' The row header text drives the title, the filter labels and the error
                        ' message, so renaming a header changes all three.
                        .Title = objSheet.RowHeader.Cells(iRow, 0).Text & "の選択"
                        .RestoreDirectory = True '最後に開いたフォルダ
                        .ShowReadOnly = False

                        '1:FileExport 2:FileFemap 3:FileTable 4:FileBarPropJis 5:FileBarPropUser 6:FileCheck
                        Select Case iRow
                            Case 3, 4, 5
                                .CheckFileExists = True
                                .ReadOnlyChecked = True
                            Case 1, 2, 6
                                .CheckFileExists = False
                                .ReadOnlyChecked = False
                            Case Else
                        End Select

                        Select Case iRow
                            Case 1 '1:FileExport
                                '取込ファイルのフィルタ '@20140403
                                .Filter = objSheet.RowHeader.Cells(iRow, 0).Text & "(*.dat)|*.dat|" & objSheet.RowHeader.Cells(iRow, 0).Text & "(*.nas)|*.nas|All Files (*.*)|*.*"
                                ' The dialog is prefilled from the cell's own text first, then
                                ' from the FileExport setting left by the last accepted pick.
                                If objSheet.Cells(iRow, 0).Text.Trim.Length = 0 Then
                                    .FileName = GetSetting(My.Application.Info.ProductName, "File", "FileExport", "")
                                Else
                                    .FileName = objSheet.Cells(iRow, 0).Text
                                End If

                                If .ShowDialog = DialogResult.OK Then
                                    ' Extensions are lower-cased before comparing, so a name
                                    ' ending in .NAS passes. A file with no extension gives an
                                    ' empty string and fails.
                                    If System.IO.Path.GetExtension(.FileName).ToLower() = ".dat" Or System.IO.Path.GetExtension(.FileName).ToLower() = ".nas" Then
                                        '終了処理
                                        objSheet.Cells(iRow, 0).Text = .FileName
                                        SaveSetting(My.Application.Info.ProductName, "File", "FileExport", .FileName)
                                    Else
                                        MessageBox.Show(objSheet.RowHeader.Cells(iRow, 0).Text & "を指定して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        ' On a wrong extension the cell and the setting stay
                                        ' unchanged and the handler returns. A cancelled dialog
                                        ' skips both branches, with the same result.
                                        Exit Sub
                                    End If
                                End If

                            Case 2 '2:FileFemap
                                '取込ファイルのフィルタ '@20140403
                                '取込ファイルのフィルタ追加 '@20140718
                                .Filter = objSheet.RowHeader.Cells(iRow, 0).Text & "(*.modfem)|*.modfem|All Files (*.*)|*.*"
                                If objSheet.Cells(iRow, 0).Text.Trim.Length = 0 Then
                                    .FileName = GetSetting(My.Application.Info.ProductName, "File", "FileFemap", "")
                                Else
                                    .FileName = objSheet.Cells(iRow, 0).Text
                                End If

                                If .ShowDialog = DialogResult.OK Then
                                    If System.IO.Path.GetExtension(.FileName).ToLower() = ".modfem" Then
                                        '終了処理
                                        objSheet.Cells(iRow, 0).Text = .FileName
                                        SaveSetting(My.Application.Info.ProductName, "File", "FileFemap", .FileName)
                                    Else
                                        MessageBox.Show(objSheet.RowHeader.Cells(iRow, 0).Text & "を指定して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        Exit Sub
                                    End If
                                End If

                            Case 3 '3:FileTable
                                '取込ファイルのフィルタ '@20140403
                                .Filter = objSheet.RowHeader.Cells(iRow, 0).Text & "(*.tbl)|*.tbl|" & objSheet.RowHeader.Cells(iRow, 0).Text & "(*.xlsx)|*.xlsx|All Files (*.*)|*.*"
                                If SprInput.ActiveSheet.Cells(iRow, 0).Text.Trim.Length = 0 Then
                                    .FileName = GetSetting(My.Application.Info.ProductName, "File", "FileTable", "")
                                Else
                                    .FileName = objSheet.Cells(iRow, 0).Text
                                End If

                                If .ShowDialog = DialogResult.OK Then
                                    If System.IO.Path.GetExtension(.FileName).ToLower() = ".tbl" Or System.IO.Path.GetExtension(.FileName).ToLower() = ".xlsx" Then
                                        '終了処理
                                        objSheet.Cells(iRow, 0).Text = .FileName
                                        SaveSetting(My.Application.Info.ProductName, "File", "FileTable", .FileName)
                                    Else
                                        MessageBox.Show(objSheet.RowHeader.Cells(iRow, 0).Text & "を指定して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        Exit Sub
                                    End If
                                End If

                            Case 4 '4:FileBarPropJis
                                '取込ファイルのフィルタ '@20140403
                                .Filter = objSheet.RowHeader.Cells(iRow, 0).Text & "(*.xlsx)|*.xlsx|All Files (*.*)|*.*"
                                If objSheet.Cells(iRow, 0).Text.Trim.Length = 0 Then
                                    .FileName = GetSetting(My.Application.Info.ProductName, "File", "FileBarPropJis", "")
                                Else
                                    .FileName = objSheet.Cells(iRow, 0).Text
                                End If

                                If .ShowDialog = DialogResult.OK Then
                                    If System.IO.Path.GetExtension(.FileName).ToLower() = ".xlsx" Then
                                        '終了処理
                                        objSheet.Cells(iRow, 0).Text = .FileName
                                        SaveSetting(My.Application.Info.ProductName, "File", "FileBarPropJis", .FileName)
                                    Else
                                        MessageBox.Show(objSheet.RowHeader.Cells(iRow, 0).Text & "を指定して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        Exit Sub
                                    End If
                                End If

                            Case 5 '5:FileBarPropUser
                                '取込ファイルのフィルタ '@20140403
                                .Filter = objSheet.RowHeader.Cells(iRow, 0).Text & "(*.xlsx)|*.xlsx|All Files (*.*)|*.*"
                                If objSheet.Cells(iRow, 0).Text.Trim.Length = 0 Then
                                    .FileName = GetSetting(My.Application.Info.ProductName, "File", "FileBarPropUser", "")
                                Else
                                    .FileName = objSheet.Cells(iRow, 0).Text
                                End If

                                If .ShowDialog = DialogResult.OK Then
                                    If System.IO.Path.GetExtension(.FileName).ToLower() = ".xlsx" Then
                                        '終了処理
                                        objSheet.Cells(iRow, 0).Text = .FileName
                                        SaveSetting(My.Application.Info.ProductName, "File", "FileBarPropUser", .FileName)
                                    Else
                                        MessageBox.Show(objSheet.RowHeader.Cells(iRow, 0).Text & "を指定して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        Exit Sub
                                    End If
                                End If

                            Case 6 '6:FileCheck
                                '取込ファイルのフィルタ '@20140403
                                .Filter = objSheet.RowHeader.Cells(iRow, 0).Text & "(*.lst)|*.lst|All Files (*.*)|*.*"
                                If objSheet.Cells(iRow, 0).Text.Trim.Length = 0 Then
                                    .FileName = GetSetting(My.Application.Info.ProductName, "File", "FileCheck", "")
                                Else
                                    .FileName = objSheet.Cells(iRow, 0).Text
                                End If

                                If .ShowDialog = DialogResult.OK Then
                                    If System.IO.Path.GetExtension(.FileName).ToLower() = ".lst" Then
                                        '終了処理
                                        objSheet.Cells(iRow, 0).Text = .FileName
                                        SaveSetting(My.Application.Info.ProductName, "File", "FileCheck", .FileName)
                                    Else
                                        MessageBox.Show(objSheet.RowHeader.Cells(iRow, 0).Text & "を指定して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        Exit Sub
                                    End If
                                End If

                            Case Else
                        End Select
                    End With
                Case Else
            End Select
        End If

	End Sub

End Class
