' Reads the constraint sheet of a FarPoint Spread control into the shared Bc records, one record
' per row, and returns an empty string on success or a user-facing message for the first problem
' found. Rows are scanned from the top until a completely blank row. For each row, num.Boundary is
' advanced and the cells are routed by header text to the TYPE, ID, SID, degree-of-freedom,
' plane-coordinate or point columns. InIdx maps each ID to its record index, and many blank cells
' in later rows take their values from earlier records. Checks on degrees of freedom, points,
' curves and surfaces are left to the CellCheck helpers, and any message they return is passed on
' unchanged.
Imports FarPoint.Win.Spread

Partial Module MdSprGet
    ''' <summary>
    ''' Returns "" once every row is accepted; otherwise it returns the first error message, with
    ''' num.Boundary and Bc filled up to the failing row.
    ''' </summary>
    Function SprGetBoundary(ByVal SprObj As Object) As String
        '*******************************************************************************
        '    Function:Sheet"拘束条件"読込み
        '       Date:2003.11.10
        '*******************************************************************************
        Dim ComBoxSt As String
        Dim Idata As Integer
        Dim Ldata As Double
        ' Xdata, Ydata and Zdata hold one row's coordinate triples in step, indexed by nDataCnt.
        ' They live outside the row loop and are resized with ReDim Preserve to the current row's
        ' count, then handed to the record at the end of the row.
        Dim Xdata() As Double
        Dim Ydata() As Double
        Dim Zdata() As Double
        ' Psrc collects one row's point, curve or surface numbers in column order and is handed to
        ' the record at the end of the row.
        Dim Psrc() As Integer

        Try

            ComBoxSt = ""

            ' nBoundaryNumber is the last record with an explicit 面座標値 and is the source when a
            ' later axis row leaves that cell blank. It starts at 0, so before any explicit value
            ' the source is Bc(0).
            Dim nBoundaryNumber As Integer = 0
            ' nYouso is the last record of type 1; blank coordinate cells in later type-1 rows
            ' copy from its x, y and z arrays at the same index.
            Dim nYouso As Integer = 0

            With SprObj
                ' The sheet is found by its tab name, and columns are identified by header text.
                ' Fixed positions are used only in the first-row checks (columns 0 to 5) and in
                ' the missing-point error (column 6).
                .ActiveSheetIndex = GetSheetIndex(SprObj, "拘束条件")

                With .ActiveSheet

                    ' Reading stops at the first row whose cells are all blank after trimming.
                    ' Example: data in rows 0 to 4 and an empty row 5 gives five records, even if
                    ' row 7 holds data.
                    For i As Integer = 0 To .RowCount - 1
                        '　ラベルの有無
                        Dim nBlank As Boolean = False
                        Dim nDataCnt As Integer = 0
                        For j As Integer = 0 To .ColumnCount - 1
                            If .Cells(i, j).Text.Trim.Length <> 0 Then
                                nBlank = True
                                Exit For
                            End If
                        Next j
                        If nBlank = False Then
                            Exit For
                        End If

                        ' The first-row checks run only while num.Boundary is still 0, so they
                        ' assume the counter is zero on entry. Columns 0 to 3 must be filled.
                        ' Column 0 is read as the TYPE code, which decides whether column 4 (X, Y,
                        ' Z) or column 5 (P, C, S) is also required.
                        If num.Boundary = 0 Then

                            For nCodCount As Integer = 0 To 3
                                If .Cells(i, nCodCount).Text.Length = 0 Then
                                    SprTopLeftActive(SprObj, i, nCodCount)
                                    SprGetBoundary = "最初の行の" & .ColumnHeader.Cells(0, nCodCount).Text & "は必ず入力して下さい。"
                                    ' ｴﾗｰﾒｯｾｰｼﾞ出力
                                    ' 初回の行
                                    Exit Function
                                End If
                            Next nCodCount

                            'IDENTがXまたはYまたはZならば
                            If (.Cells(i, 0).Text = "X") Or _
                                (.Cells(i, 0).Text = "Y") Or _
                                    (.Cells(i, 0).Text = "Z") Then

                                If .Cells(i, 4).Text.Length = 0 Then
                                    SprTopLeftActive(SprObj, i, 4)
                                    SprGetBoundary = "最初の行の" & .ColumnHeader.Cells(0, 4).Text & "は必ず入力して下さい。"
                                    ' ｴﾗｰﾒｯｾｰｼﾞ出力
                                    ' 初回の行
                                    Exit Function
                                End If
                            End If
                            '自由度のチェック（最初の行のみ） 
                            If (.Cells(i, 0).Text = "P") Or _
                                    (.Cells(i, 0).Text = "C") Or _
                                        (.Cells(i, 0).Text = "S") Then

                                If .Cells(i, 5).Text.Length = 0 Then
                                    SprTopLeftActive(SprObj, i, 5)
                                    SprGetBoundary = "最初の行の" & .ColumnHeader.Cells(0, 5).Text & "は必ず入力して下さい。"
                                    ' ｴﾗｰﾒｯｾｰｼﾞ出力
                                    ' 初回の行
                                    Exit Function
                                End If
                            End If

                        End If

                        ' The record index is advanced before the row is validated, so records are
                        ' 1-based and an early exit leaves num.Boundary on the half-filled record.
                        num.Boundary = num.Boundary + 1

                        ' Columns are handled left to right, and several branches test
                        ' Bc(num.Boundary).iType. The TYPE column therefore has to lie left of the
                        ' columns that depend on it, or they see the previous value.
                        For j As Integer = 0 To .ColumnCount - 1

                            If .Cells(i, j).Text.Length <> 0 Then
                                ' Named columns are matched on header row 0; every other column
                                ' falls to Case Else and is identified by header row 1.
                                Select Case .ColumnHeader.Cells(0, j).Text
                                    Case "TYPE"
                                        Select Case .Cells(i, j).Text
                                            Case "X", "Y", "Z"
                                                ' Axis types take their code from the cell's Value
                                                ' rather than its text and also keep the letter in
                                                ' axis. The rest of the function treats any iType of
                                                ' -1 or below as an axis type, while N, P, C and S
                                                ' map to 1 to 4.
                                                Bc(num.Boundary).iType = CInt(.Cells(i, j).Value)
                                                Bc(num.Boundary).axis = .Cells(i, j).Text
                                            Case "N"
                                                Bc(num.Boundary).iType = 1
                                            Case "P"
                                                Bc(num.Boundary).iType = 2
                                            Case "C"
                                                Bc(num.Boundary).iType = 3
                                            Case "S"
                                                Bc(num.Boundary).iType = 4
                                        End Select
                                    Case "ID"
                                        If Not Integer.TryParse(.Cells(i, j).Text, Idata) Then
                                            SprTopLeftActive(SprObj, i, j)
                                            SprGetBoundary = .ColumnHeader.Cells(0, j).Text & "には整数を入力して下さい。"
                                            Exit Function
                                        Else
                                            If Idata <= 0 Then
                                                SprTopLeftActive(SprObj, i, j)
                                                SprGetBoundary = .ColumnHeader.Cells(0, j).Text & "には1以上を入力して下さい。"
                                                Exit Function
                                            End If
                                            ' InIdx, indexed by ID, holds the record index that
                                            ' uses that ID, so a non-zero entry means the ID is
                                            ' taken. Example: ID 5 on record 1 sets InIdx(5).Bc to
                                            ' 1, and a later row with ID 5 fails. This relies on
                                            ' InIdx being zeroed before the call.
                                            If InIdx(Idata).Bc <> 0 Then
                                                SprTopLeftActive(SprObj, i, j)
                                                SprGetBoundary = "入力のIDが重複しています。IDを確認して下さい。"
                                                Exit Function
                                            Else
                                                InIdx(Idata).Bc = num.Boundary
                                                Bc(num.Boundary).id = Idata
                                            End If
                                        End If
                                    Case "SID"
                                        If Not Integer.TryParse(.Cells(i, j).Text, Idata) Then
                                            SprTopLeftActive(SprObj, i, j)
                                            SprGetBoundary = .ColumnHeader.Cells(0, j).Text & "には整数を入力して下さい。"
                                            Exit Function
                                        Else
                                            If Idata <= 0 Then
                                                SprTopLeftActive(SprObj, i, j)
                                                SprGetBoundary = .ColumnHeader.Cells(0, j).Text & "には1以上を入力して下さい。"
                                                Exit Function
                                            End If
                                            Bc(num.Boundary).sid = Idata
                                        End If
                                    Case "自由度"
                                        If Not Integer.TryParse(.Cells(i, j).Text, Idata) Then
                                            SprTopLeftActive(SprObj, i, j)
                                            SprGetBoundary = .ColumnHeader.Cells(0, j).Text & "には整数を入力して下さい。"
                                            Exit Function
                                        Else

                                            '   追加    
                                            If Idata < 0 Then
                                                SprTopLeftActive(SprObj, i, j)
                                                SprGetBoundary = .ColumnHeader.Cells(0, j).Text & "には0以上を入力して下さい。"
                                                Exit Function
                                            End If
                                            ' Zero is allowed here, unlike for ID and SID; any
                                            ' further limit comes from CellCheckComp, and a
                                            ' non-empty message from it ends the read.
                                            ComBoxSt = CellCheckComp(SprObj, i, j, Idata)
                                            If ComBoxSt.Length <> 0 Then
                                                SprGetBoundary = ComBoxSt
                                                Exit Function
                                            End If

                                            Bc(num.Boundary).comp = Idata
                                        End If
                                    Case "面座標値"
                                        ' A plane coordinate is read only for axis types; for
                                        ' other types the cell is ignored without validation. The
                                        ' record index is kept so that later blank cells can reuse
                                        ' this value.
                                        If Bc(num.Boundary).iType <= -1 Then
                                            If Not Double.TryParse(.Cells(i, j).Text, Ldata) Then
                                                SprTopLeftActive(SprObj, i, j)
                                                SprGetBoundary = .ColumnHeader.Cells(0, j).Text & "には実数を入力して下さい。"
                                                Exit Function
                                            Else
                                                Bc(num.Boundary).coord = Ldata
                                                nBoundaryNumber = num.Boundary
                                            End If
                                        End If
                                    Case Else
                                        ' Type 1 columns are read as reals and grouped by the
                                        ' first three characters of header row 1, so X座標1, Y座標1
                                        ' and Z座標1 form point 0. X grows all three arrays to
                                        ' nDataCnt + 1 and Z advances nDataCnt, so each triple
                                        ' must appear in X, Y, Z order.
                                        If Bc(num.Boundary).iType = 1 Then
                                            If Not Double.TryParse(.Cells(i, j).Text, Ldata) Then
                                                SprTopLeftActive(SprObj, i, j)
                                                SprGetBoundary = .ColumnHeader.Cells(1, j).Text & "には実数を入力して下さい。"
                                                Exit Function
                                            End If
                                            Select Case .ColumnHeader.Cells(1, j).Text.substring(0, 3)
                                                Case "X座標"
                                                    ReDim Preserve Xdata(nDataCnt)
                                                    ReDim Preserve Ydata(nDataCnt)
                                                    ReDim Preserve Zdata(nDataCnt)
                                                    Xdata(nDataCnt) = Ldata
                                                Case "Y座標"
                                                    Ydata(nDataCnt) = Ldata
                                                Case "Z座標"
                                                    Zdata(nDataCnt) = Ldata
                                                    nDataCnt = nDataCnt + 1
                                            End Select
                                        ElseIf Bc(num.Boundary).iType >= 2 AndAlso Bc(num.Boundary).iType <= 4 Then
                                            If Not Integer.TryParse(.Cells(i, j).Text, Idata) Then
                                                SprTopLeftActive(SprObj, i, j)
                                                SprGetBoundary = .ColumnHeader.Cells(0, j).Text & "には整数を入力して下さい。"
                                                Exit Function
                                            End If
                                            If Bc(num.Boundary).iType = 2 Then
                                                ComBoxSt = CellCheckPoint(SprObj, i, j, Idata)
                                                If ComBoxSt.Length <> 0 Then
                                                    SprGetBoundary = ComBoxSt
                                                    Exit Function
                                                End If
                                            End If
                                            If Bc(num.Boundary).iType = 3 Then
                                                ComBoxSt = CellCheckCurve(SprObj, i, j, Idata)
                                                If ComBoxSt.Length <> 0 Then
                                                    SprGetBoundary = ComBoxSt
                                                    Exit Function
                                                End If
                                            End If
                                            If Bc(num.Boundary).iType = 4 Then
                                                ComBoxSt = CellCheckSurface(SprObj, i, j, Idata)
                                                If ComBoxSt.Length <> 0 Then
                                                    SprGetBoundary = ComBoxSt
                                                    Exit Function
                                                End If
                                            End If
                                            ReDim Preserve Psrc(nDataCnt)
                                            Psrc(nDataCnt) = Idata
                                            nDataCnt = nDataCnt + 1
                                        End If
                                End Select
                            Else

                                ' Blank cells are filled from earlier records only after the first
                                ' record; on the first record they are skipped.
                                If num.Boundary <> 1 Then
                                    Select Case .ColumnHeader.Cells(0, j).Text
                                        Case "TYPE"
                                            ' The axis letter is inherited only when the inherited
                                            ' code is an axis code, -1 or below.
                                            Bc(num.Boundary).iType = Bc(num.Boundary - 1).iType
                                            If Bc(num.Boundary).iType <= -1 Then
                                                Bc(num.Boundary).axis = Bc(num.Boundary - 1).axis
                                            End If
                                        ' ID is never inherited, so every row needs its own, while
                                        ' SID and 自由度 copy directly from the record just before.
                                        Case "ID"
                                            SprTopLeftActive(SprObj, i, j)
                                            SprGetBoundary = .ColumnHeader.Cells(0, j).Text & "は必ず入力して下さい。"
                                            Exit Function
                                        Case "SID"
                                            Bc(num.Boundary).sid = Bc(num.Boundary - 1).sid
                                        Case "自由度"
                                            Bc(num.Boundary).comp = Bc(num.Boundary - 1).comp
                                        ' A blank plane coordinate takes the last explicitly
                                        ' entered one, which need not be the previous row's.
                                        Case "面座標値"
                                            If Bc(num.Boundary).iType <= -1 Then
                                                Bc(num.Boundary).coord = Bc(nBoundaryNumber).coord
                                            End If
                                        Case Else
                                            If Bc(num.Boundary).iType = 1 Then
                                                Select Case .ColumnHeader.Cells(1, j).Text.substring(0, 3)
                                                    Case "X座標"
                                                        ' The outer test holds because the cell is already
                                                        ' blank, so a blank X followed by a blank column
                                                        ' ends the row's points. Otherwise the value is
                                                        ' copied from the last type-1 record at the same
                                                        ' index. Example: previous N row (1,2,3),(4,5,6),
                                                        ' new row X1=7 with the rest blank gives the single
                                                        ' point (7,2,3).
                                                        If (.Cells(i, j).Text.trim.length = 0) Then

                                                            If (.Cells(i, j + 1).Text.trim.length = 0) Then
                                                                If (.Cells(i, j + 1).Text.trim.length = 0) Then
                                                                    Exit For
                                                                End If
                                                            End If

                                                        End If
                                                        ' If nDataCnt runs past the last index of the source
                                                        ' record's x array, there is no value to copy, so
                                                        ' the cell must be entered.
                                                        If (nDataCnt > Bc(nYouso).x.Length - 1) Then
                                                            SprTopLeftActive(SprObj, i, j)
                                                            SprGetBoundary = "前の行がブランクの場合は必ず入力して下さい。"
                                                            Exit Function
                                                        End If
                                                        ReDim Preserve Xdata(nDataCnt)
                                                        ReDim Preserve Ydata(nDataCnt)
                                                        ReDim Preserve Zdata(nDataCnt)
                                                        Xdata(nDataCnt) = Bc(nYouso).x(nDataCnt)
                                                    Case "Y座標"
                                                        Ydata(nDataCnt) = Bc(nYouso).y(nDataCnt)
                                                    Case "Z座標"
                                                        Zdata(nDataCnt) = Bc(nYouso).z(nDataCnt)
                                                        nDataCnt = nDataCnt + 1
                                                End Select
                                            Else
                                                ' For other types, the first blank unnamed cell ends
                                                ' the row, so references must be contiguous from the
                                                ' left.
                                                If .Cells(i, j).Text.trim.length = 0 Then Exit For
                                            End If
                                    End Select

                                End If

                            End If
                        Next j
                        ' The finished arrays are stored on the record, and this record becomes
                        ' the copy source for later blank coordinates.
                        If Bc(num.Boundary).iType = 1 Then
                            Bc(num.Boundary).x = Xdata
                            Bc(num.Boundary).y = Ydata
                            Bc(num.Boundary).z = Zdata
                            nYouso = num.Boundary

                        ElseIf Bc(num.Boundary).iType >= 2 AndAlso Bc(num.Boundary).iType <= 4 Then
                            ' A P, C or S row needs at least one reference; the error points at
                            ' column 6.
                            If nDataCnt = 0 Then
                                SprTopLeftActive(SprObj, i, 6)
                                SprGetBoundary = "ポイントは1以上選択して下さい。"
                                Exit Function
                            End If
                            Bc(num.Boundary).p = Psrc
                        End If
                    Next i

                End With
            End With

            ' Reaching this line means every row up to the first blank one was accepted.
            SprGetBoundary = ""

        Catch ex As Exception
            ' Any exception, including one raised inside the helpers, becomes a message with its
            ' text and stack trace, so the function returns a string instead of throwing.
            SprGetBoundary = "｢拘束条件｣シートの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
