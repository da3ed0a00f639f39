' Reads the サーフェイスオートメッシュ sheet of a FarPoint Spread control row by row into the Sup array. Each
' focusable cell is checked, and the function returns a Japanese error message on the first bad
' cell, or an empty string when every row passes. A cell's meaning comes from the two column
' header rows: header row 0 picks the ID fields and TYPE, and header row 1 picks the mesh
' settings. num.SurfAutoMesh numbers the rows read and indexes Sup, while InIdx maps each ID back
' to its row so duplicates are caught. Before returning an error, the offending row and column are
' passed to SprTopLeftActive.
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports FarPoint.Win.Spread.CellType
Imports System.Drawing.Printing

Partial Module MdSprGet
#Region "サーフェイスオートメッシュシートの内容を読込む"
    '''=========================================================================
    ''' <summary>サーフェイスオートメッシュシートの内容を読込む</summary>
    ''' <returns>エラーメッセージ（エラー無しの場合は空文字を返す）</returns>
    '''=========================================================================
    Public Function SprGetSurfaceAutoMesh(ByVal SprObj As Object) As String

        ' Any exception thrown while reading, including a failed late-bound conversion of a cell
        ' Value into a Sup field, goes to the Catch below and becomes an error message instead of
        ' propagating.
        Try
            ' strT and strE keep the last non-empty text seen in header rows 0 and 1. They are
            ' cleared per row but not per column, so a column whose header cell is blank inherits
            ' the header of the nearest column to its left that has one, as with a header spanning
            ' several columns.
            Dim strT As String = ""
            Dim strE As String = ""

            ' intData and dblData are shared across the checks in one column: TryParse fills them
            ' in the validation steps, and the later Select Case blocks read them, so the parse
            ' must come before the range check.
            Dim intData As Integer
            Dim dblData As Double
            ' Holds the Sup index of the previously read row, or 0 while the first row is being
            ' read; blank 最後のID and IDの増分 cells copy that row's values.
            Dim intFOldID As Integer

            '-------------------------------------------------------------------
            'シートのアクティブ化
            '-------------------------------------------------------------------
            SprObj.ActiveSheetIndex = GetSheetIndex(SprObj, "サーフェイスオートメッシュ")
            ' SprObj is typed Object, so this and every sheet or cell access below is late-bound
            ' and only checked at run time.
            Dim SpSheet = SprObj.ActiveSheet

            intFOldID = 0

            ' Reading stops at the first blank row, so rows below a blank gap are never read.
            For r As Integer = 0 To SpSheet.RowCount - 1

                Dim bDataWrite As Boolean = False

                strT = ""
                strE = ""

                ' Column 0 is left out of the blank test, so a row with text only in column 0
                ' counts as blank and ends the reading.
                For c As Integer = 1 To SpSheet.ColumnCount - 1
                    If SpSheet.Cells(r, c).Text.Trim.Length <> 0 Then
                        bDataWrite = True
                        Exit For
                    End If
                Next

                If bDataWrite = False Then Exit For

                ' The counter is incremented before any cell is checked, making Sup 1-based: the
                ' first row read is stored in Sup(1) if the counter was 0 on entry. The counter is
                ' not reset here, and it stays incremented even when this row returns an error.
                num.SurfAutoMesh += 1

                For c As Integer = 0 To SpSheet.ColumnCount - 1
                    ' Cells whose CanFocus is False are skipped entirely, including the
                    ' required-input checks below.
                    If SpSheet.cells(r, c).CanFocus = True Then

                        ' Line feeds are stripped so that header text wrapped over several lines
                        ' still matches the Case labels.
                        If SpSheet.ColumnHeader.Cells(0, c).Text.length <> 0 Then
                            strT = Replace(SpSheet.ColumnHeader.Cells(0, c).Text, ChrW(10), "")
                        End If
                        If SpSheet.ColumnHeader.Cells(1, c).Text.length <> 0 Then
                            strE = Replace(SpSheet.ColumnHeader.Cells(1, c).Text, ChrW(10), "")
                        End If

                        ' The ID cell is required in every row, whatever the other cells hold.
                        If strT = "ID" Then
                            If SpSheet.Cells(r, c).Text.Length = 0 Then
                                SprTopLeftActive(SprObj, r, c)
                                Return SpSheet.ColumnHeader.Cells(0, c).Text & "は必ず入力して下さい。"
                            End If
                        End If

                        ' Non-empty cells are parsed, range-checked and stored. Empty cells go to
                        ' the Else branch, which decides whether the blank is allowed.
                        If SpSheet.Cells(r, c).Text.Length <> 0 Then
                            If strT = "ID" OrElse
                               strT = "最初のID" OrElse
                               strT = "最後のID" OrElse
                               strT = "IDの増分" Then
                                ' The four ID columns must be whole numbers; for example "12.5" or
                                ' "abc" fails TryParse and is rejected here, before any range
                                ' check.
                                If Integer.TryParse(SpSheet.Cells(r, c).Text, intData) = False Then
                                    SprTopLeftActive(SprObj, r, c)
                                    Return "" & strT & "には整数を入力して下さい。"
                                End If
                            End If

                            Select Case strT
                                Case "TYPE"
                                    Sup(num.SurfAutoMesh).Type = SpSheet.Cells(r, c).Text
                                    ' TYPE keeps both the displayed text and the cell's underlying
                                    ' Value.
                                    Sup(num.SurfAutoMesh).iType = SpSheet.Cells(r, c).Value

                                Case "ID"
                                    ' ID must lie in 1..MAX_INDEX, because it is also used as an
                                    ' index into InIdx.
                                    If intData < 1 Then
                                        SprTopLeftActive(SprObj, r, c)
                                        Return "" & strT & "には1以上を入力して下さい。"
                                    End If
                                    If intData > MAX_INDEX Then
                                        SprTopLeftActive(SprObj, r, c)
                                        Return "IDが最大値を超えています。IDの最大値は" & MAX_INDEX & "です。"
                                    End If
                                    ' A non-zero InIdx(intData).Sup means an earlier row already
                                    ' claimed this ID; otherwise the current row number is
                                    ' recorded so later rows see it as taken.
                                    If InIdx(intData).Sup <> 0 Then
                                        SprTopLeftActive(SprObj, r, c)
                                        Return "IDが他のサーフェイスオートメッシュIDと重複しています。同じIDは使用しないで下さい。"
                                    End If
                                    Sup(num.SurfAutoMesh).id = intData
                                    InIdx(intData).Sup = num.SurfAutoMesh

                                Case "最初のID"
                                    ' 0 is accepted for 最初のID. With idf = 0, the 最後のID and IDの増分
                                    ' columns below are ignored and are not required.
                                    If intData < 0 Then
                                        SprTopLeftActive(SprObj, r, c)
                                        Return "" & strT & "には0以上を入力して下さい。"
                                    End If
                                    Sup(num.SurfAutoMesh).idf = intData

                                Case "最後のID"
                                    ' This relies on the 最初のID column being left of this one, so
                                    ' idf is already set for the current row when this cell is
                                    ' read.
                                    If Sup(num.SurfAutoMesh).idf = 0 Then Exit Select

                                    ' Example: with idf = 10, an entry of 5 is rejected with
                                    ' "10以上", while 10 or more is stored.
                                    If intData < Sup(num.SurfAutoMesh).idf Then
                                        SprTopLeftActive(SprObj, r, c)
                                        Return "" & strT & "には" & Sup(num.SurfAutoMesh).idf & "以上を入力して下さい。"
                                    End If
                                    Sup(num.SurfAutoMesh).idl = intData

                                Case "IDの増分"
                                    If Sup(num.SurfAutoMesh).idf = 0 Then Exit Select

                                    ' The increment must be at least 1.
                                    If intData < 1 Then
                                        SprTopLeftActive(SprObj, r, c)
                                        Return "" & strT & "には1以上を入力して下さい。"
                                    End If
                                    Sup(num.SurfAutoMesh).inc = intData
                                Case "要素タイプ"
                                    Sup(num.SurfAutoMesh).ElemShape = SpSheet.Cells(r, c).Value

                                Case "メッシャー"
                                    Sup(num.SurfAutoMesh).Mesher = SpSheet.Cells(r, c).Value
                            End Select

                            ' The setting columns are validated for number format by header row 1,
                            ' separately from the header row 0 Select above. The parsed value
                            ' lands in intData or dblData for the assignments that follow.
                            Select Case strE
                                Case "最大繰り返し数", "最小分割数", "最低ノード数"
                                    If Integer.TryParse(SpSheet.Cells(r, c).Text, intData) = False Then
                                        SprTopLeftActive(SprObj, r, c)
                                        Return "" & strE & "には整数を入力して下さい。"
                                    End If

                                Case "ねじれ角", "エッジノード接続許容値", "許容値誤差", "距離", "最大角度ズレ", "最小コーナー角", "角度ズレ", "アスペクト比"
                                    If Double.TryParse(SpSheet.Cells(r, c).Text, dblData) = False Then
                                        SprTopLeftActive(SprObj, r, c)
                                        Return "" & strE & "には実数を入力して下さい。"
                                    End If
                            End Select

                            ' Settings not range-checked take the cell's Value as-is; the others
                            ' are stored only after passing their range test.
                            Select Case strE
                                Case "ジオメトリ上に移動"
                                    Sup(num.SurfAutoMesh).MidsideGeom = SpSheet.Cells(r, c).Value

                                Case "ねじれ角"
                                    ' The angle must lie in 0 through 90 inclusive.
                                    If dblData < 0 Or dblData > 90 Then
                                        SprTopLeftActive(SprObj, r, c)
                                        Return "" & strE & "には0.0～90.0を入力して下さい。"
                                    End If
                                    Sup(num.SurfAutoMesh).MidsideAngle = dblData

                                Case "エッジノード接続許容値"
                                    If dblData < 0 Then
                                        SprTopLeftActive(SprObj, r, c)
                                        Return "" & strE & "には0.0以上を入力して下さい。"
                                    End If
                                    Sup(num.SurfAutoMesh).ConnectEdgeNodeTol = dblData

                                Case "スムージング"
                                    Sup(num.SurfAutoMesh).SmoothLaplacian = SpSheet.Cells(r, c).Value

                                Case "最大繰り返し数"
                                    ' The repeat count must lie in 0 through 1000 inclusive.
                                    If intData < 0 Or intData > 1000 Then
                                        SprTopLeftActive(SprObj, r, c)
                                        Return "" & strE & "には0～1000入力して下さい。"
                                    End If
                                    Sup(num.SurfAutoMesh).SmoothIter = intData

                                Case "許容値誤差"
                                    If dblData < 0 Then
                                        SprTopLeftActive(SprObj, r, c)
                                        Return "" & strE & "には0.0以上を入力して下さい。"
                                    End If
                                    Sup(num.SurfAutoMesh).SmoothTolerance = dblData

                                Case "位置"
                                    Sup(num.SurfAutoMesh).OffsetFrom = SpSheet.Cells(r, c).Value

                                Case "距離"
                                    If dblData < 0 Then
                                        SprTopLeftActive(SprObj, r, c)
                                        Return "" & strE & "には0.0以上を入力して下さい。"
                                    End If
                                    Sup(num.SurfAutoMesh).Offset = dblData

                                Case "オプション"
                                    Sup(num.SurfAutoMesh).MapPedLevel = SpSheet.Cells(r, c).Value

                                Case "最大角度ズレ"
                                    ' The deviation must lie in 0 through 360 inclusive.
                                    If dblData < 0 Or dblData > 360 Then
                                        SprTopLeftActive(SprObj, r, c)
                                        Return "" & strE & "には0.0～360.0を入力して下さい。"
                                    End If
                                    Sup(num.SurfAutoMesh).MapAngleDeviation = dblData

                                Case "最小コーナー角"
                                    ' The corner angle must lie in 0 through 180 inclusive.
                                    If dblData < 0 Or dblData > 180 Then
                                        SprTopLeftActive(SprObj, r, c)
                                        Return "" & strE & "には0.0～180.0を入力して下さい。"
                                    End If
                                    Sup(num.SurfAutoMesh).MapMinCornerAngle = dblData

                                Case "対辺メッシュサイズ"
                                    Sup(num.SurfAutoMesh).MapEqualOnly = SpSheet.Cells(r, c).Value
                                Case "マップ再分割"
                                    Sup(num.SurfAutoMesh).MapSubdivisions = SpSheet.Cells(r, c).Value
                                Case "四角形マップスプリット"
                                    Sup(num.SurfAutoMesh).MapSplitQuads = SpSheet.Cells(r, c).Value
                                Case "メッシュパターン切替-交互"
                                    Sup(num.SurfAutoMesh).MapAltTri = SpSheet.Cells(r, c).Value
                                Case "メッシュパターン切替-直行"
                                    Sup(num.SurfAutoMesh).MapRightBias = SpSheet.Cells(r, c).Value
                                Case "メッシュクリーンアップ"
                                    Sup(num.SurfAutoMesh).PostMeshCleanup = SpSheet.Cells(r, c).Value
                                Case "メッシュ層"
                                    Sup(num.SurfAutoMesh).QuadMeshLayers = SpSheet.Cells(r, c).Value
                                Case "角度ズレ"
                                    If dblData < 0 Then
                                        SprTopLeftActive(SprObj, r, c)
                                        Return "" & strE & "には0.0以上を入力して下さい。"
                                    End If
                                    Sup(num.SurfAutoMesh).QuadCutAngle = dblData

                                Case "最小分割数"
                                    ' The count must lie in 1 through 165535 inclusive.
                                    If intData < 1 Or intData > 165535 Then
                                        SprTopLeftActive(SprObj, r, c)
                                        Return "" & strE & "には1～165535を入力して下さい。"
                                    End If
                                    Sup(num.SurfAutoMesh).MinBetween = intData

                                Case "アスペクト比"
                                    ' Values from 1 through 100 inclusive are accepted; for
                                    ' example 0.5 or 150 returns the error.
                                    If dblData < 1 Or dblData > 100 Then
                                        SprTopLeftActive(SprObj, r, c)
                                        Return "" & strE & "には0.0～100.0を入力して下さい。"
                                    End If
                                    Sup(num.SurfAutoMesh).MaxAspect = dblData

                                Case "最低ノード数"
                                    ' The node count must lie in 1 through 999999999 inclusive.
                                    If intData < 1 Or intData > 999999999 Then
                                        SprTopLeftActive(SprObj, r, c)
                                        Return "" & strE & "には1～999999999を入力して下さい。"
                                    End If
                                    Sup(num.SurfAutoMesh).QuickCutNodes = intData
                            End Select
                        Else
                            ' Blank cell in the first row, where there is no earlier row to copy
                            ' from. 最初のID is then mandatory, and 最後のID and IDの増分 are mandatory
                            ' only when idf is non-zero.
                            If intFOldID = 0 Then
                                If strT <> "最初のID" Then
                                    If strT = "最後のID" OrElse
                                       strT = "IDの増分" Then
                                        If Sup(num.SurfAutoMesh).idf <> 0 Then
                                            SprTopLeftActive(SprObj, r, c)
                                            Return "最初の" & strT & "は必ず入力して下さい。"
                                        End If
                                    End If
                                Else
                                    SprTopLeftActive(SprObj, r, c)
                                    Return "最初の" & strT & "は必ず入力して下さい。"
                                End If
                            End If

                            ' A blank TYPE cell is let through with nothing stored. A blank 最初のID
                            ' is an error in every row.
                            If strT <> "TYPE" Then
                                If strT <> "最初のID" Then
                                    ' A blank 最後のID or IDの増分 copies the value from the previous
                                    ' row when the current idf is non-zero. Continue For then
                                    ' moves on without an error, so later rows may leave these
                                    ' cells blank.
                                    If strT = "最後のID" Then
                                        If Sup(num.SurfAutoMesh).idf <> 0 AndAlso
                                                intFOldID <> 0 Then
                                            Sup(num.SurfAutoMesh).idl = Sup(intFOldID).idl
                                        End If
                                        Continue For
                                    ElseIf strT = "IDの増分" Then
                                        If Sup(num.SurfAutoMesh).idf <> 0 AndAlso
                                            intFOldID <> 0 Then
                                            Sup(num.SurfAutoMesh).inc = Sup(intFOldID).inc
                                        End If
                                        Continue For
                                    End If
                                Else
                                    SprTopLeftActive(SprObj, r, c)
                                    Return "" & strT & "は必ず入力して下さい。"
                                End If

                                ' Any other focusable cell left blank is required, and the message
                                ' names both header levels when header row 1 has text for the
                                ' column.
                                SprTopLeftActive(SprObj, r, c)
                                If strE.Length = 0 Then
                                    Return "" & strT & "は必ず入力して下さい。"
                                Else
                                    Return "" & strT & "の" & strE & "は必ず入力して下さい。"
                                End If
                            End If
                        End If
                    End If
                Next

                ' Remembers this row's Sup index so the next row can copy 最後のID and IDの増分 from it.
                intFOldID = num.SurfAutoMesh

            Next

            SpSheet = Nothing
            ' SprObj is passed ByVal, so this clears only the local reference, not the caller's
            ' variable.
            SprObj = Nothing
            ' An empty string tells the caller that every row was read without error.
            Return ""

        Catch ex As Exception
            ' The message includes the exception text and its stack trace, separated by line
            ' feeds, after a fixed description naming this sheet.
            Return "" &
                    "｢サーフェイスオートメッシュ｣シートの読込み中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf &
                    ex.StackTrace
        End Try

    End Function
#End Region

End Module
