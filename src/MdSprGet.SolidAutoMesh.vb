' Reads the "ソリッドオートメッシュ" sheet row by row into the Sop array, validating each cell, and returns
' an error message, or an empty string when every row was accepted. Each non-blank row advances
' num.SolidAutoMesh and fills Sop at that index, while InIdx maps each ID back to the row that
' claimed it so duplicates are refused. Columns are identified by the text of the two header rows,
' and most blank cells in later rows inherit the previous row's value, so the first row must
' supply the required settings. On a validation failure the offending cell is activated and the
' function exits at once, leaving the rows already read stored. With Option Strict Off, SprObj and
' its cells are late bound.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports System.Runtime.InteropServices
Imports FarPoint.Win.Spread.CellType
Imports FemapNet

Partial Module MdSprGet

    '**********************************************************************************
    '	機能：ソリッドオートメッシュスレッドから｢ソリッドオートメッシュ｣シートを取得
    '**********************************************************************************
    Public Function SprGetSolidAutoMesh(ByVal SprObj As Object) As String
        Dim row, col As Integer
        Dim dValue As Double
        Dim name, sub_w As String
        ' end_row is the Sop index of the previously read row and stays 0 while the first row is
        ' read. idx receives the last integer parsed by Integer.TryParse and is refreshed only for
        ' the four ID columns.
        Dim end_row, idx As Integer
        Try
            ' name and sub_w hold the top and second header text. They are cleared per row but not
            ' per column, so a column with a blank header cell keeps the text of the nearest
            ' non-blank header to its left, which lets one header span several columns.
            name = "" : sub_w = ""
            end_row = 0
            With SprObj
                ' Selects the sheet by its name so the ActiveSheet references below address it.
                .ActiveSheetIndex = GetSheetIndex(SprObj, "ソリッドオートメッシュ")
                With .ActiveSheet
                    ' Rows are read until the first one whose data columns are all blank, and
                    ' every row below that one is ignored.
                    For row = 0 To .RowCount - 1
                        Dim nodata As Boolean = False
                        name = "" : sub_w = ""
                        ' Column 0 takes no part in the blank-row test or in reading.
                        For col = 1 To .ColumnCount - 1
                            With .Cells(row, col)
                                If .Text.Trim.Length <> 0 Then
                                    nodata = True
                                    Exit For
                                End If
                            End With
                        Next col
                        If nodata = False Then Exit For 'データが無い場合はExit For
                        ' The counter is advanced before the row is read, so Sop is filled upward
                        ' from the value the counter had on entry plus one. This function never
                        ' resets it.
                        num.SolidAutoMesh += 1
                        For col = 1 To .ColumnCount - 1
                            ' Columns whose cell cannot take focus are skipped along with their
                            ' headers, so name and sub_w keep the previous column's values across
                            ' them.
                            If .cells(row, col).CanFocus Then
                                With .ColumnHeader.Cells(0, col)
                                    If .Text.length <> 0 Then
                                        name = Replace(.Text, vbLf, "")
                                    End If
                                End With
                                With .ColumnHeader.Cells(1, col)
                                    If .Text.length <> 0 Then
                                        sub_w = Replace(.Text, vbLf, "")
                                    End If
                                End With
                                ' ID is checked for emptiness before the general blank-cell
                                ' handling because it is never inherited from the previous row.
                                If name = "ID" Then
                                    If .Cells(row, col).Text.Length = 0 Then
                                        ' SprTopLeftActive brings the offending cell into view
                                        ' before the message is returned, and every validation
                                        ' exit below follows the same pattern.
                                        SprTopLeftActive(SprObj, row, col)
                                        SprGetSolidAutoMesh = .ColumnHeader.Cells(0, col).Text & "は必ず入力して下さい。"
                                        Exit Function
                                    End If
                                End If
                                With .Cells(row, col)

                                    If .Text.length <> 0 Then
                                        ' Integer parsing applies only to these four columns. For
                                        ' any other column idx keeps a stale value that is not
                                        ' read.
                                        If name = "ID" OrElse name = "最初のID" OrElse name = "最後のID" OrElse name = "IDの増分" Then
                                            If Integer.TryParse(.Text, idx) = False Then
                                                SprTopLeftActive(SprObj, row, col)
                                                SprGetSolidAutoMesh = name & "には整数を入力して下さい。"
                                                Exit Function
                                            End If
                                        End If
                                        Select Case name
                                            Case "TYPE"
                                                Sop(num.SolidAutoMesh).Type = .Text
                                                Sop(num.SolidAutoMesh).iType = .Value
                                            Case "ID"
                                                ' ID must lie in 1..MAX_INDEX and be unused. A
                                                ' nonzero InIdx(idx).Sop means an earlier row
                                                ' already claimed it, including rows from an earlier
                                                ' call, since InIdx is not cleared here.
                                                If idx < 1 Then
                                                    SprTopLeftActive(SprObj, row, col)
                                                    SprGetSolidAutoMesh = name & "には1以上を入力して下さい。"
                                                    Exit Function
                                                ElseIf idx > MAX_INDEX Then
                                                    SprTopLeftActive(SprObj, row, col)
                                                    SprGetSolidAutoMesh = "IDが最大値を超えています。IDの最大値は" & MAX_INDEX & "です。"
                                                    Exit Function
                                                ElseIf InIdx(idx).Sop <> 0 Then
                                                    SprTopLeftActive(SprObj, row, col)
                                                    SprGetSolidAutoMesh = "IDが他のソリッドオートメッシュIDと重複しています。同じIDは使用しないで下さい。"
                                                    Exit Function
                                                End If
                                                Sop(num.SolidAutoMesh).id = idx
                                                ' Records the reverse mapping from ID to row index,
                                                ' so a later row with the same ID fails the check
                                                ' above.
                                                InIdx(idx).Sop = num.SolidAutoMesh
                                            Case "最初のID"
                                                ' A first ID of 0 is accepted and switches the range
                                                ' off, so 最後のID and IDの増分 skip validation and
                                                ' storage through Exit Select. This works only
                                                ' because the 最初のID column is read before them.
                                                If idx < 0 Then
                                                    SprTopLeftActive(SprObj, row, col)
                                                    SprGetSolidAutoMesh = name & "には0以上を入力して下さい。"
                                                    Exit Function
                                                End If
                                                Sop(num.SolidAutoMesh).idf = idx
                                            Case "最後のID"
                                                If Sop(num.SolidAutoMesh).idf = 0 Then Exit Select

                                                ' Example: with idf = 10, a last ID of 5 is refused
                                                ' with a message asking for 10 or more, while 10
                                                ' itself is stored.
                                                If idx < Sop(num.SolidAutoMesh).idf Then
                                                    SprTopLeftActive(SprObj, row, col)
                                                    SprGetSolidAutoMesh = name & "には" & Sop(num.SolidAutoMesh).idf & "以上を入力して下さい。"
                                                    Exit Function
                                                Else
                                                    Sop(num.SolidAutoMesh).idl = idx
                                                End If
                                            Case "IDの増分"
                                                ' The increment is only checked and stored when the
                                                ' range is active, and it must then be at least 1.
                                                If Sop(num.SolidAutoMesh).idf = 0 Then Exit Select
                                                If idx < 1 Then
                                                    SprTopLeftActive(SprObj, row, col)
                                                    SprGetSolidAutoMesh = name & "には1以上を入力して下さい。"
                                                    Exit Function
                                                Else
                                                    Sop(num.SolidAutoMesh).inc = idx
                                                End If
                                            Case "要素タイプ"
                                                Sop(num.SolidAutoMesh).elemshape = .Value
                                            Case "表面メッシュ"
                                                Sop(num.SolidAutoMesh).surfacemeshonly = .Value
                                            Case "4面体生成比"
                                                ' The value must parse as a Double. Negative values
                                                ' are refused while 0 passes, and the message names
                                                ' the sub-header text in sub_w rather than name.
                                                If Double.TryParse(.Text, dValue) = False Then
                                                    SprTopLeftActive(SprObj, row, col)
                                                    SprGetSolidAutoMesh = sub_w & "には実数を入力して下さい。"
                                                    Exit Function
                                                ElseIf dValue < 0 Then
                                                    SprTopLeftActive(SprObj, row, col)
                                                    SprGetSolidAutoMesh = sub_w & "には0より大きい値を入力して下さい。"
                                                    Exit Function
                                                End If
                                                Sop(num.SolidAutoMesh).tetgrowth = dValue
                                            Case "平面要素チェック"
                                                Sop(num.SolidAutoMesh).checksurfelem = .Value
                                            Case "平面要素削除"
                                                Sop(num.SolidAutoMesh).deleteSurfElem = .Value
                                        End Select
                                        ' These two fields are matched on the second header row,
                                        ' not the top one. They are tested after the name-based
                                        ' Select Case, so a column can match both.
                                        If sub_w = "ジオメトリ上に移動" Then
                                            Sop(num.SolidAutoMesh).midsidegeom = .Value
                                        ElseIf sub_w = "ねじれ角" Then
                                            If Double.TryParse(.Text, dValue) = False Then
                                                SprTopLeftActive(SprObj, row, col)
                                                SprGetSolidAutoMesh = sub_w & "には実数を入力して下さい。"
                                                Exit Function
                                            ElseIf dValue < 0 Then
                                                SprTopLeftActive(SprObj, row, col)
                                                SprGetSolidAutoMesh = sub_w & "には0より大きい値を入力して下さい。"
                                                Exit Function
                                            End If
                                            Sop(num.SolidAutoMesh).midsideangle = dValue
                                        End If
                                    Else
                                        '一行目のデータが入力されていない場合はエラー
                                        If end_row = 0 Then
                                            ' In the first row there is no earlier row to inherit
                                            ' from, so these fields must be filled.
                                            Select Case name
                                                Case "最初のID", "要素タイプ", "表面メッシュ", "4面体生成比", "平面要素チェック", "平面要素削除"
                                                    SprTopLeftActive(SprObj, row, col)
                                                    SprGetSolidAutoMesh = "最初の" & name & "は必ず入力して下さい。"
                                                    Exit Function
                                                Case "最後のID"
                                                    ' 最後のID and IDの増分 are required in the first row only
                                                    ' when a nonzero 最初のID was stored for it.
                                                    If Sop(num.SolidAutoMesh).idf <> 0 Then
                                                        SprTopLeftActive(SprObj, row, col)
                                                        SprGetSolidAutoMesh = "最初の" & name & "は必ず入力して下さい。"
                                                        Exit Function
                                                    End If
                                                Case "IDの増分"
                                                    If Sop(num.SolidAutoMesh).idf <> 0 Then
                                                        SprTopLeftActive(SprObj, row, col)
                                                        SprGetSolidAutoMesh = "最初の" & name & "は必ず入力して下さい。"
                                                        Exit Function
                                                    End If
                                            End Select
                                            ' The two sub-header fields are likewise required in
                                            ' the first row.
                                            If sub_w = "ジオメトリ上に移動" Then
                                                SprTopLeftActive(SprObj, row, col)
                                                SprGetSolidAutoMesh = "最初の" & sub_w & "は必ず入力して下さい。"
                                                Exit Function
                                            ElseIf sub_w = "ねじれ角" Then
                                                SprTopLeftActive(SprObj, row, col)
                                                SprGetSolidAutoMesh = "最初の" & sub_w & "は必ず入力して下さい。"
                                                Exit Function
                                            End If
                                        End If
                                        ' In later rows a blank cell copies the value stored for
                                        ' the previous row at Sop(end_row). For example, if row 1
                                        ' had 4面体生成比 1.5 and row 2 leaves it empty, row 2 also
                                        ' gets 1.5. A blank TYPE is left unset.
                                        Select Case name
                                            Case "TYPE"
                                            ' A blank 最初のID is refused on every row, so unlike
                                            ' most fields it is never inherited.
                                            Case "最初のID"
                                                SprTopLeftActive(SprObj, row, col)
                                                SprGetSolidAutoMesh = name & "は必ず入力して下さい。"
                                                Exit Function
                                            Case "最後のID"
                                                If Sop(num.SolidAutoMesh).idf = 0 Then Exit Select
                                                ' The inherited last ID and increment are copied
                                                ' only while this row's range is active.
                                                Sop(num.SolidAutoMesh).idl = Sop(end_row).idl
                                            Case "IDの増分"
                                                If Sop(num.SolidAutoMesh).idf = 0 Then Exit Select
                                                Sop(num.SolidAutoMesh).inc = Sop(end_row).inc
                                            Case "要素タイプ"
                                                Sop(num.SolidAutoMesh).elemshape = Sop(end_row).elemshape
                                            Case "表面メッシュ"
                                                Sop(num.SolidAutoMesh).surfacemeshonly = Sop(end_row).surfacemeshonly
                                            Case "4面体生成比"
                                                Sop(num.SolidAutoMesh).tetgrowth = Sop(end_row).tetgrowth
                                            Case "平面要素チェック"
                                                Sop(num.SolidAutoMesh).checksurfelem = Sop(end_row).checksurfelem
                                            Case "平面要素削除"
                                                Sop(num.SolidAutoMesh).deleteSurfElem = Sop(end_row).deleteSurfElem
                                        End Select
                                        If sub_w = "ジオメトリ上に移動" Then
                                            Sop(num.SolidAutoMesh).midsidegeom = Sop(end_row).midsidegeom
                                        ElseIf sub_w = "ねじれ角" Then
                                            Sop(num.SolidAutoMesh).midsideangle = Sop(end_row).midsideangle
                                        End If
                                    End If
                                End With
                            End If
                            ' This is recomputed after every column, so the value left after the
                            ' last column follows the final elemshape. For example, elemshape 1
                            ' gives 1, while 0 or 2 gives 0.
                            Sop(num.SolidAutoMesh).makemidside = Sop(num.SolidAutoMesh).elemshape Mod 2
                        Next col
                        ' Stores this row's index so the next row's blank cells inherit from it.
                        end_row = num.SolidAutoMesh
                    Next row
                End With
            End With
            ' An empty string tells the caller that every row was accepted.
            SprGetSolidAutoMesh = ""
        Catch ex As Exception
            ' Any unexpected exception becomes a message carrying its text and stack trace, so
            ' errors reach the caller through the return value instead of being thrown.
            SprGetSolidAutoMesh = _
                "｢ソリッドオートメッシュ｣シートの読込み中に予期しないエラーが発生しました。" & vbLf _
                & ex.Message & vbLf _
                & ex.StackTrace
        End Try
    End Function

End Module
