' Reads the line sheet of a spreadsheet into the shared geometry array Gm, one entry per row, and
' stops at the first fully blank row. It returns an empty string on success, or a Japanese error
' message for the first invalid cell found. Each row advances the shared counter num.Geometry and
' fills that slot by matching each cell's column header. IDs are registered in InIdx so that no
' other geometry can reuse them, and a non-zero PID must already be present in InIdx as a beam
' property, so beam properties have to be loaded first. Blank input cells are copied from the
' latest earlier row whose type carries that field, so rows must be read top to bottom.
Partial Module MdSprGet

    ''' <summary>
    ''' ｢ライン｣シート読込み
    ''' </summary>
    Public Function SprGetLine(ByVal SprObj As Object) As String

        ' One Try wraps the whole read, so any runtime exception comes back as a message string
        ' rather than being thrown to the caller.
        Try
            Dim intDat As Integer
            Dim dblDat As Double
            ' Each Save_ variable holds the Gm index of the latest row in this call whose type
            ' uses that field. While it is still 0, a blank cell in that column is reported as a
            ' required-input error.
            Dim Save_Pid As Integer = 0
            Dim Save_Cur1 As Integer = 0
            Dim Save_Cur2 As Integer = 0
            Dim Save_Pnt1 As Integer = 0
            Dim Save_Pnt2 As Integer = 0
            Dim Save_Leng As Integer = 0
            Dim Save_Ang As Integer = 0
            Dim Save_Coord As Integer = 0
            Dim Save_Coord2 As Integer = 0
            Dim stName As String
            Dim Col As Integer
            Dim RowCnt As Integer

            ' The sheet is selected by its name, so the work below runs on the ライン sheet whatever
            ' sheet was active before.
            SprObj.ActiveSheetIndex = GetSheetIndex(SprObj, "ライン")

            With SprObj.ActiveSheet
                ' Rows are read in order, and Gm slots are filled in that same order.
                For Row As Integer = 0 To .RowCount - 1
                    Dim RowBreak As Boolean = False
                    ' The arrays are declared inside the row loop, so each row gets its own
                    ' three-element array, indices 0 to 2, and storing one in Gm leaves it
                    ' untouched by later rows.
                    Dim ArrCoord1(2) As Double
                    Dim ArrCoord2(2) As Double
                    For Col = 0 To .ColumnCount - 1
                        ' Trim makes a cell holding only spaces count as empty, so a row of spaces
                        ' ends the read like a truly blank row.
                        If .Cells(Row, Col).Text.Trim.Length <> 0 Then
                            RowBreak = True
                            Exit For
                        End If
                    Next Col

                    ' The first blank row ends the sheet, and any rows below it are never read.
                    If RowBreak = False Then Exit For

                    ' num.Geometry is not reset here, so this row's slot continues from whatever
                    ' count the caller left. It is raised before any cell is read, so
                    ' Gm(num.Geometry) is always the current row.
                    num.Geometry += 1
                    RowCnt += 1
                    For Col = 0 To .ColumnCount - 1
                        ' Filled cells that can take focus (and the ID cell) are read from the sheet.
                        ' Blank cells that can take focus go to the ElseIf branch and take their value
                        ' from an earlier row. Cells that cannot take focus are skipped.
                        If .cells(Row, Col).CanFocus AndAlso (.Cells(Row, Col).Text.Length <> 0 OrElse .ColumnHeader.Cells(0, Col).Text = "ID") Then
                            ' The ID column is let through the condition above even when blank, so
                            ' the missing ID is caught here instead of being copied from an
                            ' earlier row.
                            If .ColumnHeader.Cells(0, Col).Text = "ID" Then
                                '※ID
                                If .Cells(Row, Col).Text.Length = 0 Then
                                    Call SprTopLeftActive(SprObj, Row, Col)
                                    SprGetLine = .ColumnHeader.Cells(0, Col).Text & "は必ず入力して下さい。"
                                    Exit Function
                                End If
                            End If
                            If .Cells(Row, Col).Text.Length <> 0 Then
                                ' Cells are matched by header text, so most columns can sit
                                ' anywhere. The coordinate columns are the exception, because
                                ' their array index is taken from the column position.
                                Select Case .ColumnHeader.Cells(0, Col).Text
                                    Case "TYPE"
                                        Gm(num.Geometry).Type = .Cells(Row, Col).Text
                                        ' The cell text is kept in Type, while the cell's Value is
                                        ' the numeric code in iType that later decides which Save_
                                        ' trackers this row updates.
                                        Gm(num.Geometry).iType = .Cells(Row, Col).Value
                                    Case "ID"
                                        If Integer.TryParse(.Cells(Row, Col).Text, intDat) = False Then
                                            Call SprTopLeftActive(SprObj, Row, Col)
                                            SprGetLine = .ColumnHeader.Cells(0, Col).Text & "には整数を入力して下さい。"
                                            Exit Function
                                        End If
                                        ' The ID must lie between 1 and MAX_INDEX, because it is
                                        ' used directly as an index into InIdx.
                                        If intDat <= 0 Then
                                            Call SprTopLeftActive(SprObj, Row, Col)
                                            SprGetLine = .ColumnHeader.Cells(0, Col).Text & Str(Row) & "には1以上を入力して下さい。"
                                            Exit Function
                                        End If
                                        If intDat > MAX_INDEX Then
                                            Call SprTopLeftActive(SprObj, Row, Col)
                                            SprGetLine = "ラインIDが最大値を超えています。IDの最大値は" & MAX_INDEX & "です。"
                                            Exit Function
                                        End If
                                        ' A non-zero InIdx(id).Gm means another geometry row
                                        ' already claimed this ID. That includes rows loaded
                                        ' before this call, since InIdx is not cleared here.
                                        If InIdx(intDat).Gm <> 0 Then
                                            Call SprTopLeftActive(SprObj, Row, Col)
                                            SprGetLine = "ラインIDが他のジオメトリIDと重複しています。" & "同じIDは使用しないで下さい。"
                                            Exit Function
                                        End If
                                        Gm(num.Geometry).id = intDat
                                        ' Registering the ID points InIdx back at this row's Gm
                                        ' slot, which lets the check above reject later
                                        ' duplicates.
                                        InIdx(intDat).Gm = num.Geometry
                                    Case "PID"
                                        If Integer.TryParse(.Cells(Row, Col).Text, intDat) = False Then
                                            Call SprTopLeftActive(SprObj, Row, Col)
                                            SprGetLine = .ColumnHeader.Cells(0, Col).Text & "には整数を入力して下さい。"
                                            Exit Function
                                        End If
                                        If intDat < 0 Then
                                            Call SprTopLeftActive(SprObj, Row, Col)
                                            SprGetLine = .ColumnHeader.Cells(0, Col).Text & "には0以上を入力して下さい。"
                                            Exit Function
                                        End If
                                        ' A PID of 0 is accepted and skips the beam-property
                                        ' lookup. Any other value must already have a non-zero
                                        ' InIdx(...).Ba entry.
                                        If intDat <> 0 Then
                                            If InIdx(intDat).Ba = 0 Then
                                                Call SprTopLeftActive(SprObj, Row, Col)
                                                SprGetLine = "梁プロパティIDに" & intDat.ToString & "が入力されていません。"
                                                Exit Function
                                            End If
                                        End If
                                        Gm(num.Geometry).pid = intDat
                                    Case "カーブ1", "カーブ2", "ポイント1", "ポイント2", "分割数"
                                        '※カーブ1、2
                                        '※ポイント1、2、分割数
                                        If Integer.TryParse(.Cells(Row, Col).Text, intDat) = False Then
                                            Call SprTopLeftActive(SprObj, Row, Col)
                                            SprGetLine = .ColumnHeader.Cells(0, Col).Text & "には整数を入力して下さい。"
                                            Exit Function
                                        End If
                                        If intDat < 0 Then
                                            Call SprTopLeftActive(SprObj, Row, Col)
                                            SprGetLine = .ColumnHeader.Cells(0, Col).Text & "には0以上を入力して下さい。"
                                            Exit Function
                                        End If
                                        If .ColumnHeader.Cells(0, Col).Text = "ポイント1" Or .ColumnHeader.Cells(0, Col).Text = "ポイント2" Then
                                            '※点の有効性チェック
                                            stName = ""
                                            ' CellCheckPoint returns a non-empty message when the
                                            ' point is not valid. That message is passed back
                                            ' unchanged, and SprTopLeftActive is not called here.
                                            stName = CellCheckPoint(SprObj, Row, Col, intDat)
                                            If stName.Length <> 0 Then
                                                SprGetLine = stName
                                                Exit Function
                                            End If
                                        End If
                                        ' All five headers share the integer checks above, and
                                        ' only their destination field differs.
                                        Select Case .ColumnHeader.Cells(0, Col).Text
                                            Case "カーブ1"
                                                Gm(num.Geometry).t1 = intDat
                                            Case "カーブ2"
                                                Gm(num.Geometry).t2 = intDat
                                            Case "ポイント1"
                                                Gm(num.Geometry).p1 = intDat
                                            Case "ポイント2"
                                                Gm(num.Geometry).p2 = intDat
                                            Case "分割数"
                                                Gm(num.Geometry).dv = intDat
                                        End Select
                                    Case "長さ/距離", "角度", _
                                        "X座標1", "Y座標1", "Z座標1", _
                                        "X座標2", "Y座標2", "Z座標2", _
                                        "Y軸X", "Y軸Y", "Y軸Z"
                                        '※長さ/距離、角度
                                        '※X座標1、Y座標1、Z座標1
                                        If Double.TryParse(.Cells(Row, Col).Text, dblDat) = False Then
                                            Call SprTopLeftActive(SprObj, Row, Col)
                                            SprGetLine = .ColumnHeader.Cells(0, Col).Text & "には数値を入力して下さい。"
                                            Exit Function
                                        End If
                                        Select Case .ColumnHeader.Cells(0, Col).Text
                                            Case "長さ/距離"
                                                Gm(num.Geometry).Leng = dblDat
                                            Case "角度"
                                                Gm(num.Geometry).Ang = dblDat
                                            Case "X座標1", "Y座標1", "Z座標1"
                                                ' The first coordinate columns are expected at
                                                ' positions 9 to 11. For example, X座標1 in column 9
                                                ' gives index 0 and Z座標1 in column 11 gives index 2.
                                                ArrCoord1(Col - 9) = dblDat
                                            Case "X座標2", "Y座標2", "Z座標2"
                                                ' The second coordinate columns are expected at
                                                ' positions 12 to 14, so Y座標2 in column 13 lands in
                                                ' index 1.
                                                ArrCoord2(Col - 12) = dblDat
                                            Case "Y軸X"
                                                Gm(num.Geometry).x = dblDat
                                            Case "Y軸Y"
                                                Gm(num.Geometry).y = dblDat
                                            Case "Y軸Z"
                                                Gm(num.Geometry).z = dblDat
                                        End Select
                                End Select
                            End If
                        ' This branch handles blank cells that can take focus. Each one copies its
                        ' field from the Gm slot recorded in the matching Save_ variable, or
                        ' reports a required-input error if no earlier row supplied it.
                        ElseIf .cells(Row, Col).CanFocus Then
                            Select Case .ColumnHeader.Cells(0, Col).Text
                                Case "PID"
                                    If Save_Pid = 0 Then
                                        Call SprTopLeftActive(SprObj, Row, Col)
                                        SprGetLine = .ColumnHeader.Cells(0, Col).Text & "は必ず入力して下さい。"
                                        Exit Function
                                    Else
                                        ' Save_Pid is set after every row, so a blank PID always
                                        ' copies the PID of the row just above.
                                        Gm(num.Geometry).pid = Gm(Save_Pid).pid
                                    End If
                                Case "カーブ1"
                                    If Save_Cur1 = 0 Then
                                        Call SprTopLeftActive(SprObj, Row, Col)
                                        SprGetLine = .ColumnHeader.Cells(0, Col).Text & "は必ず入力して下さい。"
                                        Exit Function
                                    Else
                                        Gm(num.Geometry).t1 = Gm(Save_Cur1).t1
                                    End If
                                Case "カーブ2"
                                    If Save_Cur2 = 0 Then
                                        Call SprTopLeftActive(SprObj, Row, Col)
                                        SprGetLine = .ColumnHeader.Cells(0, Col).Text & "は必ず入力して下さい。"
                                        Exit Function
                                    Else
                                        Gm(num.Geometry).t2 = Gm(Save_Cur2).t2
                                    End If
                                Case "ポイント1"
                                    If Save_Pnt1 = 0 Then
                                        Call SprTopLeftActive(SprObj, Row, Col)
                                        SprGetLine = .ColumnHeader.Cells(0, Col).Text & "は必ず入力して下さい。"
                                        Exit Function
                                    Else
                                        Gm(num.Geometry).p1 = Gm(Save_Pnt1).p1
                                    End If
                                Case "ポイント2"
                                    If Save_Pnt2 = 0 Then
                                        Call SprTopLeftActive(SprObj, Row, Col)
                                        SprGetLine = .ColumnHeader.Cells(0, Col).Text & "は必ず入力して下さい。"
                                        Exit Function
                                    Else
                                        Gm(num.Geometry).p2 = Gm(Save_Pnt2).p2
                                    End If
                                Case "長さ/距離"
                                    If Save_Leng = 0 Then
                                        Call SprTopLeftActive(SprObj, Row, Col)
                                        SprGetLine = .ColumnHeader.Cells(0, Col).Text & "は必ず入力して下さい。"
                                        Exit Function
                                    Else
                                        Gm(num.Geometry).Leng = Gm(Save_Leng).Leng
                                    End If
                                Case "角度"
                                    If Save_Ang = 0 Then
                                        Call SprTopLeftActive(SprObj, Row, Col)
                                        SprGetLine = .ColumnHeader.Cells(0, Col).Text & "は必ず入力して下さい。"
                                        Exit Function
                                    Else
                                        Gm(num.Geometry).Ang = Gm(Save_Ang).Ang
                                    End If
                                Case "X座標1", "Y座標1", "Z座標1"
                                    If Save_Coord = 0 Then
                                        Call SprTopLeftActive(SprObj, Row, Col)
                                        SprGetLine = .ColumnHeader.Cells(0, Col).Text & "は必ず入力して下さい。"
                                        Exit Function
                                    Else
                                        ' A blank coordinate copies the same component from the
                                        ' latest row that stored c1, using the same column-minus-9
                                        ' index as the read above.
                                        ArrCoord1(Col - 9) = Gm(Save_Coord).c1(Col - 9)
                                    End If
                                Case "X座標2", "Y座標2", "Z座標2"
                                    If Save_Coord2 = 0 Then
                                        Call SprTopLeftActive(SprObj, Row, Col)
                                        SprGetLine = .ColumnHeader.Cells(0, Col).Text & "は必ず入力して下さい。"
                                        Exit Function
                                    Else
                                        ArrCoord2(Col - 12) = Gm(Save_Coord2).c2(Col - 12)
                                    End If
                                Case "分割数"
                                    ' 分割数 and the Y軸 components copy from the previous row through
                                    ' Save_Pid, whatever that row's type was, and these columns
                                    ' never raise a required-input error.
                                    Gm(num.Geometry).dv = Gm(Save_Pid).dv
                                Case "Y軸X"
                                    Gm(num.Geometry).x = Gm(Save_Pid).x
                                Case "Y軸Y"
                                    Gm(num.Geometry).y = Gm(Save_Pid).y
                                Case "Y軸Z"
                                    Gm(num.Geometry).z = Gm(Save_Pid).z
                            End Select
                        End If
                    Next Col
                    ' This check runs after the columns are processed, so it covers this row's
                    ' final PID whether it was typed in or copied from the row above.
                    intDat = Gm(num.Geometry).pid
                    If intDat <> 0 Then
                        If InIdx(intDat).Ba = 0 Then
                            ' The error cursor is sent to column 2 here, which is the fixed
                            ' position expected for the PID column.
                            Call SprTopLeftActive(SprObj, Row, 2)
                            SprGetLine = "PIDを確認して下さい。梁プロパティのPIDに" & intDat.ToString & "は入力されていません。"
                            Exit Function
                        End If
                    End If
                    Save_Pid = num.Geometry

                    ' These blocks record this row as the source for later blanks, according to
                    ' its type code. For example, a row with iType 6 updates Save_Pid, Save_Cur1,
                    ' Save_Pnt1 and Save_Pnt2, so a later blank カーブ1 copies t1 from that row.
                    Select Case Gm(num.Geometry).iType
                        Case 3, 5, 6, 7, 8, 9, 13, 15, 16, 17, 18
                            Save_Cur1 = num.Geometry
                    End Select

                    Select Case Gm(num.Geometry).iType
                        Case 8, 9, 18
                            Save_Cur2 = num.Geometry
                    End Select

                    Select Case Gm(num.Geometry).iType
                        ' Types 0 to 8 supply ポイント1, while only types 0, 6 and 7 also supply
                        ' ポイント2.
                        Case 0 To 8
                            Save_Pnt1 = num.Geometry
                    End Select

                    Select Case Gm(num.Geometry).iType
                        Case 0, 6, 7
                            Save_Pnt2 = num.Geometry
                    End Select

                    Select Case Gm(num.Geometry).iType
                        Case 10 To 18
                            Save_Coord = num.Geometry
                            ' c1 is stored only for types 10 to 18. For other types, any first
                            ' coordinates read on the row stay in the local array and are dropped.
                            Gm(num.Geometry).c1 = ArrCoord1
                    End Select

                    Select Case Gm(num.Geometry).iType
                        Case 10, 16, 17
                            Save_Coord2 = num.Geometry
                            ' c2 is stored only for types 10, 16 and 17, the same types that
                            ' become the source for blank second-coordinate cells.
                            Gm(num.Geometry).c2 = ArrCoord2
                    End Select

                    Select Case Gm(num.Geometry).iType
                        ' Length is tracked for types 1 to 5 and 11 to 15, and angle only for the
                        ' subset 4, 5, 14 and 15 below.
                        Case 1 To 5, 11 To 15
                            Save_Leng = num.Geometry
                    End Select

                    Select Case Gm(num.Geometry).iType
                        Case 4, 5, 14, 15
                            Save_Ang = num.Geometry
                    End Select
                Next Row

            End With

            ' An empty string tells the caller that every row up to the first blank row was read
            ' without error.
            SprGetLine = ""

        Catch ex As Exception
            ' The message joins the exception text and its stack trace with line feeds, so the
            ' caller gets the full failure detail as a string.
            SprGetLine = "｢ライン｣シートの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
