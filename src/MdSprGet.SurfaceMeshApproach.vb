' Reads the surface mesh approach sheet row by row into the Sua array and returns an empty string
' on success, or a message for the first bad cell. A row is read only if any cell from column 1
' onward has text, and the first fully blank row ends the scan. Each non-blank row bumps
' num.SurfMeshAppr, and that counter is the Sua index the row fills. InIdx(ID).Sua links an ID
' back to that index. Each column's role comes from its header text, so the work depends on the
' header wording and on the order of the columns.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread
Partial Module MdSprGet
    '************************************************************
    '   サーフェイスメッシュアプローチ
    '************************************************************
    Public Function SprGetSurfaceMeshApproach(ByVal SprObj As Object) As String
        ' Header text of the current column with line feeds removed; every rule below is chosen by
        ' matching this string.
        Dim cel0 As String
        ' Sua index of the row read just before this one, or 0 while the first data row is being
        ' read; lets later rows inherit 最後のID and IDの増分.
        Dim onlyTrip As Integer
        Dim RowIdx As Integer
        Dim ColIdx As Integer
        ' Set only by TryParse on the integer columns, so the range checks below must read it only
        ' in those same columns.
        Dim W_int As Integer

        Try

            '------------------------------------------------------------
            '   単項目チェック
            '------------------------------------------------------------
            onlyTrip = 0
            With SprObj
                ' The sheet is found by its name, so renaming the tab breaks this lookup.
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "サーフェイスメッシュアプローチ")

                With .ActiveSheet

                    'サーフェイスメッシュアプローチ 2009/04/02

                    For RowIdx = 0 To .RowCount - 1
                        ' Slots 0 to 3 hold P1/S, P2, P3 and P4 for this row; Dim inside the loop
                        ' makes a new zeroed array each pass, so rows do not share one.
                        Dim W_p(3) As Integer
                        Dim flg As Boolean = False

                        ' Column 0 is skipped here and in the field loop, so text only in column 0
                        ' still counts as a blank row.
                        For ColIdx = 1 To .ColumnCount - 1
                            If .Cells(RowIdx, ColIdx).Text.Trim.Length <> 0 Then
                                flg = True
                                Exit For
                            End If
                        Next
                        ' Rows after the first blank row are ignored, even if they hold data.
                        If flg = False Then
                            Exit For
                        End If

                        ' The counter goes up before any field is read; for example, with a
                        ' starting count of 0, the first row fills Sua(1), which keeps 0 free to
                        ' mean "unused" in InIdx.
                        num.SurfMeshAppr += 1

                        For ColIdx = 1 To .ColumnCount - 1
                            ' Cells that cannot take focus are neither read nor checked.
                            If .cells(RowIdx, ColIdx).CanFocus Then

                                cel0 = Replace(CStr(.ColumnHeader.Cells(0, ColIdx).Text), vbLf, "")

                                ' ID is checked for emptiness before any other rule, so a row with
                                ' no ID fails here whatever else it holds.
                                If cel0 = "ID" Then
                                    If .Cells(RowIdx, ColIdx).Text.Length = 0 Then
                                        Call SprTopLeftActive(SprObj, RowIdx, ColIdx)
                                        SprGetSurfaceMeshApproach = .ColumnHeader.Cells(0, ColIdx).Text _
                                                                  & "は必ず入力して下さい。"
                                        Exit Function
                                    End If
                                End If

                                If .Cells(RowIdx, ColIdx).Text.Length <> 0 Then       'データがの場合

                                    Select Case cel0
                                        Case "ID", "最初のID", "最後のID", "IDの増分", "P1/S", "P2", "P3", "P4"
                                            With .Cells(RowIdx, ColIdx)
                                                ' Every integer column must parse as an Integer
                                                ' before its range check; for example "3.5" or "12a"
                                                ' fails here.
                                                If Integer.TryParse(.Text, W_int) = False Then

                                                    Call SprTopLeftActive(SprObj, RowIdx, ColIdx)
                                                    SprGetSurfaceMeshApproach = cel0 & "には整数を入力して下さい。"
                                                    Exit Function
                                                End If
                                            End With

                                    End Select


                                    '------------------------------------------------------------
                                    '   単項目チェック
                                    '------------------------------------------------------------
                                    Select Case cel0
                                        Case "TYPE"
                                            ' Type keeps the shown text while iType keeps the
                                            ' cell's Value; both come from the same cell.
                                            Sua(num.SurfMeshAppr).Type = .Cells(RowIdx, ColIdx).Text
                                            Sua(num.SurfMeshAppr).iType = .Cells(RowIdx, ColIdx).Value
                                        Case "ID"
                                            ' An ID must be from 1 to MAX_INDEX; InIdx is indexed
                                            ' by the ID itself, which is why the upper bound is
                                            ' checked before that lookup.
                                            If W_int < 1 Then
                                                Call SprTopLeftActive(SprObj, RowIdx, ColIdx)
                                                SprGetSurfaceMeshApproach = cel0 & "には1以上を入力して下さい。"
                                                Exit Function
                                            Else
                                                ' InIdx maps an ID to its Sua index, so a nonzero
                                                ' entry means an earlier row already took this ID.
                                                If W_int > MAX_INDEX Then
                                                    Call SprTopLeftActive(SprObj, RowIdx, ColIdx)
                                                    SprGetSurfaceMeshApproach = "IDが最大値を超えています。IDの最大値は" _
                                                                              & MAX_INDEX & "です。"
                                                    Exit Function
                                                ElseIf InIdx(W_int).Sua <> 0 Then
                                                    Call SprTopLeftActive(SprObj, RowIdx, ColIdx)
                                                    SprGetSurfaceMeshApproach = "IDが他のサーフェイスメッシュアプローチIDと重複しています。" _
                                                                              & "同じIDは使用しないで下さい。"
                                                    Exit Function
                                                Else
                                                    ' Sua(k).id and InIdx(id).Sua point at each other;
                                                    ' for example, ID 5 on the first row sets
                                                    ' InIdx(5).Sua to 1, and a later row with ID 5 then
                                                    ' hits the duplicate error.
                                                    Sua(num.SurfMeshAppr).id = W_int
                                                    InIdx(W_int).Sua = num.SurfMeshAppr
                                                End If
                                            End If
                                        ' 0 is accepted here and stored as idf = 0, which turns
                                        ' off both the 最後のID and IDの増分 rules for this row.
                                        Case "最初のID"
                                            If W_int < 0 Then
                                                Call SprTopLeftActive(SprObj, RowIdx, ColIdx)
                                                SprGetSurfaceMeshApproach = cel0 & "には0以上を入力して下さい。"
                                                Exit Function
                                            Else
                                                Sua(num.SurfMeshAppr).idf = W_int
                                            End If
                                        Case "最後のID"
                                            ' Uses the idf this row has already stored, so the
                                            ' 最初のID column must come before this one; with idf 10,
                                            ' a last ID of 8 is rejected and 10 or more is kept.
                                            If Sua(num.SurfMeshAppr).idf <> 0 Then
                                                If W_int < Sua(num.SurfMeshAppr).idf Then
                                                    Call SprTopLeftActive(SprObj, RowIdx, ColIdx)
                                                    SprGetSurfaceMeshApproach = cel0 & "には" & Sua(num.SurfMeshAppr).idf & "以上を入力して下さい。"
                                                    Exit Function
                                                Else
                                                    Sua(num.SurfMeshAppr).idl = W_int
                                                End If
                                            End If
                                        Case "IDの増分"
                                            ' An increment of 0 is allowed; the value is stored
                                            ' only when idf is nonzero.
                                            If Sua(num.SurfMeshAppr).idf <> 0 Then
                                                If W_int < 0 Then
                                                    Call SprTopLeftActive(SprObj, RowIdx, ColIdx)
                                                    SprGetSurfaceMeshApproach = cel0 & "には0以上を入力して下さい。"
                                                    Exit Function
                                                Else
                                                    Sua(num.SurfMeshAppr).inc = W_int
                                                End If
                                            End If
                                        Case "メッシュ育成タイプ"
                                            ' Stored from the cell's Value rather than its Text,
                                            ' unlike TYPE's Type.
                                            Sua(num.SurfMeshAppr).Approach = .Cells(RowIdx, ColIdx).Value

                                        Case "P1/S"
                                            ' P1/S to P4 must each be 1 or more; each goes to its
                                            ' own slot of W_p and is saved only when the row ends.
                                            If W_int < 1 Then
                                                Call SprTopLeftActive(SprObj, RowIdx, ColIdx)
                                                SprGetSurfaceMeshApproach = cel0 & "には1以上を入力して下さい。"
                                                Exit Function
                                            Else
                                                W_p(0) = W_int
                                            End If

                                        Case "P2"
                                            If W_int < 1 Then
                                                Call SprTopLeftActive(SprObj, RowIdx, ColIdx)
                                                SprGetSurfaceMeshApproach = cel0 & "には1以上を入力して下さい。"
                                                Exit Function
                                            Else
                                                W_p(1) = W_int
                                            End If

                                        Case "P3"
                                            If W_int < 1 Then
                                                Call SprTopLeftActive(SprObj, RowIdx, ColIdx)
                                                SprGetSurfaceMeshApproach = cel0 & "には1以上を入力して下さい。"
                                                Exit Function
                                            Else
                                                W_p(2) = W_int
                                            End If

                                        Case "P4"
                                            If W_int < 1 Then
                                                Call SprTopLeftActive(SprObj, RowIdx, ColIdx)
                                                SprGetSurfaceMeshApproach = cel0 & "には1以上を入力して下さい。"
                                                Exit Function
                                            Else
                                                W_p(3) = W_int
                                            End If
                                    End Select
                                Else
                                    ' Extra rules that apply only to the first data row, where
                                    ' there is no earlier row to inherit from.
                                    If onlyTrip = 0 Then
                                        Select Case cel0
                                            Case "最初のID"
                                                Call SprTopLeftActive(SprObj, RowIdx, ColIdx)
                                                SprGetSurfaceMeshApproach = "最初の" & cel0 & "は必ず入力して下さい。"
                                                Exit Function
                                            Case "最後のID", "IDの増分"
                                                ' On the first row, a blank 最後のID or IDの増分 is an
                                                ' error only when idf is nonzero.
                                                If Sua(num.SurfMeshAppr).idf <> 0 Then
                                                    Call SprTopLeftActive(SprObj, RowIdx, ColIdx)
                                                    SprGetSurfaceMeshApproach = "最初の" & cel0 & "は必ず入力して下さい。"
                                                    Exit Function
                                                End If
                                        End Select
                                    End If

                                    '------------------------------------------------------------
                                    '   単項目チェック
                                    '------------------------------------------------------------
                                    Select Case cel0
                                        ' These columns are required on every row; the check above
                                        ' for 最初のID only changes the message text on the first
                                        ' row.
                                        Case "最初のID", "メッシュ育成タイプ", "P1/S", "P2", "P3", "P4"
                                            Call SprTopLeftActive(SprObj, RowIdx, ColIdx)
                                            SprGetSurfaceMeshApproach = cel0 & "は必ず入力して下さい。"
                                            Exit Function

                                        ' On later rows, a blank 最後のID copies the earlier row's
                                        ' idl. For example, row 1 has idf 10 and idl 20; row 2 has
                                        ' idf 30 and a blank last ID, so it gets idl 20, and no
                                        ' range check is run on the copied value.
                                        Case "最後のID"
                                            If Sua(num.SurfMeshAppr).idf <> 0 Then
                                                If onlyTrip <> 0 Then
                                                    Sua(num.SurfMeshAppr).idl = Sua(onlyTrip).idl
                                                End If
                                            End If

                                        ' A blank increment copies the earlier row's inc in the
                                        ' same way, again only when this row's idf is nonzero.
                                        Case "IDの増分"
                                            If Sua(num.SurfMeshAppr).idf <> 0 Then
                                                If onlyTrip <> 0 Then
                                                    Sua(num.SurfMeshAppr).inc = Sua(onlyTrip).inc
                                                End If
                                            End If
                                    End Select
                                End If

                            End If
                        Next ColIdx

                        ' The P values are saved after every column is read, so a blank row's
                        ' zeros never arrive here; any missing P has already returned an error.
                        Sua(num.SurfMeshAppr).p = W_p
                        ' Remembers this row's index so the next row can inherit from it.
                        onlyTrip = num.SurfMeshAppr
                    Next RowIdx

                End With
            End With

            'データ取得異常なし
            SprGetSurfaceMeshApproach = ""


        Catch ex As Exception


            ' Any exception ends the read with a message made of a fixed sheet-error text, the
            ' exception message and the stack trace, joined by line feeds. Rows read before the
            ' exception stay in Sua and num.
            SprGetSurfaceMeshApproach = "｢サーフェイスメッシュアプローチ｣シートの読込み中に予期しないエラーが発生しました。" _
                                      & vbLf & ex.Message & vbLf & ex.StackTrace


            Exit Function
        End Try
    End Function

End Module
