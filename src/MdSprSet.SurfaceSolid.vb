' Fills three sheets of a Spread grid (surfaces, surface edits and solids) from the shared Gm
' element table. It visits elements in InIdx order from 1 to MAX_INDEX and picks them by iType
' range: 80–129, 160–179 and 130–139. Each function clears its sheet, appends one packed row per
' matching element, and calls per-row format helpers around the cell writes. A non-empty string
' from any helper, or a caught exception turned into a message, is returned at once; an empty
' string means success. Many cells stay blank when a value repeats that of an earlier element of
' the same kind, unless the matching vFlag switch is set. Option Strict Off lets SprObj, typed
' Object, be used through late-bound members such as ActiveSheetIndex and ActiveSheet.
Option Strict Off
Option Explicit On

Imports FarPoint.Win
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports System.Reflection

Partial Module MdSprSet

    ''' <summary>
    ''' Rebuilds the surface sheet. Column 0 holds iType, 1 id and 2 pid; 3–5 hold size or angle
    ''' values and iRota; 6–17 hold up to four three-component points; 18 onward hold Name dropdown
    ''' ids and 117 onward division counts.
    ''' </summary>
    Public Function SprSetSurface(ByVal SprObj As Object) As String

        Try

            Dim Idx As Integer

            Dim SprRtn As String

            SprRtn = ""

            ' Idx counts written rows. Starting at -1 puts the first matching element on row 0,
            ' and rows stay packed however many elements are skipped.
            Idx = -1
            With SprObj

                .ActiveSheetIndex = GetSheetIndex(SprObj, "サーフェイス")
                '
                Dim spreadModel As DefaultSheetDataModel
                spreadModel = CType(.ActiveSheet.Models.Data, DefaultSheetDataModel)
                ' Every cell is wiped first because the suppression rules below leave cells
                ' unwritten; without the clear, values from an earlier fill would show through
                ' those blanks.
                spreadModel.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)
                '
                Dim j As Integer
                ' These trackers each hold the Gm index of the last element of one type group: j
                ' for 106/126, prevArc for 104, prevCyl for 107, and so on. They start at 0,
                ' meaning none yet; rows are only made for non-zero InIdx(i).Gm entries, so 0 is
                ' never a real index here.
                Dim prevArc As Integer
                Dim prevCyl As Integer
                Dim prevRound As Integer
                Dim prevP3 As Integer
                Dim prevP4 As Integer
                Dim prevTri As Integer
                Dim prevQuad As Integer
                Dim iGm As Integer
                ' Gm index of the previous written row of any type, used for the pid test. OrElse
                ' skips the Gm(PregGm) lookup while Idx is 0, so its starting value is never read
                ' there.
                Dim PregGm As Integer
                ' Rows follow InIdx order, not Gm order, and InIdx entries holding 0 produce no
                ' row.
                For i As Integer = 1 To MAX_INDEX
                    If InIdx(i).Gm <> 0 Then
                        iGm = InIdx(i).Gm
                        With Gm(iGm)

                            ' Only iType 80 to 129 reaches the surface columns, so cases below
                            ' such as 126 and 91 are inside this range while the edit and solid
                            ' types never are.
                            If .iType >= 80 AndAlso .iType < 130 Then

                                Idx = Idx + 1
                                'Spread行追加
                                spreadModel.SetValue(Idx, 0, .iType)

                                '
                                SprRtn = SprFormatSurface(SprObj, Idx)
                                ' A non-empty message from the row formatter leaves the function
                                ' at once. Rows already filled stay in the sheet, and later
                                ' elements are not shown.
                                If SprRtn.Length <> 0 Then SprSetSurface = SprRtn : Exit Function
                                '
                                'Spread各項目セット
                                spreadModel.SetValue(Idx, 1, .id)
                                ' pid is shown on the first row, on any row whose pid differs from
                                ' the previous row's, or on every row when vFlag.Surface is set.
                                ' With the flag off, pids 5, 5, 7 show as 5, blank, 7.
                                If vFlag.Surface OrElse Idx = 0 OrElse .pid <> Gm(PregGm).pid Then
                                    spreadModel.SetValue(Idx, 2, .pid)
                                End If
                                '
                                Select Case .iType
                                    Case 103, 104
                                        ' Only 104 records an angle. A 103 passes through this
                                        ' case without writing column 3 and leaves prevArc
                                        ' unchanged.
                                        Select Case .iType
                                            Case 104
                                                If vFlag.Surface OrElse prevArc = 0 OrElse .Ang <> Gm(prevArc).Ang Then
                                                    spreadModel.SetValue(Idx, 3, .Ang)
                                                End If
                                                prevArc = iGm
                                        End Select
                                        '
                                    Case 106, 126
                                        ' 106 and 126 share tracker j, so a 126's width and height
                                        ' are compared with whichever 106 or 126 came last, not
                                        ' only with its own type.
                                        If vFlag.Surface OrElse j = 0 OrElse .Width <> Gm(j).Width Then
                                            spreadModel.SetValue(Idx, 3, .Width)
                                        End If
                                        If vFlag.Surface OrElse j = 0 OrElse .Hei <> Gm(j).Hei Then
                                            spreadModel.SetValue(Idx, 4, .Hei)
                                        End If
                                        j = iGm
                                        '
                                    Case 107
                                        ' Rad and RadT are compared separately. With vFlag.Surface
                                        ' off, a 107 whose Rad matches the last 107 but whose RadT
                                        ' differs shows only column 4.
                                        If vFlag.Surface OrElse prevCyl = 0 OrElse .Rad <> Gm(prevCyl).Rad Then
                                            spreadModel.SetValue(Idx, 3, .Rad)
                                        End If
                                        '
                                        If vFlag.Surface OrElse prevCyl = 0 OrElse .RadT <> Gm(prevCyl).RadT Then
                                            spreadModel.SetValue(Idx, 4, .RadT)
                                        End If
                                        prevCyl = iGm
                                        '
                                    Case 108
                                        ' 108 has its own tracker, so its Rad in column 3 is
                                        ' compared only with earlier 108 rows, even though 107
                                        ' writes the same column.
                                        If vFlag.Surface OrElse prevRound = 0 OrElse .Rad <> Gm(prevRound).Rad Then
                                            spreadModel.SetValue(Idx, 3, .Rad)
                                        End If
                                        prevRound = iGm
                                        '
                                    Case 105

                                End Select
                                '
                                Select Case .iType
                                    Case 103, 104, 107, 108
                                        ' iRota goes to column 5 for these four types with no
                                        ' repeat suppression.
                                        spreadModel.SetValue(Idx, 5, .iRota)
                                End Select
                                '
                                Select Case .iType
                                    Case 103
                                        ' Points take three columns each: c1 in 6–8, c2 in 9–11,
                                        ' c3 in 12–14, c4 in 15–17. Each component is suppressed
                                        ' on its own, so only the changed x, y or z of a point may
                                        ' appear.
                                        For ic As Integer = 0 To 2
                                            If vFlag.Surface OrElse prevP3 = 0 OrElse .c1(ic) <> Gm(prevP3).c1(ic) Then
                                                spreadModel.SetValue(Idx, 6 + ic, .c1(ic))
                                            End If
                                        Next
                                        For ic As Integer = 0 To 2
                                            If vFlag.Surface OrElse prevP3 = 0 OrElse .c2(ic) <> Gm(prevP3).c2(ic) Then
                                                spreadModel.SetValue(Idx, 9 + ic, .c2(ic))
                                            End If
                                        Next
                                        ' The tracker moves only after both points are compared,
                                        ' so every comparison on this row sees the same earlier
                                        ' 103.
                                        prevP3 = iGm
                                    Case 104
                                        For ic As Integer = 0 To 2
                                            If vFlag.Surface OrElse prevP4 = 0 OrElse .c1(ic) <> Gm(prevP4).c1(ic) Then
                                                spreadModel.SetValue(Idx, 6 + ic, .c1(ic))
                                            End If
                                        Next
                                        For ic As Integer = 0 To 2
                                            If vFlag.Surface OrElse prevP4 = 0 OrElse .c2(ic) <> Gm(prevP4).c2(ic) Then
                                                spreadModel.SetValue(Idx, 9 + ic, .c2(ic))
                                            End If
                                        Next
                                        prevP4 = iGm
                                    Case 107
                                        For ic As Integer = 0 To 2
                                            ' 107 writes all four points, compared against the
                                            ' last 107 through prevTri. prevCyl is also set to
                                            ' this same row above, so both trackers end up on it.
                                            If vFlag.Surface OrElse prevTri = 0 OrElse .c1(ic) <> Gm(prevTri).c1(ic) Then
                                                spreadModel.SetValue(Idx, 6 + ic, .c1(ic))
                                            End If
                                        Next
                                        '
                                        For ic As Integer = 0 To 2
                                            If vFlag.Surface OrElse prevTri = 0 OrElse .c2(ic) <> Gm(prevTri).c2(ic) Then
                                                spreadModel.SetValue(Idx, 9 + ic, .c2(ic))
                                            End If
                                        Next
                                        For ic As Integer = 0 To 2
                                            If vFlag.Surface OrElse prevTri = 0 OrElse .c3(ic) <> Gm(prevTri).c3(ic) Then
                                                spreadModel.SetValue(Idx, 12 + ic, .c3(ic))
                                            End If
                                        Next
                                        For ic As Integer = 0 To 2
                                            If vFlag.Surface OrElse prevTri = 0 OrElse .c4(ic) <> Gm(prevTri).c4(ic) Then
                                                spreadModel.SetValue(Idx, 15 + ic, .c4(ic))
                                            End If
                                        Next
                                        prevTri = iGm
                                    Case 108

                                        ' The twelve components of a 108 are written one by one,
                                        ' but they use the same column layout and per-component
                                        ' rule as the loops above.
                                        If vFlag.Surface OrElse prevQuad = 0 OrElse .c1(0) <> Gm(prevQuad).c1(0) Then
                                            spreadModel.SetValue(Idx, 6, .c1(0))
                                        End If
                                        If vFlag.Surface OrElse prevQuad = 0 OrElse .c1(1) <> Gm(prevQuad).c1(1) Then
                                            spreadModel.SetValue(Idx, 7, .c1(1))
                                        End If
                                        If vFlag.Surface OrElse prevQuad = 0 OrElse .c1(2) <> Gm(prevQuad).c1(2) Then
                                            spreadModel.SetValue(Idx, 8, .c1(2))
                                        End If
                                        If vFlag.Surface OrElse prevQuad = 0 OrElse .c2(0) <> Gm(prevQuad).c2(0) Then
                                            spreadModel.SetValue(Idx, 9, .c2(0))
                                        End If
                                        If vFlag.Surface OrElse prevQuad = 0 OrElse .c2(1) <> Gm(prevQuad).c2(1) Then
                                            spreadModel.SetValue(Idx, 10, .c2(1))
                                        End If
                                        If vFlag.Surface OrElse prevQuad = 0 OrElse .c2(2) <> Gm(prevQuad).c2(2) Then
                                            spreadModel.SetValue(Idx, 11, .c2(2))
                                        End If
                                        If vFlag.Surface OrElse prevQuad = 0 OrElse .c3(0) <> Gm(prevQuad).c3(0) Then
                                            spreadModel.SetValue(Idx, 12, .c3(0))
                                        End If
                                        If vFlag.Surface OrElse prevQuad = 0 OrElse .c3(1) <> Gm(prevQuad).c3(1) Then
                                            spreadModel.SetValue(Idx, 13, .c3(1))
                                        End If
                                        If vFlag.Surface OrElse prevQuad = 0 OrElse .c3(2) <> Gm(prevQuad).c3(2) Then
                                            spreadModel.SetValue(Idx, 14, .c3(2))
                                        End If
                                        If vFlag.Surface OrElse prevQuad = 0 OrElse .c4(0) <> Gm(prevQuad).c4(0) Then
                                            spreadModel.SetValue(Idx, 15, .c4(0))
                                        End If
                                        If vFlag.Surface OrElse prevQuad = 0 OrElse .c4(1) <> Gm(prevQuad).c4(1) Then
                                            spreadModel.SetValue(Idx, 16, .c4(1))
                                        End If
                                        If vFlag.Surface OrElse prevQuad = 0 OrElse .c4(2) <> Gm(prevQuad).c4(2) Then
                                            spreadModel.SetValue(Idx, 17, .c4(2))
                                        End If
                                        prevQuad = iGm
                                    ' 91 and 126 always write c1 to c3 with no suppression. c4 is
                                    ' added only when nId is 4, so with nId 3 columns 15–17 stay
                                    ' blank.
                                    Case 91, 126
                                        For ic As Integer = 0 To 2
                                            spreadModel.SetValue(Idx, 6 + ic, .c1(ic))
                                        Next
                                        For ic As Integer = 0 To 2
                                            spreadModel.SetValue(Idx, 9 + ic, .c2(ic))
                                        Next
                                        For ic As Integer = 0 To 2
                                            spreadModel.SetValue(Idx, 12 + ic, .c3(ic))
                                        Next
                                        If .nId = 4 Then
                                            For ic As Integer = 0 To 2
                                                spreadModel.SetValue(Idx, 15 + ic, .c4(ic))
                                            Next
                                        End If

                                    ' 105 and 106 write no point columns.
                                    Case 105
                                    Case 106
                                End Select

                                Select Case .iType
                                    ' These types get their Name dropdown ids from column 18
                                    ' onward, one column per lid entry.
                                    Case 80, 81, 82, 83, 100, 101, 102, 103, 104, 105, 106
                                        'Nameドロップダウン
                                        Dim m As Integer
                                        For m = 0 To .lid.Length - 1
                                            spreadModel.SetValue(Idx, 18 + m, .lid(m))
                                        Next m
                                        ' For 105 a second id list follows one empty column. With
                                        ' three lid entries, they fill 18–20, column 21 is skipped
                                        ' and lid2 starts at 22.
                                        If .iType = 105 Then
                                            For m = 0 To .lid2.Length - 1
                                                spreadModel.SetValue(Idx, 18 + .lid.Length + m + 1, .lid2(m))
                                            Next m
                                        End If

                                        '分割数ドロップダウン
                                        Select Case .iType
                                            Case 80, 81, 100, 101, 102, 103, 104, 105, 106
                                                ' A Dvs holding a single 0 counts as no division
                                                ' data and leaves columns 117 onward blank. Types 82
                                                ' and 83 never write these columns.
                                                If Not (.Dvs.Length = 1 AndAlso .Dvs(0) = 0) Then
                                                    For m = 0 To .Dvs.Length - 1
                                                        spreadModel.SetValue(Idx, 117 + m, .Dvs(m))
                                                    Next m
                                                End If
                                        End Select

                                    ' These types write division counts without the single-zero
                                    ' check. iFin sets the last entry written: all of Dvs for 107,
                                    ' 108 and 126, and the first nId entries for 91.
                                    Case 107, 108, 91, 126
                                        Dim iFin As Integer
                                        Select Case .iType
                                            Case 107
                                                iFin = .Dvs.Length - 1
                                            Case 108
                                                iFin = 0
                                                ' For 108 the final value is the last Dvs index, so
                                                ' every entry is written.
                                                iFin = .Dvs.Length - 1
                                            Case 91
                                                ' For 91 the count comes from nId, so Dvs needs at
                                                ' least nId entries or the loop raises an index
                                                ' error that the Catch turns into a message. An nId
                                                ' of 0 writes nothing.
                                                iFin = .nId - 1
                                            Case 126
                                                iFin = .Dvs.Length - 1
                                        End Select
                                        Dim m As Integer
                                        For m = 0 To iFin
                                            spreadModel.SetValue(Idx, 117 + m, .Dvs(m))
                                        Next m
                                End Select
                                ' PregGm moves only for rows actually written, so the pid test
                                ' compares with the previous row in the sheet, not the previous Gm
                                ' entry.
                                PregGm = iGm
                            End If
                        End With
                    End If
                Next
            End With
            '
            SprSetSurface = ""
            '
        Catch ex As Exception

            ' Any exception, including index errors from short arrays, becomes a message naming
            ' the sheet, then the exception text and stack trace joined with line feeds; nothing
            ' propagates to the caller.
            SprSetSurface = "｢サーフェイス｣シートの表示中に予期しないエラーが発生しました。" & vbLf &
                            ex.Message & vbLf &
                            ex.StackTrace

        End Try
        '
    End Function
    '
    Public Function SprSetEditSurface(ByVal SprObj As Object) As String

        ' Rebuilds the surface-edit sheet from elements with iType 160–179. Column 0 holds the
        ' type, 1 id, 2 pid, 3 DradL, 4–5 t1 and t2, 6–11 vector or point components, and 12
        ' onward p values or id lists. The last four columns hold dv, x, y and z.
        Try

            Dim Idx As Integer

            Dim SprRtn As String

            SprRtn = ""

            Idx = -1
            With SprObj

                .ActiveSheetIndex = GetSheetIndex(SprObj, "サーフェイス編集")

                Dim spreadModel As DefaultSheetDataModel
                spreadModel = CType(.ActiveSheet.Models.Data, DefaultSheetDataModel)
                ' The whole sheet is cleared first so that suppressed cells show blank rather than
                ' stale values.
                spreadModel.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)
                '
                Dim j As Integer, k As Integer, m As Integer, n As Integer
                ' Trackers j, k, m and n start at 0, meaning no earlier element yet. The Select at
                ' the end of each row sets them: k after 160 or 161, n after 161, m after 162, and
                ' j after 162, 163, 166, 167, 176 or 177.
                Dim iGm As Integer
                Dim PregGm As Integer
                For i As Integer = 1 To MAX_INDEX
                    If InIdx(i).Gm <> 0 Then
                        iGm = InIdx(i).Gm
                        With Gm(iGm)

                            If .iType >= 160 AndAlso .iType < 180 Then

                                Idx = Idx + 1
                                'Spread行追加
                                spreadModel.SetValue(Idx, 0, .iType)

                                '
                                SprRtn = SprFormatEditSurface(SprObj, Idx)
                                If SprRtn.Length <> 0 Then SprSetEditSurface = SprRtn : Exit Function
                                '
                                'Spread各項目セット
                                spreadModel.SetValue(Idx, 1, .id)
                                Select Case .iType
                                    ' Every element reaching here is in 160–179, so this case
                                    ' always matches. pid follows the first-row-or-changed rule,
                                    ' switched by vFlag.EditSurface.
                                    Case 160 To 180
                                        If vFlag.EditSurface OrElse Idx = 0 OrElse .pid <> Gm(PregGm).pid Then
                                            spreadModel.SetValue(Idx, 2, .pid)
                                        End If

                                End Select
                                '
                                Select Case .iType
                                    Case 160 To 162
                                        ' DradL is written before SprFormatEditSurfaceDrawl runs
                                        ' for the row, and for 160 and 161 it also decides below
                                        ' whether t1 is shown.
                                        spreadModel.SetValue(Idx, 3, .DradL)
                                        SprRtn = SprFormatEditSurfaceDrawl(SprObj, Idx)
                                        If SprRtn.Length <> 0 Then SprSetEditSurface = SprRtn : Exit Function
                                End Select
                                '
                                Select Case .iType
                                    Case 160
                                        ' 160 shows t1 and t2 only when DradL is 1; any other
                                        ' value leaves columns 4 and 5 blank.
                                        If .DradL = 1 Then
                                            spreadModel.SetValue(Idx, 4, .t1)
                                            spreadModel.SetValue(Idx, 5, .t2)
                                        End If
                                        '
                                    Case 161
                                        ' 161 shows t1 only when DradL is 1 but always shows t2.
                                        ' Its direction components are compared with the last 161
                                        ' through n.
                                        If .DradL = 1 Then spreadModel.SetValue(Idx, 4, .t1)
                                        spreadModel.SetValue(Idx, 5, .t2)
                                        For ic As Integer = 0 To 2
                                            If vFlag.EditSurface OrElse n = 0 OrElse .sVe1(ic) <> Gm(n).sVe1(ic) Then
                                                spreadModel.SetValue(Idx, 6 + ic, .sVe1(ic))
                                            End If
                                        Next
                                        '
                                    Case 162
                                        ' 162, 176 and 177 write their points without suppression:
                                        ' one point in 6–8 for 162 and 177, two points in 6–11 for
                                        ' 176.
                                        spreadModel.SetValue(Idx, 5, .t2)
                                        For ic As Integer = 0 To 2
                                            spreadModel.SetValue(Idx, 6 + ic, .c1(ic))
                                        Next
                                        '
                                    Case 166
                                        spreadModel.SetValue(Idx, 5, .t2)
                                        '
                                    Case 167
                                        spreadModel.SetValue(Idx, 5, .t2)
                                        '
                                    Case 176
                                        spreadModel.SetValue(Idx, 5, .t2)
                                        For ic As Integer = 0 To 2
                                            spreadModel.SetValue(Idx, 6 + ic, .c1(ic))
                                        Next
                                        For ic As Integer = 0 To 2
                                            spreadModel.SetValue(Idx, 9 + ic, .c2(ic))
                                        Next
                                    Case 177
                                        spreadModel.SetValue(Idx, 5, .t2)
                                        For ic As Integer = 0 To 2
                                            spreadModel.SetValue(Idx, 6 + ic, .c1(ic))
                                        Next
                                    ' 163 to 165 have no columns in this group or the next one.
                                    Case 163
                                    Case 164
                                    Case 165

                                End Select
                                '
                                Select Case .iType
                                    Case 160
                                        ' From column 12 the layout depends on type; 160 always
                                        ' shows p1 and p2.
                                        spreadModel.SetValue(Idx, 12, .p1)
                                        spreadModel.SetValue(Idx, 13, .p2)
                                        '

                                    Case 161
                                        ' 161 writes nId ids, then nId2 more after one empty
                                        ' column. With nId 2, they fill 12–13, column 14 stays
                                        ' blank and lid2 starts at 15. lid and lid2 need at least
                                        ' nId and nId2 entries.
                                        For ic As Integer = 0 To .nId - 1
                                            spreadModel.SetValue(Idx, 12 + ic, .lid(ic))
                                        Next
                                        For ic As Integer = 0 To .nId2 - 1
                                            spreadModel.SetValue(Idx, 12 + .nId + 1 + ic, .lid2(ic))
                                        Next
                                    Case 162
                                        spreadModel.SetValue(Idx, 12, .p1)
                                        ' A 162 always shows p1, but its p2 is compared with the
                                        ' last 162, tracked by m.
                                        If vFlag.EditSurface OrElse m = 0 OrElse .p2 <> Gm(m).p2 Then
                                            spreadModel.SetValue(Idx, 13, .p2)
                                        End If
                                    Case 166, 167
                                        ' j is shared by 162, 163, 166, 167, 176 and 177, so p1
                                        ' here is compared with whichever of those came last, not
                                        ' only with the same type.
                                        If vFlag.EditSurface OrElse j = 0 OrElse .p1 <> Gm(j).p1 Then
                                            spreadModel.SetValue(Idx, 12, .p1)
                                        End If
                                        spreadModel.SetValue(Idx, 13, .p2)
                                        spreadModel.SetValue(Idx, 14, .p3)
                                    Case 176
                                        If vFlag.EditSurface OrElse j = 0 OrElse .p1 <> Gm(j).p1 Then
                                            spreadModel.SetValue(Idx, 12, .p1)
                                        End If
                                    Case 177
                                        If vFlag.EditSurface OrElse j = 0 OrElse .p1 <> Gm(j).p1 Then
                                            spreadModel.SetValue(Idx, 12, .p1)
                                        End If
                                        spreadModel.SetValue(Idx, 14, .p3)
                                    Case 163
                                    Case 164
                                    Case 165
                                End Select
                                '

                                Select Case .iType
                                    ' dv, x, y and z go in the last four columns, whatever the
                                    ' sheet's column count; 178 and 179 rows leave them blank. The
                                    ' k = 0 test shows them on every row until a 160 or 161 has
                                    ' been written. After that, each value is compared with the
                                    ' immediately previous row through PregGm.
                                    Case 160 To 177
                                        If vFlag.EditSurface OrElse k = 0 OrElse .dv <> Gm(PregGm).dv Then
                                            spreadModel.SetValue(Idx, SprObj.ActiveSheet.ColumnCount - 4, .dv)
                                        End If
                                        If vFlag.EditSurface OrElse k = 0 OrElse .x <> Gm(PregGm).x Then
                                            spreadModel.SetValue(Idx, SprObj.ActiveSheet.ColumnCount - 3, .x)
                                        End If
                                        If vFlag.EditSurface OrElse k = 0 OrElse .y <> Gm(PregGm).y Then
                                            spreadModel.SetValue(Idx, SprObj.ActiveSheet.ColumnCount - 2, .y)
                                        End If
                                        If vFlag.EditSurface OrElse k = 0 OrElse .z <> Gm(PregGm).z Then
                                            spreadModel.SetValue(Idx, SprObj.ActiveSheet.ColumnCount - 1, .z)
                                        End If
                                End Select
                                ' PregGm moves before the trackers, and both moves come after all
                                ' comparisons, so every test on this row reads the earlier
                                ' element.
                                PregGm = iGm
                                '
                                Select Case .iType
                                    Case 160
                                        k = iGm
                                    Case 161
                                        k = iGm
                                        n = iGm
                                    Case 162
                                        j = iGm
                                        m = iGm
                                    Case 163
                                        j = iGm
                                    Case 166, 167, 176, 177
                                        j = iGm
                                End Select
                            End If
                        End With
                    End If
                Next
            End With
            '
            SprSetEditSurface = ""

        Catch ex As Exception

            ' Exceptions become a message naming this sheet, then the exception text and stack
            ' trace, returned instead of thrown.
            SprSetEditSurface = "｢サーフェイス編集｣シートの表示中に予期しないエラーが発生しました。" & vbLf &
                            ex.Message & vbLf &
                            ex.StackTrace

        End Try

    End Function
    '
    Public Function SprSetSolid(ByVal SprObj As Object) As String

        ' Rebuilds the solid sheet from elements with iType 130–139. Columns 3–7 hold mode values,
        ' 8–10 depth or shape sizes, 11–16 direction data, 17–18 t1 and t2, 19 a title, and 20
        ' onward division counts.
        Try

            Dim Idx As Integer

            Dim SprRtn As String

            SprRtn = ""

            Idx = -1
            With SprObj

                .ActiveSheetIndex = GetSheetIndex(SprObj, "ソリッド")

                Dim spreadModel As DefaultSheetDataModel
                spreadModel = CType(.ActiveSheet.Models.Data, DefaultSheetDataModel)
                ' Clearing first keeps cells that a row skips, such as t2 or the title, from
                ' showing an earlier fill's values.
                spreadModel.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)
                '
                Dim j As Integer
                Dim iGm As Integer
                Dim PregGm As Integer
                For i As Integer = 1 To MAX_INDEX
                    If InIdx(i).Gm <> 0 Then
                        iGm = InIdx(i).Gm
                        With Gm(iGm)

                            ' Only 130, 131, 132, 135 and 136 get type-specific columns. Other
                            ' types in 130–139 still get type, id, pid and division counts.
                            If .iType >= 130 AndAlso .iType < 140 Then

                                Idx = Idx + 1
                                'Spread行追加
                                spreadModel.SetValue(Idx, 0, .iType)

                                '
                                SprRtn = SprFormatSolid(SprObj, Idx)
                                If SprRtn.Length <> 0 Then SprSetSolid = SprRtn : Exit Function
                                '
                                'Spread各項目セット
                                spreadModel.SetValue(Idx, 1, .id)
                                ' pid uses the first-row-or-changed rule, switched by vFlag.Solid.
                                ' It is the only cell on this sheet suppressed by comparing with
                                ' an earlier row.
                                If vFlag.Solid OrElse Idx = 0 OrElse .pid <> Gm(PregGm).pid Then
                                    spreadModel.SetValue(Idx, 2, .pid)
                                End If
                                '
                                Select Case .iType
                                    Case 130, 131
                                        spreadModel.SetValue(Idx, 3, .iOperation)
                                        spreadModel.SetValue(Idx, 4, .iDepthMode)
                                        spreadModel.SetValue(Idx, 5, .iDirMode)
                                        ' Column 8 comes from c1(0) when iDepthMode is 0 and from
                                        ' p1 when it is 1; any other mode leaves it blank.
                                        Select Case .iDepthMode
                                            Case 0
                                                spreadModel.SetValue(Idx, 8, .c1(0))
                                            Case 1
                                                spreadModel.SetValue(Idx, 8, .p1)
                                            Case Else
                                        End Select
                                        ' And binds tighter than Or, so this reads as type 131 or
                                        ' iDirMode 3 to 5. A 130 with iDirMode 4 shows p2 and p3,
                                        ' one with iDirMode 2 does not, and a 131 always does.
                                        ' Both sides are evaluated, since Or and And do not
                                        ' short-circuit.
                                        If .iType = 131 Or .iDirMode >= 3 And .iDirMode <= 5 Then
                                            spreadModel.SetValue(Idx, 11, .p2)

                                            spreadModel.SetValue(Idx, 14, .p3)
                                        End If
                                        spreadModel.SetValue(Idx, 17, .t1)
                                        ' t2 is shown only when non-zero, so a zero t2 reads as
                                        ' blank rather than 0.
                                        If .t2 <> 0 Then spreadModel.SetValue(Idx, 18, .t2)
                                    Case 132


                                        ' 132 skips column 4 and writes iShape to column 6.
                                        ' SprFormatSolidShape then runs for the row before the
                                        ' size columns are filled by shape.
                                        spreadModel.SetValue(Idx, 3, .iOperation)
                                        spreadModel.SetValue(Idx, 5, .iDirMode)

                                        spreadModel.SetValue(Idx, 6, .iShape)
                                        SprRtn = SprFormatSolidShape(SprObj, Idx)
                                        If SprRtn.Length <> 0 Then SprSetSolid = SprRtn : Exit Function

                                        spreadModel.SetValue(Idx, 8, .c1(0))
                                        ' Column 8 is always c1(0). Shapes 0, 1 and 3 add c1(1)
                                        ' and c1(2) in 9–10, shape 2 adds only c1(2) in column 10,
                                        ' and any other shape shows c1(0) alone.
                                        Select Case .iShape
                                            Case 0, 1, 3
                                                spreadModel.SetValue(Idx, 9, .c1(1))
                                        End Select
                                        Select Case .iShape
                                            Case 0, 1, 2, 3
                                                spreadModel.SetValue(Idx, 10, .c1(2))
                                        End Select
                                        '
                                        spreadModel.SetValue(Idx, 11, .sVe1(0))
                                        spreadModel.SetValue(Idx, 12, .sVe1(1))
                                        If .t2 <> 0 Then spreadModel.SetValue(Idx, 18, .t2)
                                        ' The title appears in column 19 only when iOperation is
                                        ' 0.
                                        If .iOperation = 0 Then spreadModel.SetValue(Idx, 19, .Title)

                                    Case 135, 136
                                        spreadModel.SetValue(Idx, 3, .iOperation)
                                        spreadModel.SetValue(Idx, 4, .iDepthMode)
                                        spreadModel.SetValue(Idx, 5, .iDirMode)
                                        ' 135 and 136 put iRota in column 7, a column the other
                                        ' solid types leave empty.
                                        spreadModel.SetValue(Idx, 7, .iRota)
                                        ' Unlike 130/131, mode 1 here shows all three c1
                                        ' components in 8–10, while mode 0 shows only the first;
                                        ' column 8 never takes p1 for these types.
                                        Select Case .iDepthMode
                                            Case 0
                                                spreadModel.SetValue(Idx, 8, .c1(0))
                                            Case 1
                                                spreadModel.SetValue(Idx, 8, .c1(0))
                                                spreadModel.SetValue(Idx, 9, .c1(1))
                                                spreadModel.SetValue(Idx, 10, .c1(2))
                                            Case Else
                                        End Select
                                        ' The same precedence applies: a 136, or iDirMode 3 to 5,
                                        ' shows both direction vectors, sVe1 in 11–13 and sVe2 in
                                        ' 14–16.
                                        If .iType = 136 Or .iDirMode >= 3 And .iDirMode <= 5 Then
                                            spreadModel.SetValue(Idx, 11, .sVe1(0))
                                            spreadModel.SetValue(Idx, 12, .sVe1(1))
                                            spreadModel.SetValue(Idx, 13, .sVe1(2))

                                            spreadModel.SetValue(Idx, 14, .sVe2(0))
                                            spreadModel.SetValue(Idx, 15, .sVe2(1))
                                            spreadModel.SetValue(Idx, 16, .sVe2(2))
                                        End If
                                        spreadModel.SetValue(Idx, 17, .t1)
                                        If .t2 <> 0 Then spreadModel.SetValue(Idx, 18, .t2)
                                End Select
                                '////ドロップ表示のための追記

                                If Not (.Dvs.Length = 1 AndAlso .Dvs(0) = 0) Then
                                    ' Division counts start at column 20 for every solid type, and
                                    ' a single 0 in Dvs leaves them blank. j is only this loop's
                                    ' counter here, not a tracker as on the other sheets.
                                    For j = 0 To .Dvs.Length - 1
                                        spreadModel.SetValue(Idx, 20 + j, .Dvs(j))

                                    Next
                                End If

                                PregGm = iGm
                                ' SprFormatSolidOpration runs only after the row is fully filled,
                                ' and a message from it ends the function with later elements
                                ' unshown.
                                SprRtn = SprFormatSolidOpration(SprObj, Idx)
                                If SprRtn.Length <> 0 Then SprSetSolid = SprRtn : Exit Function
                            End If
                        End With
                    End If
                Next

            End With
            '
            SprSetSolid = ""

        Catch ex As Exception

            ' Exceptions become a message naming this sheet, then the exception text and stack
            ' trace, returned instead of thrown.
            SprSetSolid = "｢ソリッド｣シートの表示中に予期しないエラーが発生しました。" & vbLf &
                            ex.Message & vbLf &
                            ex.StackTrace

        End Try

    End Function

End Module
