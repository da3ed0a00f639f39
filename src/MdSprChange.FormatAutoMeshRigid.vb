' Sets which cells of one spreadsheet row are enabled after an edit, for two sheets: a surface
' auto-mesh sheet and a rigid-element sheet. Each function reads the row through the late-bound
' sheet object, picks a Boolean for each column range, and passes it to SprSetFocus2 or
' SprSetFocus. Later calls can override earlier ones for the same columns, so their order matters.
' Both functions return an empty string on success; on any exception they return a message with
' the exception text and stack trace instead of throwing.
Imports FarPoint.Win
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.CalcEngine

Partial Module MdSprChange
    ''' <summary>
    ''' IdxCol is the column just edited. Only edits to columns 5, 6, 7, 15 or 20 change anything,
    ''' and each one runs the blocks below that depend on it.
    ''' </summary>
    Public Function SprFormatSurfaceAutoMesh(ByVal SprObj As Object, ByVal IdxRow As Integer, ByVal IdxCol As Integer) As String
        Try
            Dim bolEdit As Boolean = False


            With SprObj.ActiveSheet
                'ﾒｯｼｭｻｰﾌｪｲｽ指定1
                If IdxCol = 5 Then
                    ' Values outside 2 to 5 match no case, so bolEdit keeps its last value (False
                    ' at first). Example: a value of 3 gives column 6 True, 24–28 False, then 7–9
                    ' True; a value of 4 gives 6 False, 24–28 True, 7–9 False.
                    Select Case .Cells(IdxRow, IdxCol).value
                        Case 2, 3
                            bolEdit = True
                        Case 4, 5
                            bolEdit = False
                    End Select

                    SprSetFocus2(SprObj, IdxRow, 6, 6, bolEdit)
                    SprSetFocus2(SprObj, IdxRow, 24, 28, Not bolEdit)

                    'ﾒｯｼｭｻｰﾌｪｲｽ指定2
                    Select Case .Cells(IdxRow, IdxCol).value
                        Case 2, 4
                            bolEdit = False
                        Case 3, 5
                            bolEdit = True
                    End Select

                    SprSetFocus2(SprObj, IdxRow, 7, 9, bolEdit)
                End If
                ' Runs when IdxCol is 5 or 6. It comes after the block above, so for column-5
                ' values 2 or 3 it replaces that 24–28 setting: 24–25 become False, and 26–28
                ' become True only when column 6 holds 1.
                If Not (IdxCol <> 5 And IdxCol <> 6) Then
                    'ﾒｯｼｭｻｰﾌｪｲｽ指定1分岐
                    Select Case .Cells(IdxRow, 5).value
                        Case 2, 3
                            If .Cells(IdxRow, 6).value = 1 Then
                                bolEdit = True
                            Else
                                bolEdit = False
                            End If

                            '要素選択フィールド
                            SprSetFocus2(SprObj, IdxRow, 24, 25, False)
                            SprSetFocus2(SprObj, IdxRow, 26, 28, bolEdit)

                        Case 4, 5
                            SprSetFocus2(SprObj, IdxRow, 24, 28, True)
                    End Select
                End If

                'ｵｰﾄﾒｯｼｭ設定.ON/OFF
                If IdxCol = 7 Then
                    If .Cells(IdxRow, IdxCol).value = 0 Then
                        bolEdit = False
                    Else
                        bolEdit = True
                    End If

                    SprSetFocus2(SprObj, IdxRow, 8, 9, bolEdit)
                End If

                '<要素長さ><M要素数>
                If Not (IdxCol <> 5 And IdxCol <> 15) Then
                    ' A column-15 value of 1 makes 16–19 True; any other value makes them False.
                    ' Column 20 is True only for column-5 values 2 or 3.
                    Select Case .Cells(IdxRow, 15).value
                        Case 0
                            bolEdit = False
                        Case 1
                            bolEdit = True
                        Case Else
                            bolEdit = False
                    End Select

                    'M要素数
                    SprSetFocus2(SprObj, IdxRow, 16, 19, bolEdit)

                    '<メッシュｻｰﾌｪｲｽ指定１> <要素長さ>
                    Select Case .Cells(IdxRow, 5).value
                        Case 2, 3
                            bolEdit = True
                        Case 4, 5
                            bolEdit = False
                        Case Else
                            bolEdit = False
                    End Select

                    SprSetFocus2(SprObj, IdxRow, 20, 20, bolEdit)

                End If

                '<メッシュサーフェイス指定1> <M要素数> <要素長さ><サー自動><サー中優先>
                If Not (IdxCol <> 5 And IdxCol <> 15 And IdxCol <> 20) Then
                    ' True only when column 5 is 4 or more, column 15 is 1, and column 20 can take
                    ' focus and holds 0. This follows the column-20 step, so for IdxCol 5 or 15 it
                    ' reads column 20 after that step has run.
                    bolEdit = (.Cells(IdxRow, 5).value >= 4) And (.Cells(IdxRow, 15).value = 1) And (.cells(IdxRow, 20).CanFocus) And (.Cells(IdxRow, 20).value = 0)
                    SprSetFocus2(SprObj, IdxRow, 21, 22, bolEdit)
                End If
            End With

            SprFormatSurfaceAutoMesh = ""

        Catch ex As Exception
            SprFormatSurfaceAutoMesh = "｢サーフェイスオートメッシュ｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    Public Function SprFormatRigid(ByVal SprObj As Object, ByVal IdxRow As Integer) As String
        Try
            Dim CT As New NumberCellType
            Dim CTDeformTheta As New GeneralCellType

            CT.DecimalPlaces = 0

            ' Shows at least one and at most six decimals: 2 displays as 2.0, and 1.25 stays 1.25.
            CTDeformTheta.FormatString = "0.0#####"

            With SprObj.ActiveSheet
                'テキストを初期化
                Dim Text As String = .Cells(IdxRow, 0).Text
                ' Clears every column from 5 onward before the row is reformatted; column 0,
                ' already read into Text, is kept.
                For i As Integer = 5 To .ColumnCount - 1
                    .Cells(IdxRow, i).text = ""
                Next i

                ' Text shorter than four characters (five for the next Select) throws, and the
                ' Catch returns the message. RBE2N also matches RBE2 here; other codes leave
                ' columns 3–4 as they were.
                Select Case Text.Substring(0, 4)
                    'RBE2
                    Case Is = "RBE2"
                        SprSetFocus2(SprObj, IdxRow, 3, 4, False)

                    'RBE3,ELASでは絶対座標入力
                    Case Is = "ELAS", "RBE3"
                        SprSetFocus2(SprObj, IdxRow, 3, 4, True)

                End Select

                ' The N variants turn column 5 off and columns 6–8 on; every other code does the
                ' reverse.
                Select Case Text.Substring(0, 5)
                    'NXTの場合
                    Case "ELASN", "RBE2N", "RBE3N"
                        'MeshBase
                        SprSetFocus(SprObj, IdxRow, 5, False)

                        '節点座標
                        SprSetFocus2(SprObj, IdxRow, 6, 8, True)

                    Case Else
                        '節点番号
                        SprSetFocus(SprObj, IdxRow, 5, True)

                        '節点座標
                        SprSetFocus2(SprObj, IdxRow, 6, 8, False)

                End Select

                '自由度
                SprSetFocus2(SprObj, IdxRow, 9, .ColumnCount - 1, True)

                'CS系の場合
                Select Case Right(Text, 1)
                    ' An ending of N gives columns 9 onward the decimal general format; P, C or S
                    ' gives them integers; any other ending leaves their cell types unchanged.
                    Case Is = "N"
                        For i As Integer = 9 To .ColumnCount - 1
                            .Cells(IdxRow, i).CellType = CTDeformTheta
                        Next i

                    Case Is = "P", "C", "S"
                        For i As Integer = 9 To .ColumnCount - 1
                            .Cells(IdxRow, i).CellType = CT
                        Next i
                End Select
            End With

            SprFormatRigid = ""

        Catch ex As Exception
            SprFormatRigid = "｢剛体要素｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
