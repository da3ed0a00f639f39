' Fills and adjusts the FarPoint Spread sheets of a workbook. ChangeDimension reacts to an edit of
' the 次元 row on 解析セット: it renames the plate or axisymmetric property sheet, toggles its 板厚 column,
' and hides or shows the 3D-only sheets and rows. SprSetFile and SprSetMaterial each make a named
' sheet active, clear its data model, and write values from the shared Main record and the InIdx
' and Ma arrays. Option Strict Off lets the Object parameter SprObj be used late-bound. Sheets,
' rows and columns are found by their name or header text, and an empty return string means
' success.
Option Strict Off
Option Explicit On

Imports FarPoint.Win
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports FarPoint.Win.Spread.CellType

Partial Module MdSprSet
    '-----------------------------------------------------------------------
    '　機能：シートの表示【次元】…フォームでの操作があった場合表示に反映
    '　引数：
    '　戻値：
    '-----------------------------------------------------------------------
    Public Function ChangeDimension(ByRef SprObj As Object,
                           ByVal Row As Long, ByVal Col As Long) As String

        ' Starts as False and is set only for "2D" or "3D" text. For any other text, the row loop
        ' below still runs and applies the 2D settings.
        Dim flg3D As Boolean

        Try

            With SprObj.ActiveSheet
                If .SheetName = "解析セット" Then

                    ' 項目:次元
                    If .RowHeader.Cells(Row, 0).Text = "次元" Then

                        Select Case .Cells(Row, Col).Text
                            Case "2D"

                                flg3D = False

                                ' Renames only when the 板 sheet exists, so choosing 2D twice does
                                ' not fail. Later code addresses the sheet by its new name, so one
                                ' of the two names must exist.
                                If GetSheetIndex(SprObj, "板プロパティ") <> -1 Then
                                    SprObj.Sheets("板プロパティ").SheetName = "軸対称プロパティ"
                                End If

                                Dim blnColVisible As Boolean = False
                                With SprObj.Sheets("軸対称プロパティ")
                                    ' Hides the first column whose header in row 0 reads 板厚. Exit
                                    ' For stops the search at that first match.
                                    For K As Integer = 0 To .ColumnCount - 1
                                        If .ColumnHeader.Cells(0, K).Text = "板厚" Then
                                            .Columns(K).Visible = blnColVisible
                                            Exit For
                                        End If
                                    Next K
                                End With

                                ' These sheets are looked up by name, so a missing one raises an
                                ' exception that goes to the Catch block.
                                SprObj.Sheets("梁プロパティ").Visible = False
                                SprObj.Sheets("サポート").Visible = False
                                SprObj.Sheets("固有値解析").Visible = False
                                SprObj.Sheets("動解析").Visible = False

                            Case "3D"

                                flg3D = True

                                If GetSheetIndex(SprObj, "軸対称プロパティ") <> -1 Then
                                    SprObj.Sheets("軸対称プロパティ").SheetName = "板プロパティ"
                                End If

                                Dim blnColVisible As Boolean = True
                                With SprObj.Sheets("板プロパティ")
                                    For K As Integer = 0 To .ColumnCount - 1
                                        If .ColumnHeader.Cells(0, K).Text = "板厚" Then
                                            .Columns(K).Visible = blnColVisible
                                            Exit For
                                        End If
                                    Next K
                                End With

                                SprObj.Sheets("梁プロパティ").Visible = True
                                SprObj.Sheets("サポート").Visible = True
                                SprObj.Sheets("固有値解析").Visible = True
                                SprObj.Sheets("動解析").Visible = True

                        End Select

                        With SprObj.Sheets("解析セット")
                            For iRow As Integer = 0 To .RowCount - 1

                                ' 項目:解析タイプ
                                If .RowHeader.Cells(iRow, 0).Text = "解析タイプ" Then
                                    ' Every change of dimension resets 解析タイプ to 0 in column 0 of
                                    ' its row, not in Col. That cell can take focus only in 3D.
                                    .Cells(iRow, 0).Value = 0
                                    .Cells(iRow, 0).CanFocus = flg3D
                                End If

                                ' 項目:固有値解析(METHOD)
                                If .RowHeader.Cells(iRow, 0).Text = "固有値解析(METHOD)" Then
                                    ' The eigenvalue and dynamic analysis rows follow the same
                                    ' 3D-only visibility as their sheets above.
                                    .Rows(iRow).Visible = flg3D
                                End If

                                ' 項目:動解析(DLOAD)
                                If .RowHeader.Cells(iRow, 0).Text = "動解析(DLOAD)" Then
                                    .Rows(iRow).Visible = flg3D
                                End If

                            Next
                        End With
                    End If
                End If
            End With

            Return ""

        Catch ex As Exception
            ' The error is shown to the user here, and the function still returns "". To the
            ' caller, a failure therefore looks the same as a success.
            MessageBox.Show("予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace,
                            "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return ""
        End Try

    End Function

    '-----------------------------------------------------------------------
    '　機能：シートの表示【ファイル名】
    '　引数：
    '　戻値：
    '-----------------------------------------------------------------------
    Public Function SprSetFile(ByVal SprObj As Object) As String

        Try

            With SprObj
                ' Making the sheet active lets the ActiveSheet references that follow point at the
                ' ファイル名 sheet.
                .ActiveSheetIndex = GetSheetIndex(SprObj, "ファイル名")
                Dim dataModel As DefaultSheetDataModel = .ActiveSheet.Models.Data
                ' The whole sheet is cleared first, so values from an earlier call do not remain.
                dataModel.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)

                With Main

                    ' Rows 0 to 6 of column 0 each hold one file name from Main. This order must
                    ' match the sheet's row layout.
                    dataModel.SetValue(0, 0, .FilePath)         ' データファイル名
                    dataModel.SetValue(1, 0, .FileExport)       ' エクスポートファイル名
                    dataModel.SetValue(2, 0, .FileFemap)        ' 読込みファイル名
                    dataModel.SetValue(3, 0, .FileTable)        ' 設定パラメータファイル名
                    dataModel.SetValue(4, 0, .FileBarPropJis)   ' ＪＩＳ形鋼ファイル名
                    dataModel.SetValue(5, 0, .FileBarPropUser)  ' ユーザー断面ファイル名
                    dataModel.SetValue(6, 0, .FileCheck)        ' 確認モードデータファイル名

                End With

            End With

            Return ""

        Catch ex As Exception
            Return "｢ファイル名｣シートの表示中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    '-----------------------------------------------------------------------
    '　機能：シートの表示【マテリアル】
    '　引数：
    '　戻値：
    '-----------------------------------------------------------------------
    Public Function SprSetMaterial(ByVal SprObj As Object) As String

        ' Counts the rows written, separately from iRow. Starting at -1 makes the first increment
        ' land on row 0.
        Dim Row As Integer = -1
        ' wIdx keeps the Ma index of the previously written row, so repeated values can be left
        ' blank.
        Dim Idx, wIdx As Integer

        Try

            With SprObj

                .ActiveSheetIndex = GetSheetIndex(SprObj, "マテリアル")
                Dim dataModel As DefaultSheetDataModel = .ActiveSheet.Models.Data
                dataModel.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)

                ' Entries whose Ma index is 0 are skipped, so the sheet rows are packed together.
                ' For example, if InIdx(1).Ma=3, InIdx(2).Ma=0 and InIdx(3).Ma=5, then rows 0 and
                ' 1 show Ma(3) and Ma(5).
                For iRow As Integer = 1 To MAX_INDEX
                    If InIdx(iRow).Ma = 0 Then Continue For
                    Idx = InIdx(iRow).Ma
                    With Ma(Idx)

                        Row += 1

                        ' The id is written in column 1 of every row. Column 0 is left empty.
                        dataModel.SetValue(Row, 1, .id)

                        ' Unless vFlag.Material is set, a value equal to the one in the previous
                        ' written row is left blank, and row 0 is always filled. For example, if
                        ' Ma(3).Title and Ma(5).Title are both "A", row 1 column 2 stays empty.
                        If vFlag.Material OrElse Row = 0 OrElse .Title <> Ma(wIdx).Title Then
                            dataModel.SetValue(Row, 2, .Title)          'タイトル
                        End If
                        If vFlag.Material OrElse Row = 0 OrElse .Ex <> Ma(wIdx).Ex Then
                            dataModel.SetValue(Row, 3, .Ex)             'ヤング率(N/m2)
                        End If
                        If vFlag.Material OrElse Row = 0 OrElse .Gx <> Ma(wIdx).Gx Then
                            dataModel.SetValue(Row, 4, .Gx)             'せん断定数(N/m2)
                        End If
                        If vFlag.Material OrElse Row = 0 OrElse .Nuxy <> Ma(wIdx).Nuxy Then
                            dataModel.SetValue(Row, 5, .Nuxy)           'ポアソン比
                        End If
                        If vFlag.Material OrElse Row = 0 OrElse .den <> Ma(wIdx).den Then
                            dataModel.SetValue(Row, 6, .den)            '質量密度(kg/m3)
                        End If

                        ' Stores this entry so the next row compares against it, even where this
                        ' row's cells were left blank.
                        wIdx = Idx

                    End With
                Next

            End With

            Return ""

        Catch ex As Exception
            ' Unlike ChangeDimension, this function shows nothing itself and returns the message
            ' text to the caller.
            Return "｢マテリアル｣シートの表示中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
