' Reads the layer-settings sheet of a Spread control row by row into the layer table Ly, checking
' each cell and returning either an error message, with the offending cell made active, or an
' empty string on success. Each filled row takes the next number in num.LayerId. Its ID is
' registered in InIdx to catch duplicates, and its LAYER must already be marked in InIdx. Columns
' from the fourth on form a list of entity IDs and ranges, checked against InIdx flags chosen by
' the row's first cell, so InIdx must be filled before this runs.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports System.Math

Partial Module MdSprGet
    '=========================================================================================
    ' 機能      : スプレッドから入力データ取得（レイヤ設定）
    ' 返り値    : 文字列    - 空文字以外の場合、エラーあり
    '=========================================================================================
    Public Function SprGetlayerId(ByVal SprObj As Object) As String

        Try

            ' Label prefix for the "ID not found" message, set by the P, C or S branch of the
            ' current list entry.
            Dim sht As String = ""
            ' Shared parse target for the ID, LAYER and list columns; each TryParse overwrites it.
            Dim id As Integer = 0
            Dim endNo As Integer
            Dim startNo As Integer
            Dim isPoint As Boolean
            ' List entries of the current row, kept raw: a negative value marks the end of a range
            ' that starts after the previous entry.
            Dim idList() As Integer

            With SprObj
                ' Switching the active sheet is what makes the following With .ActiveSheet read
                ' the layer sheet, and the sheet stays active for the caller afterwards.
                .ActiveSheetIndex = GetSheetIndex(SprObj, "レイヤ設定")  'シートインデックス
                With .ActiveSheet   'レイヤ設定シート

                    Dim r As Integer '行インデックス
                    Dim c As Integer '列インデックス

                    'レイヤ
                    For r = 0 To .RowCount - 1
                        Dim exist As Boolean
                        ' A variable declared inside a VB loop keeps its value across iterations,
                        ' so it must be reset here for each row.
                        exist = False
                        For c = 0 To .ColumnCount - 1
                            ' Only focusable cells count, so text in locked or label cells does
                            ' not make a row look filled.
                            If .Cells(r, c).CanFocus Then
                                If .Cells(r, c).Text.Trim.Length <> 0 Then
                                    exist = True
                                    Exit For
                                End If
                            End If
                        Next c
                        ' The first row with no text ends the input, and any filled rows below it
                        ' are ignored.
                        If exist = False Then Exit For
                        Dim recordStartCol As Integer = 0
                        ' Only the first record must have columns 0 to 2 filled, and the message
                        ' names the missing column by its header text.
                        If num.LayerId = 0 Then
                            For recordStartCol = 0 To 2
                                If .Cells(r, recordStartCol).Text.Length = 0 Then
                                    SprTopLeftActive(SprObj, r, recordStartCol)
                                    SprGetlayerId = "最初の行の" & .ColumnHeader.Cells(0, recordStartCol).Text & "は必ず入力して下さい。"
                                    Exit Function
                                End If
                            Next
                        End If
                        ' The counter is advanced before any field is stored, so Ly, InIdx and the
                        ' error paths all refer to the new layer number.
                        num.LayerId += 1 'レイヤNo
                        ' Erase leaves idList as Nothing, so a row without list entries stores
                        ' Nothing rather than the previous row's list.
                        Erase idList

                        For cc As Integer = 0 To .ColumnCount - 1
                            ' Blank cells are skipped entirely, leaving the matching Ly field as
                            ' it was.
                            If .Cells(r, cc).Text.Length <> 0 Then
                                'ラベル
                                Select Case .ColumnHeader.Cells(0, cc).Text
                                    Case "TYPE"
                                        ' Uses the cell's Value rather than its Text.
                                        Ly(num.LayerId).iType = CInt(.Cells(r, cc).value)
                                    Case "ID"
                                        If Integer.TryParse(CStr(.Cells(r, cc).Text), id) = False Then
                                            SprTopLeftActive(SprObj, r, cc)
                                            SprGetlayerId = .ColumnHeader.Cells(0, cc).Text & "には整数を入力して下さい。"
                                            Exit Function
                                        End If
                                        If id <= 0 Then
                                            SprTopLeftActive(SprObj, r, cc)
                                            SprGetlayerId = .ColumnHeader.Cells(0, cc).Text & "には1以上を入力して下さい。"
                                            Exit Function
                                        End If
                                        ' InIdx(id).Ly holds the layer number that owns this ID;
                                        ' under Option Strict Off any nonzero number reads as
                                        ' True, which means the ID is already taken.
                                        If InIdx(id).Ly Then
                                            SprTopLeftActive(SprObj, r, cc)
                                            SprGetlayerId = "入力のIDが重複しています。IDを確認して下さい。"
                                            Exit Function
                                        Else
                                            InIdx(id).Ly = num.LayerId
                                            Ly(num.LayerId).id = id
                                        End If
                                    Case "LAYER"
                                        If Integer.TryParse(CStr(.Cells(r, cc).Text), id) = False Then
                                            SprTopLeftActive(SprObj, r, cc)
                                            SprGetlayerId = .ColumnHeader.Cells(0, cc).Text & "には整数を入力して下さい。"
                                            Exit Function
                                        End If
                                        If id <= 0 Then
                                            SprTopLeftActive(SprObj, r, cc)
                                            SprGetlayerId = .ColumnHeader.Cells(0, cc).Text & "には1以上を入力して下さい。"
                                            Exit Function
                                        End If
                                        ' A LAYER value is accepted only if InIdx marks that
                                        ' number in its Ls field; zero means no layer uses it.
                                        If InIdx(id).Ls = 0 Then
                                            SprTopLeftActive(SprObj, r, cc)
                                            SprGetlayerId = .ColumnHeader.Cells(0, cc).Text & "に入力されたLAYER" & id.ToString & "はレイヤに入力されていません。"
                                            Exit Function
                                        Else
                                            Ly(num.LayerId).Layer = id
                                        End If
                                    Case Else
                                        '現在の列 
                                        Dim currentColCount As Integer = cc - 3
                                        If Integer.TryParse(CStr(.Cells(r, cc).Text), id) = False Then
                                            SprTopLeftActive(SprObj, r, cc)
                                            SprGetlayerId = .ColumnHeader.Cells(0, cc).Text & "には整数を入力して下さい。"
                                            Exit Function
                                        End If
                                        If id = 0 Then
                                            SprTopLeftActive(SprObj, r, cc)
                                            SprGetlayerId = .ColumnHeader.Cells(0, cc).Text & "には0以外を入力して下さい。"
                                            Exit Function
                                        End If
                                        ' The first entry must be a positive single ID. Later
                                        ' entries may be negative, which means "through this ID".
                                        If currentColCount = 0 Then
                                            If id < 0 Then
                                                SprTopLeftActive(SprObj, r, cc)
                                                SprGetlayerId = .ColumnHeader.Cells(0, cc).Text & "には1以上を入力して下さい。"
                                                Exit Function
                                            End If
                                        Else
                                            If id < 0 Then
                                                ' For example, a previous entry of 5 followed by -8
                                                ' passes because 8 > 5, while -5 or -3 is rejected.
                                                If Abs(id) <= Abs(idList(currentColCount - 1)) Then
                                                    SprTopLeftActive(SprObj, r, cc)
                                                    SprGetlayerId = .ColumnHeader.Cells(0, cc).Text & "には" & .ColumnHeader.Cells(0, cc - 1).Text & "より大きい値を入力して下さい。"
                                                    Exit Function
                                                End If
                                            End If
                                        End If

                                        ' A positive value is a single ID; a negative one covers
                                        ' previous+1 up to its absolute value, so 5 then -8 gives
                                        ' the range 6 to 8.
                                        If 0 < id Then
                                            startNo = Abs(id)
                                            endNo = startNo
                                        Else
                                            If currentColCount = 0 Then
                                                startNo = Abs(idList(currentColCount - 1))
                                            Else
                                                startNo = Abs(idList(currentColCount - 1)) + 1
                                            End If
                                            endNo = Abs(id)
                                        End If

                                        isPoint = False
                                        ' The letter in the row's first cell picks which InIdx
                                        ' flag to test: P tests Po, while C and S both test Gm. A
                                        ' range passes as soon as any one ID in it is flagged.
                                        Select Case .Cells(r, 0).Text
                                            Case "P"
                                                For i As Integer = startNo To endNo
                                                    If InIdx(i).Po Then
                                                        isPoint = True
                                                        Exit For
                                                    End If
                                                Next i
                                                sht = "ポイントID:"
                                            Case "C"
                                                For i As Integer = startNo To endNo
                                                    If InIdx(i).Gm Then
                                                        isPoint = True
                                                        Exit For
                                                    End If
                                                Next i
                                                sht = "カーブID:"
                                            Case "S"
                                                For i As Integer = startNo To endNo
                                                    If InIdx(i).Gm Then
                                                        isPoint = True
                                                        Exit For
                                                    End If
                                                Next i
                                                sht = "サーフェイスID:"
                                        End Select

                                        ' The message shows a single ID or the whole range,
                                        ' depending on whether start and end are equal.
                                        If isPoint = False Then
                                            SprTopLeftActive(SprObj, r, cc)
                                            If startNo = endNo Then
                                                SprGetlayerId = sht & startNo.ToString & "は存在しません。"
                                                Exit Function
                                            Else
                                                SprGetlayerId = sht & startNo.ToString & "～" & endNo.ToString & "にIDは存在しません。"
                                                Exit Function
                                            End If
                                        End If

                                        ' ReDim Preserve grows the array to the current index and
                                        ' keeps earlier entries, so the next column can compare
                                        ' against this one.
                                        ReDim Preserve idList(currentColCount)
                                        idList(currentColCount) = id

                                End Select
                            End If
                        Next
                        ' The row's list, or Nothing if it had no entries, is stored on the layer
                        ' after all columns have been read.
                        Ly(num.LayerId).c = idList
                    Next r
                End With
            End With
            ' An empty string tells the caller that every row was read without error.
            SprGetlayerId = ""
        Catch ex As Exception
            ' Any runtime exception during reading is turned into a message carrying its text and
            ' stack trace instead of being thrown.
            SprGetlayerId = "｢レイヤ設定｣シートの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
