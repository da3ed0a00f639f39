' Reads the solid property sheet into the So array, one entry for each row, until the first blank
' row. Each entry advances the shared counter num.Solid. Each PID is recorded in InIdx so that a
' PID already taken by a plate, beam or solid property is rejected. MIDs are checked against the
' Ma entries counted by num.Material, so materials must already be loaded. Blank cells after the
' first entry take the previous entry's value. A failed check passes the offending cell to
' SprTopLeftActive and returns a message, and an empty string means success.
Partial Module MdSprGet
    ''' <summary>
    ''' ｢ソリッドプロパティ｣シートから要素定義データを取得する
    ''' </summary>
    ''' <param name="SprObj">
    ''' シートオブジェクト
    ''' </param>
    ''' <returns>
    ''' エラーメッセージ
    ''' </returns>
    Public Function SprGetPSolid(ByVal SprObj As Object) As String
        '**********************************************************************
        '*  機能  ：｢ソリッドプロパティ｣シートから要素定義データを取得する
        '*  引数  ：SprObj  I       FPSpreadオブジェクト
        '*  戻値  ：エラーメッセージ
        '**********************************************************************
        Dim i, x, j As Integer, iPid As Integer
        Try
            Dim objSpr As Object = SprObj
            ' The sheet index is switched only when Main.Dimension is 3; otherwise whichever sheet
            ' is already active is read.
            If Main.Dimension = 3 Then
                '前回のシートインデックスを取得する
                objSpr.ActiveSheetIndex = GetSheetIndex(SprObj, "ソリッドプロパティ")
            End If
            With objSpr.ActiveSheet
                ' Rows are read in order. Reading stops at the first row whose non-title cells are
                ' all blank, so later rows are ignored.
                For i = 0 To .RowCount - 1
                    Dim endbreak As Boolean = False
                    For x = 1 To .ColumnCount - 1
                        ' Column 0 is never examined and the title column is skipped, so a row
                        ' holding only a title counts as blank and ends the reading.
                        If .ColumnHeader.Cells(0, x).Text <> "タイトル" Then
                            If .Cells(i, x).Text.Trim.Length <> 0 Then
                                endbreak = True
                                Exit For
                            End If
                        End If
                    Next
                    If Not endbreak Then Exit For
                    ' This check runs only while num.Solid is 0, which is the first row read when
                    ' the counter starts at zero. Every visible non-title column must then hold
                    ' text, because later rows inherit blank cells from this one.
                    If num.Solid = 0 Then
                        '指定列の存在チェック
                        For j = 1 To .ColumnCount - 1
                            '以下の見出しだけはチェックする
                            If .Columns(j).visible Then
                                If .ColumnHeader.Cells(0, j).Text <> "タイトル" Then
                                    If .Cells(i, j).Text.Length = 0 Then
                                        'データがありません
                                        Call SprTopLeftActive(SprObj, i, j)
                                        Return ("最初の行の" & .ColumnHeader.Cells(0, j).Text & "は必ず入力して下さい。")
                                    End If
                                End If
                            End If
                        Next
                    End If
                    ' The incremented count is this row's So index, so entries are stored from
                    ' index 1 upward.
                    num.Solid += 1
                    'セル位置の設定
                    For x = 1 To .ColumnCount - 1
                        '見出しチェック
                        If .ColumnHeader.Cells(0, x).Text = "PID" Then
                            ' PID is never inherited from the previous row; a blank PID ends the
                            ' read with an error.
                            If .Cells(i, x).Text.Length = 0 Then
                                'データがありません
                                Call SprTopLeftActive(SprObj, i, x)
                                Return (.ColumnHeader.Cells(0, x).Text & "は必ず入力して下さい。")
                            End If
                        End If
                        If .Cells(i, x).Text.Length <> 0 Then
                            Select Case .ColumnHeader.Cells(0, x).Text
                                Case "PID", "MID"
                                    'PID
                                    If Integer.TryParse(.Cells(i, x).Text, iPid) Then
                                        ' Zero and negative values are rejected here; text such as
                                        ' "1.5" already fails TryParse. The same parsed variable
                                        ' also holds the MID value.
                                        If iPid <= 0 Then
                                            Call SprTopLeftActive(SprObj, i, x)
                                            Return (.ColumnHeader.Cells(0, x).Text & "には1以上を入力して下さい。")
                                        End If
                                    Else
                                        Call SprTopLeftActive(SprObj, i, x)
                                        Return (.ColumnHeader.Cells(0, x).Text & "には整数を入力して下さい。")
                                    End If
                                    Select Case .ColumnHeader.Cells(0, x).Text
                                        Case "PID"
                                            If iPid = 0 Then
                                            ElseIf InIdx(iPid).Sh Then
                                                Call SprTopLeftActive(SprObj, i, x)
                                                Return ("ソリッドプロパティが板プロパティのPIDが重複しています。同じPIDは使用しないで下さい。")
                                            ElseIf InIdx(iPid).Ba Then
                                                Call SprTopLeftActive(SprObj, i, x)
                                                Return ("ソリッドプロパティが梁プロパティのPIDが重複しています。同じPIDは使用しないで下さい。")
                                            ElseIf InIdx(iPid).So Then
                                                Call SprTopLeftActive(SprObj, i, x)
                                                Return ("ソリッドプロパティがソリッドプロパティのPIDが重複しています。同じPIDは使用しないで下さい。")
                                            End If
                                            So(num.Solid).id = iPid
                                            ' InIdx maps the PID back to its So index. For
                                            ' example, PID 12 on the third entry gives
                                            ' InIdx(12).So = 3.
                                            InIdx(iPid).So = num.Solid
                                        Case "MID"
                                            ' Scans materials 1 to num.Material; the error is
                                            ' returned when no material is registered or the last
                                            ' material is reached without a match.
                                            If num.Material = 0 Then
                                                Call SprTopLeftActive(SprObj, i, x)
                                                Return ("ソリッドプロパティのMIDが｢マテリアル｣シートに入力されていません。")
                                            End If
                                            For j = 1 To num.Material
                                                If iPid = Ma(j).id Then Exit For
                                                If j = num.Material Then
                                                    Call SprTopLeftActive(SprObj, i, x)
                                                    Return ("ソリッドプロパティのMIDが｢マテリアル｣シートに入力されていません。")
                                                End If
                                            Next
                                            So(num.Solid).mid = iPid
                                    End Select
                                Case "タイトル"
                                    'タイトル
                                    So(num.Solid).Title = .Cells(i, x).Text.trim()
                                Case "要素タイプ"
                                    '要素タイプ
                                    So(num.Solid).ElemShape = .Cells(i, x).value
                                    ' Values 5 and 7 set flagMidNode to True, while 4 and 6 set it
                                    ' to False. Any other value keeps the ElemShape assigned above
                                    ' and leaves flagMidNode as it was.
                                    Select Case .Cells(i, x).value
                                        Case 4
                                            So(num.Solid).flagMidNode = False
                                            So(num.Solid).ElemShape = .Cells(i, x).value
                                        Case 5
                                            So(num.Solid).flagMidNode = True
                                            So(num.Solid).ElemShape = .Cells(i, x).value
                                        Case 6
                                            So(num.Solid).flagMidNode = False
                                            So(num.Solid).ElemShape = .Cells(i, x).value
                                        Case 7
                                            So(num.Solid).flagMidNode = True
                                            So(num.Solid).ElemShape = .Cells(i, x).value
                                    End Select
                                Case "マップ"
                                    So(num.Solid).mappedlevel = .Cells(i, x).value
                            End Select
                        ElseIf num.Solid <> 1 Then
                            '既存項目のセル位置の設定
                            Select Case .ColumnHeader.Cells(0, x).Text
                                Case "MID"
                                    ' From the second entry on, a blank cell copies the previous
                                    ' entry's value. For example, if row 1 has MID 2 and row 2
                                    ' leaves MID blank, So(2).mid becomes 2.
                                    So(num.Solid).mid = So(num.Solid - 1).mid
                                Case "タイトル"
                                    So(num.Solid).Title = So(num.Solid - 1).Title
                                Case "要素タイプ"
                                    ' Shape and mid-node flag are copied together, so an inherited
                                    ' element type keeps its matching flag.
                                    So(num.Solid).ElemShape = So(num.Solid - 1).ElemShape
                                    So(num.Solid).flagMidNode = So(num.Solid - 1).flagMidNode
                                Case "マップ"
                                    So(num.Solid).mappedlevel = So(num.Solid - 1).mappedlevel
                            End Select
                        End If
                    Next
                Next
            End With

            objSpr = Nothing

            ' An empty string tells the caller that every row passed its checks.
            Return ("")

        Catch ex As Exception
            ' Any runtime exception inside the loop ends the read with this message. The exception
            ' text and stack trace are appended, separated by line feeds.
            Return ("｢ソリッドプロパティ｣シートの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace)
        End Try

    End Function

End Module
