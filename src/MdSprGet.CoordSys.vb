' Reads the 座標系 sheet of a Spread control row by row into the Cs array, using num.Csys as the
' running count and InIdx as a lookup from CID to row number. Reading stops at the first row whose
' non-title columns are all blank. The first data row must fill every non-title column. Each later
' row needs only a CID and copies any blank column from the row before it. On the first bad cell
' the view moves to that cell and a Japanese message is returned. Otherwise the result is an empty
' message.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread

Partial Module MdSprGet

    '===============================================================================
    '   機能：座標系シート読込み
    '   引数：SprObj        In  スプレッドオブジェクト
    '   返値：エラーメッセージ
    '===============================================================================
    Public Function SprGetCoordSys(ByVal SprObj As Object) As String
        Try
            Dim col As Integer
            Dim bln As Boolean
            Dim wCid As Integer
            Dim iCol As Integer
            Dim wVal As Double

            ' The sheet is looked up by its tab name, so it becomes the active sheet, and every
            ' cell read below comes from it.
            With SprObj
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "座標系")
                With .ActiveSheet

                    '項目の有無チェック
                    For row As Integer = 0 To .RowCount - 1
                        ' Column 0 is never examined. A title alone does not count as data, so a
                        ' row with only a title ends the read just like an empty row.
                        bln = False
                        For col = 1 To .ColumnCount - 1
                            If .ColumnHeader.Cells(0, col).Text <> "タイトル" Then
                                '項目無し行はデータ無し
                                If .Cells(row, col).Text.Trim.Length <> 0 Then
                                    bln = True
                                    Exit For
                                End If
                            End If
                        Next col
                        '行データ無しでExit
                        If bln = False Then Exit For
                        ' num.Csys is still zero only for the first data row. The required-field
                        ' check therefore runs once, and later rows may leave fields blank to
                        ' inherit them.
                        If num.Csys = 0 Then
                            '●座標系の必須入力チェック
                            For col = 1 To .ColumnCount - 1
                                If .ColumnHeader.Cells(0, col).Text <> "タイトル" Then
                                    ' This tests the untrimmed length, so a cell holding only
                                    ' spaces passes this check. It then fails later as a number,
                                    ' or becomes an empty title after Trim.
                                    If .Cells(row, col).Text.Length = 0 Then
                                        MdSprChange.SprTopLeftActive(SprObj, row, col)
                                        SprGetCoordSys = "最初の行の" & .ColumnHeader.Cells(0, col).Text & "は必ず入力して下さい。"
                                        Exit Function
                                    End If
                                End If
                            Next col
                        End If
                        '座標系データをセット
                        num.Csys = num.Csys + 1
                        ' num.Csys was already incremented, so Cs is filled from index 1 upward
                        ' and the current row is always Cs(num.Csys).
                        For iCol = 1 To .ColumnCount - 1
                            If .ColumnHeader.Cells(0, iCol).Text = "CID" Then
                                ' CID is checked on every row and never inherited. Two coordinate
                                ' systems therefore cannot share an id by default.
                                If .Cells(row, iCol).Text.Length = 0 Then
                                    MdSprChange.SprTopLeftActive(SprObj, row, iCol)
                                    SprGetCoordSys = .ColumnHeader.Cells(0, iCol).Text & "は必ず入力して下さい。"
                                    Exit Function
                                End If
                            End If

                            If .Cells(row, iCol).Text.Length <> 0 Then
                                '●座標系のセット
                                Select Case .ColumnHeader.Cells(0, iCol).Text
                                    Case "CID"
                                        If Integer.TryParse(.Cells(row, iCol).Text, wCid) = False Then
                                            MdSprChange.SprTopLeftActive(SprObj, row, iCol)
                                            SprGetCoordSys = .ColumnHeader.Cells(0, iCol).Text & "には整数を入力して下さい。"
                                            Exit Function
                                        Else
                                            ' Zero and negative values are rejected. This keeps
                                            ' index 0 of InIdx unused and lets InIdx(…).Cs = 0
                                            ' mean "no system with this CID".
                                            If wCid <= 0 Then
                                                MdSprChange.SprTopLeftActive(SprObj, row, iCol)
                                                SprGetCoordSys = .ColumnHeader.Cells(0, iCol).Text & "には1以上を入力して下さい。"
                                                Exit Function
                                            End If
                                        End If

                                        If .ColumnHeader.Cells(0, iCol).Text = "CID" Then
                                            ' A nonzero entry means an earlier row already claimed
                                            ' this CID. For example, rows with CIDs 3, 7, 3 fail
                                            ' on the third row, because InIdx(3).Cs already holds
                                            ' 1.
                                            If InIdx(wCid).Cs <> 0 Then
                                                MdSprChange.SprTopLeftActive(SprObj, row, iCol)
                                                SprGetCoordSys = "CIDが重複しています。同じCIDは使用しないで下さい。"
                                                Exit Function
                                            Else
                                                Cs(num.Csys).id = wCid
                                                InIdx(wCid).Cs = num.Csys
                                            End If
                                        End If

                                    Case "タイトル"
                                        Cs(num.Csys).Title = .Cells(row, iCol).Text.trim

                                    Case "座標系"
                                        ' The cell's Value, not its Text, is assigned. With Option
                                        ' Strict Off, the conversion to the field's type happens
                                        ' at run time.
                                        Cs(num.Csys).type = .Cells(row, iCol).value
                                    Case Else
                                        ' Every column not named above is parsed as a real number
                                        ' first, even when its header matches none of the six
                                        ' cases below. Such a column is still validated but its
                                        ' value is discarded.
                                        If Double.TryParse(.Cells(row, iCol).Text, wVal) = False Then
                                            MdSprChange.SprTopLeftActive(SprObj, row, iCol)
                                            SprGetCoordSys = .ColumnHeader.Cells(0, iCol).Text & "には実数を入力して下さい。"
                                            Exit Function
                                        End If

                                        Select Case .ColumnHeader.Cells(0, iCol).Text
                                            Case "原点X" : Cs(num.Csys).x = wVal
                                            Case "原点Y" : Cs(num.Csys).y = wVal
                                            Case "原点Z" : Cs(num.Csys).z = wVal
                                            Case "X軸回転角度" : Cs(num.Csys).rotx = wVal
                                            Case "Y軸回転角度" : Cs(num.Csys).roty = wVal
                                            Case "Z軸回転角度" : Cs(num.Csys).rotz = wVal
                                        End Select
                                End Select
                            ElseIf num.Csys <> 1 Then
                                '２行目以降は項目無しでデフォルト値
                                Select Case .ColumnHeader.Cells(0, iCol).Text
                                    Case "タイトル" : Cs(num.Csys).Title = Cs(num.Csys - 1).Title
                                    Case "座標系" : Cs(num.Csys).type = Cs(num.Csys - 1).type
                                    Case "原点X" : Cs(num.Csys).x = Cs(num.Csys - 1).x
                                    Case "原点Y" : Cs(num.Csys).y = Cs(num.Csys - 1).y
                                    Case "原点Z" : Cs(num.Csys).z = Cs(num.Csys - 1).z
                                    Case "X軸回転角度" : Cs(num.Csys).rotx = Cs(num.Csys - 1).rotx
                                    Case "Y軸回転角度" : Cs(num.Csys).roty = Cs(num.Csys - 1).roty
                                    Case "Z軸回転角度" : Cs(num.Csys).rotz = Cs(num.Csys - 1).rotz
                                End Select
                            End If
                        Next
                    Next row
                End With
            End With

            SprGetCoordSys = ""
        Catch EX As Exception
            ' Any runtime error, including one raised while indexing Cs or InIdx, is returned as
            ' text together with its message and stack trace instead of propagating.
            SprGetCoordSys = "｢座標系｣シートの読込み中に予期しないエラーが発生しました。" & vbLf & EX.Message & vbLf & EX.StackTrace
        End Try
    End Function
End Module
