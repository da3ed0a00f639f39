' Reads the static-analysis load rows from a spreadsheet's 静解析 sheet into the shared Lo records,
' numbering them through num.Load and registering each ID in InIdx. Each row's TYPE decides how
' the other columns are read: as a load vector, as a list of point, surface or line IDs, or as
' X/Y/Z coordinate points. Blank cells on rows after the first take their values from an earlier
' row. Reading stops at the first fully blank row. The first problem found ends the read and comes
' back as a message, with that cell made active.
Option Strict Off
Option Explicit On

Partial Module MdSprGet
    ''' <summary>
    ''' Returns an empty string on success, otherwise a Japanese error message. On any error it
    ''' returns at once and leaves Lo, InIdx and num.Load as far as they got. The first-row check
    ''' and the numbering need num.Load to be zero on entry. The duplicate check needs InIdx(...).Lo
    ''' to be unset. The existence checks need InIdx(...).Gm and .Po to be filled from the point,
    ''' surface and line sheets beforehand.
    ''' </summary>
    Public Function SprGetLoad(ByVal SprObj As Object) As String
        ' Row whose vector was last completed at its Z column, typed or inherited. Blank vector
        ' cells on GRAV, FOR, MOM, DIS and ROT rows copy from this row, which need not be the row
        ' directly above.
        Dim FromID As Integer = -1
        ' Row whose coordinate arrays were stored most recently. While it is -1, blank coordinate
        ' cells on later rows are not filled.
        Dim ToID As Integer = -1
        ' Row whose PC or PB vector was last completed at its Y column. Blank X/Y vector cells of
        ' PC and PB rows copy from this row.
        Dim PreID As Integer = -1
        Dim intWork As Integer
        Dim dblWork As Double

        Try
            ' Holds one row's ID list. It is declared outside the row loop, but it is rebuilt for
            ' each row because vIdxR restarts at -1. ReDim Preserve allocates a new array, so the
            ' array already handed to an earlier row's p is left as it was.
            Dim vIdx() As Integer
            ' Per-row point coordinates, rebuilt the same way as vIdx. Index i of x, y and z
            ' together makes point i.
            Dim x() As Double = Nothing
            Dim y() As Double = Nothing
            Dim z() As Double = Nothing

            With SprObj
                ' Column logic below depends on the header text in header row 0, and on header row
                ' 1 for coordinate axes.
                .ActiveSheetIndex = GetSheetIndex(SprObj, "静解析")
                With .ActiveSheet
                    ' Rows are read top-down with no upper limit other than RowCount. Rows below
                    ' the first gap are never read.
                    For ri As Integer = 0 To .RowCount - 1 '行
                        Dim row As Boolean = False
                        ' Index of the last entry in vIdx or of the last point in x/y/z, with -1
                        ' meaning nothing read. One counter serves both because a row's type uses
                        ' only one of them.
                        Dim vIdxR As Integer = -1
                        For ci As Integer = 0 To .ColumnCount - 1
                            If .Cells(ri, ci).Text.Trim.Length <> 0 Then
                                row = True
                                Exit For
                            End If
                        Next
                        If row = False Then Exit For
                        ' No previous row exists to inherit from, so the first three columns must
                        ' be typed on the first row.
                        If num.Load = 0 Then
                            For ci As Integer = 0 To 2
                                If .Cells(ri, ci).Text.Length = 0 Then
                                    Call SprTopLeftActive(SprObj, ri, ci)
                                    SprGetLoad = "最初の行の" & .ColumnHeader.Cells(0, ci).Text & "は必ず入力して下さい。"
                                    Exit Function
                                End If
                            Next
                        End If
                        ' Lo is filled from index 1. The first data row becomes Lo(1), and
                        ' num.Load ends as the number of rows read.
                        num.Load += 1
                        For ci As Integer = 0 To .ColumnCount - 1 '列
                            ' ID is checked before the blank test, so it is required on every row
                            ' and never inherited.
                            If .ColumnHeader.Cells(0, ci).Text = "ID" Then
                                If .Cells(ri, ci).Text.Length = 0 Then
                                    Call SprTopLeftActive(SprObj, ri, ci)
                                    SprGetLoad = .ColumnHeader.Cells(0, ci).Text & "は必ず入力して下さい。"
                                    Exit Function
                                End If
                            End If
                            If .Cells(ri, ci).Text.Length <> 0 Then
                                Select Case .ColumnHeader.Cells(0, ci).Text
                                    Case "TYPE"
                                        ' Type is read before any later column of the row is
                                        ' handled. Every type-dependent branch further right
                                        ' relies on it, so the TYPE column must lie left of them.
                                        Lo(num.Load).Type = .Cells(ri, ci).Text
                                        Lo(num.Load).iType = .Cells(ri, ci).Value
                                        Continue For
                                    Case "ID"
                                        If Integer.TryParse(.Cells(ri, ci).Text, intWork) = False Then
                                            Call SprTopLeftActive(SprObj, ri, ci)
                                            SprGetLoad = .ColumnHeader.Cells(0, ci).Text & "には整数を入力して下さい。"
                                            Exit Function
                                        ElseIf intWork <= 0 Then
                                            Call SprTopLeftActive(SprObj, ri, ci)
                                            SprGetLoad = .ColumnHeader.Cells(0, ci).Text & "には1以上を入力して下さい。"
                                            Exit Function
                                        Else
                                            ' InIdx maps an ID to its load row, so a set entry
                                            ' means the ID is taken. For example, ID 5 on rows 2
                                            ' and 4 is accepted on row 2 and rejected on row 4.
                                            If InIdx(intWork).Lo <> Nothing Then
                                                Call SprTopLeftActive(SprObj, ri, ci)
                                                SprGetLoad = "静解析のIDが重複しています。同じIDは使用しないで下さい。"
                                                Exit Function
                                            End If
                                            ' Registers the ID so later rows, and the row lookups
                                            ' that go through InIdx, can find this load.
                                            InIdx(intWork).Lo = num.Load
                                            Lo(num.Load).id = intWork
                                        End If
                                        Continue For
                                    Case "LID"
                                        Lo(num.Load).Lid = .Cells(ri, ci).Value
                                        Continue For
                                    Case "タイトル"
                                        Lo(num.Load).Title = .Cells(ri, ci).Text.trim
                                        Continue For
                                    Case "荷重"
                                        If Double.TryParse(.Cells(ri, ci).Text, dblWork) = False Then
                                            Call SprTopLeftActive(SprObj, ri, ci)
                                            SprGetLoad = .ColumnHeader.Cells(0, ci).Text & "には実数を入力して下さい。"
                                            Exit Function
                                        Else
                                            ' Stored as the load's scale value.
                                            Lo(num.Load).sc = dblWork
                                        End If
                                        Continue For
                                    Case "ベクトルX", "ベクトルY", "ベクトルZ"
                                        ' Vector cells are parsed only for the types listed here.
                                        ' For PRES and PREB rows, filled vector cells are skipped
                                        ' without a check.
                                        Select Case Lo(num.Load).Type
                                            Case "GRAV", "FORN", "FORP", "FORC", "FORS", "FORB",
                                                "MOMN", "MOMP", "MOMC", "MOMS", "MOMB",
                                                "DISN", "DISP", "DISC", "DISS", "DISB",
                                                "ROTN", "ROTP", "ROTC", "ROTS", "ROTB"

                                                If Double.TryParse(.Cells(ri, ci).Text, dblWork) = False Then
                                                    Call SprTopLeftActive(SprObj, ri, ci)
                                                    SprGetLoad = .ColumnHeader.Cells(0, ci).Text & "には実数を入力して下さい。"
                                                    Exit Function
                                                Else
                                                    Select Case .ColumnHeader.Cells(0, ci).Text
                                                        Case "ベクトルX"
                                                            Lo(num.Load).Loadx = dblWork
                                                        Case "ベクトルY"
                                                            Lo(num.Load).Loady = dblWork
                                                        Case "ベクトルZ"
                                                            Lo(num.Load).Loadz = dblWork
                                                            ' FromID moves only at Z, so an inheritance source
                                                            ' always has all three components read or copied.
                                                            FromID = num.Load
                                                    End Select
                                                End If
                                            ' PC and PB types keep only X and Y of the vector. A
                                            ' filled Z cell is still checked as a number but is
                                            ' not stored.
                                            Case "PCFX", "PCFY", "PCFZ", "PCXE", "PCYE", "PCZE",
                                                "PBFX", "PBFY", "PBFZ", "PBXE", "PBYE", "PBZE"

                                                If Double.TryParse(.Cells(ri, ci).Text, dblWork) = False Then
                                                    Call SprTopLeftActive(SprObj, ri, ci)
                                                    SprGetLoad = .ColumnHeader.Cells(0, ci).Text & "には実数を入力して下さい。"
                                                    Exit Function
                                                Else
                                                    Select Case .ColumnHeader.Cells(0, ci).Text
                                                        Case "ベクトルX"
                                                            Lo(num.Load).Loadx = dblWork
                                                        Case "ベクトルY"
                                                            Lo(num.Load).Loady = dblWork
                                                            ' PreID moves at Y, the last component these types
                                                            ' keep.
                                                            PreID = num.Load
                                                    End Select
                                                End If
                                        End Select
                                        Continue For
                                    Case Else
                                        ' Remaining columns hold either the ID list or the
                                        ' coordinate points, depending on the row's type.
                                        Select Case Lo(num.Load).Type
                                            Case "PRES", "FORP", "FORC", "FORS",
                                                 "MOMP", "MOMC", "MOMS",
                                                 "DISP", "DISC", "DISS",
                                                 "ROTP", "ROTC", "ROTS",
                                                 "PCFX", "PCFY", "PCFZ", "PCXE", "PCYE", "PCZE"
                                                ' Negative IDs pass. The existence check uses the
                                                ' absolute value, while vIdx keeps the signed value.
                                                If Integer.TryParse(.Cells(ri, ci).Text, intWork) Then
                                                    Select Case Lo(num.Load).Type
                                                        Case "PRES", "FORS", "MOMS", "DISS", "ROTS"
                                                            ' Surface-based types need the ID to have a Gm
                                                            ' entry.
                                                            If InIdx(Math.Abs(intWork)).Gm = 0 Then
                                                                Call SprTopLeftActive(SprObj, ri, ci)
                                                                SprGetLoad = "サーフェイスID:" & Math.Abs(intWork) & "がありません。サーフェイスシートをチェックして下さい。1"
                                                                Exit Function
                                                            End If
                                                        Case "FORP", "MOMP", "DISP", "ROTP"
                                                            ' Point-based types need the ID to have a Po entry.
                                                            If InIdx(Math.Abs(intWork)).Po = 0 Then
                                                                Call SprTopLeftActive(SprObj, ri, ci)
                                                                SprGetLoad = "ポイントID:" & Math.Abs(intWork) & "がありません。ポイントシートをチェックして下さい。"
                                                                Exit Function
                                                            End If
                                                        Case "FORC", "MOMC", "DISC", "ROTC",
                                                             "PCFX", "PCFY", "PCFZ", "PCXE", "PCYE", "PCZE"
                                                            ' Line or curve types, including the PC family, also
                                                            ' check Gm.
                                                            If InIdx(Math.Abs(intWork)).Gm = 0 Then
                                                                Call SprTopLeftActive(SprObj, ri, ci)
                                                                SprGetLoad = "ラインまたはカーブID:" & Math.Abs(intWork) & "がありません。ラインまたはカーブシートをチェックして下さい。"
                                                                Exit Function
                                                            End If
                                                    End Select
                                                    ' Appends to the ID list. For example, IDs 3, -7, 12
                                                    ' in consecutive cells give vIdx = {3, -7, 12} and
                                                    ' vIdxR = 2.
                                                    vIdxR += 1
                                                    ReDim Preserve vIdx(vIdxR)
                                                    vIdx(vIdxR) = intWork
                                                Else
                                                    Call SprTopLeftActive(SprObj, ri, ci)
                                                    SprGetLoad = .ColumnHeader.Cells(0, ci).Text & "には整数を入力して下さい。"
                                                    Exit Function
                                                End If
                                            Case "PREB", "FORB", "FORN", "MOMB", "MOMN",
                                                 "DISB", "DISN", "ROTB", "ROTN",
                                                 "PBFX", "PBFY", "PBFZ", "PBXE", "PBYE", "PBZE"
                                                If Double.TryParse(.Cells(ri, ci).Text, dblWork) = False Then
                                                    Call SprTopLeftActive(SprObj, ri, ci)
                                                    SprGetLoad = .ColumnHeader.Cells(0, ci).Text & "には実数を入力して下さい。"
                                                    Exit Function
                                                End If
                                                ' The axis comes from the first letter of the header
                                                ' row 1 text. Any other letter leaves the value
                                                ' unused.
                                                Select Case Left(.ColumnHeader.Cells(1, ci).Text, 1)
                                                    Case "X"
                                                        ' An X cell opens a new point and grows all three
                                                        ' arrays. Y and Z then write into that point, so
                                                        ' within a row each point's columns must run X
                                                        ' before Y and Z.
                                                        vIdxR += 1
                                                        ReDim Preserve x(vIdxR)
                                                        ReDim Preserve y(vIdxR)
                                                        ReDim Preserve z(vIdxR)
                                                        x(vIdxR) = dblWork
                                                    Case "Y"
                                                        y(vIdxR) = dblWork
                                                    Case "Z"
                                                        z(vIdxR) = dblWork
                                                        '方向X,Y,Zの場合
                                                        '始まりと終わりの座標が両方入力されているか?
                                                        If vIdxR = 1 AndAlso
                                                            (Right(Lo(num.Load).Type, 1) = "B" Or Lo(num.Load).Type.Substring(0, 2) = "PB") Then
                                                            ' For B and PB types, reading stops after the second
                                                            ' point's Z. Example: X1 Y1 Z1 X2 Y2 Z2 moves vIdxR
                                                            ' from -1 to 0 to 1, and at Z2 with vIdxR = 1 the
                                                            ' row's column loop ends, so any further columns are
                                                            ' not read.
                                                            Exit For
                                                        End If
                                                End Select
                                        End Select
                                End Select
                            ElseIf num.Load <> 1 Then
                                '1行以降で名称が入力されていない場合前の行の名称をコピー
                                Select Case .ColumnHeader.Cells(0, ci).Text
                                    Case "TYPE"
                                        ' Only the row directly above is the source for TYPE, LID,
                                        ' title and 荷重. A blank cell on the first row is simply
                                        ' left unset.
                                        Lo(num.Load).Type = Lo(num.Load - 1).Type
                                    Case "LID"
                                        Lo(num.Load).Lid = Lo(num.Load - 1).Lid
                                    Case "タイトル"
                                        Lo(num.Load).Title = Lo(num.Load - 1).Title
                                    Case "荷重"
                                        Lo(num.Load).sc = Lo(num.Load - 1).sc
                                    Case "ベクトルX", "ベクトルY", "ベクトルZ"
                                        '1行以降で方向が入力されていない場合前の行の方向をコピー
                                        Select Case Lo(num.Load).Type
                                            Case "GRAV", "FORN", "FORP", "FORC", "FORS", "FORB",
                                                "MOMN", "MOMP", "MOMC", "MOMS", "MOMB",
                                                "DISN", "DISP", "DISC", "DISS", "DISB",
                                                "ROTN", "ROTP", "ROTC", "ROTS", "ROTB"
                                                Select Case .ColumnHeader.Cells(0, ci).Text
                                                    Case "ベクトルX"
                                                        ' The vector is copied from FromID, the last row
                                                        ' that completed a vector, not necessarily the row
                                                        ' above.
                                                        Lo(num.Load).Loadx = Lo(FromID).Loadx
                                                    Case "ベクトルY"
                                                        Lo(num.Load).Loady = Lo(FromID).Loady
                                                    Case "ベクトルZ"
                                                        Lo(num.Load).Loadz = Lo(FromID).Loadz
                                                        ' An inheriting row becomes the next source, so a
                                                        ' run of blank rows keeps passing the same vector
                                                        ' on.
                                                        FromID = num.Load
                                                End Select
                                            Case "PCFX", "PCFY", "PCFZ", "PCXE", "PCYE", "PCZE",
                                                "PBFX", "PBFY", "PBFZ", "PBXE", "PBYE", "PBZE"
                                                If .ColumnHeader.Cells(0, ci).Text = "ベクトルX" Then
                                                    ' The PC and PB vector is copied from PreID. Only X
                                                    ' and Y are copied, matching what those types store.
                                                    Lo(num.Load).Loadx = Lo(PreID).Loadx
                                                ElseIf .ColumnHeader.Cells(0, ci).Text = "ベクトルY" Then
                                                    Lo(num.Load).Loady = Lo(PreID).Loady
                                                    PreID = num.Load
                                                End If
                                        End Select
                                    Case Else
                                        Select Case Lo(num.Load).Type
                                            Case "PRES", "FORP", "FORC", "FORS",
                                                 "MOMP", "MOMC", "MOMS",
                                                 "DISP", "DISC", "DISS",
                                                 "ROTP", "ROTC", "ROTS",
                                                 "PCFX", "PCFY", "PCFZ", "PCXE", "PCYE", "PCZE"
                                                ' A blank ID cell ends the row's ID list and no
                                                ' further columns are read. For example, IDs in
                                                ' columns 8 and 9, a blank 10 and a value in 11 give
                                                ' a list of two IDs.
                                                Exit For
                                            Case "PREB", "FORB", "FORN", "MOMB", "MOMN",
                                                 "DISB", "DISN", "ROTB", "ROTN",
                                                 "PBFX", "PBFY", "PBFZ", "PBXE", "PBYE", "PBZE"
                                                '前の行の座標をコピー
                                                If ToID <> -1 Then
                                                    ' Copying follows the point index, so a blank
                                                    ' coordinate takes the value at the same index in
                                                    ' ToID's arrays. Values typed on this row are kept,
                                                    ' and blank ones are inherited cell by cell.
                                                    If vIdxR <= Lo(ToID).x.Length - 1 Then
                                                        Select Case Left(.ColumnHeader.Cells(1, ci).Text, 1)
                                                            Case "X"
                                                                ' For FORN, MOMN, DISN and ROTN, a blank X with blank
                                                                ' Y and Z to its right ends the point list after the
                                                                ' first point. This lets a row hold fewer points than
                                                                ' the row it inherits from.
                                                                If Right(Lo(num.Load).Type, 1) = "N" AndAlso vIdxR >= 0 Then
                                                                    If .Cells(ri, ci).Text.Trim.Length = 0 Then
                                                                        '1列右の文字列を取得
                                                                        If .Cells(ri, ci + 1).Text.Trim.Length = 0 Then
                                                                            '2列右の文字列を取得
                                                                            If .Cells(ri, ci + 2).Text.Trim.Length = 0 Then
                                                                                Exit For
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                                ' This mirrors the typed X branch: it opens the next
                                                                ' point and takes ToID's X at that index.
                                                                vIdxR += 1
                                                                ReDim Preserve x(vIdxR)
                                                                ReDim Preserve y(vIdxR)
                                                                ReDim Preserve z(vIdxR)
                                                                x(vIdxR) = Lo(ToID).x(vIdxR)
                                                            Case "Y"
                                                                y(vIdxR) = Lo(ToID).y(vIdxR)
                                                            Case "Z"
                                                                z(vIdxR) = Lo(ToID).z(vIdxR)
                                                                '方向X,Y,Zの場合
                                                                '始まりと終わりの座標が両方入力されているか?
                                                                If vIdxR = 1 AndAlso
                                                                    (Right(Lo(num.Load).Type, 1) = "B" Or
                                                                     Lo(num.Load).Type.Substring(0, 2) = "PB") Then
                                                                    ' The same two-point stop as for typed coordinates.
                                                                    Exit For
                                                                End If
                                                        End Select
                                                    End If
                                                End If
                                        End Select
                                End Select
                            End If
                        Next
                        '静解析
                        Select Case Lo(num.Load).Type
                            Case "PRES", "FORP", "FORC", "FORS",
                                    "MOMP", "MOMC", "MOMS",
                                    "DISP", "DISC", "DISS",
                                    "ROTP", "ROTC", "ROTS",
                                    "PCFX", "PCFY", "PCFZ", "PCXE", "PCYE", "PCZE"
                                'サーフェイス
                                'サーフェイスが入力された範囲を配列に設定
                                If vIdxR = -1 Then
                                    ' Column 8 is used as the first ID column for placing the
                                    ' cursor and naming the header in the message.
                                    Call SprTopLeftActive(SprObj, ri, 8)
                                    SprGetLoad = .ColumnHeader.Cells(0, 8).Text & "には必ず入力して下さい。"
                                    Exit Function
                                Else
                                    ' The row's ID list is stored as p.
                                    Lo(num.Load).p = vIdx
                                End If
                            Case "PREB", "FORB", "FORN", "MOMB", "MOMN",
                                    "DISB", "DISN", "ROTB", "ROTN",
                                    "PBFX", "PBFY", "PBFZ", "PBXE", "PBYE", "PBZE"
                                Select Case Lo(num.Load).Type
                                    Case "PREB", "FORB", "MOMB", "DISB", "ROTB",
                                         "PBFX", "PBFY", "PBFZ", "PBXE", "PBYE", "PBZE"
                                        ' Range types need exactly two points, which is vIdxR = 1.
                                        ' The count is appended to the message.
                                        If vIdxR <> 1 Then
                                            Call SprTopLeftActive(SprObj, ri, 8)
                                            SprGetLoad = "範囲の座標値は必ず２つ入力して下さい。" & vIdxR
                                            Exit Function
                                        End If
                                    Case "FORN", "MOMN", "DISN", "ROTN"
                                        ' Node-style types accept any number of points from one
                                        ' upward.
                                        If vIdxR = -1 Then
                                            Call SprTopLeftActive(SprObj, ri, 8)
                                            SprGetLoad = .ColumnHeader.Cells(1, 8).Text & "には必ず入力して下さい。"
                                            Exit Function
                                        End If
                                End Select
                                ' The arrays are stored on the row. ToID then marks this row as
                                ' the source for coordinates inherited by later rows.
                                Lo(num.Load).x = x
                                Lo(num.Load).y = y
                                Lo(num.Load).z = z
                                ToID = num.Load
                        End Select
                    Next
                End With
            End With

            ' Reaching this line means every read row passed its checks.
            SprGetLoad = ""
        Catch ex As Exception
            ' Any unexpected exception, such as a bad index or a Value that does not convert, ends
            ' the read with this message plus the exception's message and stack trace. Rows
            ' already stored stay in Lo.
            SprGetLoad = "｢静解析｣シートの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
End Module
