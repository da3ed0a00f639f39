' Reads the analysis-set sheet of a spreadsheet control into the shared Main and Output objects,
' checking the input as it goes. SprGetAnalysis selects the sheet by name and reads column 0 from
' top to bottom. It takes three header texts, then four required fields, then five optional
' non-negative integer IDs. Some IDs must be present when StepNo is 0 or less, depending on the
' analysis type. Last come twelve output flags, matched by row-header text. It stops at the first
' problem and returns its message, so fields already read stay assigned in Main.
Partial Module MdSprGet
#Region "解析セット取得"
    ''' <summary>
    ''' Spreadから解析セットの値を取得
    ''' </summary>
    ''' <param name="SprObj">Spreadオブジェクト</param>
    ''' <returns>解析セットコマンドの解析用文字列(OKの時は空文字を返す)</returns>
    Public Function SprGetAnalysis(ByVal SprObj As Object) As String
        ' Any exception, such as a missing sheet or a cell value that cannot be converted, is
        ' caught below and returned as text rather than thrown.
        Try
            Dim buf As Integer = 0
            Dim rowIndex As Double

            'シート選択
            With SprObj
                ' The sheet is located by its caption, so renaming the sheet tab breaks every read
                ' that follows.
                .ActiveSheetIndex = GetSheetIndex(SprObj, "解析セット")
            End With

            With SprObj.ActiveSheet
                Main.Version = .Cells(0, 0).Text.Trim
                Main.Title = .Cells(1, 0).Text.Trim
                Main.SubTitle = .Cells(2, 0).Text.Trim

                ' rowIndex is a Double but is only ever given whole numbers, so it addresses rows
                ' exactly. Rows 3 to 6 are fixed positions.
                rowIndex = 3
                'ソルバー
                If .Cells(rowIndex, 0).Text.Trim.Length = 0 Then
                    Return "ソルバーがブランクです。"
                Else
                    ' The blank test uses the trimmed Text, but the stored value is the cell's
                    ' Value, converted to the type of Main.Solver on assignment.
                    Main.Solver = .Cells(rowIndex, 0).Value
                End If

                '次元
                rowIndex = 4
                If .Cells(rowIndex, 0).Text.Trim.Length = 0 Then
                    Return "次元がブランクです。"
                Else
                    Main.Dimension = .Cells(rowIndex, 0).Value
                End If

                '解析タイプ
                rowIndex = 5
                If .Cells(rowIndex, 0).Text.Trim.Length = 0 Then
                    Return "解析タイプがブランクです。"
                Else
                    Main.AnaType = .Cells(rowIndex, 0).Value
                End If

                '処理ステップ
                rowIndex = 6
                If .Cells(rowIndex, 0).Text.Trim.Length = 0 Then
                    Return "処理ステップがブランクです。"
                Else
                    Main.StepNo = .Cells(rowIndex, 0).Value
                End If

                '拘束・荷重・固有値・過渡応答
                For Index As Integer = 0 To {"SID", "MID", "LID", "METHOD", "DLOAD"}.Length - 1
                    rowIndex += 1
                    If .Cells(rowIndex, 0).Text.Length <> 0 Then
                        If Integer.TryParse(.Cells(rowIndex, 0).Text, buf) = False Then
                            .SetActiveCell(rowIndex, 0)
                            Return {"SID", "MID", "LID", "METHOD", "DLOAD"}(Index) + "には整数を入力して下さい。"
                        ElseIf buf < 0 Then
                            .SetActiveCell(rowIndex, 0)
                            Return {"SID", "MID", "LID", "METHOD", "DLOAD"}(Index) + "には0以上を入力して下さい。"
                        Else
                            Select Case Index
                                Case 0
                                    Main.Sid = buf   '拘束
                                Case 1
                                    Main.Mid = buf   '物性
                                Case 2
                                    Main.Load = buf  '荷重
                                Case 3
                                    Main.Meth = buf  '固有値
                                Case 4
                                    Main.Dload = buf '過渡応答
                            End Select
                        End If
                    End If
                Next

                '解析セット項目の必須入力
                If Main.StepNo <= 0 Then
                    If Main.Sid = 0 Then
                        SprObj.ActiveSheet.SetActiveCell(7, 0)
                        Return "拘束(SID)は必ず入力して下さい。"
                    End If

                    Select Case Main.AnaType
                        Case 0  '線形静解析
                            If Main.Load = 0 Then
                                SprObj.ActiveSheet.SetActiveCell(9, 0)
                                Return "静荷重(LID)は必ず入力して下さい。"
                            End If
                        Case 1  '固有値解析
                            If Main.Meth = 0 Then
                                SprObj.ActiveSheet.SetActiveCell(10, 0)
                                Return "固有値解析(METHOD)は必ず入力して下さい。"
                            End If
                        ' Transient response needs both METHOD and DLOAD. METHOD is checked first,
                        ' so only its message appears when both are 0.
                        Case 2  '過渡応答解析
                            If Main.Meth = 0 Then
                                SprObj.ActiveSheet.SetActiveCell(10, 0)
                                Return "固有値解析(METHOD)は必ず入力して下さい。"
                            ElseIf Main.Dload = 0 Then
                                SprObj.ActiveSheet.SetActiveCell(11, 0)
                                Return "動解析(DLOAD)は必ず入力して下さい。"
                            End If
                    End Select
                End If

                '出力設定
                For Index As Integer = 1 To 12
                    rowIndex += 1
                    'フラグ
                    If .Cells(rowIndex, 0).Value Then Output.flag = True

                    ' The target flag is chosen by the text in row-header column 1, not by row
                    ' position. A row whose header matches none of these names is read for
                    ' Output.flag but stored nowhere else.
                    Select Case .RowHeader.Cells(rowIndex, 1).Text
                        Case "変位"
                            Output.flagDisp = .Cells(rowIndex, 0).Value
                        Case "荷重"
                            Output.flagOloa = .Cells(rowIndex, 0).value
                        Case "拘束点反力"
                            Output.flagSpcf = .Cells(rowIndex, 0).value
                        Case "拘束条件式反力"
                            Output.flagMpc = .Cells(rowIndex, 0).value
                        Case "力バランス"
                            Output.flagGpfo = .Cells(rowIndex, 0).value
                        Case "速度"
                            Output.flagVelo = .Cells(rowIndex, 0).value
                        Case "加速度"
                            Output.flagAcce = .Cells(rowIndex, 0).value
                        Case "コーナー"
                            Output.flagCorner = .Cells(rowIndex, 0).value
                        Case "要素内力"
                            Output.flagForc = .Cells(rowIndex, 0).value
                        Case "応力"
                            Output.flagStre = .Cells(rowIndex, 0).value
                        Case "ひずみ"
                            Output.flagStra = .Cells(rowIndex, 0).value
                        Case "ひずみエネルギー"
                            Output.flagEse = .Cells(rowIndex, 0).value
                    End Select
                Next
            End With

            ' An empty string means every check passed.
            Return ""
        Catch ex As Exception
            ' The message, exception text and stack trace are joined with vbLf.
            Return "予期しないエラーが発生しました。" + vbLf + ex.Message + vbLf + ex.StackTrace
        End Try
    End Function
#End Region
End Module
