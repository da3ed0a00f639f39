' Reads the rows of the "サポート" sheet into the Vs records and the InIdx lookup, checking each value
' as it goes. Rows are read from the top until the first blank one. On the first bad cell, the
' code makes that cell active and returns an error message. An empty string means every row was
' read.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports GrapeCity.Spreadsheet

Module MdSprGet
    ''' <summary>
    ''' num.Support must be zero on entry, because it decides which row counts as the first row and
    ''' where each row is stored. On an early return, the rows already read stay in Vs and
    ''' num.Support.
    ''' </summary>
    Public Function SprGetSupport(ByVal SprObj As Object) As String
        Try
            Dim errstr As String
            Dim row, col, strint As Integer

            errstr = ""

            With SprObj
                ' Sheet choice goes by name, so the code does not depend on the sheet's position.
                .ActiveSheetIndex = GetSheetIndex(SprObj, "サポート")

                With .ActiveSheet

                    For row = 0 To .RowCount - 1
                        ' A row counts as blank only if every column from 1 on is empty or
                        ' whitespace. Column 0 is never read.
                        Dim flag As Boolean = False
                        For col = 1 To .ColumnCount - 1
                            If .Cells(row, col).Text.Trim.Length <> 0 Then
                                flag = True
                                Exit For
                            End If
                        Next col

                        ' The first blank row ends the input, and any rows below it are ignored.
                        If flag = False Then Exit For

                        ' Only the first data row must fill every column. Later rows may leave
                        ' cells empty, apart from the "仮想支持節点" column.
                        If num.Support = 0 Then
                            For col = 1 To .ColumnCount - 1
                                If .Cells(row, col).Text.Length = 0 Then
                                    SprTopLeftActive(SprObj, row, col)
                                    SprGetSupport = "最初の行の" & .ColumnHeader.Cells(0, col).Text & "は必ず入力して下さい。"
                                    Exit Function
                                End If
                            Next col
                        End If

                        ' The counter is raised before the cells are parsed, so records are
                        ' 1-based. The first data row goes to Vs(1).
                        num.Support += 1

                        For col = 1 To .ColumnCount - 1

                            ' This column is required on every row, even where other columns may
                            ' be blank.
                            If .ColumnHeader.Cells(0, col).Text = "仮想支持節点" Then
                                If .Cells(row, col).Text.Length = 0 Then
                                    SprTopLeftActive(SprObj, row, col)
                                    SprGetSupport = .ColumnHeader.Cells(0, col).Text & "は必ず入力して下さい。"
                                    Exit Function
                                End If
                            End If

                            ' Columns whose header matches neither case are ignored.
                            If .Cells(row, col).Text.Length <> 0 Then

                                Select Case .ColumnHeader.Cells(0, col).Text
                                    Case "仮想支持節点"
                                        If Integer.TryParse(.Cells(row, col).Text, strint) = False Then
                                            SprTopLeftActive(SprObj, row, col)
                                            SprGetSupport = .ColumnHeader.Cells(0, col).Text & "には整数を入力して下さい。"
                                            Exit Function
                                        End If
                                        If strint <= 0 Then
                                            SprTopLeftActive(SprObj, row, col)
                                            SprGetSupport = .ColumnHeader.Cells(0, col).Text & "には1以上を入力して下さい。"
                                            Exit Function
                                        End If
                                        ' Example: a first row holding 5 sets InIdx(5).Vs = 1 and
                                        ' Vs(1).id = 5. If the same number appears again, InIdx
                                        ' points to the later row.
                                        InIdx(strint).Vs = num.Support '入力されている仮想支持節点の順番を記録
                                        Vs(num.Support).id = strint
                                    Case "自由度"
                                        If Integer.TryParse(.Cells(row, col).Text, strint) = False Then
                                            SprTopLeftActive(SprObj, row, col)
                                            SprGetSupport = .ColumnHeader.Cells(0, col).Text & "には整数を入力して下さい。"
                                            Exit Function
                                        End If
                                        If strint < 0 Then
                                            SprTopLeftActive(SprObj, row, col)
                                            SprGetSupport = .ColumnHeader.Cells(0, col).Text & "には0以上を入力して下さい。"
                                            Exit Function
                                        End If
                                        ' CellCheckComp returns an empty string when the value is
                                        ' accepted. Any other text is passed back unchanged as the
                                        ' error.
                                        errstr = CellCheckComp(SprObj, row, col, strint)
                                        If errstr.Length <> 0 Then
                                            SprGetSupport = errstr
                                            Exit Function
                                        End If
                                        Vs(num.Support).comp = strint
                                End Select

                            End If

                        Next col

                    Next row

                End With
            End With

            SprGetSupport = ""

        Catch ex As Exception
            ' Unexpected failures are turned into a returned message with the exception text and
            ' stack trace, so callers handle every outcome as a string.
            SprGetSupport = "｢サポート｣シートの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
