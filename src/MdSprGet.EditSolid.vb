' Reads the "ソリッド編集" sheet row by row into the shared Gm geometry array, giving each row a new
' slot numbered by num.Geometry and recording its key ID in InIdx. The TYPE column decides how the
' shared tolerance column and the ID columns are stored, so TYPE must sit to the left of them. A
' blank tolerance cell takes the value of the latest earlier row of the same type. Reading stops
' at the first fully blank row. The first check that fails marks the offending cell with
' SprTopLeftActive and returns a message; an empty string means success.
Imports BELVOZA.MdMain
Imports BELVOZA.MdSprChange
Imports BELVOZA.MdSprInit

Partial Module MdSprGet

    ''' <summary>
    ''' ソリッドデータシートを読み込む
    ''' </summary>
    ''' <param name="SprObj">シート情報</param>
    ''' <returns>エラーメッセージ</returns>
    Public Function SprGetEditSolid(ByVal SprObj As Object) As String
        ' Hold the Gm index of the latest row read for each of the types ST, FI, CH and SH. A zero
        ' means no earlier row of that type has been read in this call, so a blank tolerance cell
        ' for that type is an error.
        Dim GeoTmp, StTmp, FiTmp, ChTmp, ShTmp As Integer
        ' Collects the referenced IDs of the current row. The first ReDim Preserve in each row
        ' cuts it back to one element, so the array assigned to lid holds only that row's IDs.
        Dim tmpArr() As Integer

        Try
            Dim IntValue As Integer
            Dim dblValue As Double

            With SprObj
                ' Selects the sheet by its title. Every cell read below comes from that sheet's
                ' ActiveSheet.
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "ソリッド編集")

                With .ActiveSheet
                    For intGyou As Integer = 0 To .RowCount - 1

                        Dim intIdCnt As Integer = 0
                        'データの種類が入力されていない=データなしの場合、終了
                        Dim BlnTrue As Boolean
                        BlnTrue = False
                        Dim inID1 As Integer = 0
                        ' Scans the whole row for any non-blank cell. One entry anywhere is enough
                        ' to treat the row as data.
                        For intRetu As Integer = 0 To .ColumnCount - 1
                            If .Cells(intGyou, intRetu).Text.Trim.Length <> 0 Then
                                BlnTrue = True
                                Exit For
                            End If
                        Next
                        ' A fully blank row ends the read, so rows below the first gap are never
                        ' loaded.
                        If BlnTrue = False Then
                            Exit For
                        End If

                        ' Column 0 must be filled on every data row, not only the first. A row
                        ' with data elsewhere but an empty first column is rejected.
                        If .Cells(intGyou, 0).Text.Trim.Length = 0 Then
                            SprTopLeftActive(SprObj, intGyou, 0)
                            Return "最初の行の" & .ColumnHeader.Cells(0, 0).Text & "は必ず入力して下さい。"

                        End If

                        ' The counter is advanced before any cell is read, so every write in this
                        ' row targets the new Gm slot.
                        num.Geometry += 1

                        For intRetu As Integer = 0 To .ColumnCount - 1
                            ' Only focusable cells are read, so locked cells of unused columns are
                            ' skipped; a blank focusable cell takes the earlier row's value below.
                            If .cells(intGyou, intRetu).CanFocus AndAlso .Cells(intGyou, intRetu).Text.Length <> 0 Then
                                If .Cells(intGyou, intRetu).Text.Length <> 0 Then
                                    ' Columns are matched by their header text, not their
                                    ' position. Renaming a header changes which branch reads the
                                    ' column, or sends it to Case Else.
                                    Select Case .ColumnHeader.Cells(0, intRetu).Text
                                        Case "TYPE"
                                            Gm(num.Geometry).Type = .Cells(intGyou, intRetu).Text()
                                            ' Type keeps the displayed text that the string
                                            ' comparisons below use. iType keeps the cell's Value,
                                            ' which is tested for 180 after the row.
                                            Gm(num.Geometry).iType = .Cells(intGyou, intRetu).Value()

                                        ' Checks run in order: integer, at least 1, at most
                                        ' 999999, then not used by another geometry. The first one
                                        ' that fails returns its message.
                                        Case "ID"
                                            ' キーID

                                            ' 整数以外エラー
                                            If Int32.TryParse(.Cells(intGyou, intRetu).Text, IntValue) = False Then
                                                SprTopLeftActive(SprObj, intGyou, intRetu)
                                                Return .ColumnHeader.Cells(0, intRetu).Text & "には整数を入力して下さい。"

                                            ElseIf IntValue <= 0 Then
                                                ' 1以上のみ
                                                SprTopLeftActive(SprObj, intGyou, intRetu)
                                                Return .ColumnHeader.Cells(0, intRetu).Text & "には1以上を入力して下さい。"

                                            ElseIf IntValue > MAX_INDEX Then
                                                SprTopLeftActive(SprObj, intGyou, intRetu)
                                                Return "IDが最大値を超えています。IDの最大値は" & MAX_INDEX & "です。"
                                            ElseIf InIdx(IntValue).Gm <> 0 Then
                                                SprTopLeftActive(SprObj, intGyou, intRetu)
                                                Return "IDが他のジオメトリIDと重複しています。同じIDは使用しないで下さい。"

                                            End If

                                            Gm(num.Geometry).id = IntValue
                                            InIdx(IntValue).Gm = num.Geometry

                                        ' One column serves four meanings: gap tolerance for ST,
                                        ' radius for FI, length for CH and thickness for SH. Which
                                        ' one it is comes from the Type already read in this row.
                                        Case "ｷﾞｬｯﾌﾟ許容誤差" & vbLf & "半径/長さ/厚さ"
                                            ' ギャップ許容誤差

                                            ' 数値以外エラー
                                            If Double.TryParse(.Cells(intGyou, intRetu).Text, dblValue) = False Then
                                                SprTopLeftActive(SprObj, intGyou, intRetu)
                                                Return .ColumnHeader.Cells(0, intRetu).Text & "には数値を入力して下さい。"

                                            ElseIf dblValue <= 0 Then
                                                ' 0より大きいのみ
                                                SprTopLeftActive(SprObj, intGyou, intRetu)
                                                ' The message for a value of zero or less is worded
                                                ' by type. For example, a row of type FI with 0
                                                ' reports the fillet radius.
                                                Dim strType As String
                                                strType = Gm(num.Geometry).Type
                                                Select Case strType
                                                    Case "ST"
                                                        Return "ギャップ許容誤差には0より大きい値を入力して下さい。"
                                                    Case "FI"
                                                        Return "フィレットの半径には0より大きい値を入力して下さい。"
                                                    Case "CH"
                                                        Return "面取りの長さには0より大きい値を入力して下さい。"
                                                    Case "SH"
                                                        Return "シェルの厚さには0より大きい値を入力して下さい。"
                                                End Select
                                            End If
                                            Dim strType2 As String
                                            strType2 = Gm(num.Geometry).Type
                                            ' Stores the parsed value in the field that matches
                                            ' the type. For example, CH with 2.5 sets Leng to 2.5.
                                            Select Case strType2
                                                Case "ST"
                                                    Gm(num.Geometry).Tol = dblValue
                                                Case "FI"
                                                    Gm(num.Geometry).Rad = dblValue
                                                Case "CH"
                                                    Gm(num.Geometry).Leng = dblValue
                                                Case "SH"
                                                    Gm(num.Geometry).Thic = dblValue
                                            End Select

                                        Case "ソリッドID"
                                            ' Only SH, REMO, CO and EM keep the solid ID, in p1.
                                            ' For other types the column is read but ignored.
                                            Select Case Gm(num.Geometry).Type
                                                Case "SH", "REMO", "CO", "EM"
                                                    Gm(num.Geometry).p1 = .Cells(intGyou, intRetu).Value()
                                            End Select

                                        Case Else
                                            ' Any other header whose first two characters are "ID"
                                            ' is treated as a referenced-ID column.
                                            If .ColumnHeader.Cells(0, intRetu).Text.substring(0, 2) = "ID" Then
                                                ' ID

                                                ' 整数以外エラー
                                                If Int32.TryParse(.Cells(intGyou, intRetu).Text, IntValue) = False Then
                                                    SprTopLeftActive(SprObj, intGyou, intRetu)
                                                    Return .ColumnHeader.Cells(0, intRetu).Text & "には整数を入力して下さい。"
                                                End If

                                                Select Case Gm(num.Geometry).Type
                                                    ' For CO and EM each such column writes to p2, so
                                                    ' the rightmost filled ID column wins and nothing is
                                                    ' added to the ID list.
                                                    Case "CO", "EM"

                                                        Gm(num.Geometry).p2 = .Cells(intGyou, intRetu).Value()

                                                    Case Else
                                                        ' Remembers where the ID1 column is, so that the
                                                        ' count checks after the row can point at it.
                                                        If .ColumnHeader.Cells(0, intRetu).Text.substring(0, 3) = "ID1" Then
                                                            inID1 = intRetu

                                                        End If

                                                        ReDim Preserve tmpArr(intIdCnt)
                                                        tmpArr(intIdCnt) = IntValue

                                                        intIdCnt += 1
                                                End Select

                                            End If
                                    End Select
                                End If

                            ' The cell can take focus but is blank. Only the tolerance column has
                            ' a fallback; other blank cells are left unset.
                            ElseIf .cells(intGyou, intRetu).CanFocus Then
                                If .ColumnHeader.Cells(0, intRetu).Text = "ｷﾞｬｯﾌﾟ許容誤差" & vbLf & "半径/長さ/厚さ" Then
                                    Select Case Gm(num.Geometry).Type
                                        Case "ST"
                                            If StTmp = 0 Then
                                                SprTopLeftActive(SprObj, intGyou, intRetu)
                                                Return .ColumnHeader.Cells(0, intRetu).Text & "は必ず入力して下さい。"
                                            End If
                                            ' Copies from the latest earlier ST row. For example,
                                            ' if row 1 is ST with 0.01 and row 2 is ST with a
                                            ' blank cell, row 2 also gets 0.01.
                                            Gm(num.Geometry).Tol = Gm(StTmp).Tol
                                        Case "FI"
                                            If FiTmp = 0 Then
                                                SprTopLeftActive(SprObj, intGyou, intRetu)
                                                Return .ColumnHeader.Cells(0, intRetu).Text & "は必ず入力して下さい。"
                                            End If
                                            Gm(num.Geometry).Rad = Gm(FiTmp).Rad
                                        Case "CH"
                                            If ChTmp = 0 Then
                                                SprTopLeftActive(SprObj, intGyou, intRetu)
                                                Return .ColumnHeader.Cells(0, intRetu).Text & "は必ず入力して下さい。"
                                            End If
                                            Gm(num.Geometry).Leng = Gm(ChTmp).Leng
                                        Case "SH"
                                            If ShTmp = 0 Then
                                                SprTopLeftActive(SprObj, intGyou, intRetu)
                                                Return .ColumnHeader.Cells(0, intRetu).Text & "は必ず入力して下さい。"
                                            End If
                                            Gm(num.Geometry).Thic = Gm(ShTmp).Thic
                                    End Select
                                End If
                            End If
                        Next

                        With Gm(num.Geometry)

                            ' CO and EM are exempt from the ID count checks, because their IDs
                            ' went to p2 instead of the list.
                            If .Type = "CO" Or .Type = "EM" Then
                            ElseIf intIdCnt = 0 Then
                                ' If no ID1 column was seen, inID1 stays 0 and the error points at
                                ' the first column.
                                SprTopLeftActive(SprObj, intGyou, inID1)
                                Return "IDをチェックして下さい。" & vbLf & "IDは最低1入力して下さい。"
                            ElseIf (.iType = 180) And (intIdCnt < 2) Then
                                SprTopLeftActive(SprObj, intGyou, inID1)
                                Return "IDをチェックして下さい。" & vbLf & "IDは最低2つ入力して下さい。"

                            Else
                                ' nId records how many IDs were listed, and lid takes this row's
                                ' array.
                                .nId = intIdCnt

                                .lid = tmpArr

                            End If

                        End With

                        ' Recorded only after the row passes every check. The next blank tolerance
                        ' cell of this type then copies from this row.
                        GeoTmp = num.Geometry
                        With Gm(num.Geometry)
                            Select Case .Type
                                Case "ST"
                                    StTmp = GeoTmp
                                Case "FI"
                                    FiTmp = GeoTmp
                                Case "CH"
                                    ChTmp = GeoTmp
                                Case "SH"
                                    ShTmp = GeoTmp
                            End Select
                        End With
                    Next

                End With
            End With
            SprGetEditSolid = ""

        Catch ex As Exception
            ' Any unexpected exception is turned into the returned message, with its text and
            ' stack trace, instead of being thrown to the caller.
            SprGetEditSolid = "｢ソリッド編集｣シートの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
