' Reads the plate property table (or, for a 2-D model, the axisymmetric one) from the spreadsheet
' into the shell records Sh, counting them in num.Shell and indexing each PID through InIdx. Rows
' are read top to bottom until the first row with no data outside the title column. Each row is
' checked cell by cell; at the first bad cell, SprTopLeftActive marks it and a message is
' returned. Blank cells after the first record inherit the previous record's value. MID values are
' matched against the material records Ma counted in num.Material, so those must already be
' filled.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model

Partial Module MdSprGet
    '********************************************************************************
    '　【関数名】SprGetPShell
    '　【機能】「板プロパティ」シートの読込み
    '　【戻り値】エラーメッセージ
    '********************************************************************************
    Public Function SprGetPShell(ByVal SprObj As Object) As String

        ' Holds the result: empty on success, or the unexpected-error text set by the handler.
        Dim Buf As String

        Try

            ' ItemNo and RtnVal are TryParse targets reused for every cell; each is read only
            ' right after the current cell has parsed.
            Dim ItemNo As Integer
            Dim RtnVal As Double

            With SprObj
                ' Dimension 2 selects the axisymmetric sheet and 3 the plate sheet; for any other
                ' value the active sheet is left unchanged and read as it is.
                If (Main.Dimension = 2) Then
                    .ActiveSheetIndex = GetSheetIndex(SprObj, "軸対称プロパティ")
                ElseIf (Main.Dimension = 3) Then
                    .ActiveSheetIndex = GetSheetIndex(SprObj, "板プロパティ")
                End If
                With .ActiveSheet

                    For i As Integer = 0 To (.RowCount - 1)

                        ' Set to True when the row holds at least one non-blank cell outside the
                        ' title column, meaning the row carries data.
                        Dim TitleFlg As Boolean = False

                        '空行状態確認
                        For j As Integer = 1 To (.ColumnCount - 1)
                            ' Column 0 and the title column are skipped and text is trimmed, so a
                            ' row holding only a title or only spaces counts as blank.
                            If .ColumnHeader.Cells(0, j).Text <> "タイトル" Then
                                If .Cells(i, j).Text.Trim.Length <> 0 Then
                                    TitleFlg = True
                                    Exit For
                                End If
                            End If
                        Next

                        ' The first blank row ends the table and rows below it are never read. For
                        ' example, data in rows 0, 1 and 3 yields only two records.
                        If TitleFlg = False Then Exit For

                        '一度左上を起点にしてつないである条件をチェック
                        '結合セルの対処
                        If num.Shell = 0 Then
                            ' Before the first record is counted, every visible column except the
                            ' title, column 0 included, must hold text. This matters because later
                            ' rows copy missing values from this record. The check uses the
                            ' untrimmed length.
                            For j As Integer = 0 To (.ColumnCount - 1)
                                If .Columns(j).visible Then
                                    If .ColumnHeader.Cells(0, j).Text <> "タイトル" Then
                                        If .Cells(i, j).Text.Length = 0 Then
                                            '左上を起点にして認識した行列の値をセット
                                            Call SprTopLeftActive(SprObj, i, j)
                                            Return "最初の行の" & .ColumnHeader.Cells(0, j).Text & "は必ず入力して下さい。"
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        '要素数カウント
                        num.Shell += 1

                        ' Columns from 1 on are identified by their header text, so only the
                        ' header decides how a cell is handled, not its position.
                        For j As Integer = 1 To (.ColumnCount - 1)
                            ' PID is required on every row, whereas other blank cells may be
                            ' inherited from the previous record.
                            If .ColumnHeader.Cells(0, j).Text = "PID" Then
                                If .Cells(i, j).Text.Length = 0 Then
                                    '左上を起点にして認識した行列の値をセット
                                    Call SprTopLeftActive(SprObj, i, j)
                                    Return .ColumnHeader.Cells(0, j).Text & "は必ず入力して下さい。"
                                End If
                            End If

                            If .Cells(i, j).Text.Length <> 0 Then
                                If .ColumnHeader.Cells(0, j).Text = "PID" _
                                                Or .ColumnHeader.Cells(0, j).Text = "MID" Then
                                    '整数値チェック
                                    If Integer.TryParse(.Cells(i, j).Text, ItemNo) = False Then
                                        '左上を起点にして認識した行列の値をセット
                                        Call SprTopLeftActive(SprObj, i, j)
                                        Return .ColumnHeader.Cells(0, j).Text & "には整数を入力して下さい。"
                                    Else
                                        ' Zero and negatives fail here, so from this point ItemNo
                                        ' is at least 1 for both PID and MID.
                                        If ItemNo <= 0 Then
                                            '左上を起点にして認識した行列の値をセット
                                            Call SprTopLeftActive(SprObj, i, j)
                                            Return .ColumnHeader.Cells(0, j).Text & "には1以上を入力して下さい。"
                                        End If
                                    End If

                                    Select Case .ColumnHeader.Cells(0, j).Text
                                        Case "PID"
                                            If ItemNo <> 0 Then
                                                ' InIdx maps a PID to its record number in Sh; a
                                                ' non-zero entry means that PID is already assigned
                                                ' to a record.
                                                If InIdx(ItemNo).Sh <> 0 Then
                                                    '左上を起点にして認識した行列の値をセット
                                                    Call SprTopLeftActive(SprObj, i, j)
                                                    Return "板プロパティのIDが重複しています。同じPIDは使用しないで下さい。"
                                                End If
                                            End If
                                            ' Record numbers start at 1 because num.Shell is
                                            ' incremented before anything is stored. For example,
                                            ' the first data row fills Sh(1) and sets
                                            ' InIdx(PID).Sh to 1.
                                            Sh(num.Shell).id = ItemNo
                                            InIdx(ItemNo).Sh = num.Shell

                                        Case "MID"
                                            ' The error is raised after the last material is
                                            ' compared without a match, or when no material is
                                            ' registered.
                                            If num.Material = 0 Then
                                                Call SprTopLeftActive(SprObj, i, j)
                                                Return "板プロパティのMIDが｢マテリアル｣シートに入力されていません。"
                                            End If
                                            ' Linear search over Ma(1) to Ma(num.Material); a
                                            ' match exits before the last-element test. For
                                            ' example, MID 7 against ids 3 and 7 exits at m = 2.
                                            For m As Integer = 1 To num.Material
                                                If ItemNo = Ma(m).id Then
                                                    Exit For
                                                End If
                                                If m = num.Material Then
                                                    '左上を起点にして認識した行列の値をセット
                                                    Call SprTopLeftActive(SprObj, i, j)
                                                    Return "板プロパティのMIDが｢マテリアル｣シートに入力されていません。"
                                                End If
                                            Next
                                            ' Reached only when the search found a material with
                                            ' this ID.
                                            Sh(num.Shell).mid = ItemNo
                                    End Select

                                ElseIf .ColumnHeader.Cells(0, j).Text = "タイトル" Then
                                    ' The title is stored trimmed and is not otherwise checked.
                                    Sh(num.Shell).Title = .Cells(i, j).Text.trim

                                ElseIf .ColumnHeader.Cells(0, j).Text = "板厚" Then
                                    '実数値チェック
                                    If Double.TryParse(.Cells(i, j).Text, RtnVal) = False Then
                                        '左上を起点にして認識した行列の値をセット
                                        Call SprTopLeftActive(SprObj, i, j)
                                        Return .ColumnHeader.Cells(0, j).Text & "には実数を入力して下さい。"
                                    Else
                                        ' Zero thickness is accepted; only negative values are
                                        ' refused.
                                        If RtnVal < 0 Then
                                            '左上を起点にして認識した行列の値をセット
                                            Call SprTopLeftActive(SprObj, i, j)
                                            Return .ColumnHeader.Cells(0, j).Text & "には0以上を入力して下さい。"
                                        End If

                                        Sh(num.Shell).thic = RtnVal
                                    End If

                                ElseIf .ColumnHeader.Cells(0, j).Text = "要素タイプ" Then
                                    ' The raw cell value is kept as the element shape and is also
                                    ' mapped to a type code below.
                                    Sh(num.Shell).ElemShape = .Cells(i, j).value

                                    ' Values 2 and 4 map to 23 in 2-D and to 17 otherwise; 3 and 5
                                    ' map to 24 or 18. For example, 5 on a 3-D model gives 18. Any
                                    ' other value leaves ShellType unchanged.
                                    Select Case .Cells(i, j).value
                                        Case 2, 4
                                            If Main.Dimension = 2 Then
                                                Sh(num.Shell).ShellType = 23
                                            Else
                                                Sh(num.Shell).ShellType = 17
                                            End If
                                        Case 3, 5
                                            If Main.Dimension = 2 Then
                                                Sh(num.Shell).ShellType = 24
                                            Else
                                                Sh(num.Shell).ShellType = 18
                                            End If
                                    End Select

                                ElseIf .ColumnHeader.Cells(0, j).Text = "マップ" Then
                                    ' The map and mid-node cells are stored from their cell value
                                    ' without any range check.
                                    Sh(num.Shell).mappedlevel = .Cells(i, j).value

                                ElseIf .ColumnHeader.Cells(0, j).Text = "中間ノード" Then
                                    Sh(num.Shell).flagMidNode = .Cells(i, j).value

                                End If

                            ElseIf num.Shell <> 1 Then
                                ' From the second record on, a blank cell copies the previous
                                ' record's value. For example, if row 2 leaves the thickness
                                ' empty, Sh(2).thic takes Sh(1).thic. For record 1 nothing is
                                ' copied, so a blank hidden column keeps whatever Sh(1) already
                                ' holds.
                                Select Case .ColumnHeader.Cells(0, j).Text
                                    Case "MID"
                                        Sh(num.Shell).mid = Sh(num.Shell - 1).mid

                                    Case "タイトル"
                                        Sh(num.Shell).Title = Sh(num.Shell - 1).Title

                                    Case "板厚"
                                        Sh(num.Shell).thic = Sh(num.Shell - 1).thic

                                    Case "要素タイプ"
                                        ' Shape and type code are copied together so the inherited
                                        ' code stays consistent with the inherited shape.
                                        Sh(num.Shell).ElemShape = Sh(num.Shell - 1).ElemShape
                                        Sh(num.Shell).ShellType = Sh(num.Shell - 1).ShellType

                                    Case "マップ"
                                        Sh(num.Shell).mappedlevel = Sh(num.Shell - 1).mappedlevel

                                    Case "中間ノード"
                                        Sh(num.Shell).flagMidNode = Sh(num.Shell - 1).flagMidNode

                                End Select
                            End If
                        Next

                    Next
                End With
            End With

            ' Reached only after every row up to the first blank one has passed all checks.
            Buf = ""

        Catch ex As Exception
            ' Any exception is turned into a message naming the sheet, followed by the exception
            ' text and stack trace, instead of being rethrown.
            Buf = "｢板プロパティ｣シートの読込み中に予期しないエラーが発生しました。" & vbLf _
                    & ex.Message & vbLf & ex.StackTrace

        End Try

        ' Callers treat an empty string as success and any other text as the error to show.
        Return Buf

    End Function

End Module
