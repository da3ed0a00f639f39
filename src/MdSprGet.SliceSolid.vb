' Reads every data row of the sheet named ソリッド分割 into consecutive records of Gm, counted by
' num.Geometry, and returns an empty string on success or a message describing the first bad cell.
' Each row is read column by column, and the row-0 header text of each column decides how its cell
' is parsed and which field it fills. Point coordinates are gathered into three per-row arrays and
' stored once the row's TYPE is known. A blank cell in certain columns takes its value from an
' earlier record of this call, tracked by the four index variables declared below. The first fully
' blank row ends the read.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread

Partial Module MdSprGet

    '		機能： ソリッド分割シート中のデータを取得する
    '	  返り値： エラーメッセージ
    '	      柿： num.Geometry      ； ジオメトリー数
    '	         ： Gm() 　　　　     ； ジオメトリーデータ

    Public Function SprGetSliceSolid(ByVal SprObj As Object) As String
        Dim i As Integer
        Dim j As Integer
        Dim type As String
        Dim id As Integer
        Dim b As Double
        Dim PM1 As Integer
        Dim PM2 As Integer
        Dim id_str As String
        Dim dr As String
        Dim Joi As String
        Dim Std As String
        Dim nid As Integer
        ' Grows by one element per list-ID column read in the current row; nid counts the entries
        ' and is reset to zero at the start of each row.
        Dim lid() As Integer
        ' Declared with Dim, so these four record indices start at zero on every call. A blank
        ' inheritable cell in the first row of a call therefore has no source record and is
        ' reported as required.
        Dim Prev_flag As Integer
        Dim Rota_flag As Integer
        Dim Dir_flag As Integer
        Dim Curv_flag As Integer

        ' Any exception raised inside the read is turned into a returned message, so the caller
        ' receives text instead of an exception.
        Try
            ' ｢ソリッド分割｣シートをアクティブにする
            SprObj.ActiveSheetIndex = GetSheetIndex(SprObj, "ソリッド分割")
            With SprObj.ActiveSheet
                '   データ数ループ
                For i = 0 To .RowCount - 1
                    ' These arrays are allocated anew on each pass, so every row starts with all
                    ' components at zero and each stored record gets its own arrays.
                    Dim a(2) As Double
                    Dim AA(2) As Double
                    Dim AAA(2) As Double
                    ' nid is reset per row, while lid itself is only resized by the next ReDim
                    ' Preserve.
                    nid = 0
                    Dim flag As Boolean = False
                    '   データあり? (次のソリッドデータの有無)
                    For j = 0 To .ColumnCount - 1 '半角空白は文字列""
                        ' The trimmed length is used here, so a row holding only spaces counts as
                        ' empty.
                        If .Cells(i, j).Text.Trim.Length <> 0 Then
                            flag = True
                            Exit For
                        End If
                    Next
                    ' Rows below the first fully blank row are never read, even if they contain
                    ' data.
                    If flag = False Then Exit For

                    ' A row with data somewhere but a blank first column is rejected, and the
                    ' cursor is moved to that first-column cell.
                    If .Cells(i, 0).Text.Trim.Length = 0 Then
                        '   １列目がデータなし? (スキップ ⇒ エラー)
                        SprTopLeftActive(SprObj, i, 0)
                        SprGetSliceSolid = "最初の行の" & .ColumnHeader.Cells(0, 0).Text & "は必ず入力して下さい。"
                        Exit Function
                    Else

                        ' The counter is raised before the row is validated, so each later
                        ' assignment in the row targets this new record.
                        num.Geometry = num.Geometry + 1  'カウント

                        '   データ項目数ループ
                        For j = 0 To .ColumnCount - 1
                            ' Cells that cannot take focus are skipped completely, so they are
                            ' neither parsed nor filled from an earlier record.
                            If .cells(i, j).CanFocus Then
                                ' The untrimmed length is used here, so a cell holding only spaces
                                ' goes to parsing, not to the blank-cell branch.
                                If .Cells(i, j).Text.Length <> 0 Then
                                    ' Columns are read left to right, so TYPE must lie to the left
                                    ' of the columns whose handling depends on
                                    ' Gm(num.Geometry).Type, or those columns see the type left
                                    ' over from earlier.
                                    Select Case .ColumnHeader.Cells(0, j).Text
                                        Case "TYPE"
                                            Gm(num.Geometry).Type = .Cells(i, j).Text
                                            ' Text keeps the displayed code used by the later
                                            ' comparisons, while Value is split numerically; for
                                            ' example a Value of 1210 gives iType 210 and iSub 1.
                                            Gm(num.Geometry).iType = CInt(.Cells(i, j).Value Mod 1000)
                                            Gm(num.Geometry).iSub = CInt(Int(.Cells(i, j).Value / 1000))
                                        Case "ID"
                                            id_str = .Cells(i, j).Text
                                            ' The ID must parse as an integer, be at least 1, not
                                            ' exceed MAX_INDEX and not already be bound in InIdx,
                                            ' checked in that order.
                                            If Integer.TryParse(id_str, id) = False Then
                                                SprTopLeftActive(SprObj, i, j)
                                                SprGetSliceSolid = .ColumnHeader.Cells(0, j).Text & "には整数を入力して下さい。"
                                                Exit Function
                                            Else
                                                If id <= 0 Then
                                                    SprTopLeftActive(SprObj, i, j)
                                                    SprGetSliceSolid = .ColumnHeader.Cells(0, j).Text & "には1以上を入力して下さい。"
                                                    Exit Function
                                                Else
                                                    If id > MAX_INDEX Then
                                                        SprTopLeftActive(SprObj, i, j)
                                                        SprGetSliceSolid = "IDが最大値を超えています。IDの最大値は" & MAX_INDEX & "です。"
                                                        Exit Function
                                                    Else
                                                        ' A nonzero entry means the ID was already bound to
                                                        ' a record, either earlier in this call or before
                                                        ' it.
                                                        If InIdx(id).Gm <> 0 Then
                                                            SprTopLeftActive(SprObj, i, j)
                                                            SprGetSliceSolid = "IDが他のジオメトリIDと重複しています。同じIDは使用しないで下さい。"
                                                            Exit Function
                                                        Else
                                                            ' The ID is bound in both directions, record to ID
                                                            ' and ID to record, which is what lets later rows
                                                            ' detect a duplicate.
                                                            Gm(num.Geometry).id = id  'IDのセット
                                                            InIdx(id).Gm = num.Geometry
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Case "サーフェイスID"
                                            id_str = .Cells(i, j).Text
                                            If Integer.TryParse(id_str, id) = False Then
                                                SprTopLeftActive(SprObj, i, j)
                                                SprGetSliceSolid = .ColumnHeader.Cells(0, j).Text & "には整数を入力して下さい。"
                                                Exit Function
                                            Else
                                                If id <= 0 Then
                                                    SprTopLeftActive(SprObj, i, j)
                                                    SprGetSliceSolid = .ColumnHeader.Cells(0, j).Text & "には1以上を入力して下さい。"
                                                    Exit Function
                                                Else
                                                    ' The value is validated for every type but kept in
                                                    ' t1 only for AL, PEM and NEM; for other types it is
                                                    ' dropped.
                                                    Select Case Gm(num.Geometry).Type
                                                        Case "AL"
                                                            Gm(num.Geometry).t1 = id
                                                        Case "PEM", "NEM"
                                                            Gm(num.Geometry).t1 = id
                                                    End Select
                                                End If
                                            End If
                                        Case "削除"
                                            Gm(num.Geometry).DradL = CInt(.Cells(i, j).Value)
                                        Case "オフセット/" & vbLf & "面座標"
                                            type = Gm(num.Geometry).Type
                                            ' Only these five types need the value, and it must be
                                            ' a number greater than zero; for any other type the
                                            ' cell is ignored without being checked.
                                            Select Case type
                                                Case "PEM", "NEM", "NPLX", "NPLY", "NPLZ"
                                                    If Double.TryParse(.Cells(i, j).Text, b) = False Then
                                                        SprTopLeftActive(SprObj, i, j)
                                                        SprGetSliceSolid = .ColumnHeader.Cells(0, j).Text & "には数値を入力して下さい。"
                                                        Exit Function
                                                    Else
                                                        If b <= 0 Then
                                                            SprTopLeftActive(SprObj, i, j)
                                                            SprGetSliceSolid = .ColumnHeader.Cells(0, j).Text & "には0より大きい値を入力して下さい。"
                                                            Exit Function
                                                        Else
                                                            Gm(num.Geometry).Leng = b  '長さ
                                                        End If
                                                    End If
                                                Case Else
                                            End Select
                                        Case "座標系"
                                            Gm(num.Geometry).iRota = CInt(.Cells(i, j).Value)
                                        Case Else
                                            ' Padding with two spaces lets a header shorter than
                                            ' two characters be cut without an exception, so "X"
                                            ' becomes "X " and fails the test; the exact "ID"
                                            ' header never reaches here, as it is handled above.
                                            If (.ColumnHeader.Cells(0, j).Text & Space(2)).substring(0, 2) = "ID" Then
                                                If Integer.TryParse(.Cells(i, j).Text, id) = False Then
                                                    SprTopLeftActive(SprObj, i, j)
                                                    SprGetSliceSolid = .ColumnHeader.Cells(0, j).Text & "には整数を入力して下さい。"
                                                    Exit Function
                                                Else
                                                    ' For the first list ID of a row nid is 0, so lid
                                                    ' shrinks to a single element and the previous row's
                                                    ' values are dropped; a second ID grows it to two
                                                    ' elements.
                                                    ReDim Preserve lid(nid)
                                                    lid(nid) = id
                                                    nid = nid + 1
                                                End If
                                            ' The embedding option column fills iDirMode, and the
                                            ' column immediately to its right, recognised through
                                            ' the header at j - 1, fills iOperation.
                                            ElseIf .ColumnHeader.Cells(0, j).Text = "埋め込みオプション" Then

                                                '======================================================
                                                '変数に値を代入
                                                '埋め込みオプション
                                                Gm(num.Geometry).iDirMode = CInt(.Cells(i, j).Value)
                                                '======================================================

                                            ElseIf .ColumnHeader.Cells(0, j - 1).Text = "埋め込みオプション" Then

                                                '======================================================
                                                '変数に値を代入
                                                '追設点化
                                                Gm(num.Geometry).iOperation = CInt(.Cells(i, j).Value)
                                                '======================================================
                                            Else

                                                ' For these types the remaining columns hold point
                                                ' IDs, which must be positive integers and go to p1,
                                                ' p2 or p3 according to the row-0 header; other
                                                ' headers are validated but not stored.
                                                Select Case Gm(num.Geometry).Type
                                                    Case "PPL", "PPLX", "PPLY", "PPLZ", "PMA", "PEM"
                                                        If Integer.TryParse(.Cells(i, j).Text, id) = False Then
                                                            SprTopLeftActive(SprObj, i, j)
                                                            SprGetSliceSolid = .ColumnHeader.Cells(0, j).Text & "には整数を入力して下さい。"
                                                            Exit Function
                                                        Else
                                                            If id <= 0 Then
                                                                SprTopLeftActive(SprObj, i, j)
                                                                SprGetSliceSolid = .ColumnHeader.Cells(0, j).Text & "には1以上を入力して下さい。"
                                                                Exit Function
                                                            Else
                                                                Std = .ColumnHeader.Cells(0, j).Text
                                                                Select Case Std
                                                                    Case "基点"
                                                                        Gm(num.Geometry).p1 = id
                                                                    Case "ポイント1/先端"
                                                                        Gm(num.Geometry).p2 = id
                                                                    Case "ポイント2"
                                                                        Gm(num.Geometry).p3 = id
                                                                End Select
                                                            End If
                                                        End If
                                                    ' For these types the remaining columns hold
                                                    ' coordinates as any number, including zero or
                                                    ' negative, with no range check.
                                                    Case "NPL", "NMA", "NEM"
                                                        '   数値チェック
                                                        If Double.TryParse(.Cells(i, j).Text, b) = False Then
                                                            SprTopLeftActive(SprObj, i, j)
                                                            SprGetSliceSolid = .ColumnHeader.Cells(0, j).Text & "には数値を入力して下さい。"
                                                            Exit Function
                                                        Else
                                                        End If
                                                        '   座標を確認して、それに応じて配列にセットする
                                                        Joi = .ColumnHeader.Cells(0, j).Text
                                                        ' The row-0 header picks the array: 基点 gives a,
                                                        ' ポイント1/先端 gives AA and ポイント2 gives AAA.
                                                        Select Case Joi
                                                            Case "基点"
                                                                PM2 = 1
                                                            Case "ポイント1/先端"
                                                                PM2 = 2
                                                            Case "ポイント2"
                                                                PM2 = 3
                                                        End Select
                                                        '   XYZか確認して、それに応じて配列にセットする
                                                        dr = .ColumnHeader.Cells(1, j).Text
                                                        ' The row-1 header picks the component: P1/X, P2/X
                                                        ' or P3/X give index 0, Y gives 1 and Z gives 2.
                                                        If dr = "P1/X" OrElse dr = "P2/X" OrElse dr = "P3/X" Then
                                                            PM1 = 0
                                                        ElseIf dr = "Y" Then
                                                            PM1 = 1
                                                        ElseIf dr = "Z" Then
                                                            PM1 = 2
                                                        End If
                                                        '   すべての座標要素を、Peek/Node座標を構成する
                                                        Select Case PM2  'どのピークorノード座標データか?
                                                            Case 1
                                                                a(PM1) = b
                                                            Case 2
                                                                AA(PM1) = b
                                                            Case 3
                                                                AAA(PM1) = b
                                                            Case Else
                                                        End Select
                                                    End Select
                                            End If
                                    End Select
                                Else
                                    ' For a blank cell, these four columns copy from an earlier
                                    ' record and the checks run in this order; the first row of a
                                    ' call has no earlier record, so a blank here is reported.
                                    If .ColumnHeader.Cells(0, j).Text = "削除" Then
                                        If Prev_flag = 0 Then  '複製元が存在なしの場合
                                            SprTopLeftActive(SprObj, i, j)
                                            SprGetSliceSolid = .ColumnHeader.Cells(0, j).Text & "は必ず入力して下さい。"
                                            Exit Function
                                        Else
                                            Gm(num.Geometry).DradL = Gm(Prev_flag).DradL
                                        End If
                                    ' Matched on the row-1 header and copied from the record
                                    ' Dir_flag points to, which only types 203 and 213 set.
                                    ElseIf .ColumnHeader.Cells(1, j).Text = "埋込方向" Then
                                        If Dir_flag = 0 Then  '複製元が存在なしの場合
                                            SprTopLeftActive(SprObj, i, j)
                                            SprGetSliceSolid = .ColumnHeader.Cells(0, j).Text & "の" & .ColumnHeader.Cells(1, j).Text & "を選択して下さい。"
                                            Exit Function
                                        Else
                                            Gm(num.Geometry).iDirMode = Gm(Dir_flag).iDirMode
                                        End If
                                    ' The message takes its first part from the header of the
                                    ' column to the left, the same pairing used when iOperation is
                                    ' read from a filled cell.
                                    ElseIf .ColumnHeader.Cells(1, j).Text = "カーブ選択" Then
                                        If Curv_flag = 0 Then  '複製元が存在なしの場合
                                            SprTopLeftActive(SprObj, i, j)
                                            SprGetSliceSolid = .ColumnHeader.Cells(0, j - 1).Text & "の" & .ColumnHeader.Cells(1, j).Text & "を選択して下さい。"
                                            Exit Function
                                        Else
                                            Gm(num.Geometry).iOperation = Gm(Curv_flag).iOperation
                                        End If
                                    ' Copied from the record Rota_flag points to, which only types
                                    ' 210, 211 and 213 set.
                                    ElseIf .ColumnHeader.Cells(0, j).Text = "座標系" Then
                                        If Rota_flag = 0 Then  '複製元が存在なしの場合
                                            SprTopLeftActive(SprObj, i, j)
                                            SprGetSliceSolid = .ColumnHeader.Cells(0, j).Text & "を選択して下さい。"
                                            Exit Function
                                        Else
                                            Gm(num.Geometry).iRota = Gm(Rota_flag).iRota
                                        End If
                                    Else
                                        If .ColumnHeader.Cells(0, j).Text <> "ID" AndAlso (.ColumnHeader.Cells(0, j).Text & Space(2)).substring(0, 2) = "ID" Then
                                            ' A blank column whose header starts with "ID" ends
                                            ' the column scan for this row without an error, so
                                            ' every column to its right is left unread. The plain
                                            ' "ID" header is excluded, so a blank main ID cell
                                            ' is reported as missing.
                                            Exit For
                                        Else
                                            SprTopLeftActive(SprObj, i, j)
                                            SprGetSliceSolid = .ColumnHeader.Cells(0, j).Text & "を入力して下さい。"
                                            Exit Function
                                        End If
                                    End If
                                End If
                            End If
                        Next j

                        ' Coordinates are stored only for these iType values: 210 and 211 keep all
                        ' three arrays, 213 keeps the first two as sVe1 and sVe2, and every other
                        ' type drops them.
                        Select Case Gm(num.Geometry).iType
                            Case 210, 211
                                Gm(num.Geometry).c1 = a
                                Gm(num.Geometry).sVe1 = AA
                                Gm(num.Geometry).sVe2 = AAA
                            Case 213
                                Gm(num.Geometry).sVe1 = a
                                Gm(num.Geometry).sVe2 = AA
                        End Select

                        ' Types 200, 201, 210 and 211 need at least one list ID in the row; with
                        ' none, the read stops with an error.
                        If Gm(num.Geometry).iType = 200 OrElse Gm(num.Geometry).iType = 201 OrElse Gm(num.Geometry).iType = 210 OrElse Gm(num.Geometry).iType = 211 Then
                            If nid = 0 Then
                                ' The cursor goes to the fixed column 16 rather than a column
                                ' found from the headers.
                                SprTopLeftActive(SprObj, i, 16)
                                SprGetSliceSolid = "ソリッドのIDをチェックして下さい。" & vbLf & "ソリッドIDは最低1つ入力して下さい。"
                                Exit Function
                            End If
                        End If

                        ' Only these types keep the list IDs; for them nId and lid are set
                        ' together from this row.
                        If Gm(num.Geometry).iType = 200 OrElse Gm(num.Geometry).iType = 201 OrElse Gm(num.Geometry).iType = 210 OrElse Gm(num.Geometry).iType = 211 Then
                            Gm(num.Geometry).nId = nid
                            Gm(num.Geometry).lid = lid
                        End If

                        ' Every row that passes validation becomes the source for a blank 削除 cell
                        ' in the following row.
                        Prev_flag = num.Geometry
                        ' Only these types can supply the coordinate system to later blank 座標系
                        ' cells; for example, if record 5 has type 213 and record 6 leaves 座標系
                        ' blank, record 6 copies iRota from record 5.
                        If Gm(num.Geometry).iType = 210 OrElse Gm(num.Geometry).iType = 211 OrElse Gm(num.Geometry).iType = 213 Then
                            Rota_flag = Prev_flag
                        End If

                        ' Types 203 and 213 become the source for both blank embedding-direction
                        ' and blank curve-selection cells in later rows.
                        If Gm(num.Geometry).iType = 203 OrElse Gm(num.Geometry).iType = 213 Then
                            Dir_flag = Prev_flag
                            Curv_flag = Prev_flag
                        End If

                    End If

                Next i

            End With
            ' An empty string is the success result; on any exception the Catch branch returns a
            ' message with the exception text and stack trace instead.
            SprGetSliceSolid = ""

        Catch ex As Exception
            '   エラー発生時
            SprGetSliceSolid = "｢ソリッド分割｣シートの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
