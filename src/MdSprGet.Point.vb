Partial Module MdSprGet
    ''' <summary>
    ''' Returns an empty string when every row is read, or the first error message found. Stored
    ''' points count from 1 in MdMain.Po, after any points already counted in MdMain.num.Point.
    ''' </summary>
    Public Function SprGetPoint(ByVal SprObj As Object) As String

        ' num.Point and InIdx are not reset here, so IDs stored by earlier reads count for the
        ' duplicate check, and new points are appended after them.
        Try

            Dim RowIdx As Integer
            Dim ColIdx As Integer
            ' TmpIdx is reused for each integer cell: the ID, both coordinate-system numbers and
            ' the degree-of-freedom code.
            Dim TmpIdx As Integer
            Dim TmpVal As Double
            Dim CheckFlg As Boolean

            ' ErrMsg holds only the result of CellCheckComp; other errors go straight into the
            ' return value.
            Dim ErrMsg As String

            ErrMsg = ""

            With SprObj
                'SetActive
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "ポイント")

                Dim sprActSheet As Object

                sprActSheet = .ActiveSheet
                For RowIdx = 0 To sprActSheet.RowCount - 1

                    CheckFlg = False
                    ' Column 0 is not looked at, so a row with text only there still counts as
                    ' empty.
                    For ColIdx = 1 To sprActSheet.ColumnCount - 1
                        ' Because of Trim, a cell holding only spaces does not make the row count
                        ' as filled.
                        If sprActSheet.Cells(RowIdx, ColIdx).Text.Trim.Length <> 0 Then
                            CheckFlg = True
                            Exit For
                        End If
                    Next

                    ' The first empty row ends the read, and any rows below it are ignored.
                    If Not CheckFlg Then
                        Exit For
                    End If

                    'IDの確認
                    If MdMain.num.Point = 0 Then
                        ' The first point has no previous row to copy blanks from, so columns 1 to
                        ' 4 must be filled. These are checked by position, not by header.
                        For ColIdx = 1 To 4
                            ' This check uses the untrimmed length, so a cell of spaces passes
                            ' here and is then judged by the parsing below.
                            If sprActSheet.Cells(RowIdx, ColIdx).Text.Length = 0 Then
                                ' The sheet is scrolled to the offending cell before the message
                                ' is returned, and num.Point has not yet been raised for this row.
                                SprTopLeftActive(SprObj, RowIdx, ColIdx)

                                SprGetPoint = "最初の行の" & sprActSheet.ColumnHeader.Cells(0, ColIdx).Text & "は必ず入力して下さい。"
                                Exit Function
                            End If
                        Next
                    End If

                    ' The count is raised before the cells are read, so
                    ' MdMain.Po(MdMain.num.Point) is the current row throughout the loop.
                    MdMain.num.Point += 1

                    For ColIdx = 1 To sprActSheet.ColumnCount - 1

                        'ID
                        If sprActSheet.ColumnHeader.Cells(0, ColIdx).Text = "ID" AndAlso sprActSheet.Cells(RowIdx, ColIdx).Text.Length = 0 Then
                            ' A blank ID is rejected on every row, so unlike the other columns it
                            ' is never copied from the row above. From here on a failing row is
                            ' already counted in num.Point.
                            SprTopLeftActive(SprObj, RowIdx, ColIdx)

                            SprGetPoint = sprActSheet.ColumnHeader.Cells(0, ColIdx).Text & "は必ず入力して下さい。"
                            Exit Function
                        End If

                        If sprActSheet.Cells(RowIdx, ColIdx).Text.Length <> 0 Then

                            ' Cells are matched by header text, so column order does not matter
                            ' and columns with other headers are skipped.
                            Select Case sprActSheet.ColumnHeader.Cells(0, ColIdx).Text
                                'Idの重複チェック
                                Case "ID"
                                    ' The checks run in this order so that TmpIdx is known to be
                                    ' between 1 and MAX_INDEX before InIdx is indexed with it. For
                                    ' example, "0" gets the 1以上 message and "2.5" fails
                                    ' Integer.TryParse and gets the 整数 message.
                                    If Integer.TryParse(sprActSheet.Cells(RowIdx, ColIdx).Text, TmpIdx) = False Then
                                        SprTopLeftActive(SprObj, RowIdx, ColIdx)

                                        SprGetPoint = sprActSheet.ColumnHeader.Cells(0, ColIdx).Text & "には整数を入力して下さい。"
                                        Exit Function
                                    ElseIf TmpIdx <= 0 Then
                                        SprTopLeftActive(SprObj, RowIdx, ColIdx)

                                        SprGetPoint = sprActSheet.ColumnHeader.Cells(0, ColIdx).Text & "には1以上を入力して下さい。"
                                        Exit Function
                                    ElseIf TmpIdx > MAX_INDEX Then
                                        SprTopLeftActive(SprObj, RowIdx, ColIdx)

                                        SprGetPoint = "ポイントIDが最大値を超えています。IDの最大値は" & MAX_INDEX & "です。"
                                        Exit Function
                                    ElseIf MdMain.InIdx(TmpIdx).Po <> 0 Then
                                        SprTopLeftActive(SprObj, RowIdx, ColIdx)

                                        SprGetPoint = "ポイントIDが重複しています。同じIDは使用しないで下さい。"
                                        Exit Function
                                    End If

                                    ' The ID is stored only after all four checks pass, so a
                                    ' rejected ID leaves InIdx unchanged.
                                    MdMain.Po(MdMain.num.Point).id = TmpIdx

                                    ' This maps the ID back to the point's index. Index 0 means
                                    ' "unused", which is why points count from 1.
                                    MdMain.InIdx(TmpIdx).Po = MdMain.num.Point

                                'X,Y,Z
                                Case "X", "Y", "Z"

                                    ' Double.TryParse uses the current culture, so a value such as
                                    ' "1.5E3" is accepted as 1500. A value that fails stops the
                                    ' whole read.
                                    If Double.TryParse(sprActSheet.Cells(RowIdx, ColIdx).Text, TmpVal) = False Then
                                        SprTopLeftActive(SprObj, RowIdx, ColIdx)

                                        SprGetPoint = sprActSheet.ColumnHeader.Cells(0, ColIdx).Text & "には実数を入力して下さい。"
                                        Exit Function
                                    Else
                                        Select Case sprActSheet.ColumnHeader.Cells(0, ColIdx).Text
                                            Case "X"
                                                MdMain.Po(MdMain.num.Point).x = TmpVal
                                            Case "Y"
                                                MdMain.Po(MdMain.num.Point).y = TmpVal
                                            Case "Z"
                                                MdMain.Po(MdMain.num.Point).z = TmpVal
                                        End Select
                                    End If

                                Case "入力座標系", "拘束座標系", "自由度"

                                    ' Zero is allowed for these three codes, unlike the ID, which
                                    ' must be 1 or more.
                                    If Integer.TryParse(sprActSheet.Cells(RowIdx, ColIdx).Text, TmpIdx) = False Then
                                        SprTopLeftActive(SprObj, RowIdx, ColIdx)

                                        SprGetPoint = sprActSheet.ColumnHeader.Cells(0, ColIdx).Text & "には整数を入力して下さい。"
                                        Exit Function
                                    ElseIf TmpIdx < 0 Then
                                        SprTopLeftActive(SprObj, RowIdx, ColIdx)

                                        SprGetPoint = sprActSheet.ColumnHeader.Cells(0, ColIdx).Text & "には0以上を入力して下さい。"
                                        Exit Function
                                    Else
                                        Select Case sprActSheet.ColumnHeader.Cells(0, ColIdx).Text
                                            Case "入力座標系"
                                                MdMain.Po(MdMain.num.Point).cp = TmpIdx
                                            Case "拘束座標系"
                                                MdMain.Po(MdMain.num.Point).cd = TmpIdx
                                            Case "自由度"
                                                '"123456"以外が入力されている場合
                                                ErrMsg = CellCheckComp(SprObj, RowIdx, ColIdx, TmpIdx)
                                                ' An empty string from CellCheckComp means the code
                                                ' passed. Otherwise its message is returned
                                                ' unchanged, and SprTopLeftActive is not called
                                                ' here.
                                                If ErrMsg.Length <> 0 Then
                                                    SprGetPoint = ErrMsg
                                                    Exit Function
                                                End If

                                                ' ps is set only after CellCheckComp accepts the
                                                ' value, so a rejected code is never stored.
                                                MdMain.Po(MdMain.num.Point).ps = TmpIdx
                                        End Select
                                    End If

                            End Select

                        ElseIf MdMain.num.Point <> 1 Then

                            '空欄の場合は前の行の値を使用
                            Select Case sprActSheet.ColumnHeader.Cells(0, ColIdx).Text
                                ' These copies start from the second point. The first point has no
                                ' row above, and its blank optional columns keep whatever Po
                                ' already held. For example, if point 2 gives X = 5 and leaves Y
                                ' blank, its y becomes point 1's y.
                                Case "X"
                                    MdMain.Po(MdMain.num.Point).x = MdMain.Po(MdMain.num.Point - 1).x
                                Case "Y"
                                    MdMain.Po(MdMain.num.Point).y = MdMain.Po(MdMain.num.Point - 1).y
                                Case "Z"
                                    MdMain.Po(MdMain.num.Point).z = MdMain.Po(MdMain.num.Point - 1).z
                                Case "入力座標系"
                                    MdMain.Po(MdMain.num.Point).cp = MdMain.Po(MdMain.num.Point - 1).cp
                                Case "拘束座標系"
                                    MdMain.Po(MdMain.num.Point).cd = MdMain.Po(MdMain.num.Point - 1).cd
                                Case "自由度"
                                    MdMain.Po(MdMain.num.Point).ps = MdMain.Po(MdMain.num.Point - 1).ps
                            End Select

                        End If

                    Next


                Next

                ' Only the local reference to the sheet is dropped here. The active sheet index
                ' stays on ｢ポイント｣ after the function returns.
                sprActSheet = Nothing
            End With

            ' This is reached only when every row up to the first empty one was stored without a
            ' validation message.
            SprGetPoint = ""

        Catch ex As Exception
            ' Any exception ends the read and is returned as a message with its stack trace
            ' instead of being thrown.
            SprGetPoint = "｢ポイント｣シートの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
End Module
