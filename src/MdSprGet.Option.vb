' Reads the option settings from the sheet labelled オプション into the shared Opt and FmtL settings.
' SprGetOption makes that sheet active, walks every row and chooses the setting each row feeds by
' the text in the second row-header column. Text settings are trimmed, tolerance settings must
' parse as Double, and rounding and output-width settings are taken from the cells' Value. It
' returns an empty string on success, or a message for the caller to show.
Partial Module MdSprGet
    '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
    '   機能：オプションをSprから取得
    '   引数：Sprオブジェクトのポインタ
    '   戻値：エラーメッセージ
    '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
    Public Function SprGetOption(ByVal SprObj As Object) As String
        Dim RetStr As String
        Dim I As Integer
        Dim setTmp As Double
        Try
            With SprObj
                'シートの取得
                .ActiveSheetIndex = GetSheetIndex(SprObj, "オプション")
                With .ActiveSheet
                    For I = 0 To .RowCount - 1
                        ' Row-header column 1 holds the key that picks the setting, while
                        ' row-header column 0 holds the label used in error messages.
                        Select Case .RowHeader.Cells(I, 1).Text
                            Case "DOSコマンド"
                                Opt.CommandName = .cells(I, 0).text.trim
                            Case "パラメータ"
                                Opt.CommandPara = .cells(I, 0).text.trim
                            Case "二重節点"
                                ' For example, "0.001" stores 0.001, while "abc" ends the whole
                                ' read at once; settings from earlier rows stay assigned in Opt.
                                If Double.TryParse(.Cells(I, 0).Text, setTmp) = False Then
                                    ' Gets the failing row and column 0 before the message is
                                    ' returned.
                                    SprTopLeftActive(SprObj, I, 0)
                                    RetStr = .RowHeader.Cells(I, 0).Text & "には実数を入力して下さい。"
                                    Return RetStr
                                Else
                                    Opt.ErDou = setTmp
                                End If
                            Case "二重節点(角度)"
                                If Double.TryParse(.Cells(I, 0).Text, setTmp) = False Then
                                    SprTopLeftActive(SprObj, I, 0)
                                    RetStr = .RowHeader.Cells(I, 0).Text & "には実数を入力して下さい。"
                                    Return RetStr
                                Else
                                    Opt.ErDoa = setTmp
                                End If
                            Case "剛体要素節点"
                                If Double.TryParse(.Cells(I, 0).Text, setTmp) = False Then
                                    SprTopLeftActive(SprObj, I, 0)
                                    RetStr = .RowHeader.Cells(I, 0).Text & "には実数を入力して下さい。"
                                    Return RetStr
                                Else
                                    Opt.ErRbe = setTmp
                                End If
                            Case "多点拘束節点"
                                If Double.TryParse(.Cells(I, 0).Text, setTmp) = False Then
                                    SprTopLeftActive(SprObj, I, 0)
                                    RetStr = .RowHeader.Cells(I, 0).Text & "には実数を入力して下さい。"
                                    Return RetStr
                                Else
                                    Opt.ErMpc = setTmp
                                End If
                            Case "断面積"
                                ' Column 0 gives the rounding setting and column 1 the decimals;
                                ' the next three rows use the same pairing.
                                Opt.iRoundA = .cells(I, 0).Value
                                Opt.iDecA = .cells(I, 1).Value
                            Case "断面二次"
                                Opt.iRoundI = .cells(I, 0).Value
                                Opt.iDecI = .cells(I, 1).Value
                            Case "出力位置"
                                Opt.iRoundO = .cells(I, 0).Value
                                Opt.iDecO = .cells(I, 1).Value
                            Case "せん断面積係数"
                                Opt.iRoundK = .cells(I, 0).Value
                                Opt.iDecK = .cells(I, 1).Value
                            Case "整数値の出力桁数"
                                ' Output widths go to FmtL rather than Opt.
                                FmtL.IntW = .cells(I, 0).Value
                            Case "実数値の出力桁数"
                                FmtL.DouW = .cells(I, 0).Value
                            Case "実数値小数部の出力桁数"
                                FmtL.DouD = .cells(I, 0).Value
                            Case "指数付実数値の出力桁数"
                                FmtL.ExpW = .cells(I, 0).Value
                            Case "指数付実数値小数部の出力桁数"
                                FmtL.ExpD = .cells(I, 0).Value
                            Case Else
                                ' Every row whose key matches no case lands here, so with several
                                ' such rows the last one decides, and flagBarCalc is True only
                                ' when that cell equals 0.
                                Opt.flagBarCalc = (.Cells(I, 0).Value = 0)
                        End Select
                    Next
                End With
            End With
            ' Reached only after every row was read without a validation failure; the empty string
            ' signals success.
            RetStr = ""
        Catch ex As Exception
            ' Any exception while reading becomes one message, with the exception text and stack
            ' trace on separate lines.
            RetStr = "｢オプション｣シートの読込み中に予期しないエラーが発生しました。" + vbLf + ex.Message + vbLf + ex.StackTrace
        End Try
        Return RetStr
    End Function
End Module
