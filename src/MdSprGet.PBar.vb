' Reads the beam property sheet of a spreadsheet control row by row into the shared Ba array,
' counting bars in num.Bar and indexing them by PID in InIdx. It returns an empty string on
' success, or a Japanese message for the first bad cell. Each row goes through three steps in
' order: a blank-row test that can end the scan, a column walk that parses and stores each cell by
' its header text, and a dimension check driven by the count i set during that walk. Every error
' path first passes the offending row and column to SprTopLeftActive. MID values are matched
' against Ma(1) to Ma(num.Material), so num.Material must be non-zero when this runs, and rows
' whose TYPE starts with J or U go to SetBarValue instead of the dimension checks.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win
Imports FarPoint.Win.Spread
Imports System.Windows.Forms

Partial Module MdSprGet
    ''' <summary>
    ''' Returns "" when every row up to the first blank row is accepted, otherwise the message of
    ''' the first failure. Nothing is rolled back on failure, so bars stored before the failing row
    ''' stay in Ba and InIdx, and num.Bar already counts the rejected row.
    ''' </summary>
    Function SprGetPBar(ByVal SprObj As Object) As String
        ' ii receives each parsed PID or MID.
        Dim ii As Integer
        Dim i As Integer
        Dim ik As Integer
        Dim Row As Integer
        Dim Col As Integer
        ' SilentF becomes True as soon as any non-title cell from column 1 on holds non-blank
        ' text. It decides whether the row is data or the end of the table.
        Dim SilentF As Boolean
        ' d1 is a local holding each parsed real value. It is separate from the Ba field of the
        ' same name, which receives it only in the INPUT branch.
        Dim d1 As Double

        Try
            With SprObj
                ' The sheet is found by name through GetSheetIndex and made active on the control.
                ' Every later Cells and ColumnHeader read depends on this, and the control keeps
                ' this sheet active after the method returns.
                .ActiveSheetIndex = GetSheetIndex(SprObj, "梁プロパティ")
                With .ActiveSheet
                    ' Rows are read from the top, and each non-blank row becomes the next Ba slot.
                    ' If num.Bar is 0 on entry, the first row lands in Ba(1) and later rows follow
                    ' in row order.
                    For Row = 0 To .RowCount - 1
                        '梁の入力項目無しチェック
                        SilentF = False
                        ' i is the number of DIM values the row's section type needs. It is reset
                        ' for each row, and while it stays 0 the positivity and shape checks after
                        ' the column walk are skipped.
                        i = 0
                        ' Column 0 is never examined and the title column is ignored, so a row
                        ' holding only a title counts as blank. The text is trimmed first, so a
                        ' row of spaces is blank too.
                        For Col = 1 To .ColumnCount - 1
                            If .ColumnHeader.Cells(0, Col).Text <> "タイトル" Then
                                If .Cells(Row, Col).Text.Trim.Length <> 0 Then
                                    SilentF = True
                                    Exit For
                                End If
                            End If
                        Next Col
                        ' The first blank row ends the whole scan, not just this row, and any rows
                        ' below it are never read or validated.
                        If SilentF = False Then
                            Exit For
                        End If

                        ' num.Bar is 0 here only for the first non-blank row when the counter
                        ' starts at 0. That row must fill columns 1 to 4, apart from the title
                        ' column. The test uses untrimmed length, so a cell of spaces passes it.
                        If num.Bar = 0 Then
                            For Col = 1 To 4
                                If .ColumnHeader.Cells(0, Col).Text <> "タイトル" Then
                                    If .Cells(Row, Col).Text.Length = 0 Then
                                        SprTopLeftActive(SprObj, Row, Col)
                                        SprGetPBar = "最初の行の" & .ColumnHeader.Cells(0, Col).Text & "は必ず入力して下さい。"
                                        Exit Function
                                    End If
                                End If
                            Next Col
                        End If

                        ' The counter is raised before any cell of the row is stored, so all later
                        ' stores for this row go into Ba(num.Bar). For the MID fallback below, the
                        ' previous bar is at num.Bar - 1.
                        num.Bar = num.Bar + 1
                        '梁の入力項目無しチェック

                        '梁入力チェック
                        For Col = 1 To .ColumnCount - 1
                            ' PID is required on every row. Without this check an empty PID would
                            ' fall into the empty-cell branch below, which accepts most empty
                            ' cells while i is 0.
                            If .ColumnHeader.Cells(0, Col).Text = "PID" Then
                                If .Cells(Row, Col).Text.Length = 0 Then
                                    SprTopLeftActive(SprObj, Row, Col)
                                    SprGetPBar = .ColumnHeader.Cells(0, Col).Text & "は必ず入力して下さい。"
                                    Exit Function
                                End If
                            End If
                            ' Non-empty cells are handled by the text of the first header row.
                            ' Empty cells go to the Else branch further down, where only MID, TYPE
                            ' and DIM columns after a known TYPE get special treatment.
                            If .Cells(Row, Col).Text.Length <> 0 Then
                                Select Case .ColumnHeader.Cells(0, Col).Text
                                    Case "PID", "MID"
                                        ' PID and MID must both be positive integers. For example,
                                        ' "3" passes, "0" and "-2" fail the range test, and "2.5"
                                        ' fails the integer parse.
                                        If Integer.TryParse(.Cells(Row, Col).Text, ii) = False Then
                                            SprTopLeftActive(SprObj, Row, Col)
                                            SprGetPBar = .ColumnHeader.Cells(0, Col).Text & "には整数を入力して下さい。"
                                            Exit Function
                                        End If
                                        If ii <= 0 Then
                                            SprTopLeftActive(SprObj, Row, Col)
                                            SprGetPBar = .ColumnHeader.Cells(0, Col).Text & "には1以上を入力して下さい。"
                                            Exit Function
                                        End If
                                        Select Case .ColumnHeader.Cells(0, Col).Text
                                            Case "PID"
                                                ' InIdx is indexed by the PID value itself. A
                                                ' non-zero Sh entry rejects the PID as clashing with
                                                ' a plate property, and a non-zero Ba entry rejects
                                                ' it as a repeated beam PID. A PID beyond the bounds
                                                ' of InIdx raises an exception, which the Catch
                                                ' turns into the unexpected-error message.
                                                If ii <> 0 AndAlso InIdx(ii).Sh <> 0 Then
                                                    SprTopLeftActive(SprObj, Row, Col)
                                                    SprGetPBar = "板プロパティのPIDと重複しています。同じPIDは使用しないで下さい。"
                                                    Exit Function
                                                End If
                                                If ii <> 0 AndAlso InIdx(ii).Ba <> 0 Then
                                                    SprTopLeftActive(SprObj, Row, Col)
                                                    SprGetPBar = "梁プロパティのPIDが重複しています。同じPIDは使用しないで下さい。"
                                                    Exit Function
                                                End If

                                                ' The PID is registered in InIdx as soon as it is
                                                ' stored, and that is what makes the Ba test above
                                                ' catch repeats in later rows. Example: two rows
                                                ' with PID 5 first set InIdx(5).Ba to 1, so the
                                                ' second row is refused.
                                                Ba(num.Bar).id = ii
                                                InIdx(ii).Ba = num.Bar
                                            Case "MID"
                                                ' The MID must match a material ID. A match exits
                                                ' early, and reaching the last material without one,
                                                ' or having no material at all, is an error.
                                                If num.Material = 0 Then
                                                    SprTopLeftActive(SprObj, Row, Col)
                                                    SprGetPBar = "梁プロパティのMIDが｢マテリアル｣シートに入力されていません。"
                                                    Exit Function
                                                End If
                                                For ik = 1 To num.Material
                                                    If ii = Ma(ik).id Then
                                                        Exit For
                                                    ElseIf (ik = num.Material) Then
                                                        SprTopLeftActive(SprObj, Row, Col)
                                                        SprGetPBar = "梁プロパティのMIDが｢マテリアル｣シートに入力されていません。"
                                                        Exit Function
                                                    End If
                                                Next ik
                                                ' Only a MID found among the materials reaches this
                                                ' store. The value kept is the MID itself, not the
                                                ' index ik of the matching material.
                                                Ba(num.Bar).mid = ii
                                        End Select
                                    Case "タイトル"
                                        ' The title is stored trimmed and is never validated, so
                                        ' any text is accepted.
                                        Ba(num.Bar).Title = .Cells(Row, Col).Text.trim
                                    Case "TYPE"
                                        Ba(num.Bar).Type = .Cells(Row, Col).Text.trim
                                        ' The test is on the trimmed value, so a TYPE cell of
                                        ' spaces is refused here even though it passed the
                                        ' untrimmed non-empty test above.
                                        If Ba(num.Bar).Type.Length = 0 Then
                                            SprTopLeftActive(SprObj, Row, Col)
                                            SprGetPBar = .ColumnHeader.Cells(0, Col).Text & "は必ず入力して下さい。"
                                            Exit Function
                                        End If
                                        ' Types starting with J or U are handed to SetBarValue
                                        ' with the bar's index, and any non-empty string it
                                        ' returns becomes this method's error. On success the
                                        ' column walk stops, so later columns in the row are
                                        ' neither stored nor checked here, and i stays 0, which
                                        ' skips the dimension checks.
                                        If Ba(num.Bar).Type.Substring(0, 1) = "J" Or Ba(num.Bar).Type.Substring(0, 1) = "U" Then
                                            SprGetPBar = SetBarValue(num.Bar)
                                            If SprGetPBar.Length <> 0 Then
                                                SprTopLeftActive(SprObj, Row, Col)
                                                Exit Function
                                            End If
                                            Exit For
                                        End If
                                        ' Every PbarType after INPUT needs DIM1 at least, so i is 1
                                        ' from here and a row with no DIM value is refused; the
                                        ' first DIM read sets i to the full count.
                                        If Array.IndexOf(PbarType, Ba(num.Bar).Type) > 0 Then i = 1
                                    Case Else
                                        ' Every other non-empty column must parse as a Double. The
                                        ' listed section properties and DIM columns must also be
                                        ' non-negative, while unlisted ones such as C1 to F2 may
                                        ' be negative. Zero passes here, and the DIM values are
                                        ' tested against zero only after the walk.
                                        If Double.TryParse(.Cells(Row, Col).Text, d1) = False Then
                                            SprTopLeftActive(SprObj, Row, Col)
                                            SprGetPBar = .ColumnHeader.Cells(0, Col).Text & "には実数を入力して下さい。"
                                            Exit Function
                                        End If
                                        Select Case .ColumnHeader.Cells(0, Col).Text
                                            Case "断面積", "断面二次Iz", "断面二次Iy", "ねじり定数", "NSM", "K1", "K2", "I12", "DIM1", "DIM2", "DIM3", "DIM4", "DIM5", "DIM6"
                                                If d1 < 0 Then
                                                    SprTopLeftActive(SprObj, Row, Col)
                                                    SprGetPBar = .ColumnHeader.Cells(0, Col).Text & "には0以上を入力して下さい。"
                                                    Exit Function
                                                End If
                                        End Select

                                        '梁の断面寸法入力チェック
                                        If Ba(num.Bar).Type = "INPUT" Then
                                            ' For INPUT the section properties are stored directly
                                            ' from columns matched on the first header row.
                                            ' Columns not listed here, including DIM columns, are
                                            ' parsed and sign-checked but not stored, and this
                                            ' branch never changes i.
                                            Select Case .ColumnHeader.Cells(0, Col).Text
                                                Case "断面積"
                                                    Ba(num.Bar).a = d1
                                                Case "断面二次Iz"
                                                    Ba(num.Bar).i1 = d1
                                                Case "断面二次Iy"
                                                    Ba(num.Bar).i2 = d1
                                                Case "ねじり定数"
                                                    Ba(num.Bar).j = d1
                                                Case "NSM"
                                                    Ba(num.Bar).nsm = d1
                                                Case "C1"
                                                    Ba(num.Bar).c1 = d1
                                                Case "C2"
                                                    Ba(num.Bar).c2 = d1
                                                Case "D1"
                                                    Ba(num.Bar).d1 = d1
                                                Case "D2"
                                                    Ba(num.Bar).d2 = d1
                                                Case "E1"
                                                    Ba(num.Bar).e1 = d1
                                                Case "E2"
                                                    Ba(num.Bar).e2 = d1
                                                Case "F1"
                                                    Ba(num.Bar).f1 = d1
                                                Case "F2"
                                                    Ba(num.Bar).f2 = d1
                                                Case "K1"
                                                    Ba(num.Bar).k1 = d1
                                                Case "K2"
                                                    Ba(num.Bar).k2 = d1
                                                Case "I12"
                                                    Ba(num.Bar).i12 = d1
                                            End Select
                                        Else
                                            ' Other types store dimensions by the second header
                                            ' row, where the DIM names are matched. Section
                                            ' property columns such as 断面積 are parsed but not
                                            ' stored for these types.
                                            Select Case .ColumnHeader.Cells(1, Col).Text
                                                Case "DIM1"
                                                    Ba(num.Bar).di1 = d1
                                                Case "DIM2"
                                                    Ba(num.Bar).di2 = d1
                                                Case "DIM3"
                                                    Ba(num.Bar).di3 = d1
                                                Case "DIM4"
                                                    Ba(num.Bar).di4 = d1
                                                Case "DIM5"
                                                    Ba(num.Bar).di5 = d1
                                                Case "DIM6"
                                                    Ba(num.Bar).di6 = d1
                                            End Select
                                            ' Each type sets i to the number of DIM values it
                                            ' uses, and the walk ends at the column holding its
                                            ' last DIM, so columns beyond it are never validated.
                                            ' Example: HEXA sets i to 3 and stops after DIM3,
                                            ' leaving DIM4 to DIM6 unread. Because the exit fires
                                            ' on that column's header, the needed DIM columns must
                                            ' lie in ascending order after TYPE.
                                            Select Case Ba(num.Bar).Type
                                                Case "ROD"
                                                    i = 1
                                                    If .ColumnHeader.Cells(1, Col).Text = "DIM1" Then
                                                        Exit For
                                                    End If
                                                Case "TUBE", "BAR"
                                                    i = 2
                                                    If .ColumnHeader.Cells(1, Col).Text = "DIM2" Then
                                                        Exit For
                                                    End If
                                                Case "HEXA"
                                                    i = 3
                                                    If .ColumnHeader.Cells(1, Col).Text = "DIM3" Then
                                                        Exit For
                                                    End If
                                                ' These thirteen types all use DIM1 to DIM4 and stop
                                                ' after DIM4. Their shape rules differ and are
                                                ' checked after the walk.
                                                Case "L", "CHAN", "T", "BOX", "CROSS", "H", "T1", "I1", "CHAN1", "Z", "CHAN2", "T2", "HAT"
                                                    i = 4
                                                    If .ColumnHeader.Cells(1, Col).Text = "DIM4" Then
                                                        Exit For
                                                    End If
                                                Case "HAT1"
                                                    i = 5
                                                    If .ColumnHeader.Cells(1, Col).Text = "DIM5" Then
                                                        Exit For
                                                    End If
                                                Case "I", "BOX1"
                                                    i = 6
                                                    If .ColumnHeader.Cells(1, Col).Text = "DIM6" Then
                                                        Exit For
                                                    End If
                                            End Select
                                        End If
                                End Select
                            Else
                                ' An empty MID on the first bar is refused, with the message taken
                                ' from the second header row. On later bars the previous bar's MID
                                ' is copied, so a run of rows can share one material by filling
                                ' MID only once.
                                If .ColumnHeader.Cells(0, Col).Text = "MID" Then
                                    If num.Bar = 1 Then
                                        SprTopLeftActive(SprObj, Row, Col)
                                        SprGetPBar = .ColumnHeader.Cells(1, Col).Text & "の最初は必ず入力して下さい。"
                                        Exit Function
                                    Else
                                        Ba(num.Bar).mid = Ba(num.Bar - 1).mid
                                    End If
                                ' An empty TYPE is refused on every row, not just the first.
                                ElseIf .ColumnHeader.Cells(0, Col).Text = "TYPE" Then
                                    SprTopLeftActive(SprObj, Row, Col)
                                    SprGetPBar = .ColumnHeader.Cells(0, Col).Text & "は必ず入力して下さい。"
                                    Exit Function
                                Else
                                    ' VB.Left returns an empty string for a Nothing or empty Type
                                    ' instead of raising. This matters for empty cells that come
                                    ' before the TYPE column in the row.
                                    Select Case VB.Left(Ba(num.Bar).Type, 1)
                                        Case "J", "U"

                                        Case Else
                                            ' i is 0 for an INPUT row or a TYPE not in PbarType.
                                            ' None of these cases acts, so every empty cell here
                                            ' is accepted.
                                            If i = 0 Then
                                                Select Case .ColumnHeader.Cells(0, Col).Text
                                                    Case "断面積", "断面二次Iz", "断面二次Iy", "ねじり定数"

                                                End Select
                                            Else
                                                ' Once the TYPE sets i, every later empty cell up
                                                ' to the exit column is an error. The
                                                ' only exception is a cell whose CanFocus is False,
                                                ' which is not required.
                                                If .Cells(Row, Col).CanFocus Then
                                                    SprTopLeftActive(SprObj, Row, Col)
                                                    SprGetPBar = .ColumnHeader.Cells(1, Col).Text & "は必ず入力して下さい。"
                                                    Exit Function
                                                End If
                                            End If
                                    End Select
                                End If
                            End If
                        Next Col
                        '梁入力チェック

                        '梁の断面寸法0入力チェック
                        If i <> 0 Then
                            ' Each needed dimension must be strictly positive, from DIM1 up to
                            ' DIMi. The code takes DIMk to be at column 4+k, both for the cursor
                            ' and for the header text in the message. Example: TUBE with i = 2
                            ' checks di1 at column 5 and di2 at column 6. A zero that the
                            ' non-negative parse check let through is refused here.
                            If Ba(num.Bar).di1 = 0 Then
                                SprTopLeftActive(SprObj, Row, 4 + 1)
                                SprGetPBar = .ColumnHeader.Cells(1, 4 + 1).Text & "には0より大きい寸法を入力して下さい。"
                                Exit Function
                            End If
                            If i >= 2 Then
                                If Ba(num.Bar).di2 = 0 Then
                                    SprTopLeftActive(SprObj, Row, 4 + 2)
                                    SprGetPBar = .ColumnHeader.Cells(1, 4 + 2).Text & "には0より大きい寸法を入力して下さい。"
                                    Exit Function
                                End If
                            End If
                            If i >= 3 Then
                                If Ba(num.Bar).di3 = 0 Then
                                    SprTopLeftActive(SprObj, Row, 4 + 3)
                                    SprGetPBar = .ColumnHeader.Cells(1, 4 + 3).Text & "には0より大きい寸法を入力して下さい。"
                                    Exit Function
                                End If
                            End If
                            If i >= 4 Then
                                If Ba(num.Bar).di4 = 0 Then
                                    SprTopLeftActive(SprObj, Row, 4 + 4)
                                    SprGetPBar = .ColumnHeader.Cells(1, 4 + 4).Text & "には0より大きい寸法を入力して下さい。"
                                    Exit Function
                                End If
                            End If
                            If i >= 5 Then
                                If Ba(num.Bar).di5 = 0 Then
                                    SprTopLeftActive(SprObj, Row, 4 + 5)
                                    SprGetPBar = .ColumnHeader.Cells(1, 4 + 5).Text & "には0より大きい寸法を入力して下さい。"
                                    Exit Function
                                End If
                            End If
                            If i >= 6 Then
                                If Ba(num.Bar).di6 = 0 Then
                                    SprTopLeftActive(SprObj, Row, 4 + 6)
                                    SprGetPBar = .ColumnHeader.Cells(1, 4 + 6).Text & "には0より大きい寸法を入力して下さい。"
                                    Exit Function
                                End If
                            End If
                            ' The shape rules use <=, so each dimension must be strictly larger
                            ' than what it is compared with, and equal values fail. Example: TUBE
                            ' with DIM1 = 10 and DIM2 = 10 is refused, while 10 and 8 passes.
                            ' Types with no case here, such as ROD, BAR and Z's neighbours in the
                            ' list without rules, get only the positivity checks above.
                            Select Case Ba(num.Bar).Type
                                Case "TUBE"
                                    If Ba(num.Bar).di1 <= Ba(num.Bar).di2 Then
                                        SprTopLeftActive(SprObj, Row, 5)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM1がDIM2以下になっています。"
                                        Exit Function
                                    End If
                                    Exit Select
                                Case "L"
                                    If Ba(num.Bar).di1 <= Ba(num.Bar).di3 Then
                                        SprTopLeftActive(SprObj, Row, 5)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM1がDIM3以下になっています。"
                                        Exit Function
                                    End If
                                    If Ba(num.Bar).di2 <= Ba(num.Bar).di4 Then
                                        SprTopLeftActive(SprObj, Row, 6)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM2がDIM4以下になっています。"
                                        Exit Function
                                    End If
                                    Exit Select
                                Case "I"
                                    ' For I, DIM1 must exceed DIM5 + DIM6. For example, 200
                                    ' against 10 + 12 = 22 passes. DIM2 and DIM3 must then each
                                    ' exceed DIM4.
                                    If Ba(num.Bar).di1 <= Ba(num.Bar).di5 + Ba(num.Bar).di6 Then
                                        SprTopLeftActive(SprObj, Row, 5)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM1がDIM5+DIM6以下になっています。"
                                        Exit Function
                                    End If
                                    If Ba(num.Bar).di2 <= Ba(num.Bar).di4 Then
                                        SprTopLeftActive(SprObj, Row, 6)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM2がDIM4以下になっています。"
                                        Exit Function
                                    End If
                                    If Ba(num.Bar).di3 <= Ba(num.Bar).di4 Then
                                        SprTopLeftActive(SprObj, Row, 7)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM3がDIM4以下になっています。"
                                        Exit Function
                                    End If
                                    Exit Select
                                Case "CHAN"
                                    If Ba(num.Bar).di1 <= Ba(num.Bar).di3 Then
                                        SprTopLeftActive(SprObj, Row, 5)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM1がDIM3以下になっています。"
                                        Exit Function
                                    End If
                                    ' DIM4 is counted twice, so DIM2 must exceed twice DIM4.
                                    ' Example: DIM2 = 10 with DIM4 = 5 fails, since 10 <= 10.
                                    If Ba(num.Bar).di2 <= Ba(num.Bar).di4 + Ba(num.Bar).di4 Then
                                        SprTopLeftActive(SprObj, Row, 6)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM2がDIM4+DIM4以下になっています。"
                                        Exit Function
                                    End If
                                    Exit Select
                                Case "T"
                                    If Ba(num.Bar).di1 <= Ba(num.Bar).di4 Then
                                        SprTopLeftActive(SprObj, Row, 5)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM1がDIM4以下になっています。"
                                        Exit Function
                                    End If
                                    If Ba(num.Bar).di2 <= Ba(num.Bar).di3 Then
                                        SprTopLeftActive(SprObj, Row, 6)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM2がDIM3以下になっています。"
                                        Exit Function
                                    End If
                                    Exit Select
                                Case "BOX"
                                    ' Both BOX rules double the smaller value: DIM1 must exceed
                                    ' twice DIM4, and DIM2 must exceed twice DIM3.
                                    If Ba(num.Bar).di1 <= Ba(num.Bar).di4 + Ba(num.Bar).di4 Then
                                        SprTopLeftActive(SprObj, Row, 5)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM1がDIM4+DIM4以下になっています。"
                                        Exit Function
                                    End If
                                    If Ba(num.Bar).di2 <= Ba(num.Bar).di3 + Ba(num.Bar).di3 Then
                                        SprTopLeftActive(SprObj, Row, 6)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM2がDIM3+DIM3以下になっています。"
                                        Exit Function
                                    End If
                                    Exit Select
                                Case "CROSS"
                                    ' CROSS, and H below, compare only DIM3 against DIM4. DIM1 and
                                    ' DIM2 just have to be positive.
                                    If Ba(num.Bar).di3 <= Ba(num.Bar).di4 Then
                                        SprTopLeftActive(SprObj, Row, 7)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM3がDIM4以下になっています。"
                                        Exit Function
                                    End If
                                    Exit Select
                                Case "H"
                                    If Ba(num.Bar).di3 <= Ba(num.Bar).di4 Then
                                        SprTopLeftActive(SprObj, Row, 7)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM3がDIM4以下になっています。"
                                        Exit Function
                                    End If
                                    Exit Select
                                Case "T1"
                                    If Ba(num.Bar).di1 <= Ba(num.Bar).di4 Then
                                        SprTopLeftActive(SprObj, Row, 5)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM1がDIM4以下になっています。"
                                        Exit Function
                                    End If
                                    Exit Select
                                Case "I1", "CHAN1", "Z"
                                    ' I1, CHAN1 and Z share one rule with the comparison reversed,
                                    ' so DIM4 must exceed DIM3. The cursor goes to column 7, which
                                    ' holds DIM3.
                                    If Ba(num.Bar).di4 <= Ba(num.Bar).di3 Then
                                        SprTopLeftActive(SprObj, Row, 7)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM4がDIM3以下になっています。"
                                        Exit Function
                                    End If
                                    Exit Select
                                Case "CHAN2"
                                    ' For CHAN2, DIM3 must exceed DIM2, and DIM4 must exceed twice
                                    ' DIM1. For example, DIM1 = 3 needs DIM4 above 6.
                                    If Ba(num.Bar).di3 <= Ba(num.Bar).di2 Then
                                        SprTopLeftActive(SprObj, Row, 6)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM3がDIM2以下になっています。"
                                        Exit Function
                                    End If
                                    If Ba(num.Bar).di4 <= Ba(num.Bar).di1 + Ba(num.Bar).di1 Then
                                        SprTopLeftActive(SprObj, Row, 5)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM4がDIM1+DIM1以下になっています。"
                                        Exit Function
                                    End If
                                    Exit Select
                                Case "T2"
                                    If Ba(num.Bar).di1 <= Ba(num.Bar).di4 Then
                                        SprTopLeftActive(SprObj, Row, 5)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM1がDIM4以下になっています。"
                                        Exit Function
                                    End If
                                    If Ba(num.Bar).di2 <= Ba(num.Bar).di3 Then
                                        SprTopLeftActive(SprObj, Row, 6)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM2がDIM3以下になっています。"
                                        Exit Function
                                    End If
                                    Exit Select
                                Case "BOX1"
                                    ' For BOX1, DIM1 must exceed DIM5 + DIM6, and DIM2 must exceed
                                    ' DIM3 + DIM4. Example: DIM3 = 4 and DIM4 = 6 need DIM2 above
                                    ' 10.
                                    If Ba(num.Bar).di1 <= Ba(num.Bar).di5 + Ba(num.Bar).di6 Then
                                        SprTopLeftActive(SprObj, Row, 5)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM1がDIM5+DIM6以下になっています。"
                                        Exit Function
                                    End If
                                    If Ba(num.Bar).di2 <= Ba(num.Bar).di3 + Ba(num.Bar).di4 Then
                                        SprTopLeftActive(SprObj, Row, 6)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM2がDIM3+DIM4以下になっています。"
                                        Exit Function
                                    End If
                                    Exit Select
                                Case "HEXA"
                                    ' For HEXA, DIM2 must exceed twice DIM1. DIM3 only has to be
                                    ' positive.
                                    If Ba(num.Bar).di2 <= Ba(num.Bar).di1 + Ba(num.Bar).di1 Then
                                        SprTopLeftActive(SprObj, Row, 5)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM2がDIM1+DIM1以下になっています。"
                                        Exit Function
                                    End If
                                    Exit Select
                                Case "HAT"
                                    ' For HAT, DIM1 and DIM3 must each exceed twice DIM2. Example:
                                    ' DIM2 = 1.5 needs both above 3.
                                    If Ba(num.Bar).di1 <= Ba(num.Bar).di2 + Ba(num.Bar).di2 Then
                                        SprTopLeftActive(SprObj, Row, 5)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM1がDIM2+DIM2以下になっています。"
                                        Exit Function
                                    End If
                                    If Ba(num.Bar).di3 <= Ba(num.Bar).di2 + Ba(num.Bar).di2 Then
                                        SprTopLeftActive(SprObj, Row, 6)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM3がDIM2+DIM2以下になっています。"
                                        Exit Function
                                    End If
                                    Exit Select
                                Case "HAT1"
                                    If Ba(num.Bar).di1 <= Ba(num.Bar).di3 Then
                                        SprTopLeftActive(SprObj, Row, 5)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM1がDIM3以下になっています。"
                                        Exit Function
                                    End If
                                    ' For HAT1, DIM2 must exceed DIM5 plus twice DIM4. Example:
                                    ' DIM4 = 2 and DIM5 = 3 need DIM2 above 7. DIM1 must also
                                    ' exceed DIM3, and DIM3 must exceed twice DIM4.
                                    If Ba(num.Bar).di2 <= Ba(num.Bar).di4 + Ba(num.Bar).di4 + Ba(num.Bar).di5 Then
                                        SprTopLeftActive(SprObj, Row, 6)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM2がDIM4+DIM4+DIM5以下になっています。"
                                        Exit Function
                                    End If
                                    If Ba(num.Bar).di3 <= Ba(num.Bar).di4 + Ba(num.Bar).di4 Then
                                        SprTopLeftActive(SprObj, Row, 7)
                                        SprGetPBar = "断面タイプ" & Ba(num.Bar).Type & "の寸法のDIM3がDIM4+DIM4以下になっています。"
                                        Exit Function
                                    End If
                                    Exit Select
                            End Select
                        End If
                    Next Row
                End With
            End With
            ' Reached when the scan ends at a blank row or after the last row with no error. The
            ' empty string is the success signal, the same convention this method applies to
            ' SetBarValue's result.
            SprGetPBar = ""
        Catch ex As Exception
            ' Any exception in the scan, such as a num.Bar or PID outside the bounds of Ba or
            ' InIdx, becomes one message. The message is the fixed text, the exception message and
            ' the stack trace, joined by line feeds. Data already stored stays in place.
            SprGetPBar = "｢梁プロパティ｣シートの設定中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
