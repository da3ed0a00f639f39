' Reads the circle sheet of a FarPoint Spread control row by row into the shared geometry table
' Gm, returning an empty string on success or an error message after moving the active cell to the
' offending cell. Each non-blank row takes the next num.Geometry slot, registers its ID in InIdx,
' and fills fields chosen by column header text and by the row's type code. A blank focusable cell
' copies its value from the latest earlier row whose type uses that field, tracked by the iSec
' variables, or from the previous row for PID, 分割数 and the Y軸 values. Reading stops at the first
' row with nothing after column 0, and any exception is turned into an error message.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports System.Math

Partial Module MdSprGet

    ''' <summary>
    ''' SprObj is late-bound under Option Strict Off, so every member call on it resolves at run
    ''' time. The caller gets a message instead of an exception, and entries already written to Gm,
    ''' InIdx and num.Geometry before a failing row stay in place.
    ''' </summary>
    Public Function SprGetCircle(ByVal SprObj) As String

        Dim CellName As String
        ' After each row finishes, n holds that row's Gm index, so for the next row it is the
        ' previous row (zero before the first row); blank PID, 分割数 and Y軸 cells copy from Gm(n).
        ' It briefly holds the PID during the end-of-row check.
        Dim n As Integer
        ' Integer parsed from the current cell, reused for ID, PID and the integer forms of the
        ' P/C and 分割数 columns.
        Dim c As Integer
        Dim d As Double
        ' Digit taken from the end of a coordinate header (1, 2 or 3); it picks cx, cy or cz,
        ' while j below is 0, 1 or 2 for the leading X, Y or Z letter.
        Dim h As Integer
        ' True when the current P/C/R/D or 分割数 cell must be parsed as an integer, False when it is
        ' parsed as a real number.
        Dim iSecType As Boolean
        Dim Max As Integer
        Dim RowNum As Integer
        Dim ColNum As Integer
        Dim j As Integer
        ' cx, cy and cz gather the X, Y and Z values of coordinates 1, 2 and 3 for the current
        ' row; they are copied into c1, c2 and c3 only for types 50 to 56.
        Dim cx() As Double
        Dim cy() As Double
        Dim cz() As Double
        ' Each iSec value is a Gm index, and zero means no earlier row has supplied that field
        ' yet, so a blank cell for it is reported as an error.
        Dim iSec1 As Integer = 0  'P1を持つ直前の行
        Dim iSec2 As Integer = 0  'P2を持つ直前の行
        Dim iSec3 As Integer = 0  'P3を持つ直前の行
        Dim iSec4 As Integer = 0  'C1を持つ直前の行
        Dim iSec5 As Integer = 0  'C2を持つ直前の行
        Dim iSec6 As Integer = 0  '座標1を持つ直前の行
        Dim iSec7 As Integer = 0  '座標2を持つ直前の行
        Dim iSec8 As Integer = 0  '座標3を持つ直前の行
        Dim iSec9 As Integer = 0  '半径を持つ直前の行
        Dim iSec10 As Integer = 0 '直径を持つ直前の行

        Try
            Max = 0
            CellName = ""
            With SprObj
                'ワークシートのアクティブセルの設定
                .ActiveSheetIndex = GetSheetIndex(SprObj, "サークル")

                '行数分ループ
                With .ActiveSheet
                    ' Rows are read from the top; the loop ends at the first row whose columns
                    ' after column 0 are all blank, so any rows below such a gap are never read.
                    For RowNum = 0 To .RowCount - 1
                        Dim bInput As Boolean = False
                        ' Column 0 is left out of this test, so a row with text only in column 0
                        ' still counts as the end of the data.
                        For ColNum = 1 To .ColumnCount - 1 '各行の２列目以降に値が入力されているか確認
                            If .Cells(RowNum, ColNum).Text.Trim.Length <> 0 Then
                                bInput = True
                                Exit For
                            End If
                        Next ColNum
                        If bInput = False Then
                            Exit For
                        End If

                        ' A row with data in later columns but nothing in column 0 is rejected,
                        ' with the active cell moved to column 0 of that row.
                        If .Cells(RowNum, 0).Text.Trim.Length = 0 Then    '各行の１列目が入力されていない場合
                            Call SprTopLeftActive(SprObj, RowNum, 0)
                            SprGetCircle = "最初の行の" & .ColumnHeader.Cells(0, 0).Text & "は必ず入力して下さい。"
                            Exit Function
                        Else
                            ' ReDim without Preserve gives fresh zero-filled arrays, so no
                            ' coordinate value from the previous row remains in this row.
                            ReDim cx(2)
                            ReDim cy(2)
                            ReDim cz(2)
                            ' The row takes the next slot after whatever num.Geometry already
                            ' counted, so circles are appended behind geometry stored before this
                            ' call.
                            num.Geometry = num.Geometry + 1
                            Max = Max + 1 'サークルの数を+1する
                            For ColNum = 0 To .ColumnCount - 1
                                ' Only cells that can take focus are read; other cells are skipped
                                ' entirely, neither parsed nor copied from an earlier row.
                                If .cells(RowNum, ColNum).CanFocus Then
                                    ' ID is checked here, ahead of the blank-cell branch, because
                                    ' it is never copied from an earlier row and must be typed on
                                    ' every row.
                                    If .ColumnHeader.Cells(0, ColNum).Text = "ID" Then
                                        If .Cells(RowNum, ColNum).Text.Length = 0 Then
                                            Call SprTopLeftActive(SprObj, RowNum, ColNum)
                                            SprGetCircle = .ColumnHeader.Cells(0, ColNum).Text & "は必ず入力して下さい。"
                                            Exit Function
                                        End If
                                    End If

                                    If .Cells(RowNum, ColNum).Text.Length <> 0 Then '現在列タイトルの取得
                                        Select Case .ColumnHeader.Cells(0, ColNum).Text
                                            Case "TYPE"
                                                ' Type keeps the cell text while iType takes the
                                                ' cell's Value, the numeric code that every later
                                                ' Select Case on the row uses. Columns are read left
                                                ' to right, so TYPE has to sit left of the columns
                                                ' that depend on iType.
                                                Gm(num.Geometry).Type = .Cells(RowNum, ColNum).Text
                                                Gm(num.Geometry).iType = .Cells(RowNum, ColNum).Value
                                            Case "ID"
                                                ' TryParse rejects text that is not a whole number,
                                                ' such as "1.5" or "A", before c is used as an InIdx
                                                ' index.
                                                If Integer.TryParse(.Cells(RowNum, ColNum).Text, c) = False Then
                                                    Call SprTopLeftActive(SprObj, RowNum, ColNum)
                                                    SprGetCircle = .ColumnHeader.Cells(0, ColNum).Text & "には整数を入力して下さい。"
                                                    Exit Function
                                                End If

                                                If c <= 0 Then
                                                    Call SprTopLeftActive(SprObj, RowNum, ColNum)
                                                    SprGetCircle = .ColumnHeader.Cells(0, ColNum).Text & "には1以上を入力して下さい。"
                                                    Exit Function
                                                Else
                                                    ' IDs above MAX_INDEX are rejected before InIdx(c)
                                                    ' is accessed.
                                                    If c > MAX_INDEX Then
                                                        Call SprTopLeftActive(SprObj, RowNum, ColNum)
                                                        SprGetCircle = "サークルIDが最大値を超えています。IDの最大値は" & MAX_INDEX & "です。"
                                                        Exit Function
                                                    ElseIf InIdx(c).Gm <> 0 Then
                                                        Call SprTopLeftActive(SprObj, RowNum, ColNum)
                                                        SprGetCircle = "サークルIDが他のジオメトリIDと重複しています。同じIDは使用しないで下さい。1"
                                                        Exit Function
                                                    End If
                                                    ' Registering the ID in InIdx is what lets the
                                                    ' duplicate check above catch a repeat on a later
                                                    ' row.
                                                    Gm(num.Geometry).id = c
                                                    InIdx(c).Gm = num.Geometry
                                                End If
                                            Case "PID"
                                                If Integer.TryParse(.Cells(RowNum, ColNum).Text, c) = False Then
                                                    Call SprTopLeftActive(SprObj, RowNum, ColNum)
                                                    SprGetCircle = .ColumnHeader.Cells(0, ColNum).Text & "には整数を入力して下さい。"
                                                    Exit Function
                                                End If
                                                ' PID 0 is accepted and skips the beam property
                                                ' lookup; any other value must already be registered
                                                ' as a beam property in InIdx(c).Ba.
                                                If c < 0 Then
                                                    Call SprTopLeftActive(SprObj, RowNum, ColNum)
                                                    SprGetCircle = .ColumnHeader.Cells(0, ColNum).Text & "には0以上を入力して下さい。"
                                                    Exit Function
                                                ElseIf (c <> 0) Then
                                                    If InIdx(c).Ba = 0 Then
                                                        Call SprTopLeftActive(SprObj, RowNum, ColNum)
                                                        SprGetCircle = "梁プロパティIDに" & c.ToString & "が入力されていません。"
                                                        Exit Function
                                                    End If
                                                End If
                                                Gm(num.Geometry).pid = c
                                            Case "P1/C1", "P2/C2", "P3/R/D", "分割数"
                                                ' Reset for each such cell so that a value from an
                                                ' earlier column cannot decide how this cell is
                                                ' parsed.
                                                iSecType = False

                                                Select Case .ColumnHeader.Cells(0, ColNum).Text
                                                    Case "P1/C1", "分割数" : iSecType = True
                                                    Case "P2/C2"
                                                        ' P2/C2 is parsed as an integer only for types 40 to
                                                        ' 42, 45 to 47 and 56; for other types it is parsed
                                                        ' as a real number.
                                                        Select Case Gm(num.Geometry).iType
                                                            Case 40 To 42, 45 To 47, 56 : iSecType = True
                                                            Case Else : iSecType = False
                                                        End Select
                                                    Case "P3/R/D"
                                                        ' P3/R/D is an integer point only for type 40; for
                                                        ' every other type it is read as a real radius or
                                                        ' diameter.
                                                        Select Case Gm(num.Geometry).iType
                                                            Case 40 : iSecType = True
                                                            Case Else : iSecType = False
                                                        End Select
                                                End Select

                                                ' After this block, c holds the value when iSecType
                                                ' is True and d holds it otherwise; each branch
                                                ' below reads only the variable that matches its
                                                ' column and type.
                                                If iSecType = True Then
                                                    If Integer.TryParse(.Cells(RowNum, ColNum).Text, c) = False Then
                                                        Call SprTopLeftActive(SprObj, RowNum, ColNum)
                                                        SprGetCircle = .ColumnHeader.Cells(0, ColNum).Text & "には整数を入力して下さい。"
                                                        Exit Function
                                                    Else
                                                        If c < 0 Then
                                                            Call SprTopLeftActive(SprObj, RowNum, ColNum)
                                                            SprGetCircle = .ColumnHeader.Cells(0, ColNum).Text & "には0以上を入力して下さい。"
                                                            Exit Function
                                                        End If
                                                    End If
                                                Else
                                                    If Double.TryParse(.Cells(RowNum, ColNum).Text, d) = False Then
                                                        Call SprTopLeftActive(SprObj, RowNum, ColNum)
                                                        SprGetCircle = .ColumnHeader.Cells(0, ColNum).Text & "には実数を入力して下さい。"
                                                        Exit Function
                                                    End If
                                                End If

                                                Select Case .ColumnHeader.Cells(0, ColNum).Text
                                                    Case "P1/C1"
                                                        Select Case Gm(num.Geometry).iType
                                                            ' For types 40 to 46 the value is a point number,
                                                            ' which CellCheckPoint validates; a non-empty result
                                                            ' is returned as this function's error message.
                                                            ' Types 47 and 48 store it as t1 without that check,
                                                            ' and other types store nothing.
                                                            Case 40 To 46
                                                                CellName = CellCheckPoint(SprObj, RowNum, ColNum, c)
                                                                If CellName.Length <> 0 Then SprGetCircle = CellName : Exit Function
                                                                Gm(num.Geometry).p1 = c
                                                            Case 47, 48
                                                                Gm(num.Geometry).t1 = c
                                                        End Select
                                                    Case "P2/C2"
                                                        Select Case Gm(num.Geometry).iType
                                                            ' Types 40 to 42 and 45 treat P2 as a point checked
                                                            ' by CellCheckPoint; types 46, 47 and 56 keep it as
                                                            ' t2.
                                                            Case 40 To 42, 45
                                                                CellName = CellCheckPoint(SprObj, RowNum, ColNum, c)
                                                                If CellName.Length <> 0 Then SprGetCircle = CellName : Exit Function
                                                                Gm(num.Geometry).p2 = c
                                                            Case 46, 47, 56
                                                                Gm(num.Geometry).t2 = c
                                                        End Select
                                                    Case "P3/R/D"
                                                        Select Case Gm(num.Geometry).iType
                                                            ' Only type 40 uses a third point. Types 43 and 53
                                                            ' store a diameter, and types 44, 45, 47, 48, 54 and
                                                            ' 55 store a radius, both taken from d.
                                                            Case 40
                                                                CellName = CellCheckPoint(SprObj, RowNum, ColNum, c)
                                                                If CellName.Length <> 0 Then SprGetCircle = CellName : Exit Function
                                                                Gm(num.Geometry).p3 = c
                                                            Case 43, 53 : Gm(num.Geometry).Dia = d
                                                            Case 44, 45, 47, 48, 54, 55 : Gm(num.Geometry).Rad = d
                                                        End Select
                                                    Case "分割数"
                                                        ' 分割数 is always parsed as an integer (iSecType True
                                                        ' above) and is stored for every type.
                                                        Gm(num.Geometry).dv = c
                                                End Select

                                                '---------座標の入力確認処理---------------------
                                            Case "X座標1", "Y座標1", "Z座標1", "X座標2", "Y座標2", "Z座標2", "X座標3", "Y座標3", "Z座標3", "Y軸X", "Y軸Y", "Y軸Z"
                                                ' The Y軸 columns fill x, y and z directly, while the
                                                ' numbered coordinate columns go into the cx, cy and
                                                ' cz buffers.
                                                If Double.TryParse(.Cells(RowNum, ColNum).Text, d) = False Then
                                                    Call SprTopLeftActive(SprObj, RowNum, ColNum)
                                                    SprGetCircle = .ColumnHeader.Cells(0, ColNum).Text & "には実数を入力して下さい。"
                                                    Exit Function
                                                End If
                                                Select Case .ColumnHeader.Cells(0, ColNum).Text
                                                    Case "Y軸X"
                                                        Gm(num.Geometry).x = d
                                                    Case "Y軸Y"
                                                        Gm(num.Geometry).y = d
                                                    Case "Y軸Z"
                                                        Gm(num.Geometry).z = d
                                                    Case Else
                                                        ' Under Option Strict Off the last character
                                                        ' converts implicitly to an integer. For example,
                                                        ' "Z座標3" gives h = 3 and j = 2, so the value goes to
                                                        ' cz(2).
                                                        h = Right(.ColumnHeader.Cells(0, ColNum).Text, 1)
                                                        Select Case Left(.ColumnHeader.Cells(0, ColNum).Text, 1)
                                                            Case "X" : j = 0
                                                            Case "Y" : j = 1
                                                            Case "Z" : j = 2
                                                        End Select
                                                        Select Case h
                                                            Case 1 : cx(j) = d
                                                            Case 2 : cy(j) = d
                                                            Case 3 : cz(j) = d
                                                        End Select
                                                End Select
                                        End Select
                                    ' Blank focusable cell: the value is copied from an earlier
                                    ' row instead of being left at whatever the Gm slot already
                                    ' held.
                                    ElseIf .cells(RowNum, ColNum).CanFocus Then '未入力の場合は直前の行の値を使用する
                                        Select Case .ColumnHeader.Cells(0, ColNum).Text
                                            Case "PID"
                                                ' n is still zero only while the first row is read,
                                                ' so the first row must give a PID explicitly.
                                                If n = 0 Then
                                                    Call SprTopLeftActive(SprObj, RowNum, ColNum)
                                                    SprGetCircle = .ColumnHeader.Cells(0, ColNum).Text & "は必ず入力して下さい。"
                                                    Exit Function
                                                End If
                                                ' PID, 分割数 and Y軸 values are copied from the row
                                                ' just above, whatever its type, unlike the P/C/R/D
                                                ' fields, which use the type-specific iSec rows.
                                                Gm(num.Geometry).pid = Gm(n).pid
                                            Case "P1/C1"
                                                Select Case Gm(num.Geometry).iType
                                                    Case 40 To 46
                                                        ' The copy source depends on this row's type. For
                                                        ' example, if row 1 has type 40 with P1 = 7 and row
                                                        ' 2 has type 41 with P1 blank, iSec1 points at row 1
                                                        ' and row 2 gets p1 = 7.
                                                        If iSec1 = 0 Then
                                                            Call SprTopLeftActive(SprObj, RowNum, ColNum)
                                                            SprGetCircle = .ColumnHeader.Cells(0, ColNum).Text & "は必ず入力して下さい。"
                                                            Exit Function
                                                        End If
                                                        Gm(num.Geometry).p1 = Gm(iSec1).p1
                                                    Case 47, 48
                                                        ' C1 copies come only from rows of type 47 or 48,
                                                        ' because only those rows set iSec4.
                                                        If iSec4 = 0 Then
                                                            Call SprTopLeftActive(SprObj, RowNum, ColNum)
                                                            SprGetCircle = .ColumnHeader.Cells(0, ColNum).Text & "は必ず入力して下さい。"
                                                            Exit Function
                                                        End If
                                                        Gm(num.Geometry).t1 = Gm(iSec4).t1
                                                End Select
                                            Case "P2/C2"
                                                Select Case Gm(num.Geometry).iType
                                                    Case 40 To 42, 45
                                                        ' P2 copies come from the latest row of type 40, 41,
                                                        ' 42 or 45, and C2 copies from the latest row of
                                                        ' type 46, 47 or 56, following the iSec updates at
                                                        ' the end of each row.
                                                        If iSec2 = 0 Then
                                                            Call SprTopLeftActive(SprObj, RowNum, ColNum)
                                                            SprGetCircle = .ColumnHeader.Cells(0, ColNum).Text & "は必ず入力して下さい。"
                                                            Exit Function
                                                        End If
                                                        Gm(num.Geometry).p2 = Gm(iSec2).p2
                                                    Case 46, 47, 56
                                                        If iSec5 = 0 Then
                                                            Call SprTopLeftActive(SprObj, RowNum, ColNum)
                                                            SprGetCircle = .ColumnHeader.Cells(0, ColNum).Text & "は必ず入力して下さい。"
                                                            Exit Function
                                                        End If
                                                        Gm(num.Geometry).t2 = Gm(iSec5).t2
                                                End Select
                                            Case "P3/R/D"
                                                Select Case Gm(num.Geometry).iType
                                                    Case 40
                                                        ' A blank third point copies from the latest type-40
                                                        ' row, a blank diameter from the latest type-43 or
                                                        ' 53 row, and a blank radius from the latest
                                                        ' type-44, 45, 47, 48, 54 or 55 row.
                                                        If iSec3 = 0 Then
                                                            Call SprTopLeftActive(SprObj, RowNum, ColNum)
                                                            SprGetCircle = .ColumnHeader.Cells(0, ColNum).Text & "は必ず入力して下さい。"
                                                            Exit Function
                                                        End If
                                                        Gm(num.Geometry).p3 = Gm(iSec3).p3
                                                    Case 43, 53
                                                        If iSec10 = 0 Then
                                                            Call SprTopLeftActive(SprObj, RowNum, ColNum)
                                                            SprGetCircle = .ColumnHeader.Cells(0, ColNum).Text & "は必ず入力して下さい。"
                                                            Exit Function
                                                        End If
                                                        Gm(num.Geometry).Dia = Gm(iSec10).Dia
                                                    Case 44, 45, 47, 48, 54, 55
                                                        If iSec9 = 0 Then
                                                            Call SprTopLeftActive(SprObj, RowNum, ColNum)
                                                            SprGetCircle = .ColumnHeader.Cells(0, ColNum).Text & "は必ず入力して下さい。"
                                                            Exit Function
                                                        End If
                                                        Gm(num.Geometry).Rad = Gm(iSec9).Rad
                                                End Select
                                            Case "X座標1", "Y座標1", "Z座標1", "X座標2", "Y座標2", "Z座標2", "X座標3", "Y座標3", "Z座標3"
                                                ' Same header parsing as for entered coordinates, so
                                                ' h chooses the buffer and j the X, Y or Z slot.
                                                h = Right(.ColumnHeader.Cells(0, ColNum).Text, 1)
                                                Select Case Left(.ColumnHeader.Cells(0, ColNum).Text, 1)
                                                    Case "X" : j = 0
                                                    Case "Y" : j = 1
                                                    Case "Z" : j = 2
                                                End Select
                                                Select Case h
                                                    Case 1
                                                        ' Coordinate 1 copies from the latest row of types
                                                        ' 50 to 56, which set iSec6. Coordinate 2 copies
                                                        ' from types 50, 51, 52 and 55, and coordinate 3
                                                        ' only from type 50.
                                                        If iSec6 = 0 Then
                                                            Call SprTopLeftActive(SprObj, RowNum, ColNum)
                                                            SprGetCircle = .ColumnHeader.Cells(0, ColNum).Text & "は必ず入力して下さい。"
                                                            Exit Function
                                                        End If
                                                        ' Each axis is copied one at a time, so a row can
                                                        ' enter X and leave Y and Z blank to reuse the
                                                        ' earlier row's Y and Z.
                                                        cx(j) = Gm(iSec6).c1(j)
                                                    Case 2
                                                        If iSec7 = 0 Then
                                                            Call SprTopLeftActive(SprObj, RowNum, ColNum)
                                                            SprGetCircle = .ColumnHeader.Cells(0, ColNum).Text & "は必ず入力して下さい。"
                                                            Exit Function
                                                        End If
                                                        cy(j) = Gm(iSec7).c2(j)
                                                    Case 3
                                                        If iSec8 = 0 Then
                                                            Call SprTopLeftActive(SprObj, RowNum, ColNum)
                                                            SprGetCircle = .ColumnHeader.Cells(0, ColNum).Text & "は必ず入力して下さい。"
                                                            Exit Function
                                                        End If
                                                        cz(j) = Gm(iSec8).c3(j)
                                                End Select
                                            Case "分割数"
                                                Gm(num.Geometry).dv = Gm(n).dv
                                            Case "Y軸X"
                                                Gm(num.Geometry).x = Gm(n).x
                                            Case "Y軸Y"
                                                Gm(num.Geometry).y = Gm(n).y
                                            Case "Y軸Z"
                                                Gm(num.Geometry).z = Gm(n).z
                                        End Select
                                    End If
                                End If
                            Next ColNum

                            ' This second check also covers a PID copied from the row above, which
                            ' skipped the InIdx check made for typed PIDs.
                            n = Gm(num.Geometry).pid
                            If n <> 0 Then
                                If InIdx(n).Ba = 0 Then
                                    ' The cursor is sent to column 2 of the row, not to the column
                                    ' whose header is PID.
                                    Call SprTopLeftActive(SprObj, RowNum, 2)
                                    SprGetCircle = "PIDを確認して下さい。" & "梁プロパティのPIDに" & n.ToString & "は入力されていません。"
                                    Exit Function
                                End If
                            End If

                            ' n now becomes this row's index, both as the source for the next
                            ' row's blank PID, 分割数 and Y軸 cells and as the value written to the
                            ' iSec variables below.
                            n = num.Geometry
                            Select Case Gm(num.Geometry).iType
                                ' A row only becomes the copy source for the fields its type uses.
                                ' For example, a type-46 row updates iSec1 for P1 and iSec5 for C2
                                ' but leaves iSec2 pointing at an older row.
                                Case 40 : iSec3 = n : iSec2 = n : iSec1 = n
                                Case 41, 42, 45 : iSec2 = n : iSec1 = n
                                Case 43, 44 : iSec1 = n
                                Case 46 : iSec1 = n : iSec5 = n
                                Case 47 : iSec5 = n : iSec4 = n
                                Case 48 : iSec4 = n
                                ' The coordinate buffers are stored only for the coordinate types,
                                ' and only as many of them as the type uses; types 40 to 48 never
                                ' store cx, cy or cz.
                                Case 50 : iSec8 = n : iSec7 = n : iSec6 = n
                                    Gm(num.Geometry).c1 = cx : Gm(num.Geometry).c2 = cy : Gm(num.Geometry).c3 = cz
                                Case 51, 52, 55 : iSec7 = n : iSec6 = n
                                    Gm(num.Geometry).c1 = cx : Gm(num.Geometry).c2 = cy
                                ' num.Geometry equals n at this point, so these assignments match
                                ' the n-based ones above.
                                Case 53, 54 : iSec6 = num.Geometry
                                    Gm(num.Geometry).c1 = cx
                                Case 56 : iSec6 = num.Geometry : iSec5 = num.Geometry
                                    Gm(num.Geometry).c1 = cx
                            End Select

                            ' The radius and diameter sources are tracked apart from the point
                            ' sources, because types such as 45 and 47 use both a point or C value
                            ' and a radius.
                            Select Case Gm(num.Geometry).iType
                                Case 43, 53 : iSec10 = n
                                Case 44, 45, 47, 48, 54, 55 : iSec9 = n
                            End Select

                        End If
                    Next RowNum
                End With
            End With
            ' An empty string tells the caller that every row was read without error.
            SprGetCircle = ""

        Catch ex As Exception
            ' Any run-time failure, such as a bad conversion of a TYPE value or an index outside
            ' Gm, is returned as text with the exception message and stack trace instead of being
            ' rethrown.
            SprGetCircle = "｢サークル｣シートの読込み中に予期しないエラーが発生しました。" & vbLf &
                ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
