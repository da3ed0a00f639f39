' Reads the solid mesh size sheet of a spread row by row into the Som array, checking each cell,
' and returns an error message, or an empty string when every row passes. Rows are read from the
' top until the first row whose cells from column 1 onward are all blank, and num.SolidMeshSize is
' incremented before each row is stored, so each row fills the next slot. Columns are recognised
' by their header text: integer and real columns are parsed in one Select, then range-checked and
' stored in a second Select, and each ID is registered in InIdx so that repeated IDs are caught.
' Blank cells in the first row are mostly errors, while blank cells in later rows copy the value
' of the previous row. On any failure, SprTopLeftActive is called with the offending cell and
' control jumps to the exit label, so the message is what gets returned.
Partial Module MdSprGet
    ''スプレッド関連データの退避(スプレッド->主要配列)
    ''================================================================================
    '''	<summary>
    '''	スプレッドデータソリッドメッシュサイズの退避
    '''	</summary>
    '''	<param name="SprObj">(INP)OPEN_BOOK関数によって得られたSPREAD</param>
    '''	<returns>エラーMSG</returns>
    Function SprGetSolidMeshSize(ByVal SprObj As Object) As String
        Dim i As Integer
        Dim j As Integer
        ' Holds the integer from the last successful Integer.TryParse in the first Select, and the
        ' second Select reads it back. This is only valid because every integer column named in
        ' the second Select is also parsed in the first.
        Dim rtn As Integer
        Dim flg As Boolean
        ' Slot index of the previous row in Som. It is 0 only while the first row is being read,
        ' which is how first-row rules are told apart from the copy-from-previous-row rule.
        Dim htab As Integer
        Dim chkstr As String
        ' Holds the real value parsed in the first Select. It is consumed by the range checks of
        ' the real-valued columns in the second Select.
        Dim chkval As Double
        ' The result message. It is assigned before every jump to the exit label, and cleared only
        ' when all rows have been read.
        Dim ans As String

        Try
            htab = 0
            With SprObj
                ' Switches the active sheet by name. All later reads go through ActiveSheet, so
                ' this must happen before the row loop.
                .ActiveSheetIndex = GetSheetIndex(SprObj, "ソリッドメッシュサイズ")
                With .ActiveSheet
                    ' Rows are read from row 0 with no header row skipped inside the sheet; header
                    ' names come from ColumnHeader instead.
                    For i = 0 To .RowCount - 1
                        flg = False
                        ' Column 0 is never examined, so a row whose only text is in column 0
                        ' counts as blank and ends the read.
                        For j = 1 To .ColumnCount - 1
                            With .Cells(i, j)
                                If .Text.Trim.Length <> 0 Then
                                    flg = True
                                    Exit For
                                End If
                            End With
                        Next j
                        ' The first blank row ends the sheet. Rows below it are ignored even if
                        ' they contain data.
                        If Not flg Then
                            Exit For
                        End If
                        ' The count is raised before any cell is read, so every
                        ' Som(num.SolidMeshSize) below refers to the current row's slot. If an
                        ' error follows, the count and the slot stay partly filled.
                        num.SolidMeshSize += 1
                        For j = 1 To .ColumnCount - 1
                            ' Cells that cannot take focus are skipped entirely: they are neither
                            ' checked, stored nor inherited.
                            If .cells(i, j).CanFocus Then
                                ' Headers may be split over lines, so line feeds are removed
                                ' before the header is compared with the column names below.
                                chkstr = Replace(.ColumnHeader.Cells(0, j).Text, vbLf, "")
                                ' ID is required on every row, not just the first. A blank ID is
                                ' reported here, before the blank-cell handling further down is
                                ' reached.
                                If chkstr = "ID" Then
                                    If .Cells(i, j).Text.Length = 0 Then
                                        Call SprTopLeftActive(SprObj, i, j)
                                        ans = .ColumnHeader.Cells(0, j).Text & "は必ず入力して下さい。"
                                        GoTo Exit_SprGetSolidMeshSize
                                    End If
                                End If
                                ' Non-blank cells are parsed, checked and stored; blank cells go
                                ' to the Else branch further down.
                                If .Cells(i, j).Text.Length <> 0 Then
                                    Select Case chkstr
                                        ' Integer columns. Text such as "1.5" or "abc" fails
                                        ' TryParse and stops the read with a message that names
                                        ' the column.
                                        Case "ID", "最初のID", "最後のID", "IDの増分", "最小エレメント", "フィーチャの最大エレメント"
                                            If Integer.TryParse(.Cells(i, j).Text, rtn) = False Then
                                                Call SprTopLeftActive(SprObj, i, j)
                                                ans = chkstr & "には整数を入力して下さい。"
                                                GoTo Exit_SprGetSolidMeshSize
                                            End If
                                        ' Real-valued columns. For these, chkval carries the
                                        ' parsed number into the second Select.
                                        Case "エレメントサイズ", "最大角度", "フィーチャの基準大きさ", "頂点アスペクト比", "成長ファクタ", "曲率改善比"
                                            If Double.TryParse(.Cells(i, j).Text, chkval) = False Then
                                                Call SprTopLeftActive(SprObj, i, j)
                                                ans = chkstr & "には実数を入力して下さい。"
                                                GoTo Exit_SprGetSolidMeshSize
                                            End If
                                    End Select
                                    ' Range checks and storage. Columns are visited left to right,
                                    ' so a check that reads idf from the slot sees 最初のID only if
                                    ' that column lies to the left.
                                    Select Case chkstr
                                        Case "TYPE"
                                            Som(num.SolidMeshSize).Type = .Cells(i, j).Text
                                            ' The same cell is stored twice: its display text in
                                            ' Type and its Value in iType.
                                            Som(num.SolidMeshSize).iType = .Cells(i, j).Value
                                        Case "ID"
                                            ' IDs must lie between 1 and MAX_INDEX, because the ID
                                            ' is used directly as an index into InIdx.
                                            If rtn < 1 Then
                                                Call SprTopLeftActive(SprObj, i, j)
                                                ans = chkstr & "には1以上を入力して下さい。"
                                                GoTo Exit_SprGetSolidMeshSize
                                            End If
                                            If rtn > MAX_INDEX Then
                                                Call SprTopLeftActive(SprObj, i, j)
                                                ans = "IDが最大値を超えています。IDの最大値は" & MAX_INDEX & "です。"
                                                GoTo Exit_SprGetSolidMeshSize
                                            End If
                                            ' A nonzero InIdx entry means another row already took
                                            ' this ID. This relies on InIdx holding zero for
                                            ' unused IDs when the read starts.
                                            If InIdx(rtn).Som <> 0 Then
                                                Call SprTopLeftActive(SprObj, i, j)
                                                ans = "IDが他のソリッドメッシサイズIDと重複しています。同じIDは使用しないで下さい。"
                                                GoTo Exit_SprGetSolidMeshSize
                                            End If
                                            Som(num.SolidMeshSize).id = rtn
                                            ' Records which Som slot owns this ID, so a later row
                                            ' with the same ID fails the check above.
                                            InIdx(rtn).Som = num.SolidMeshSize
                                        Case "最初のID"
                                            ' A value of 0 is allowed here. An idf of 0 turns off
                                            ' the 最後のID and IDの増分 handling for this row.
                                            If rtn < 0 Then
                                                Call SprTopLeftActive(SprObj, i, j)
                                                ans = chkstr & "には0以上を入力して下さい。"
                                                GoTo Exit_SprGetSolidMeshSize
                                            End If
                                            Som(num.SolidMeshSize).idf = rtn
                                        Case "最後のID"
                                            ' With idf nonzero, 最後のID must be at least idf. For
                                            ' example, with idf 10, a value of 5 is rejected and a
                                            ' value of 10 is accepted.
                                            If Not Som(num.SolidMeshSize).idf = 0 Then
                                                If rtn < Som(num.SolidMeshSize).idf Then
                                                    Call SprTopLeftActive(SprObj, i, j)
                                                    ans = chkstr & "には" & Som(num.SolidMeshSize).idf & "以上を入力して下さい。"
                                                    GoTo Exit_SprGetSolidMeshSize
                                                End If
                                                Som(num.SolidMeshSize).idl = rtn
                                            End If
                                        Case "IDの増分"
                                            ' The increment is only checked and stored when 最初のID
                                            ' is nonzero. When idf is 0, any integer here is
                                            ' ignored.
                                            If Not Som(num.SolidMeshSize).idf = 0 Then
                                                If rtn < 1 Then
                                                    Call SprTopLeftActive(SprObj, i, j)
                                                    ans = chkstr & "には1以上を入力して下さい。"
                                                    GoTo Exit_SprGetSolidMeshSize
                                                End If
                                                Som(num.SolidMeshSize).inc = rtn
                                            End If
                                        Case "要素タイプ"
                                            ' The stored value for this column comes from the
                                            ' cell's Value rather than its Text; the same holds
                                            ' for the other non-parsed columns below.
                                            Som(num.SolidMeshSize).hexmesh = .Cells(i, j).Value
                                        Case "エレメントサイズ"
                                            ' Real-valued columns accept zero and reject only
                                            ' negative numbers.
                                            If chkval < 0.0 Then
                                                Call SprTopLeftActive(SprObj, i, j)
                                                ans = chkstr & "には0.0以上を入力して下さい。"
                                                GoTo Exit_SprGetSolidMeshSize
                                            End If
                                            Som(num.SolidMeshSize).meshsize = chkval
                                        Case "設定方法"
                                            Som(num.SolidMeshSize).replaceall = .Cells(i, j).Value
                                        Case "最小エレメント"
                                            If rtn < 0 Then
                                                Call SprTopLeftActive(SprObj, i, j)
                                                ans = chkstr & "には0以上を入力して下さい。"
                                                GoTo Exit_SprGetSolidMeshSize
                                            End If
                                            Som(num.SolidMeshSize).minedge = rtn
                                        Case "最大角度"
                                            If chkval < 0.0 Then
                                                Call SprTopLeftActive(SprObj, i, j)
                                                ans = chkstr & "には0.0以上を入力して下さい。"
                                                GoTo Exit_SprGetSolidMeshSize
                                            End If
                                            Som(num.SolidMeshSize).maxangle = chkval
                                        Case "フィーチャの最大エレメント"
                                            If rtn < 0 Then
                                                Call SprTopLeftActive(SprObj, i, j)
                                                ans = chkstr & "には0以上を入力して下さい。"
                                                GoTo Exit_SprGetSolidMeshSize
                                            End If
                                            Som(num.SolidMeshSize).maxonsmall = rtn
                                        Case "フィーチャの基準大きさ"
                                            If chkval < 0.0 Then
                                                Call SprTopLeftActive(SprObj, i, j)
                                                ans = chkstr & "には0.0以上を入力して下さい。"
                                                GoTo Exit_SprGetSolidMeshSize
                                            End If
                                            Som(num.SolidMeshSize).smallsize = chkval
                                        Case "頂点アスペクト比"
                                            If chkval < 0.0 Then
                                                Call SprTopLeftActive(SprObj, i, j)
                                                ans = chkstr & "には0.0以上を入力して下さい。"
                                                GoTo Exit_SprGetSolidMeshSize
                                            End If
                                            Som(num.SolidMeshSize).vertexaspect = chkval
                                        Case "メッシュサイズリファイン"
                                            Som(num.SolidMeshSize).mappedrefinement = .Cells(i, j).Value
                                        Case "成長ファクタ"
                                            If chkval < 0.0 Then
                                                Call SprTopLeftActive(SprObj, i, j)
                                                ans = chkstr & "には0.0以上を入力して下さい。"
                                                GoTo Exit_SprGetSolidMeshSize
                                            End If
                                            Som(num.SolidMeshSize).growthfactor = chkval
                                        Case "曲率改善比"
                                            If chkval < 0.0 Then
                                                Call SprTopLeftActive(SprObj, i, j)
                                                ans = chkstr & "には0.0以上を入力して下さい。"
                                                GoTo Exit_SprGetSolidMeshSize
                                            End If
                                            Som(num.SolidMeshSize).refineratio = chkval
                                        Case "表面メッシュの改善"
                                            Som(num.SolidMeshSize).refinesurf = .Cells(i, j).Value
                                        Case "隣接サーフェス間のリンク"
                                            Som(num.SolidMeshSize).matchadjacent = .Cells(i, j).Value
                                        Case "カラー調整"
                                            Som(num.SolidMeshSize).adjustcolor = .Cells(i, j).Value
                                    End Select
                                Else
                                    ' Blank cells in the first row: there is no earlier row to
                                    ' copy from, so most columns must be filled in.
                                    If htab = 0 Then
                                        Select Case chkstr
                                            Case "最初のID", "要素タイプ", "エレメントサイズ", "設定方法", "最小エレメント", "最大角度", "フィーチャの最大エレメント", "フィーチャの基準大きさ", "頂点アスペクト比", "メッシュサイズリファイン", "成長ファクタ", "曲率改善比", "表面メッシュの改善", "隣接サーフェス間のリンク", "カラー調整"
                                                Call SprTopLeftActive(SprObj, i, j)
                                                ans = "最初の" & chkstr & "は必ず入力して下さい。"
                                                GoTo Exit_SprGetSolidMeshSize
                                            ' On the first row, 最後のID and IDの増分 are required only
                                            ' when 最初のID is nonzero.
                                            Case "最後のID", "IDの増分"
                                                If Not Som(num.SolidMeshSize).idf = 0 Then
                                                    Call SprTopLeftActive(SprObj, i, j)
                                                    ans = "最初の" & chkstr & "は必ず入力して下さい。"
                                                    GoTo Exit_SprGetSolidMeshSize
                                                End If
                                        End Select
                                    End If
                                    ' Blank cells in later rows copy the previous row's slot
                                    ' Som(htab). For example, if row 1 has エレメントサイズ 5.0 and row 2
                                    ' leaves it blank, row 2 stores 5.0.
                                    Select Case chkstr
                                        ' Unlike the other columns, 最初のID is never inherited: a
                                        ' blank cell is an error on every row.
                                        Case "最初のID"
                                            Call SprTopLeftActive(SprObj, i, j)
                                            ans = chkstr & "は必ず入力して下さい。"
                                            GoTo Exit_SprGetSolidMeshSize
                                        Case "最後のID"
                                            If Not Som(num.SolidMeshSize).idf = 0 Then
                                                ' The inherited last ID is checked against this
                                                ' row's own idf. For example, a previous idl of 100
                                                ' with a current idf of 120 is rejected, and the
                                                ' message asks for 120 or more.
                                                If Som(htab).idl < Som(num.SolidMeshSize).idf Then
                                                    Call SprTopLeftActive(SprObj, i, j)
                                                    ans = chkstr & "には" & Som(num.SolidMeshSize).idf & "以上を入力して下さい。"
                                                    GoTo Exit_SprGetSolidMeshSize
                                                End If
                                                Som(num.SolidMeshSize).idl = Som(htab).idl
                                            End If
                                        Case "IDの増分"
                                            If Not Som(num.SolidMeshSize).idf = 0 Then
                                                ' The inherited increment is checked again, because
                                                ' the previous row may have had idf 0, leaving its
                                                ' inc unchecked.
                                                If Som(htab).inc < 1 Then
                                                    Call SprTopLeftActive(SprObj, i, j)
                                                    ans = chkstr & "には1以上を入力して下さい。"
                                                    GoTo Exit_SprGetSolidMeshSize
                                                End If
                                                Som(num.SolidMeshSize).inc = Som(htab).inc
                                            End If
                                        ' The remaining columns are copied as stored, with no
                                        ' range check; the previous row's values were already
                                        ' checked when that row was read.
                                        Case "要素タイプ"
                                            Som(num.SolidMeshSize).hexmesh = Som(htab).hexmesh
                                        Case "エレメントサイズ"
                                            Som(num.SolidMeshSize).meshsize = Som(htab).meshsize
                                        Case "設定方法"
                                            Som(num.SolidMeshSize).replaceall = Som(htab).replaceall
                                        Case "最小エレメント"
                                            Som(num.SolidMeshSize).minedge = Som(htab).minedge
                                        Case "最大角度"
                                            Som(num.SolidMeshSize).maxangle = Som(htab).maxangle
                                        Case "フィーチャの最大エレメント"
                                            Som(num.SolidMeshSize).maxonsmall = Som(htab).maxonsmall
                                        Case "フィーチャの基準大きさ"
                                            Som(num.SolidMeshSize).smallsize = Som(htab).smallsize
                                        Case "頂点アスペクト比"
                                            Som(num.SolidMeshSize).vertexaspect = Som(htab).vertexaspect
                                        Case "メッシュサイズリファイン"
                                            Som(num.SolidMeshSize).mappedrefinement = Som(htab).mappedrefinement
                                        Case "成長ファクタ"
                                            Som(num.SolidMeshSize).growthfactor = Som(htab).growthfactor
                                        Case "曲率改善比"
                                            Som(num.SolidMeshSize).refineratio = Som(htab).refineratio
                                        Case "表面メッシュの改善"
                                            Som(num.SolidMeshSize).refinesurf = Som(htab).refinesurf
                                        Case "隣接サーフェス間のリンク"
                                            Som(num.SolidMeshSize).matchadjacent = Som(htab).matchadjacent
                                        Case "カラー調整"
                                            Som(num.SolidMeshSize).adjustcolor = Som(htab).adjustcolor
                                    End Select
                                End If
                            End If
                        Next j
                        ' Marks the row just finished as the source for blank cells in the next
                        ' row, and ends first-row handling after row one.
                        htab = num.SolidMeshSize
                    Next i
                End With
            End With
            ' Reached only when every row passed. Each error path jumps past this line, so its
            ' message is kept.
            ans = ""
' The label sits inside the Try, just before Catch, so a jump here leaves the Try normally and
' goes straight to the Return.
Exit_SprGetSolidMeshSize:
        Catch Ex As Exception
            ' Any exception is turned into a message naming the sheet, with the exception text and
            ' stack trace on separate lines. The slots filled before the exception are left as
            ' they were.
            ans = "｢" & "ソリッドメッシュサイズ｣" & "シートの読込み中に予期しないエラーが発生しました。" & vbLf _
            & Ex.Message & vbLf _
            & Ex.StackTrace
        End Try
        ' An empty string means success; any other text is an error message to show the user.
        Return ans
    End Function
End Module
