' Validates and stores input rows for eigenvalue analysis, dynamic analysis and view settings,
' each passed in as a row number and an array of column strings. It also reads a fixed-column
' table file from disk. Each row function pads the column array so every expected index exists and
' checks the id at index 1. It then registers a new record in the shared arrays Eg, Dl or Vi by
' incrementing its num counter, records that position in InIdx under the id, and fills the fields
' from the remaining columns. Each function returns an empty string on success or a Japanese
' message otherwise. Blank eigen and dynamic columns copy the previous record, so rows must arrive
' in file order.
Partial Module MdInput
    ''' <summary>
    ''' 固有値解析データ入力（適当にコルムで入力）
    ''' </summary>
    Public Function GetFileEigen(numRow,
                                 str) As String

        Try

            Dim intTemp As Integer
            Dim dblTemp As Double

            ' Pads str so indices 1 and 2 exist. Each pass raises the upper bound by one and fills
            ' the new slot with an empty string, so a two-element row gains str(2) = "" and is
            ' then read as a blank frequency; index 0 is never read here.
            For i As Integer = str.Length To 2
                ReDim Preserve str(i)
                str(i) = ""
            Next i

            '--- id チェック -----------------------------------------------------------------------

            If Integer.TryParse(str(1), intTemp) = True Then

                ' The cap is checked before the increment, so with 999 records already stored the
                ' next row is refused.
                If 999 = num.Eigen Then
                    GetFileEigen = numRow.ToString & "行目の固有値解析データをチェックして下さい。" &
                        ControlChars.Lf &
                        "固有値解析データ数が制限" & 999 & "を超えています。"
                    Exit Function

                ElseIf intTemp <= 0 Then
                    GetFileEigen = numRow.ToString & "行目の固有値解析データのIDをチェックして下さい。" &
                        ControlChars.Lf &
                        "idには1以上を入力して下さい。"
                    Exit Function

                Else
                    If num.Eigen <> 0 Then
                        ' Duplicates are found by comparing against every stored Eg record, one
                        ' pass per row; the guard skips the loop when nothing is stored yet.
                        For i As Integer = 1 To num.Eigen
                            If intTemp = Eg(i).id Then
                                GetFileEigen = "固有値解析データのidが重複しています。" &
                                                "同じidは使用しないで下さい。"
                                Exit Function
                            End If
                        Next i
                    End If

                    ' The record is registered before its frequency is read, so the With block
                    ' below reaches it through num.Eigen. InIdx maps the user id back to the array
                    ' position, e.g. id 7 given on the third row gives InIdx(7).Eg = 3.
                    num.Eigen += 1
                    Eg(num.Eigen).id = intTemp
                    InIdx(intTemp).Eg = num.Eigen

                End If
            Else 'Integer.TryParse
                GetFileEigen = numRow.ToString & "行目の固有値解析データのIDをチェックして下さい。" &
                    ControlChars.Lf &
                    "idには整数を入力して下さい。"
                Exit Function
            End If

            '--- 最高周波数チェック -----------------------------------------------------------------------

            With Eg(num.Eigen)

                ' Only column 2 is acted upon; any further columns are walked but ignored.
                For i As Integer = 2 To str.Length - 1
                    If str(i).Trim.Length <> 0 Then
                        If i = 2 Then
                            If Double.TryParse(str(i), dblTemp) = True Then
                                ' Zero and negative frequencies are rejected along with
                                ' non-numeric text.
                                If dblTemp <= 0 Then
                                    GetFileEigen = numRow.ToString & "行目の固有値解析データの最高周波数をチェックして下さい。" &
                                        ControlChars.Lf &
                                        "最高周波数には0より大きい値を入力して下さい。1"
                                    Exit Function
                                End If
                                .FreqMax = dblTemp
                            Else 'Double.TryParse
                                GetFileEigen = numRow.ToString & "行目の固有値解析データの最高周波数をチェックして下さい。" &
                                    ControlChars.Lf &
                                    "最高周波数には実数を入力して下さい。"
                                Exit Function
                            End If
                        End If
                    Else
                        ' A blank frequency is only an error on the first record. Later records
                        ' copy the previous one, e.g. rows giving 50 and then a blank both end
                        ' with FreqMax = 50.
                        If i = 2 Then
                            If num.Eigen = 1 Then
                                GetFileEigen = numRow.ToString & "行目の固有値解析データの最大周波数をチェックして下さい。" &
                                    ControlChars.Lf &
                                    "最初の最大周波数は入力して下さい。"
                                Exit Function
                            Else
                                .FreqMax = Eg(num.Eigen - 1).FreqMax
                            End If
                        End If
                    End If
                Next i

            End With

            GetFileEigen = ""

        Catch ex As Exception
            ' Any exception raised while parsing or storing is turned into a message carrying the
            ' row number, exception message and stack trace instead of propagating.
            GetFileEigen = "｢固有値解析｣インプットデータの読込み中に予期しないエラーが発生しました。" &
                        numRow.ToString & "行目をチェックして下さい。" &
                        ControlChars.Lf &
                        ex.Message & ControlChars.Lf &
                        ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' 動解析データ入力（適当にコルムで入力）
    ''' </summary>
    Public Function GetFileDload(numRow,
        str) As String

        Try

            Dim intTemp As Integer
            Dim dblTemp As Double
            Dim buf() As String

            ' Pads str to index 5 so the four value columns 2 to 5 can be tested for blanks even
            ' on a short row. Columns 6 and 7 are only visited when the row supplies them.
            For i As Integer = str.Length To 5
                ReDim Preserve str(i)
                str(i) = ""
            Next i

            '--- id チェック -----------------------------------------------------------------------

            If Integer.TryParse(str(1), intTemp) = True Then

                ' Same cap as the eigen rows: checked before counting, so 999 stored records
                ' refuse the next row.
                If 999 = num.Dload Then
                    GetFileDload = numRow.ToString & "行目の動解析データをチェックして下さい。" &
                        ControlChars.Lf &
                        "動解析データ数が制限" & 999 & "を超えています。"
                    Exit Function

                ElseIf intTemp <= 0 Then
                    GetFileDload = numRow.ToString & "行目の動解析データのIDをチェックして下さい。" &
                        ControlChars.Lf &
                        "idには1以上を入力して下さい。"
                    Exit Function

                Else
                    If num.Dload <> 0 Then
                        For i As Integer = 1 To num.Dload
                            If intTemp = Dl(i).id Then
                                GetFileDload = "動解析データのidが重複しています。" &
                                                ControlChars.Lf &
                                                "同じidは使用しないで下さい。"
                                Exit Function
                            End If
                        Next i
                    End If

                    num.Dload += 1
                    Dl(num.Dload).id = intTemp
                    InIdx(intTemp).Dl = num.Dload
                    ' Sheet and Cond are cleared at registration because the loop only reaches
                    ' columns 6 and 7 when the row has them; a shorter row leaves them empty
                    ' instead of inheriting.
                    Dl(num.Dload).Sheet = ""
                    Dl(num.Dload).Cond = ""

                End If
            Else 'Integer.TryParse
                GetFileDload = numRow.ToString & "行目の動解析データのIDをチェックして下さい。" &
                    ControlChars.Lf &
                    "idには整数を入力して下さい。"
                Exit Function
            End If

            '--- プロティー読込み -----------------------------------------------------------------------

            buf = {"スケール", "スケール", "テーブルid", "減衰比"}

            ' buf holds the message labels for columns 2 to 5, indexed by i - 2, so a bad column 4
            ' reports テーブルid; columns 6 and 7 need no label because they are never rejected.
            With Dl(num.Dload)

                ' Columns are handled by position: 2 and 3 are scale factors, 4 the table id, 5
                ' the damping ratio, 6 the sheet text and 7 the condition text. Columns past 7 are
                ' walked but ignored.
                For i As Integer = 2 To str.Length - 1
                    If str(i).Trim.Length <> 0 Then
                        Select Case i
                            Case 2
                                If Double.TryParse(str(i), dblTemp) = True Then
                                    .sc1 = dblTemp
                                Else 'Double.TryParse
                                    GetFileDload = numRow.ToString & "行目の動解析データの" & buf(i - 2) & "をチェックして下さい。" &
                                        ControlChars.Lf &
                                        buf(i - 2) & "には実数を入力して下さい。"
                                    Exit Function
                                End If
                            Case 3
                                If Double.TryParse(str(i), dblTemp) = True Then
                                    .sc2 = dblTemp
                                Else 'Double.TryParse
                                    GetFileDload = numRow.ToString & "行目の動解析データの" & buf(i - 2) & "をチェックして下さい。" &
                                        ControlChars.Lf &
                                        buf(i - 2) & "には実数を入力して下さい。"
                                    Exit Function
                                End If
                            Case 4
                                ' intTemp is reused for the table id; the record id was already
                                ' stored, so overwriting it here loses nothing.
                                If Integer.TryParse(str(i), intTemp) = True Then
                                    .tid = intTemp
                                Else 'Integer.TryParse
                                    GetFileDload = numRow.ToString & "行目の動解析データの" & buf(i - 2) & "をチェックして下さい。" &
                                        ControlChars.Lf &
                                        buf(i - 2) & "には整数を入力して下さい。"
                                    Exit Function
                                End If
                            Case 5
                                If Double.TryParse(str(i), dblTemp) = True Then
                                    .damp = dblTemp
                                Else 'Double.TryParse
                                    GetFileDload = numRow.ToString & "行目の動解析データの" & buf(i - 2) & "をチェックして下さい。" &
                                        ControlChars.Lf &
                                        buf(i - 2) & "には実数を入力して下さい。"
                                    Exit Function
                                End If
                            Case 6
                                .Sheet = str(i).trim
                            Case 7
                                .Cond = str(i).trim
                        End Select
                    Else
                        ' The first row has nothing to inherit from, so a blank value there is
                        ' refused. The sheet column may stay blank.
                        If (num.Dload = 1) AndAlso (i >= 2) AndAlso (i <= 5) Then
                            GetFileDload = numRow.ToString & "行目の動解析データの" & buf(i - 2) & "をチェックして下さい。" &
                                ControlChars.Lf &
                                "最初の" & buf(i - 2) & "は入力して下さい。"
                            Exit Function
                        Else
                            ' Later rows inherit each blank column from the record just before.
                            ' With row 1 giving damp 0.05 and row 2 leaving column 5 blank, row 2
                            ' also gets 0.05; blank columns 6 and 7 inherit the same way when the
                            ' row reaches them.
                            If num.Dload <> 1 Then
                                Select Case i
                                    Case 2
                                        .sc1 = Dl(num.Dload - 1).sc1
                                    Case 3
                                        .sc2 = Dl(num.Dload - 1).sc2
                                    Case 4
                                        .tid = Dl(num.Dload - 1).tid
                                    Case 5
                                        .damp = Dl(num.Dload - 1).damp
                                    Case 6
                                        .Sheet = Dl(num.Dload - 1).Sheet
                                    Case 7
                                        .Cond = Dl(num.Dload - 1).Cond
                                End Select
                            End If
                        End If
                    End If
                Next i

            End With

            GetFileDload = ""

        Catch ex As Exception
            GetFileDload = "｢動解析｣インプットデータの読込み中に予期しないエラーが発生しました。" &
                        numRow.ToString & "行目をチェックして下さい。" &
                        ControlChars.Lf &
                        ex.Message & ControlChars.Lf &
                        ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' テーブル入力
    ''' ・テーブル最大数は99
    ''' </summary>
    ''' <param name="getFile">テーブルファイルのパス</param>
    Public Function GetFileTableText(ByVal GetFile As String) As String

        'ファイルが存在する場合

        GetFileTableText = ""

        ' Existence is checked first so a missing path gets its own message rather than the
        ' generic open failure below.
        If System.IO.File.Exists(GetFile) = False Then
            GetFileTableText = "テーブルファイル" & GetFile & "は存在しません。"
            Exit Function
        End If
        Dim cReadStream As System.IO.StreamReader
        Try
            ' The file is decoded with code page 932, the Windows Japanese encoding.
            cReadStream = New System.IO.StreamReader(GetFile, System.Text.Encoding.GetEncoding(932))
        Catch ex As Exception
            GetFileTableText = "テーブルファイル" & GetFile & "のオープンに失敗しました。"
            Exit Function
        End Try

        Try
            Dim Row As Integer = 0
            Dim RowText As String = ""

            ' Earlier table data is discarded before reading, so each call replaces all tables
            ' instead of appending to them.
            num.Table = 0
            System.Array.Clear(Ta, 0, Ta.Length)
            Dim w_ta As Integer
            Dim w_arrX() As Double
            Dim w_arrY() As Double
            Dim tmp As Double
            Dim i As Integer
            While cReadStream.EndOfStream = False
                Row += 1
                ' Appending 200 spaces lets every fixed-offset Substring below read past the end
                ' of a short line without throwing; missing fields come out as blanks.
                RowText = cReadStream.ReadLine & Space(200)

                ' Blank lines, and lines starting with $ (comment lines), are skipped.
                If RowText.Trim.Length = 0 OrElse RowText.TrimStart.Substring(0, 1) = "$" Then
                ElseIf RowText.TrimStart.Substring(0, 7).ToUpper = "TABLED1" Then
                    ' A line whose first seven characters after leading spaces read TABLED1, in
                    ' any case, starts a new table, and any other non-comment line outside a table
                    ' is ignored. The 99-table cap is checked before the new table is counted.
                    If num.Table = 99 Then
                        GetFileTableText = "テーブルファイルの" & Row.ToString & "行目をチェックして下さい。" & vbLf & "テーブル数が制限" & 99 & "を超えています。"
                        Exit Function
                    End If
                    num.Table += 1
                    With Ta(num.Table)
                        ' The table id is the eight-character field at offsets 8 to 15 of the
                        ' untrimmed line; idx keeps the table's position in Ta.
                        If Integer.TryParse(RowText.Substring(8, 8), w_ta) = True Then
                            .id = w_ta
                            .idx = num.Table
                        Else
                            GetFileTableText = "テーブルファイルの" & Row.ToString & "行目の" & RowText.Substring(8, 8) & "をチェックして下さい。" & vbLf & "テーブルのインデックスには整数値を入力して下さい。"
                            Exit Function
                        End If
                        While cReadStream.EndOfStream = False
                            Row += 1
                            RowText = cReadStream.ReadLine & Space(200)
                            ' i takes 8, 24, 40 and 56; x is read at i and y at i + 8, so one data
                            ' line carries up to four pairs ending at offset 71.
                            For i = 8 To 56 Step 16
                                ' A blank x field or ENDT ends the whole table, not just this
                                ' line, by jumping past both loops. A blank y next to a filled x
                                ' instead fails the Y check below.
                                If RowText.Substring(i, 8).Trim.Length = 0 Or RowText.Substring(i, 8).Trim.ToUpper = "ENDT" Then
                                    GoTo Row_2
                                End If
                                If Double.TryParse(RowText.Substring(i, 8).Trim, tmp) = True Then
                                    ' Both arrays grow by one element per pair, with .nData as the
                                    ' next free index, so after three pairs they have bounds 0 to
                                    ' 2 and nData is 3.
                                    ReDim Preserve w_arrX(.nData)
                                    w_arrX(.nData) = tmp
                                Else
                                    GetFileTableText = "テーブルファイルの" & Row.ToString & "行目の" & RowText.Substring(i, 8) & "をチェックして下さい。" & vbLf & "テーブルのXには実数値を入力して下さい。"
                                    Exit Function
                                End If
                                If Double.TryParse(RowText.Substring(i + 8, 8).Trim, tmp) = True Then
                                    ReDim Preserve w_arrY(.nData)
                                    w_arrY(.nData) = tmp
                                Else
                                    GetFileTableText = "テーブルファイルの" & Row.ToString & "行目の" & RowText.Substring(i + 8, 8) & "をチェックして下さい。" & vbLf & "テーブルのYには実数値を入力して下さい。"
                                    Exit Function
                                End If
                                .nData += 1
                            Next i
                        End While
' The collected arrays are attached to the table only after its end marker; afterwards the outer
' loop resumes scanning for the next TABLED1 header.
Row_2:
                        .x = w_arrX
                        .y = w_arrY
                    End With
                End If
            End While
            ' The stream is closed as soon as reading ends and the variable is set to Nothing. The
            ' Finally block therefore closes it again only when an early exit or an exception
            ' skipped this step.
            If cReadStream IsNot Nothing Then
                cReadStream.Close()
                cReadStream = Nothing
            End If
            ' A file with no TABLED1 header is treated as an error even though it was read without
            ' fault.
            If num.Table = 0 Then
                GetFileTableText = "テーブルファイルにテーブルデータがありませんでした。"
                Exit Function
            End If

            GetFileTableText = ""

        Catch ex As Exception
            GetFileTableText = "応答加速度テーブルファイルの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        Finally
            If cReadStream IsNot Nothing Then
                cReadStream.Close()
                cReadStream = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' ビュー設定入力（適当にコルムで入力）
    ''' </summary>
    Public Function GetFileView(numRow, str) As String

        Try

            Dim intTemp As Integer
            Dim buf() As String
            Dim buf2() As Object

            ' Pads str to index 6 so the title, type and three rotation columns always exist;
            ' missing ones are then handled as empty strings.
            For i As Integer = str.Length To 6
                ReDim Preserve str(i)
                str(i) = ""
            Next i

            '--- id チェック -----------------------------------------------------------------------

            If Integer.TryParse(str(1), intTemp) = True Then
                ' Ids are limited to 1 to 99, which together with the uniqueness check below
                ' bounds the number of views at 99.
                If 99 < intTemp Then
                    GetFileView = numRow.ToString & "行目のビューデータのIDをチェックして下さい。" &
                        ControlChars.Lf &
                        "idが制限" & 99 & "を超えています。"
                    Exit Function

                ElseIf intTemp <= 0 Then
                    GetFileView = numRow.ToString & "行目のビューデータのIDをチェックして下さい。" &
                        ControlChars.Lf &
                        "idには1以上を入力して下さい。"
                    Exit Function

                Else
                    ' Duplicates are detected through InIdx rather than by scanning Vi: a nonzero
                    ' Vi entry means a view with that id is already registered.
                    If InIdx(intTemp).Vi <> 0 Then
                        GetFileView = numRow.ToString & "行目のビューデータのIDをチェックして下さい。" &
                                        ControlChars.Lf &
                                        "idが重複しています。"
                        Exit Function
                    End If
                    num.View += 1
                    Vi(num.View).id = intTemp
                    InIdx(intTemp).Vi = num.View
                End If
            Else
                GetFileView = numRow.ToString & "行目のビューデータのIDをチェックして下さい。" &
                    ControlChars.Lf &
                    "idには整数を入力して下さい。"
                Exit Function
            End If

            '--- プロティー読込み -----------------------------------------------------------------------

            buf = {"タイトル", "TYPE", "X軸回転角度", "Y軸回転角度", "Z軸回転角度"}
            ' buf2 maps a type number to its letter code; index 0 is the empty string.
            buf2 = {"", "T", "B", "R", "L", "F", "K", "O", "E", "I"}

            With Vi(num.View)

                For i As Integer = 2 To str.Length - 1
                    ' Columns are processed in ascending order, so iType from column 3 is already
                    ' set when the rotation columns are checked.
                    Select Case i
                        Case 2
                            .Title = str(i).trim
                        Case 3
                            ' The type can be given as a number 0 to 9 or as one of the letters,
                            ' e.g. 3 and r both give iType 3 with Type R.
                            If Integer.TryParse(str(i), intTemp) = True Then
                                If 0 <= intTemp AndAlso intTemp <= 9 Then
                                    .iType = intTemp
                                    .Type = buf2(.iType)
                                Else '0 <= intTemp AndAlso intTemp <= 9
                                    GetFileView = numRow.ToString & "行目のビューデータの" & buf(i - 2) & "をチェックして下さい。" &
                                        ControlChars.Lf &
                                        buf(i - 2) & "には0～9を入力して下さい。"
                                    Exit Function
                                End If
                            Else
                                ' The letter is matched after trimming and upper-casing. A blank
                                ' type matches the empty entry at index 0, so a blank column is
                                ' taken as type 0.
                                .iType = -1
                                For j As Integer = 0 To buf2.Length - 1
                                    If str(i).trim.toupper = buf2(j) Then
                                        .iType = j
                                        .Type = buf2(.iType)
                                    End If
                                Next j
                                If .iType = -1 Then
                                    GetFileView = numRow.ToString & "行目のビューデータの" & buf(i - 2) & "をチェックして下さい。" &
                                        ControlChars.Lf &
                                        "入力したTYPE:" & str(i) & "は使用出来ません。"
                                    Exit Function
                                End If
                            End If
                        Case 4 To 6
                            Dim dbl As Double
                            ' Angles are only parsed, and therefore required, for type 0. For any
                            ' other type dbl is never assigned, so RotaX, RotaY and RotaZ are all
                            ' stored as 0.
                            If .iType = 0 Then
                                If Double.TryParse(str(i), dbl) = False Then
                                    GetFileView = numRow.ToString & "行目のビューデータの" & buf(i - 2) & "をチェックして下さい。" &
                                        ControlChars.Lf &
                                        buf(i - 2) & "には実数を入力して下さい。"
                                    Exit Function
                                End If
                            End If
                            Select Case i
                                Case 4
                                    .RotaX = dbl
                                Case 5
                                    .RotaY = dbl
                                Case 6
                                    .RotaZ = dbl
                            End Select
                    End Select
                Next i

            End With

            GetFileView = ""

        Catch ex As Exception
            GetFileView = "｢ビュー｣インプットデータの読込み中に予期しないエラーが発生しました。" &
                        numRow.ToString & "行目をチェックして下さい。" &
                        ControlChars.Lf &
                        ex.Message & ControlChars.Lf &
                        ex.StackTrace
        End Try
    End Function
End Module
