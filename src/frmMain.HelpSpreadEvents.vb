' Handles the main form's Help > Version menu and the edit and navigation events of the SprInput
' spreadsheet. The Change handler picks a branch from the active sheet's name and usually from the
' text in the edited column's header. It then calls a per-sheet routine in MdSprChange or
' MdSprSet, and shows any non-empty string that routine returns as an error. The path entered at
' row 3, column 0 of the "ファイル名" sheet is stored in Main.FileTable. Its extension later decides
' how the "動解析" sheet-name and load-name columns behave, in both Change and LeaveCell, so that
' path should be set before those columns are edited. LeaveCell also refreshes the status label
' and the Contents display for the cell being entered.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports System.IO
Imports FarPoint.Win.Spread.CellType

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' バージョン情報の表示
    ''' </summary>
    Private Sub MnuHelpVersion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuHelpVersion.Click

        ' Any exception while creating or showing the dialog is caught and reported with its
        ' message and stack trace instead of ending the application.
        Try
            Dim fm As New AbtBox

            ' ShowDialog blocks until the user closes the box, and a form shown modally is not
            ' disposed on close, so Dispose is called explicitly afterwards.
            fm.ShowDialog()
            fm.Dispose()

        Catch ex As Exception
            MessageBox.Show("予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub

    ''' <summary>
    ''' Forwards the row and column of the changed combo cell to MdSprSet.ChangeDimension. Its
    ''' returned string is discarded, so unlike the Change handler nothing is reported to the user
    ''' here.
    ''' </summary>
    Private Sub SprInput_ComboSelChange(sender As Object, e As EditorNotifyEventArgs) Handles SprInput.ComboSelChange
        Dim Dummy As String
        Dummy = MdSprSet.ChangeDimension(SprInput, e.Row, e.Column)

    End Sub
    ''' <summary>
    ''' Runs after a cell edit is committed. Each branch that calls a formatting routine treats an
    ''' empty return value as success and any other text as an error message; after showing that
    ''' message it exits without undoing the edit.
    ''' </summary>
    Private Sub SprInput_Change(ByVal sender As System.Object, ByVal e As FarPoint.Win.Spread.ChangeEventArgs) Handles SprInput.Change
        Try
            Dim Str As String = ""
            Dim TextType As New FarPoint.Win.Spread.CellType.TextCellType
            Dim NumberType As New FarPoint.Win.Spread.CellType.NumberCellType
            Dim GenaralType1 As New FarPoint.Win.Spread.CellType.GeneralCellType
            Dim GenaralType2 As New FarPoint.Win.Spread.CellType.GeneralCellType

            NumberType.DecimalPlaces = 0
            GenaralType2.FormatString = "0.0#####"
            GenaralType1.FormatString = "0.0#####E+00"

            With SprInput.ActiveSheet

                ' Sheets are matched by their display name with no Case Else, so edits on a sheet
                ' whose name is not listed, or a renamed sheet, are silently ignored.
                Select Case .SheetName
                    Case "ファイル名"
                        ' Only the cell at row 3, column 0 of this sheet holds the table file
                        ' path; other edits on the sheet do nothing.
                        If e.Row = 3 AndAlso e.Column = 0 Then
                            ' FlagSheetChange is cleared before validation and set back to True on
                            ' each rejection path just before Exit Sub. An empty path or an
                            ' accepted path leaves it False.
                            FlagSheetChange = False
                            ' The trimmed text is written to Main.FileTable before it is
                            ' validated, so a rejected path still remains in Main.FileTable for
                            ' later handlers to read.
                            Main.FileTable = .Cells(e.Row, e.Column).Text.Trim
                            ' An empty path is accepted without any message.
                            If (Main.FileTable.Length <> 0) Then
                                ' ToUpper makes the extension test case-insensitive. For example,
                                ' "load.Tbl" gives ".TBL" and takes the text-table branch.
                                If System.IO.Path.GetExtension(Main.FileTable).ToUpper() = ".TBL" Or System.IO.Path.GetExtension(Main.FileTable).ToUpper() = ".DAT" Then
                                    If Main.FileTable.Length <> 0 Then
                                        ' File.Exists returns False for a missing file and also
                                        ' for an inaccessible path. A relative path is resolved
                                        ' against the process's current working directory.
                                        If Not File.Exists(Main.FileTable) Then
                                            ' Moving the active cell back to the path cell puts
                                            ' the user on the value that needs correcting.
                                            .SetActiveCell(e.Row, e.Column)
                                            ' The message is built from the row header text of the
                                            ' path cell followed by the path itself.
                                            MessageBox.Show("テキスト形式の" & .RowHeader.Cells(e.Row, 0).Text & Main.FileTable & "は存在しません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                            FlagSheetChange = True
                                            Exit Sub
                                        End If
                                    End If
                                ElseIf System.IO.Path.GetExtension(Main.FileTable).ToUpper = ".XLS" Or System.IO.Path.GetExtension(Main.FileTable).ToUpper = ".XLSX" Then
                                    If Main.FileTable.Length <> 0 Then
                                        If Not File.Exists(Main.FileTable) Then
                                            .SetActiveCell(e.Row, e.Column)
                                            MessageBox.Show("テキスト形式の" & .RowHeader.Cells(e.Row, 0).Text & Main.FileTable & "は存在しません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                            FlagSheetChange = True
                                            Exit Sub
                                        End If
                                    End If
                                Else
                                    ' Any other extension is rejected, and so is a name with none
                                    ' at all, since GetExtension then returns an empty string. For
                                    ' example, "model.csv" or "model" reaches this branch.
                                    .SetActiveCell(e.Row, e.Column)
                                    MessageBox.Show(.RowHeader.Cells(e.Row, e.Column).Text & Main.FileTable & "の拡張子を確認して下さい。" & vbLf & "*.tbl,*.dat,*.xls,*.xlsx以外は使用できません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    FlagSheetChange = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    ' Dynamic-analysis sheet: what the sheet-name column does depends on the
                    ' extension of the table path already stored in Main.FileTable.
                    Case "動解析"

                        ' Columns are found by the text in header row 0 rather than by index, so
                        ' reordering columns keeps this working as long as the header text stays
                        ' the same.
                        If .ColumnHeader.Cells(0, e.Column).Text = "シート名" Then
                            ' For a text table, the fixed column 7 is set to plain text for the
                            ' whole sheet, whichever row was edited, replacing any cell type
                            ' previously set there.
                            If System.IO.Path.GetExtension(Main.FileTable).ToUpper = ".TBL" Or System.IO.Path.GetExtension(Main.FileTable).ToUpper = ".DAT" Then
                                Dim TextType1 As New FarPoint.Win.Spread.CellType.TextCellType
                                .Columns(7).CellType = TextType1
                            ElseIf (System.IO.Path.GetExtension(Main.FileTable).ToUpper = ".XLS" Or System.IO.Path.GetExtension(Main.FileTable).ToUpper = ".XLSX") AndAlso .Cells(e.Row, e.Column).Text.Trim.Length <> 0 Then
                                Str = MdSprSet.CbxCondNameSet(SprInput, .Cells(e.Row, e.Column).Text.Trim, e.Row)
                                If Str.Length <> 0 Then
                                    MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Exit Sub
                                End If
                            End If
                        End If

                    ' The geometry sheets below share one pattern: only an edit in the column
                    ' headed "TYPE" reformats that row through the matching MdSprChange routine.
                    Case "梁プロパティ"
                        If .ColumnHeader.Cells(0, e.Column).Text = "TYPE" Then
                            Str = MdSprChange.SprFormatPBar(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If
                    Case "ライン"
                        If .ColumnHeader.Cells(0, e.Column).Text = "TYPE" Then
                            Str = MdSprChange.SprFormatLine(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If
                    Case "カーブ"
                        If .ColumnHeader.Cells(0, e.Column).Text = "TYPE" Then
                            Str = MdSprChange.SprFormatCurve(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If
                    Case "サークル"
                        If .ColumnHeader.Cells(0, e.Column).Text = "TYPE" Then
                            Str = MdSprChange.SprFormatCircle(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If
                    Case "スプライン"
                        If .ColumnHeader.Cells(0, e.Column).Text = "TYPE" Then
                            Str = MdSprChange.SprFormatSpline(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If
                    Case "カーブ編集"
                        If .ColumnHeader.Cells(0, e.Column).Text = "TYPE" Then
                            Str = MdSprChange.SprFormatEditCurve(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If
                    Case "サーフェイス"
                        If .ColumnHeader.Cells(0, e.Column).Text = "TYPE" Then
                            Str = MdSprChange.SprFormatSurface(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If
                    ' The two header checks are separate If blocks, but one column has only one
                    ' header text, so at most one routine runs per edit.
                    Case "サーフェイス編集"
                        If .ColumnHeader.Cells(0, e.Column).Text = "TYPE" Then
                            Str = MdSprChange.SprFormatEditSurface(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If
                        ' An edit in the "分割" column calls a separate formatting routine for that
                        ' row.
                        If .ColumnHeader.Cells(0, e.Column).Text = "分割" Then
                            Str = MdSprChange.SprFormatEditSurfaceDrawl(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If
                    ' The solid sheet has five columns that each trigger their own row routine:
                    ' TYPE, 操作, 長さ/角度, 方向 and プリミティブ.
                    Case "ソリッド"
                        If .ColumnHeader.Cells(0, e.Column).Text = "TYPE" Then
                            Str = MdSprChange.SprFormatSolid(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If
                        If .ColumnHeader.Cells(0, e.Column).Text = "操作" Then
                            Str = MdSprChange.SprFormatSolidOpration(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If
                        If .ColumnHeader.Cells(0, e.Column).Text = "長さ/角度" Then
                            Str = MdSprChange.SprFormatSolidDepthMode(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If
                        If .ColumnHeader.Cells(0, e.Column).Text = "方向" Then
                            Str = MdSprChange.SprFormatSolidDirMode(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If
                        If .ColumnHeader.Cells(0, e.Column).Text = "プリミティブ" Then
                            Str = MdSprChange.SprFormatSolidShape(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If
                    Case "ソリッド編集"
                        If .ColumnHeader.Cells(0, e.Column).Text = "TYPE" Then
                            Str = MdSprChange.SprFormatEditSolid(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If
                    Case "ソリッド分割"
                        If .ColumnHeader.Cells(0, e.Column).Text = "TYPE" Then
                            Str = MdSprChange.SprFormatSliceSolid(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If
                        ' This check reads header row 1 instead of row 0, so the "埋込方向" label is
                        ' expected in the second header row of this sheet.
                        If .ColumnHeader.Cells(1, e.Column).Text = "埋込方向" Then
                            Str = MdSprChange.SprFormatSliceSolidDirmode(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If
                    Case "ID設定"
                        If .ColumnHeader.Cells(0, e.Column).Text = "TYPE" Then
                            Str = MdSprChange.SprFormatIdSet(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If
                    ' The mesh sheets pass both row and column for every edit, with no header
                    ' filter here, so the called routine decides which columns matter.
                    Case "カーブメッシュ"
                        Str = MdSprChange.SprFormatCurveMesh(SprInput, e.Row, e.Column)
                        If Str.Length <> 0 Then
                            MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If
                    ' Same unfiltered pattern as the curve-mesh sheet: every edit is passed on
                    ' with its row and column.
                    Case "サーフェイスメッシュアプローチ"
                        Str = MdSprChange.SprFormatSurfaceMeshApproach(SprInput, e.Row, e.Column)
                        If Str.Length <> 0 Then
                            MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If
                    ' Same unfiltered pattern: every edit on this sheet is passed on with its row
                    ' and column.
                    Case "サーフェイスオートメッシュ"
                        Str = MdSprChange.SprFormatSurfaceAutoMesh(SprInput, e.Row, e.Column)
                        If Str.Length <> 0 Then
                            MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If
                    ' The remaining sheets go back to reformatting a row only when its "TYPE"
                    ' column changes.
                    Case "剛体要素"
                        If .ColumnHeader.Cells(0, e.Column).Text = "TYPE" Then
                            Str = MdSprChange.SprFormatRigid(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If
                    Case "座標系設定"
                        If .ColumnHeader.Cells(0, e.Column).Text = "TYPE" Then
                            Str = MdSprChange.SprFormatLocalId(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If

                    Case "ワークプレーン"
                        If .ColumnHeader.Cells(0, e.Column).Text = "TYPE" Then
                            Str = MdSprChange.SprFormatWorkSys(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If

                    Case "多点拘束"
                        If .ColumnHeader.Cells(0, e.Column).Text = "TYPE" Then

                            Str = MdSprChange.SprFormatCupling(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If

                    Case "拘束条件"
                        If .ColumnHeader.Cells(0, e.Column).Text = "TYPE" Then
                            Str = MdSprChange.SprFormatBoundary(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If
                    Case "静解析"
                        If .ColumnHeader.Cells(0, e.Column).Text = "TYPE" Then
                            Str = MdSprChange.SprFormatLoad(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If

                    Case "ビュー"
                        If .ColumnHeader.Cells(0, e.Column).Text = "TYPE" Then
                            Str = MdSprChange.SprFormatView(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If
                    ' Only column 0, rows 6 to 9 inclusive, trigger the option routine. For
                    ' example, edits at (5,0) or (7,1) are ignored.
                    Case "オプション"
                        If (e.Column = 0) AndAlso (6 <= e.Row) AndAlso (e.Row <= 9) Then
                            Str = MdSprChange.SprFormatOption(SprInput, e.Row)
                            If Str.Length <> 0 Then
                                MessageBox.Show(Str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If

                End Select

            End With
        Catch ex As Exception
            ' Any exception inside the handler is reported with its message and stack trace, and
            ' the edited value stays in the cell.
            MessageBox.Show("aa予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' e.Row and e.Column give the cell being left, while e.NewRow and e.NewColumn give the cell
    ''' being entered. Both pairs are used below.
    ''' </summary>
    Private Sub SprInput_LeaveCell(ByVal sender As Object, ByVal e As LeaveCellEventArgs) Handles SprInput.LeaveCell
        Try
            ' ActiveSheetIndex is -1 when no sheet is active, so the status update is skipped in
            ' that case.
            If SprInput.ActiveSheetIndex <> -1 Then
                ' Shows the total row count and the 1-based destination row. For example, 50 rows
                ' with NewRow = 4 displays "50 / 5".
                StaLabel.Text = SprInput.ActiveSheet.Rows.Count.ToString & " / " & (e.NewRow + 1).ToString
                ' Contents receives the spreadsheet, Content, the active sheet name and the
                ' destination cell, so it tracks the cell being entered rather than the one being
                ' left.
                Call Contents(SprInput, Content, SprInput.ActiveSheet.SheetName, e.NewRow, e.NewColumn)
            End If

            With SprInput.ActiveSheet
                If .SheetName = "動解析" Then
                    ' On leaving an empty "シート名" cell, the column to its right (the load name) is
                    ' reset to plain text and cleared. This keeps a load-name value or cell type
                    ' from an earlier sheet name from staying on the row.
                    If .ColumnHeader.Cells(0, e.Column).Text = "シート名" AndAlso _
                        .Cells(e.Row, e.Column).Text.Length = 0 Then
                        Dim typeST As New FarPoint.Win.Spread.CellType.TextCellType
                        .Cells(e.Row, e.Column + 1).CellType = typeST
                        .Cells(e.Row, e.Column + 1).Text = ""
                    End If
                    ' This check looks at the column being entered and assumes its sheet-name
                    ' column sits directly to the left, at NewColumn - 1.
                    If .ColumnHeader.Cells(0, e.NewColumn).Text = "荷重名" Then
                        If Main.FileTable <> "" Then
                            ' This applies only to Excel tables. For text tables, the Change
                            ' handler has already made column 7 plain text.
                            If System.IO.Path.GetExtension(Main.FileTable).ToUpper = ".XLS" Or System.IO.Path.GetExtension(Main.FileTable).ToUpper = ".XLSX" Then
                                Dim str As String = ""
                                ' If the sheet name to the left is blank, the load-name cell is
                                ' made plain text and emptied before the user edits it.
                                If .Cells(e.NewRow, e.NewColumn - 1).Text.Trim.Length = 0 Then
                                    Dim typeST As New FarPoint.Win.Spread.CellType.TextCellType
                                    .Cells(e.NewRow, e.NewColumn).CellType = typeST
                                    .Cells(e.NewRow, e.NewColumn).Text = ""
                                Else
                                    ' Otherwise CbxCondNameSet, the routine the Change handler
                                    ' also calls, runs on entering the cell with the trimmed sheet
                                    ' name from the left neighbour and the new row. Any non-empty
                                    ' result is shown as an error.
                                    str = CbxCondNameSet(SprInput, .Cells(e.NewRow, e.NewColumn - 1).Text.Trim, e.NewRow)
                                    If str.Length <> 0 Then
                                        MessageBox.Show(str, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            ' Errors from the status update, Contents or the cell-type changes are caught here and
            ' reported; the move to the new cell itself is not cancelled.
            MessageBox.Show("予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

End Class
