' Reads the curve sheet of a spread control into the shared geometry table Gm, one entry per sheet
' row, and stops at the first wholly blank row. Each cell is handled by its column header text:
' IDs are registered in InIdx, property IDs are checked against beam property entries in InIdx,
' points are checked through CellCheckPoint, and coordinates are gathered into three per-row
' arrays. A blank but focusable cell takes its value from the most recent earlier row whose type
' carries that value, so row order matters. The first failure selects the offending cell and
' returns a Japanese message, and success returns an empty string.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.SpreadJ
Imports System.Math

Partial Module MdSprGet
    ' 機能：カーブシートの入力をモデルデータへ反映する
    ' 戻値：エラーメッセージ
    Public Function SprGetCurve(ByVal SprObj As Object) As String

        ' Any exception in the loop is caught below and returned as a message with its text and
        ' stack trace, so callers only ever see a string, never a thrown error.
        Try
            ' Cnt is raised once for each row that passes the blank-row check.
            Dim Cnt As Integer = 0
            Dim Msg As String = "" 'エラーメッセージ
            Dim c As Integer
            Dim d As Double
            Dim r As Integer
            Dim i As Integer
            Dim CRow As Integer
            Dim Idx As Integer
            ' p1 holds the Gm index of the previous row, or 0 before the first row; p2 and p3 hold
            ' the last row of type 20–25 and of type 20–21, rd and rg the last rows that stored
            ' end and third coordinates, and X1–X3 the last rows with a radius, angle or length. A
            ' zero tracker means no such row yet, and most blank-cell fallbacks below turn that
            ' zero into a required-input error.
            Dim p1 As Integer
            Dim p2 As Integer = 0
            Dim p3 As Integer = 0
            Dim rd As Integer = 0
            Dim rg As Integer = 0
            Dim X1 As Integer = 0
            Dim X2 As Integer = 0
            Dim X3 As Integer = 0

            '------------------------------------------
            '  ｢カーブ｣シート反映
            '------------------------------------------

            '<<<<< ①シートのチェック
            With SprObj
                ' The curve sheet is found by its name and made active, so the With block below
                ' and SprTopLeftActive both work on that sheet.
                .ActiveSheetIndex = GetSheetIndex(SprObj, "カーブ")
                With .ActiveSheet

                    '必須チェック
                    For CRow = 0 To .RowCount - 1
                        ' Kari becomes True as soon as any cell in the row has non-blank text
                        ' after trimming. A row that is blank in every column ends the loop, so
                        ' rows below it are never read.
                        Dim Kari As Boolean = False
                        For Idx = 0 To .ColumnCount - 1
                            If .Cells(CRow, Idx).Text.Trim.Length <> 0 Then
                                Kari = True
                                Exit For
                            End If
                        Next Idx
                        If Kari = False Then Exit For '全列が未入力なら終了
                        ' Column 0 must be filled in every row that is read, not only in the first
                        ' one.
                        If .Cells(CRow, 0).Text.Trim.Length = 0 Then
                            SprTopLeftActive(SprObj, CRow, 0)
                            Return "最初の行の" & .ColumnHeader.Cells(0, 0).Text & "は必ず入力して下さい。"
                        End If
                        ' New Double(2) gives three slots, indices 0–2 for X, Y and Z. Fresh
                        ' arrays are made for each row because they are stored into Gm by
                        ' reference at the end of the row, so reused arrays would be shared
                        ' between entries.
                        Dim Cr() As Double = New Double(2) {}
                        Dim Ct() As Double = New Double(2) {}
                        Dim Cu() As Double = New Double(2) {}
                        ' The counter is raised before any cell is checked, and every Gm write for
                        ' this row goes to this new index.
                        num.Geometry += 1
                        Cnt += 1
                        '----- 型チェック&カーブ反映*
                        For Idx = 0 To .ColumnCount - 1
                            ' Only focusable cells are read; a locked cell is neither checked nor
                            ' filled from an earlier row.
                            If .cells(CRow, Idx).CanFocus Then

                                ' ID is checked for blank text here so that it never reaches the
                                ' blank-cell branch and cannot be inherited.
                                If .ColumnHeader.Cells(0, Idx).Text = "ID" Then

                                    If .Cells(CRow, Idx).Text.Length = 0 Then
                                        SprTopLeftActive(SprObj, CRow, Idx)
                                        Return .ColumnHeader.Cells(0, Idx).Text & "は必ず入力して下さい。"
                                    End If
                                End If

                                If .Cells(CRow, Idx).Text.Length <> 0 Then
                                    Select Case .ColumnHeader.Cells(0, Idx).Text

                                        Case "TYPE" 'カーブタイプ
                                            Gm(num.Geometry).Type = .Cells(CRow, Idx).Text
                                            ' iType comes from the cell's Value, which Option
                                            ' Strict Off converts implicitly. The P3/R/A/L
                                            ' handling and the tracker updates at the end of the
                                            ' row depend on it.
                                            Gm(num.Geometry).iType = .Cells(CRow, Idx).Value

                                        Case "ID" 'カーブID
                                            If Not Integer.TryParse(.Cells(CRow, Idx).Text, c) Then
                                                SprTopLeftActive(SprObj, CRow, Idx)
                                                Return .ColumnHeader.Cells(0, Idx).Text & "には整数を入力して下さい。"
                                            End If
                                            If c <= 0 Then
                                                SprTopLeftActive(SprObj, CRow, Idx)
                                                Return .ColumnHeader.Cells(0, Idx).Text & "には1以上を入力して下さい。"
                                            End If
                                            If c > MAX_INDEX Then
                                                SprTopLeftActive(SprObj, CRow, Idx)
                                                Return "カーブIDが最大値を超えています。" & "IDの最大値は" & MAX_INDEX & "です。"
                                            End If
                                            ' InIdx maps an ID to a Gm index. A nonzero Gm slot
                                            ' means an earlier geometry already holds this ID.
                                            If InIdx(c).Gm <> 0 Then
                                                SprTopLeftActive(SprObj, CRow, Idx)
                                                Return "カーブIDが他のジオメトリIDと重複しています。同じIDは使用しないで下さい。" & "1"
                                            End If
                                            Gm(num.Geometry).id = c
                                            ' Registering the ID here makes a later row with the
                                            ' same ID fail the check above.
                                            InIdx(c).Gm = num.Geometry

                                        Case "PID"
                                            If Not Integer.TryParse(.Cells(CRow, Idx).Text, c) Then
                                                SprTopLeftActive(SprObj, CRow, Idx)
                                                Return .ColumnHeader.Cells(0, Idx).Text & "には整数を入力して下さい。"
                                            End If
                                            If c < 0 Then
                                                SprTopLeftActive(SprObj, CRow, Idx)
                                                Return .ColumnHeader.Cells(0, Idx).Text & "には0以上を入力して下さい。"
                                            End If
                                            ' PID 0 is accepted without lookup. Any other value
                                            ' must already have a beam property entry, tracked by
                                            ' InIdx(c).Ba.
                                            If c <> 0 AndAlso InIdx(c).Ba = 0 Then
                                                SprTopLeftActive(SprObj, CRow, Idx)
                                                Return "カーブのPIDが｢梁プロパティ｣シートに入力されていません。"
                                            End If
                                            Gm(num.Geometry).pid = c

                                        Case "ポイント1", "ポイント2", "P3/R/A/L", "分割数"

                                            ' For P3/R/A/L, types 22–25 and 32–35 read a real
                                            ' value (radius, angle or length), and every other
                                            ' type reads an integer point. This relies on the TYPE
                                            ' column having set iType earlier in the same row.
                                            Dim IsPoint As Boolean = False
                                            If .ColumnHeader.Cells(0, Idx).Text = "ポイント1" _
                                            OrElse .ColumnHeader.Cells(0, Idx).Text = "ポイント2" _
                                            OrElse .ColumnHeader.Cells(0, Idx).Text = "分割数" Then
                                                IsPoint = True
                                            ElseIf .ColumnHeader.Cells(0, Idx).Text = "P3/R/A/L" Then
                                                Select Case Gm(num.Geometry).iType
                                                    Case 22 To 25, 32 To 35
                                                        IsPoint = False
                                                    Case Else
                                                        IsPoint = True
                                                End Select
                                            End If

                                            If IsPoint Then
                                                If Not Integer.TryParse(.Cells(CRow, Idx).Text, c) Then
                                                    SprTopLeftActive(SprObj, CRow, Idx)
                                                    Return .ColumnHeader.Cells(0, Idx).Text & "には整数を入力して下さい。"
                                                End If
                                                If c < 0 Then
                                                    SprTopLeftActive(SprObj, CRow, Idx)
                                                    Return .ColumnHeader.Cells(0, Idx).Text & "には0以上を入力して下さい。"
                                                End If
                                                ' The division count is a plain non-negative
                                                ' integer, so only point columns go through
                                                ' CellCheckPoint.
                                                If .ColumnHeader.Cells(0, Idx).Text <> "分割数" Then
                                                    Msg = CellCheckPoint(SprObj, CRow, Idx, c)
                                                    If Msg.Length <> 0 Then
                                                        Return Msg
                                                    End If
                                                End If
                                            Else
                                                If Not Double.TryParse(.Cells(CRow, Idx).Text, d) Then
                                                    SprTopLeftActive(SprObj, CRow, Idx)
                                                    Return .ColumnHeader.Cells(0, Idx).Text & "には実数を入力して下さい。"
                                                End If
                                            End If

                                            ' The value is stored from c or d as parsed just
                                            ' above, so the stored type matches the branch that
                                            ' was taken.
                                            Select Case .ColumnHeader.Cells(0, Idx).Text
                                                Case ("ポイント1")
                                                    Gm(num.Geometry).p1 = c
                                                Case ("ポイント2")
                                                    Gm(num.Geometry).p2 = c
                                                Case ("P3/R/A/L")
                                                    ' Example: type 22 stores d in Rad, type 34 in Ang,
                                                    ' and type 21 stores the integer point c in p3. A
                                                    ' type not listed here stores nothing for this
                                                    ' column.
                                                    Select Case Gm(num.Geometry).iType
                                                        Case 20, 21
                                                            Gm(num.Geometry).p3 = c
                                                        Case 22, 32
                                                            Gm(num.Geometry).Rad = d
                                                        Case 23, 24, 33, 34
                                                            Gm(num.Geometry).Ang = d
                                                        Case 25, 35
                                                            Gm(num.Geometry).Leng = d
                                                    End Select
                                                Case ("分割数")
                                                    Gm(num.Geometry).dv = c
                                            End Select


                                        Case "X座標1", "Y座標1", "Z座標1", "X座標2", "Y座標2", "Z座標2", "X座標3", "Y座標3", "Z座標3", "Y軸X", "Y軸Y", "Y軸Z"
                                            If Not Double.TryParse(.Cells(CRow, Idx).Text, d) Then
                                                SprTopLeftActive(SprObj, CRow, Idx)
                                                Return .ColumnHeader.Cells(0, Idx).Text & "には実数を入力して下さい。"
                                            End If

                                            '----- 座標反映*
                                            Select Case .ColumnHeader.Cells(0, Idx).Text
                                                Case "Y軸X"
                                                    Gm(num.Geometry).x = d
                                                Case "Y軸Y"
                                                    Gm(num.Geometry).y = d
                                                Case "Y軸Z"
                                                    Gm(num.Geometry).z = d
                                                Case Else
                                                    ' The header's last and first characters select the
                                                    ' slot. For "Y座標3", r becomes 3 through the implicit
                                                    ' string-to-integer conversion, i becomes 1, and the
                                                    ' value goes to Cu(1).
                                                    r = Right(.ColumnHeader.Cells(0, Idx).Text, 1)
                                                    Select Case Left(.ColumnHeader.Cells(0, Idx).Text, 1)
                                                        Case "X"
                                                            i = 0
                                                        Case "Y"
                                                            i = 1
                                                        Case "Z"
                                                            i = 2
                                                    End Select
                                                    Select Case r
                                                        Case 1
                                                            Cr(i) = d
                                                        Case 2
                                                            Ct(i) = d
                                                        Case 3
                                                            Cu(i) = d
                                                    End Select
                                            End Select

                                    End Select
                                Else
                                    ' A blank focusable cell takes its value from an earlier row
                                    ' chosen by one of the trackers.
                                    If .cells(CRow, Idx).CanFocus Then
                                        Select Case .ColumnHeader.Cells(0, Idx).Text
                                            Case "PID"
                                                If p1 = 0 Then
                                                    SprTopLeftActive(SprObj, CRow, Idx)
                                                    Return .ColumnHeader.Cells(0, Idx).Text & "は必ず入力して下さい。"
                                                End If
                                                ' p1 is the previous row's index, so a blank PID
                                                ' repeats the row just above. On the first row p1 is
                                                ' 0 and the blank is reported as required.
                                                Gm(num.Geometry).pid = Gm(p1).pid
                                            Case "ポイント1"
                                                If p2 = 0 Then
                                                    SprTopLeftActive(SprObj, CRow, Idx)
                                                    Return .ColumnHeader.Cells(0, Idx).Text & "は必ず入力して下さい。"
                                                End If
                                                ' Both point columns take their values from p2, the
                                                ' last row of type 20–25. A row of type 30–35 in
                                                ' between does not change where the points come
                                                ' from.
                                                Gm(num.Geometry).p1 = Gm(p2).p1
                                            Case "ポイント2"
                                                If p2 = 0 Then
                                                    SprTopLeftActive(SprObj, CRow, Idx)
                                                    Return .ColumnHeader.Cells(0, Idx).Text & "は必ず入力して下さい。"
                                                End If
                                                Gm(num.Geometry).p2 = Gm(p2).p2
                                            Case "P3/R/A/L"
                                                ' Example: rows A (type 22, R 5) and B (type 32, R
                                                ' blank) give B a Rad of 5 through X1. A type 23 row
                                                ' with a blank cell before any angle row finds X2 at
                                                ' 0 and fails.
                                                Select Case Gm(num.Geometry).iType
                                                    Case 20, 21
                                                        If p3 = 0 Then
                                                            SprTopLeftActive(SprObj, CRow, Idx)
                                                            Return .ColumnHeader.Cells(0, Idx).Text & "は必ず入力して下さい。"
                                                        End If
                                                        Gm(num.Geometry).p3 = Gm(p3).p3
                                                    Case 22, 32
                                                        If X1 = 0 Then
                                                            SprTopLeftActive(SprObj, CRow, Idx)
                                                            Return .ColumnHeader.Cells(0, Idx).Text & "は必ず入力して下さい。"
                                                        End If
                                                        Gm(num.Geometry).Rad = Gm(X1).Rad
                                                    Case 23, 24, 33, 34
                                                        If X2 = 0 Then
                                                            SprTopLeftActive(SprObj, CRow, Idx)
                                                            Return .ColumnHeader.Cells(0, Idx).Text & "は必ず入力して下さい。"
                                                        End If
                                                        Gm(num.Geometry).Ang = Gm(X2).Ang
                                                    Case 25, 35
                                                        If X3 = 0 Then
                                                            SprTopLeftActive(SprObj, CRow, Idx)
                                                            Return .ColumnHeader.Cells(0, Idx).Text & "は必ず入力して下さい。"
                                                        End If
                                                        Gm(num.Geometry).Leng = Gm(X3).Leng
                                                End Select
                                            Case "X座標1", "Y座標1", "Z座標1", "X座標2", "Y座標2", "Z座標2", "X座標3", "Y座標3", "Z座標3"
                                                r = Right(.ColumnHeader.Cells(0, Idx).Text, 1)
                                                Select Case Left(.ColumnHeader.Cells(0, Idx).Text, 1)
                                                    Case "X"
                                                        i = 0
                                                    Case "Y"
                                                        i = 1
                                                    Case "Z"
                                                        i = 2
                                                End Select
                                                ' End coordinates 1 and 2 come from rd, which is set
                                                ' by rows of types 30–35. Coordinate 3 comes from
                                                ' rg, which is set only by types 30 and 31.
                                                Select Case r
                                                    Case 1
                                                        If rd = 0 Then
                                                            SprTopLeftActive(SprObj, CRow, Idx)
                                                            Return .ColumnHeader.Cells(0, Idx).Text & "は必ず入力して下さい。"
                                                        End If
                                                        Cr(i) = Gm(rd).c1(i)
                                                    Case 2
                                                        If rd = 0 Then
                                                            SprTopLeftActive(SprObj, CRow, Idx)
                                                            Return .ColumnHeader.Cells(0, Idx).Text & "は必ず入力して下さい。"
                                                        End If
                                                        Ct(i) = Gm(rd).c2(i)
                                                    Case 3
                                                        If rg = 0 Then
                                                            SprTopLeftActive(SprObj, CRow, Idx)
                                                            Return .ColumnHeader.Cells(0, Idx).Text & "は必ず入力して下さい。"
                                                        End If
                                                        Cu(i) = Gm(rg).c3(i)
                                                End Select
                                            Case "分割数"
                                                ' These columns copy from the previous row without a
                                                ' tracker check, so on the first row they read entry
                                                ' Gm(0).
                                                Gm(num.Geometry).dv = Gm(p1).dv
                                            Case "Y軸X"
                                                Gm(num.Geometry).x = Gm(p1).x
                                            Case "Y軸Y"
                                                Gm(num.Geometry).y = Gm(p1).y
                                            Case "Y軸Z"
                                                Gm(num.Geometry).z = Gm(p1).z
                                        End Select
                                    End If
                                End If
                            End If
                        Next Idx

                        '----- PID存在チェック*

                        Dim pid As Integer = Gm(num.Geometry).pid
                        ' This check runs again after the column loop because a PID filled from an
                        ' earlier row never went through the check in the PID case. The cursor is
                        ' put on column 2.
                        If Not (pid = 0) Then
                            If InIdx(pid).Ba = 0 Then
                                SprTopLeftActive(SprObj, CRow, 2)
                                Return "PIDを確認して下さい。梁プロパティのPIDに" & pid.ToString & "は入力されていません。"
                            End If
                        End If

                        '----- PID・座標COPY処理*
                        p1 = num.Geometry
                        ' Only types 30–35 copy the gathered coordinate arrays into Gm. Types 30
                        ' and 31 keep all three points, and 32–35 keep two. Coordinates entered on
                        ' rows of types 20–25 are not stored.
                        Select Case Gm(num.Geometry).iType
                            Case 20, 21
                                p3 = p1
                                p2 = p1
                            Case 22 To 25
                                p2 = p1
                            Case 30, 31
                                '----- 座標反映*
                                rg = p1 : rd = p1
                                Gm(num.Geometry).c1 = Cr
                                Gm(num.Geometry).c2 = Ct
                                Gm(num.Geometry).c3 = Cu
                            Case 32 To 35
                                rd = p1
                                '----- 座標反映*
                                Gm(num.Geometry).c1 = Cr
                                Gm(num.Geometry).c2 = Ct
                        End Select

                        ' The radius, angle and length trackers follow the same type groups used
                        ' for P3/R/A/L above. This way, a blank value is taken only from a row
                        ' that stored the same kind of value.
                        Select Case Gm(num.Geometry).iType
                            Case 22, 32
                                X1 = p1
                            Case 23, 24, 33, 34
                                X2 = p1
                            Case 25, 35
                                X3 = p1
                        End Select

                    Next CRow
                End With
            End With
            ' An empty string tells the caller that every row was read without error.
            Return ""

        Catch ex As Exception
            '予期しないエラー
            Return "｢カーブ｣シートの読込み中に予期しないエラーが発生しました。" & ControlChars.Lf & ex.Message & ControlChars.Lf & ex.StackTrace
        End Try
    End Function
End Module
