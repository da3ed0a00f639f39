' Reads the surface-editing sheet of a FarPoint Spread workbook row by row, checks each cell, and
' adds one geometry record per filled row to the shared Gm array, counting them in num.Geometry
' and registering each geometry ID in InIdx. Rows are read top to bottom until the first fully
' blank row. Within a row, columns are visited left to right and handled by their header text, so
' the TYPE column must come before any column whose handling depends on iType. A blank editable
' cell takes its value from an earlier row, chosen by per-field trackers that only certain
' geometry types update. On the first problem the cursor moves to the cell through
' SprTopLeftActive and a Japanese message is returned; an empty string means success, and Option
' Strict Off lets the late-bound Spread calls and implicit string-to-number conversions compile.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType

Partial Module MdSprGet

    '-------------------------------------------------------------------------------
    ' 機能:「サーフェイス編集」シートの中身をチェックして、Gmにセットする
    '
    ' 引数:SprObj   : FarPointワークシートオブジェクト
    '
    ' 戻値:エラーメッセージ
    '-------------------------------------------------------------------------------
    Public Function SprGetEditSurface(ByVal SprObj As Object) As String

        ' s_row and e_row count the surface and curve IDs collected for the current row. s_col
        ' records the column of the first blank ID cell, which splits a type 161 row's ID columns
        ' into those two groups.
        Dim r, c, s_row, e_row, s_col As Integer
        Dim id As Integer
        Dim val_tmp As Double
        Dim end_flg As Boolean
        ' Each prev_* holds the Gm index of the latest row whose type updates it, as set in the
        ' Select after the column loop. A value of 0 means no such row yet, which makes a blank
        ' cell in the matching column an error.
        Dim prev_ssdv, prev_erdv, prev_sedv, prev_vedv As Integer
        Dim prev_esdv, prev_srdv, prev_eedv As Integer
        ' ssid and srdv are grown with ReDim Preserve while a type 161 row is read. ReDim Preserve
        ' allocates a new array, so arrays already stored in an earlier Gm entry are not changed
        ' when the next row rebuilds them.
        Dim ssid(), srdv() As Integer
        ' idr is the Gm index of the previous processed row and is the source for inherited PID,
        ' 分割数 and Y-axis values; it is 0 at the start of each call.
        Dim idr, tp As Integer
        Dim dx, ix As Integer

        Try

            'シート指定
            SprObj.ActiveSheetIndex = GetSheetIndex(SprObj, "サーフェイス編集")
            Dim ACSheet = SprObj.ActiveSheet

            ' RowCount only bounds the scan; the loop normally ends earlier, at the first row with
            ' no text at all, and rows after it are not read even if they hold data.
            For r = 0 To ACSheet.RowCount - 1

                'データ入力の可否を確認
                end_flg = False
                s_row = 0
                e_row = 0
                s_col = 0
                '3点入力用
                Dim Z(2) As Double
                Dim SVe1(2) As Double
                Dim SPt1(2) As Double
                Dim SPt2(2) As Double
                ' This emptiness test trims spaces, so a row that contains only spaces counts as
                ' blank and ends the scan.
                For c = 0 To ACSheet.ColumnCount - 1
                    With ACSheet.Cells(r, c)
                        If .Text.Trim.Length <> 0 Then
                            end_flg = True
                            Exit For
                        End If
                    End With
                Next c
                ' This Exit For leaves the row loop and ends the whole read; the one above only
                ' left the column scan.
                If Not end_flg Then Exit For

                'データがある場合
                '第１列目（ロジック）が空白の場合
                With ACSheet.Cells(r, 0)
                    ' Column 0 is required on every row that has any text; the message names that
                    ' column's header.
                    If .Text.Trim.Length = 0 Then
                        Call SprTopLeftActive(SprObj, r, 0) 'セルアクティブ、画面位置の制御
                        SprGetEditSurface = "最初の行の" & ACSheet.ColumnHeader.Cells(0, 0).Text & "は必ず入力して下さい。"
                        Exit Function
                    End If
                End With

                'ジオメトリカウントアップ
                num.Geometry += 1

                '入力されている一行のデータをセット
                For c = 0 To ACSheet.ColumnCount - 1

                    ' num.Geometry was raised before any cell is checked, so Gm(num.Geometry) is
                    ' the record being filled. An early error return leaves that increment, and
                    ' any fields or InIdx entries already written, in place.
                    With ACSheet.cells(r, c)

                        'ロックしてあるセルは処理なし
                        If .CanFocus Then

                            With ACSheet.Cells(r, c)
                                ' Unlike the blank-row test, this length check does not trim, so a
                                ' cell holding only spaces is treated as input here rather than
                                ' inherited.
                                If .Text.Length <> 0 Then

                                    ' Handling is chosen by the exact header text in row 0 of the
                                    ' column header, so renaming a header changes which branch
                                    ' reads the column; unlisted headers fall to Case Else.
                                    Select Case ACSheet.ColumnHeader.Cells(0, c).Text

                                        Case "TYPE"
                                            Gm(num.Geometry).Type = ACSheet.Cells(r, c).Text
                                            ' iType comes from the cell's Value by implicit
                                            ' conversion and steers every later type-dependent
                                            ' branch in this row.
                                            Gm(num.Geometry).iType = ACSheet.Cells(r, c).Value

                                        Case "ID"
                                            If Not Integer.TryParse(ACSheet.Cells(r, c).Text, id) Then
                                                Call SprTopLeftActive(SprObj, r, c) 'セルアクティブ、画面位置の制御
                                                SprGetEditSurface = ACSheet.ColumnHeader.Cells(0, c).Text & "には整数を入力して下さい。"
                                                Exit Function
                                            End If
                                            ' The checks run in order: integer, positive, at most
                                            ' 999999, then unused. The first failure is reported.
                                            If id <= 0 Then
                                                Call SprTopLeftActive(SprObj, r, c) 'セルアクティブ、画面位置の制御
                                                SprGetEditSurface = ACSheet.ColumnHeader.Cells(0, c).Text & "には1以上を入力して下さい。"
                                                Exit Function
                                            End If
                                            If id > MAX_INDEX Then
                                                Call SprTopLeftActive(SprObj, r, c) 'セルアクティブ、画面位置の制御
                                                SprGetEditSurface = "IDが最大値を超えています。IDの最大値は" & MAX_INDEX & "です。"
                                                Exit Function
                                            End If
                                            If InIdx(id).Gm <> 0 Then
                                                Call SprTopLeftActive(SprObj, r, c) 'セルアクティブ、画面位置の制御
                                                SprGetEditSurface = "IDが他のジオメトリIDと重複しています。同じIDは使用しないで下さい。1"
                                                Exit Function
                                            End If
                                            Gm(num.Geometry).id = id
                                            ' Registering the ID maps it back to this Gm entry, so
                                            ' a later row with the same ID is rejected by the
                                            ' duplicate check above.
                                            InIdx(id).Gm = num.Geometry

                                        Case "PID"
                                            If Not Integer.TryParse(ACSheet.Cells(r, c).Text, id) Then
                                                Call SprTopLeftActive(SprObj, r, c) 'セルアクティブ、画面位置の制御
                                                SprGetEditSurface = ACSheet.ColumnHeader.Cells(0, c).Text & "には整数を入力して下さい。"
                                                Exit Function
                                            End If
                                            If id < 0 Then
                                                Call SprTopLeftActive(SprObj, r, c) 'セルアクティブ、画面位置の制御
                                                SprGetEditSurface = ACSheet.ColumnHeader.Cells(0, c).Text & "には0以上を入力して下さい。"
                                                Exit Function
                                            End If
                                            ' PID 0 skips the lookup; any other value must already
                                            ' be registered as a beam property, meaning
                                            ' InIdx(id).Ba is nonzero.
                                            If id <> 0 Then
                                                If InIdx(id).Ba = 0 Then
                                                    Call SprTopLeftActive(SprObj, r, c) 'セルアクティブ、画面位置の制御
                                                    SprGetEditSurface = "梁プロパティIDに" + id.ToString + "が入力されていません。"
                                                    Exit Function
                                                End If
                                            End If
                                            Gm(num.Geometry).pid = id

                                        Case "分割"
                                            ' 分割, 削除1, 削除2 and 分割数 take the cell Value as it is,
                                            ' with no parse check; conversion to the field type is
                                            ' implicit.
                                            Gm(num.Geometry).DradL = ACSheet.Cells(r, c).Value

                                        Case "削除1"
                                            Gm(num.Geometry).t1 = ACSheet.Cells(r, c).Value

                                        Case "削除2"
                                            Gm(num.Geometry).t2 = ACSheet.Cells(r, c).Value

                                        Case "X座標1", "Y座標1", "Z座標1", _
                                             "X座標2", "Y座標2", "Z座標2"

                                            If Not Double.TryParse(ACSheet.Cells(r, c).Text, val_tmp) Then
                                                Call SprTopLeftActive(SprObj, r, c) 'セルアクティブ、画面位置の制御
                                                SprGetEditSurface = ACSheet.ColumnHeader.Cells(0, c).Text & "には実数を入力して下さい。"
                                                Exit Function
                                            End If
                                            ' The fourth header character is the point number: in
                                            ' "X座標1" index 3 holds "1", which converts implicitly
                                            ' to dx = 1. The first character picks the axis, so
                                            ' "Y座標2" gives ix = 1 and dx = 2.
                                            dx = ACSheet.ColumnHeader.Cells(0, c).Text.substring(3, 1)
                                            Select Case Left(ACSheet.ColumnHeader.Cells(0, c).Text, 1)
                                                Case "X" : ix = 0
                                                Case "Y" : ix = 1
                                                Case "Z" : ix = 2
                                            End Select
                                            ' Coordinates are buffered in the row-local arrays and
                                            ' copied into Gm only after the column loop. Types not
                                            ' listed here ignore coordinate input.
                                            Select Case Gm(num.Geometry).iType
                                                Case 161, 162, 176, 177
                                                    Select Case dx
                                                        Case 1 : Z(ix) = val_tmp
                                                        Case 2 : SVe1(ix) = val_tmp
                                                    End Select
                                                Case 163
                                                    Select Case dx
                                                        Case 1 : Z(ix) = val_tmp
                                                        Case 2 : SPt1(ix) = val_tmp
                                                        Case 3 : SPt2(ix) = val_tmp
                                                    End Select
                                            End Select

                                        Case "分割数"
                                            Gm(num.Geometry).dv = ACSheet.Cells(r, c).Value

                                        Case "Y軸X", "Y軸Y", "Y軸Z"
                                            If Not Double.TryParse(ACSheet.Cells(r, c).Text, val_tmp) Then
                                                Call SprTopLeftActive(SprObj, r, c) 'セルアクティブ、画面位置の制御
                                                SprGetEditSurface = ACSheet.ColumnHeader.Cells(0, c).Text & "には実数を入力して下さい。"
                                                Exit Function
                                            End If
                                            Select Case ACSheet.ColumnHeader.Cells(0, c).Text
                                                Case "Y軸X"
                                                    Gm(num.Geometry).x = val_tmp
                                                Case "Y軸Y"
                                                    Gm(num.Geometry).y = val_tmp
                                                Case "Y軸Z"
                                                    Gm(num.Geometry).z = val_tmp
                                            End Select

                                        Case Else
                                            ' Any other header starting with "ID" (ID1, ID2, …) is
                                            ' an ID-list column. Substring(0, 2) needs a header of
                                            ' at least two characters; a shorter one raises an
                                            ' exception that the Catch below turns into the
                                            ' generic message.
                                            If ACSheet.ColumnHeader.Cells(0, c).Text.substring(0, 2) = "ID" Then
                                                If Not Integer.TryParse(ACSheet.Cells(r, c).Text, id) Then
                                                    Call SprTopLeftActive(SprObj, r, c) 'セルアクティブ、画面位置の制御
                                                    SprGetEditSurface = ACSheet.ColumnHeader.Cells(0, c).Text & "には整数を入力して下さい。"
                                                    Exit Function
                                                End If

                                                ' Reaching ID1 restarts the surface-ID count, so
                                                ' this row's list begins at index 0.
                                                If ACSheet.ColumnHeader.Cells(0, c).Text = "ID1" Then
                                                    s_row = 0
                                                End If

                                                Select Case Gm(num.Geometry).iType
                                                    Case 160
                                                        Select Case ACSheet.ColumnHeader.Cells(0, c).Text
                                                            Case "ID1"
                                                                Gm(num.Geometry).p1 = id
                                                            Case "ID2"
                                                                Gm(num.Geometry).p2 = id
                                                        End Select

                                                    Case 161
                                                        If Not Integer.TryParse(ACSheet.Cells(r, c).Text, id) Then
                                                            Call SprTopLeftActive(SprObj, r, c) 'セルアクティブ、画面位置の制御
                                                            SprGetEditSurface = ACSheet.ColumnHeader.Cells(0, c).Text & "には整数を入力して下さい。"
                                                            Exit Function
                                                        End If
                                                        ' For type 161 every filled ID column must be
                                                        ' nonzero, because each one becomes a list entry.
                                                        If id = 0 Then
                                                            Call SprTopLeftActive(SprObj, r, c) 'セルアクティブ、画面位置の制御
                                                            SprGetEditSurface = ACSheet.ColumnHeader.Cells(0, c).Text & "には0以外を入力して下さい。"
                                                            Exit Function
                                                        End If

                                                        ' s_col stays 0 until a blank ID column is met in
                                                        ' the blank-cell branch below. IDs left of that
                                                        ' first gap go to the surface list ssid and those
                                                        ' right of it go to the curve list srdv. Example:
                                                        ' ID1=5, ID2=7, ID3 blank, ID4=9 gives ssid={5,7},
                                                        ' s_row=2, srdv={9}, e_row=1.
                                                        If s_col = 0 Then
                                                            ReDim Preserve ssid(s_row)
                                                            ssid(s_row) = id
                                                            s_row = s_row + 1
                                                        Else
                                                            ReDim Preserve srdv(e_row)
                                                            srdv(e_row) = id
                                                            e_row = e_row + 1
                                                        End If

                                                    Case 162
                                                        Select Case ACSheet.ColumnHeader.Cells(0, c).Text
                                                            Case "ID1"
                                                                Gm(num.Geometry).p1 = id
                                                            Case "ID2"
                                                                Gm(num.Geometry).p2 = id
                                                        End Select

                                                    Case 163
                                                        If ACSheet.ColumnHeader.Cells(0, c).Text = "ID1" Then
                                                            Gm(num.Geometry).p1 = id
                                                        End If

                                                    ' Types 164 and 165 check that the cell is an
                                                    ' integer but store no ID.
                                                    Case 164

                                                    Case 165

                                                    Case 166, 167
                                                        Select Case ACSheet.ColumnHeader.Cells(0, c).Text
                                                            Case "ID1"
                                                                Gm(num.Geometry).p1 = id
                                                            Case "ID2"
                                                                Gm(num.Geometry).p2 = id
                                                            Case "ID3"
                                                                Gm(num.Geometry).p3 = id
                                                        End Select

                                                    Case 176
                                                        If ACSheet.ColumnHeader.Cells(0, c).Text = "ID1" Then
                                                            Gm(num.Geometry).p1 = id
                                                        End If

                                                    ' Type 177 keeps ID1 and ID3; ID2 is checked as an
                                                    ' integer but not stored.
                                                    Case 177
                                                        Select Case ACSheet.ColumnHeader.Cells(0, c).Text
                                                            Case "ID1"
                                                                Gm(num.Geometry).p1 = id
                                                            Case "ID3"
                                                                Gm(num.Geometry).p3 = id
                                                        End Select

                                                End Select
                                            End If
                                    End Select

                                Else
                                    '空白の場合は前のジオメトリの値を使用
                                    With ACSheet.cells(r, c)
                                        ' A blank editable cell is filled from an earlier row
                                        ' instead. Which earlier row depends on the field, and a
                                        ' missing source is reported as a required-input error.
                                        If .CanFocus Then
                                            Select Case ACSheet.ColumnHeader.Cells(0, c).Text
                                                Case "PID"
                                                    ' idr is 0 only before the first row has finished.
                                                    ' So a blank PID is refused on the first data row
                                                    ' and otherwise copies the previous row's PID,
                                                    ' whatever that row's type.
                                                    If idr = 0 Then
                                                        Call SprTopLeftActive(SprObj, r, c) 'セルアクティブ、画面位置の制御
                                                        SprGetEditSurface = ACSheet.ColumnHeader.Cells(0, c).Text & "は必ず入力して下さい。"
                                                        Exit Function
                                                    End If
                                                    Gm(num.Geometry).pid = Gm(idr).pid

                                                Case "ID1"
                                                    ' prev_srdv is set only by rows of type 162, 166,
                                                    ' 167, 176 or 177. A blank ID1 therefore copies p1
                                                    ' from the latest such row, and is an error if none
                                                    ' came before.
                                                    If prev_srdv = 0 Then
                                                        Call SprTopLeftActive(SprObj, r, c) 'セルアクティブ、画面位置の制御
                                                        SprGetEditSurface = ACSheet.ColumnHeader.Cells(0, c).Text & "は必ず入力して下さい。"
                                                        Exit Function
                                                    End If
                                                    Gm(num.Geometry).p1 = Gm(prev_srdv).p1

                                                Case "分割"
                                                    ' prev_ssdv points at the latest row of type 160 or
                                                    ' 161.
                                                    If prev_ssdv = 0 Then
                                                        Call SprTopLeftActive(SprObj, r, c) 'セルアクティブ、画面位置の制御
                                                        SprGetEditSurface = ACSheet.ColumnHeader.Cells(0, c).Text & "は必ず入力して下さい。"
                                                        Exit Function
                                                    End If
                                                    Gm(num.Geometry).DradL = Gm(prev_ssdv).DradL

                                                Case "削除1"
                                                    ' 削除1 inherits only for type 160, from the last type
                                                    ' 160 row, and type 161, from the last type 161 row;
                                                    ' for other types a blank leaves t1 unassigned here.
                                                    Select Case Gm(num.Geometry).iType
                                                        Case 160
                                                            If prev_erdv = 0 Then
                                                                Call SprTopLeftActive(SprObj, r, c) 'セルアクティブ、画面位置の制御
                                                                SprGetEditSurface = ACSheet.ColumnHeader.Cells(0, c).Text & "は必ず入力して下さい。"
                                                                Exit Function
                                                            End If
                                                            Gm(num.Geometry).t1 = Gm(prev_erdv).t1
                                                        Case 161
                                                            If prev_sedv = 0 Then
                                                                Call SprTopLeftActive(SprObj, r, c) 'セルアクティブ、画面位置の制御
                                                                SprGetEditSurface = ACSheet.ColumnHeader.Cells(0, c).Text & "は必ず入力して下さい。"
                                                                Exit Function
                                                            End If
                                                            Gm(num.Geometry).t1 = Gm(prev_sedv).t1
                                                    End Select

                                                Case "削除2"
                                                    ' 削除2 inherits only for type 160, from the latest
                                                    ' row of type 160, 161, 162, 166, 167, 176 or 177.
                                                    Select Case Gm(num.Geometry).iType
                                                        Case 160
                                                            If prev_esdv = 0 Then
                                                                Call SprTopLeftActive(SprObj, r, c) 'セルアクティブ、画面位置の制御
                                                                SprGetEditSurface = ACSheet.ColumnHeader.Cells(0, c).Text & "は必ず入力して下さい。"
                                                                Exit Function
                                                            End If
                                                            Gm(num.Geometry).t2 = Gm(prev_esdv).t2
                                                    End Select

                                                Case "X座標1", "Y座標1", "Z座標1"
                                                    ' Only type 161 may leave coordinate 1 blank; it
                                                    ' then copies that projection-vector component from
                                                    ' the last type 161 row. Every other type treats a
                                                    ' blank X/Y/Z座標1 as an error.
                                                    Select Case Gm(num.Geometry).iType
                                                        Case 161
                                                            If prev_vedv = 0 Then
                                                                Call SprTopLeftActive(SprObj, r, c) 'セルアクティブ、画面位置の制御
                                                                SprGetEditSurface = ACSheet.ColumnHeader.Cells(0, c).Text & "は必ず入力して下さい。"
                                                                Exit Function
                                                            End If
                                                            ' c - 6 relies on X座標1, Y座標1 and Z座標1 sitting in
                                                            ' columns 6, 7 and 8. For example, column 7 maps to
                                                            ' index 1 (Y), so moving those columns shifts which
                                                            ' component is copied.
                                                            Z(c - 6) = Gm(prev_vedv).sVe1(c - 6)
                                                        Case Else
                                                            Call SprTopLeftActive(SprObj, r, c) 'セルアクティブ、画面位置の制御
                                                            SprGetEditSurface = ACSheet.ColumnHeader.Cells(0, c).Text & "は必ず入力して下さい。"
                                                            Exit Function
                                                    End Select

                                                Case "分割数"
                                                    ' These four copy from the immediately preceding row
                                                    ' with no zero check. On the first data row idr is
                                                    ' 0, so they read Gm(0).
                                                    Gm(num.Geometry).dv = Gm(idr).dv

                                                Case "Y軸X"
                                                    Gm(num.Geometry).x = Gm(idr).x

                                                Case "Y軸Y"
                                                    Gm(num.Geometry).y = Gm(idr).y

                                                Case "Y軸Z"
                                                    Gm(num.Geometry).z = Gm(idr).z

                                            End Select

                                            Select Case Gm(num.Geometry).iType
                                                Case 161
                                                    ' Records the first blank ID column of a type 161
                                                    ' row; filled ID columns to its right are then
                                                    ' collected as curve IDs. This runs after the
                                                    ' inherit step, so a blank ID1 is both inherited
                                                    ' into p1 and taken as the gap.
                                                    If Left(ACSheet.ColumnHeader.Cells(0, c).Text, 2) = "ID" AndAlso s_col = 0 Then
                                                        s_col = c
                                                    End If
                                            End Select
                                        End If
                                    End With
                                End If
                            End With

                        End If

                    End With

                Next c '第２ループ　入力されている一行のデータをセット

                '梁プロパティIDのチェック
                tp = Gm(num.Geometry).pid
                ' Rechecks the final PID after all columns, covering a value inherited from the
                ' previous row as well as one typed in; the cursor goes to column 2.
                If tp <> 0 Then
                    If InIdx(tp).Ba = 0 Then
                        Call SprTopLeftActive(SprObj, r, 2)
                        SprGetEditSurface = "PIDを確認して下さい。梁プロパティのPIDに" + tp.ToString + "は入力されていません。"
                        Exit Function
                    End If
                End If

                ' From here this row is the source for later inherited PID, 分割数 and Y-axis values,
                ' regardless of its type.
                idr = num.Geometry

                '新しい値で更新
                Select Case Gm(num.Geometry).iType
                    ' Types 163, 164 and 165 update no tracker and store no buffered coordinates,
                    ' so later rows cannot inherit 分割, ID1 or 削除 values from them.
                    Case 163

                    Case 164

                    Case 165

                    Case 160

                        ' A type 160 row becomes the source for 分割, for 削除1 of later type 160
                        ' rows, and for 削除2.
                        prev_ssdv = idr
                        prev_erdv = idr
                        prev_esdv = idr

                    Case 161

                        ' The projection vector must not be all zeros, and the row needs at least
                        ' one surface ID and one curve ID. The two count checks move the cursor to
                        ' column 15.
                        If Not (Z(0) = 0 And Z(1) = 0 And Z(2) = 0) Then

                            If s_row = 0 Then
                                Call SprTopLeftActive(SprObj, r, 15)
                                SprGetEditSurface = "サーフェイスIDは1つ以上入力して下さい。"
                                Exit Function
                            End If

                            If e_row = 0 Then
                                Call SprTopLeftActive(SprObj, r, 15)
                                SprGetEditSurface = "カーブIDは1つ以上入力して下さい。"
                                Exit Function
                            End If

                            ' The trackers move to this row only after all three checks pass.
                            prev_ssdv = idr
                            prev_esdv = idr
                            prev_sedv = idr
                            prev_vedv = idr

                            ' nId/lid receive the surface IDs and nId2/lid2 the curve IDs. Each
                            ' count equals its array's length, because every append grew the array
                            ' by exactly one.
                            Gm(num.Geometry).nId = s_row
                            Gm(num.Geometry).lid = ssid
                            Gm(num.Geometry).nId2 = e_row
                            Gm(num.Geometry).lid2 = srdv
                            Gm(num.Geometry).sVe1 = Z
                        Else
                            Call SprTopLeftActive(SprObj, r, 6)
                            SprGetEditSurface = "投影ベクトルをチェックして下さい。"
                            Exit Function
                        End If

                    Case 162

                        prev_esdv = idr
                        prev_srdv = idr
                        prev_eedv = idr

                        ' Type 162 keeps only coordinate set 1, as c1, and becomes a source for
                        ' inherited ID1.
                        Gm(num.Geometry).c1 = Z

                    Case 166, 167

                        prev_esdv = idr
                        prev_srdv = idr

                    Case 176

                        prev_esdv = idr
                        prev_srdv = idr
                        Gm(num.Geometry).c1 = Z
                        ' Type 176 is the only type that also stores coordinate set 2, as c2.
                        Gm(num.Geometry).c2 = SVe1

                    Case 177

                        prev_esdv = idr
                        prev_srdv = idr
                        Gm(num.Geometry).c1 = Z

                End Select

            Next r '第１ループ　終わり

            ' SprObj is passed ByVal, so setting these to Nothing clears only the local
            ' references, not the caller's variable.
            ACSheet = Nothing
            SprObj = Nothing

            SprGetEditSurface = ""

        Catch ex As Exception
            ' Any exception not handled above, such as a Value that cannot convert to a numeric
            ' field, ends the read with a message holding the exception text and stack trace. Gm
            ' and InIdx changes made so far remain.
            SprGetEditSurface = "｢カーブ編集｣シートの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
