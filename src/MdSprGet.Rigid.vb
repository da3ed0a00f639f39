' Reads the 剛体要素 (rigid element) sheet of a spreadsheet control row by row into the shared Rb
' array, counting records in num.Rigid and registering each element ID in InIdx. Each data row
' becomes one record. Header row 0, and header row 1 for coordinates, decide how each cell is
' parsed. Most blank cells inherit a value from the previous record or from the last record of the
' same kind. The first bad cell stops the read: SprTopLeftActive gets its position and a Japanese
' message is returned, while an empty string means every row was read. Values taken from the TYPE
' column steer how columns to its right in the same row are handled.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model

Partial Module MdSprGet

	'■剛体要素■
	Function SprGetRigid(ByVal SprObj As Object) As String

		' Holds the result. It is set to a message before each jump to RtnError, set to an empty
		' string on success and set to the exception text in Catch, so it is always assigned
		' before it is returned.
		Dim w_Err As String

		Try

			' Receives the text returned by the CellCheck helpers; a non-empty string means the
			' cell failed their check and becomes the returned message.
			Dim w_ErrStr As String = ""

            ' IDg and cnt keep the index and subordinate node count of the last record whose
            ' SubType is 1, and PrevMainId keeps the MainId of the last record whose SubType is 2
            ' to 4. They persist across rows so blank cells can inherit from those records rather
            ' than from the row just above. n is the integer parsed from the current cell.
            Dim IDg, PrevMainId, n, cnt, col, row As Integer
			Dim x As Double
			' j counts the IDs gathered into GrpN for the current row, and k is the index of the
			' current X/Y/Z triple, with -1 meaning none yet; both are reset at the start of every
			' row.
			Dim j, k As Integer
            Dim over As Boolean
			' Per-row buffers handed to the record at the end of the row. ReDim Preserve allocates
			' a new array each time it grows one, so arrays already stored in earlier Rb entries
			' are not altered when the next row reuses these variables.
			Dim GrpN() As Integer
			Dim Sx(), Sy(), Sz() As Double

            'シート名⇒シートインデックスに変換
            SprObj.ActiveSheetIndex = GetSheetIndex(SprObj, "剛体要素")

            With SprObj.ActiveSheet
                For row = 0 To .RowCount - 1
                    over = False
                    j = 0
                    k = -1
                    ' A row counts as data if any of its cells holds non-whitespace text.
                    For col = 0 To .ColumnCount - 1
                        If .Cells(row, col).Text.Trim.Length <> 0 Then
                            over = True
                            Exit For
                        End If
                    Next
                    ' Reading ends at the first all-blank row, so data in any row below it is
                    ' never read.
                    If over = False Then
                        'データ最後の行
                        Exit For
                    End If

                    ' num.Rigid still being 0 means this is the first record, which has no earlier
                    ' record to inherit from, so its leading columns must be filled in.
                    If num.Rigid = 0 Then
                        ' The text is padded with four spaces so Substring(0, 4) cannot throw on
                        ' shorter text; rows of the ELAS or RBE3 kind also need columns 3 and 4 on
                        ' the first record.
                        If (.Cells(row, 0).text & Space(4)).substring(0, 4) = "ELAS" Or (.Cells(row, 0).text & Space(4)).substring(0, 4) = "RBE3" Then
                            For col = 3 To 4
                                If .Cells(row, col).Text.Length = 0 Then
                                    SprTopLeftActive(SprObj, row, col)
                                    w_Err = "最初の行の" & .ColumnHeader.Cells(0, col).Text & "は必ず入力して下さい。"
                                    GoTo RtnError
                                End If
                            Next
                        End If
                        For col = 0 To 2
                            If .Cells(row, col).Text.Length = 0 Then
                                SprTopLeftActive(SprObj, row, col)
                                w_Err = "最初の行の" & .ColumnHeader.Cells(0, col).Text & "は必ず入力して下さい。"
                                GoTo RtnError
                            End If
                        Next
                    End If

                    ' Incremented before the columns are read, so within the column loop
                    ' Rb(num.Rigid) is the new record and Rb(num.Rigid - 1) is the previous one.
                    num.Rigid += 1
                    For col = 0 To .ColumnCount - 1

                        ' Unlike the other columns, a blank ID is rejected on every row, not just
                        ' the first, because an ID is never inherited.
                        If .ColumnHeader.Cells(0, col).Text = "ID" Then
                            If .Cells(row, col).Text.Length = 0 Then
                                SprTopLeftActive(SprObj, row, col)
                                w_Err = .ColumnHeader.Cells(0, col).Text & "は必ず入力して下さい。"
                                GoTo RtnError
                            End If
                        End If

                        Select Case .ColumnHeader.Cells(0, col).Text

                            Case "TYPE"

                                If .Cells(row, col).Text.Length <> 0 Then
                                    ' Maps the code to Type by its tens, or its hundreds and tens,
                                    ' and its ranges. For example, 123 gives Type 12 and 24 gives
                                    ' Type 2. A value outside every listed range leaves Type as it
                                    ' was.
                                    Select Case .Cells(row, col).Value
                                        Case 11 To 19
                                            Rb(num.Rigid).Type = 1
                                        Case 21 To 29
                                            Rb(num.Rigid).Type = 2
                                        Case 31 To 39
                                            Rb(num.Rigid).Type = 3
                                        Case 111 To 119
                                            Rb(num.Rigid).Type = 11
                                        Case 211 To 219
                                            Rb(num.Rigid).Type = 21
                                        Case 121 To 129
                                            Rb(num.Rigid).Type = 12
                                        Case 221 To 229
                                            Rb(num.Rigid).Type = 22
                                        Case 131 To 139
                                            Rb(num.Rigid).Type = 13
                                        Case 231 To 239
                                            Rb(num.Rigid).Type = 23
                                    End Select
                                    ' For 0 to 100 MainType is the last digit, so 24 gives 4; 101
                                    ' to 200 gives 1 and 201 to 300 gives 2, so 123 gives MainType
                                    ' 1. Above 300 MainType is left unchanged.
                                    Select Case .Cells(row, col).Value
                                        Case 0 To 100
                                            Rb(num.Rigid).MainType = .Cells(row, col).Value Mod 10
                                        Case 101 To 200
                                            Rb(num.Rigid).MainType = 1
                                        Case 201 To 300
                                            Rb(num.Rigid).MainType = 2
                                    End Select
                                    ' SubType is always the last digit, whatever the range: 123
                                    ' gives 3 and 24 gives 4.
                                    Rb(num.Rigid).SubType = .Cells(row, col).Value Mod 10
                                End If

                            Case "ID"

                                If .Cells(row, col).Text.Length <> 0 Then
                                    If Integer.TryParse(.Cells(row, col).Text, n) = False Then
                                        SprTopLeftActive(SprObj, row, col)
                                        w_Err = .ColumnHeader.Cells(0, col).Text & "には整数を入力して下さい。"
                                        GoTo RtnError
                                    End If
                                    If n <= 0 Then
                                        SprTopLeftActive(SprObj, row, col)
                                        w_Err = .ColumnHeader.Cells(0, col).Text & "には1以上を入力して下さい。"
                                        GoTo RtnError
                                    End If
                                    ' InIdx maps an element ID to its index in Rb, and a non-zero
                                    ' entry means the ID is taken. The first row using an ID keeps
                                    ' it, and any later row with that ID is rejected.
                                    If InIdx(n).Rb <> 0 Then
                                        SprTopLeftActive(SprObj, row, col)
                                        w_Err = "剛体要素IDが重複しています。同じIDは使用しないで下さい。"
                                        GoTo RtnError
                                    End If

                                    Rb(num.Rigid).id = n
                                    ' Registers the ID so that later rows can detect a duplicate.
                                    InIdx(n).Rb = num.Rigid

                                End If

                            ' Degree-of-freedom values must be integers of at least 0 and must
                            ' also pass CellCheckComp before they are stored.
                            Case "自由度1", "自由度2"

                                If .Cells(row, col).Text.Length <> 0 Then
                                    If Integer.TryParse(.Cells(row, col).Text, n) = False Then
                                        SprTopLeftActive(SprObj, row, col)
                                        w_Err = .ColumnHeader.Cells(0, col).Text & "には整数を入力して下さい。"
                                        GoTo RtnError
                                    End If
                                    If n < 0 Then
                                        SprTopLeftActive(SprObj, row, col)
                                        w_Err = .ColumnHeader.Cells(0, col).Text & "には0以上を入力して下さい。"
                                        GoTo RtnError
                                    End If

                                    w_ErrStr = CellCheckComp(SprObj, row, col, n)
                                    If w_ErrStr.Length <> 0 Then
                                        w_Err = w_ErrStr
                                        GoTo RtnError
                                    End If

                                    Select Case .ColumnHeader.Cells(0, col).Text
                                        Case "自由度1"
                                            Rb(num.Rigid).comp1 = n
                                        Case "自由度2"
                                            Rb(num.Rigid).comp2 = n
                                    End Select

                                Else

                                    ' A blank degree-of-freedom cell copies the previous record's
                                    ' value.
                                    Select Case .ColumnHeader.Cells(0, col).Text
                                        Case "自由度1"
                                            Rb(num.Rigid).comp1 = Rb(num.Rigid - 1).comp1
                                        Case "自由度2"
                                            Rb(num.Rigid).comp2 = Rb(num.Rigid - 1).comp2
                                    End Select

                                End If

                            Case "係数"

                                If .Cells(row, col).Text.Length <> 0 Then
                                    ' A blank factor cell copies the previous record's factor.
                                    If Double.TryParse(.Cells(row, col).Text, x) = False Then
                                        SprTopLeftActive(SprObj, row, col)
                                        w_Err = .ColumnHeader.Cells(0, col).Text & "には実数を入力して下さい。"
                                        GoTo RtnError
                                    End If
                                    Rb(num.Rigid).Factor = x
                                Else
                                    Rb(num.Rigid).Factor = Rb(num.Rigid - 1).Factor
                                End If

                            Case "メインID"

                                ' When MainType is 1 the main side is given as coordinates in
                                ' other columns, so this column is ignored.
                                If Rb(num.Rigid).MainType <> 1 Then

                                    ' A blank cell leaves MainId untouched. A zero ID passes these
                                    ' checks but fails the missing-ID test after the column loop
                                    ' when MainType is 2 to 4.
                                    If .Cells(row, col).Text.Length <> 0 Then
                                        If Integer.TryParse(.Cells(row, col).Text, n) = False Then
                                            SprTopLeftActive(SprObj, row, col)
                                            w_Err = .ColumnHeader.Cells(0, col).Text & "には整数を入力して下さい。"
                                            GoTo RtnError
                                        End If
                                        If n < 0 Then
                                            SprTopLeftActive(SprObj, row, col)
                                            w_Err = .ColumnHeader.Cells(0, col).Text & "には0以上を入力して下さい。"
                                            GoTo RtnError
                                        End If

                                        ' MainType 2, 3 and 4 send the ID to the point, curve and
                                        ' surface checks in turn; other values are stored without
                                        ' a further check.
                                        Select Case Rb(num.Rigid).MainType
                                            Case 2
                                                w_ErrStr = CellCheckPoint(SprObj, row, col, n)
                                                If w_ErrStr.Length <> 0 Then
                                                    w_Err = w_ErrStr
                                                    GoTo RtnError
                                                End If
                                            Case 3
                                                w_ErrStr = CellCheckCurve(SprObj, row, col, n)
                                                If w_ErrStr.Length <> 0 Then
                                                    w_Err = w_ErrStr
                                                    GoTo RtnError
                                                End If
                                            Case 4
                                                w_ErrStr = CellCheckSurface(SprObj, row, col, n)
                                                If w_ErrStr.Length <> 0 Then
                                                    w_Err = w_ErrStr
                                                    GoTo RtnError
                                                End If
                                        End Select

                                        Rb(num.Rigid).MainId = n

                                    End If

                                End If

                            ' Reached for columns whose header is none of the named ones. These
                            ' are the main coordinate columns and the ID-prefixed subordinate
                            ' columns.
                            Case Else

                                ' For MainType 1, columns whose header row 0 does not start with
                                ' ID hold the main point. Header row 1 picks the axis by exact
                                ' text.
                                If Rb(num.Rigid).MainType = 1 Then
                                    If .ColumnHeader.Cells(0, col).Text.length = 0 OrElse .ColumnHeader.Cells(0, col).Text.substring(0, 2) <> "ID" Then
                                        If .Cells(row, col).Text.Trim.Length <> 0 Then
                                            If Double.TryParse(.Cells(row, col).Text, x) = False Then
                                                SprTopLeftActive(SprObj, row, col)
                                                w_Err = .ColumnHeader.Cells(1, col).Text & "には実数を入力して下さい。"
                                                GoTo RtnError
                                            End If
                                            Select Case .ColumnHeader.Cells(1, col).Text
                                                Case "X座標"
                                                    Rb(num.Rigid).MainX = x
                                                Case "Y座標"
                                                    Rb(num.Rigid).MainY = x
                                                Case "Z座標"
                                                    Rb(num.Rigid).MainZ = x
                                            End Select
                                        Else
                                            ' A blank coordinate copies from Rb(IDg), the last
                                            ' record whose SubType is 1, not from the row above.
                                            ' cnt is never negative, so while k is still -1 this
                                            ' test always passes.
                                            If cnt - 1 >= k Then
                                                Select Case .ColumnHeader.Cells(1, col).Text.substring(0, 3)
                                                    Case "X座標"
                                                        Rb(num.Rigid).MainX = Rb(IDg).MainX
                                                    Case "Y座標"
                                                        Rb(num.Rigid).MainY = Rb(IDg).MainY
                                                    Case "Z座標"
                                                        Rb(num.Rigid).MainZ = Rb(IDg).MainZ
                                                End Select
                                            End If
                                        End If
                                    End If
                                End If

                                ' For SubType 1 the subordinate nodes are listed as X/Y/Z triples
                                ' under ID-prefixed headers, and header row 1 names the axis by
                                ' its first three characters.
                                If Rb(num.Rigid).SubType = 1 Then
                                    If .ColumnHeader.Cells(0, col).Text.length <> 0 Then
                                        If .ColumnHeader.Cells(0, col).Text.substring(0, 2) = "ID" Then
                                            If .ColumnHeader.Cells(1, col).Text.substring(0, 3) = "X座標" Then
                                                ' A triple is assumed to be three adjacent columns
                                                ' starting at X. A wholly blank triple ends the
                                                ' column loop with Exit For, so the inheritance
                                                ' block below is skipped for that cell and for every
                                                ' later column in the row.
                                                If .Cells(row, col).Text.trim.length = 0 And .Cells(row, col + 1).Text.Trim.Length = 0 And .Cells(row, col + 2).Text.Trim.Length = 0 Then
                                                    Exit For
                                                End If
                                                ' The X column opens a new triple, so k moves to it
                                                ' and the three arrays grow together. New slots
                                                ' start at 0.
                                                k += 1
                                                ReDim Preserve Sx(k), Sy(k), Sz(k)
                                            End If
                                            If .Cells(row, col).Text.Trim.Length <> 0 Then
                                                If Double.TryParse(.Cells(row, col).Text, x) = False Then
                                                    SprTopLeftActive(SprObj, row, col)
                                                    w_Err = .ColumnHeader.Cells(1, col).Text & "には実数を入力して下さい。"
                                                    GoTo RtnError
                                                End If
                                                Select Case .ColumnHeader.Cells(1, col).Text.substring(0, 3)
                                                    Case "X座標"
                                                        Sx(k) = x
                                                    Case "Y座標"
                                                        Sy(k) = x
                                                    Case "Z座標"
                                                        Sz(k) = x
                                                End Select
                                            Else
                                                ' A blank coordinate copies the same triple of the
                                                ' last SubType 1 record only if that record had one
                                                ' there. For example, if cnt is 3, triple k = 2
                                                ' copies Rb(IDg).x(2) and so on, while triple k = 3
                                                ' stays 0.
                                                If cnt - 1 >= k Then
                                                    Select Case .ColumnHeader.Cells(1, col).Text.substring(0, 3)
                                                        Case "X座標"
                                                            Sx(k) = Rb(IDg).x(k)
                                                        Case "Y座標"
                                                            Sy(k) = Rb(IDg).y(k)
                                                        Case "Z座標"
                                                            Sz(k) = Rb(IDg).z(k)
                                                    End Select
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                                If Rb(num.Rigid).SubType <> 1 Then

                                    ' For any other SubType, ID-prefixed columns hold subordinate
                                    ' entity IDs. Two spaces of padding keep Substring from
                                    ' throwing on headers shorter than two characters.
                                    If (.ColumnHeader.Cells(0, col).Text & Space(2)).substring(0, 2) = "ID" Then

                                        ' The first blank ID ends the column scan, so the IDs must
                                        ' sit in adjacent columns with no gaps.
                                        If .Cells(row, col).Text.trim.length = 0 Then
                                            Exit For
                                        End If

                                        If Integer.TryParse(.Cells(row, col).Text, n) = False Then
                                            SprTopLeftActive(SprObj, row, col)
                                            w_Err = .ColumnHeader.Cells(0, col).Text & "には整数を入力して下さい。"
                                            GoTo RtnError
                                        End If
                                        ' SubType 2, 3 and 4 check each ID as a point, curve or
                                        ' surface.
                                        Select Case Rb(num.Rigid).SubType
                                            Case 2
                                                w_ErrStr = CellCheckPoint(SprObj, row, col, n)
                                                If w_ErrStr.Length <> 0 Then
                                                    w_Err = w_ErrStr
                                                    GoTo RtnError
                                                End If
                                            Case 3
                                                w_ErrStr = CellCheckCurve(SprObj, row, col, n)
                                                If w_ErrStr.Length <> 0 Then
                                                    w_Err = w_ErrStr
                                                    GoTo RtnError
                                                End If
                                            Case 4
                                                w_ErrStr = CellCheckSurface(SprObj, row, col, n)
                                                If w_ErrStr.Length <> 0 Then
                                                    w_Err = w_ErrStr
                                                    GoTo RtnError
                                                End If
                                        End Select

                                        ' Appends the ID and grows GrpN by one slot per ID read.
                                        ReDim Preserve GrpN(j)
                                        GrpN(j) = n
                                        j += 1
                                    End If

                                End If

                        End Select

                        '-----------------KEY-----------------
                        If .Cells(row, col).Text.Length = 0 AndAlso num.Rigid <> 1 Then
                            ' Runs for each blank cell, except on the first record, after the
                            ' Select above. TYPE copies all three type fields from the previous
                            ' row. 自由度2, 係数 and メインID copy only when the resulting Type is 3, and
                            ' メインID takes PrevMainId, which comes from the last record with
                            ' SubType 2 to 4 rather than from the row above.
                            Select Case .ColumnHeader.Cells(0, col).Text
                                Case "TYPE"
                                    Rb(num.Rigid).Type = Rb(num.Rigid - 1).Type
                                    Rb(num.Rigid).MainType = Rb(num.Rigid - 1).MainType
                                    Rb(num.Rigid).SubType = Rb(num.Rigid - 1).SubType
                                Case "ポイントID"
                                    Rb(num.Rigid).MainId = Rb(num.Rigid - 1).MainId
                                Case "自由度1"
                                    Rb(num.Rigid).comp1 = Rb(num.Rigid - 1).comp1
                                Case "自由度2"
                                    If Rb(num.Rigid).Type = 3 Then
                                        Rb(num.Rigid).comp2 = Rb(num.Rigid - 1).comp2
                                    End If
                                Case "係数"
                                    If Rb(num.Rigid).Type = 3 Then
                                        Rb(num.Rigid).Factor = Rb(num.Rigid - 1).Factor
                                    End If
                                Case "メインID"
                                    If Rb(num.Rigid).Type = 3 Then
                                        Rb(num.Rigid).MainId = PrevMainId
                                    End If
                            End Select
                        End If

                    Next

                    ' A main entity ID is required once all columns are read. The MainId = 0 test
                    ' treats zero as missing, and the cursor is placed on column 5.
                    If Rb(num.Rigid).MainType >= 2 AndAlso Rb(num.Rigid).MainType <= 4 AndAlso Rb(num.Rigid).MainId = 0 Then
                        SprTopLeftActive(SprObj, row, 5)
                        w_Err = "メインIDは必ず入力して下さい。"
                        GoTo RtnError
                    End If

                    If Rb(num.Rigid).SubType = 1 Then
                        ' At least one subordinate triple is required. If none was read, k is
                        ' still -1 and the cursor is placed on column 9.
                        If k < 0 Then
                            SprTopLeftActive(SprObj, row, 9)
                            w_Err = "従属の節点座標値は１つ以上入力して下さい。"
                            GoTo RtnError
                        End If
                        Rb(num.Rigid).x = Sx
                        Rb(num.Rigid).y = Sy
                        Rb(num.Rigid).z = Sz
                        ' Records this row as the source for blank coordinates in later rows and
                        ' keeps its triple count for the cnt - 1 >= k test.
                        IDg = num.Rigid
                        cnt = Sx.Length  '最終子行数
                    ElseIf Rb(num.Rigid).SubType >= 2 AndAlso Rb(num.Rigid).SubType <= 4 Then

                        ' At least one subordinate ID is required, with the cursor placed on
                        ' column 7.
                        If j = 0 Then
                            SprTopLeftActive(SprObj, row, 7)
                            w_Err = "従属のIDは1以上入力して下さい。"      '念の為
                            GoTo RtnError
                        End If

                        Rb(num.Rigid).Subp = GrpN
                        ' Becomes the value that a blank メインID inherits on later rows of Type 3.
                        PrevMainId = Rb(num.Rigid).MainId
                    End If

                Next

            End With

            ' Reached only when every row has passed. Each jump to RtnError skips this line and
            ' keeps its message.
            w_Err = ""


		Catch ex As Exception

			' Any unexpected exception becomes a message with the exception text and stack trace.
			' Records read before it stay in Rb, and num.Rigid keeps its count.
			w_Err = "｢剛体要素｣シートの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace

		End Try

' The label lies after End Try, so each GoTo leaves the Try block directly. Visual Basic allows a
' jump out of a Try block.
RtnError:
        Return w_Err

    End Function
End Module
