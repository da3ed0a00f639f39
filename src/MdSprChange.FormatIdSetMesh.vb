Partial Module MdSprChange
    ' ****************************************
    ' 機能      : 指定されたシートのID設定のフォーカス設定を行う
    '
    ' 返り値    : 成功「」、失敗「メッセージ」
    '
    ' 機能説明  :
    '
    ' 備考      :
    ' ****************************************
    Function SprFormatIdSet(SprObj As Object, ByVal IdxRow As Integer) As String
        ' strTmp holds the command text from column 0 of the row. Its first two letters pick the
        ' family branch, and the full text picks the exact column pattern below.
        Dim strTmp As String
        Dim objTmp As Object

        Try
            'シートの選択
            objTmp = SprObj.ActiveSheet()

            '先頭の文字列取得
            strTmp = objTmp.Cells(IdxRow, 0).Text
            ' A blank command cell returns success before anything is cleared, so a row with no
            ' command keeps its inputs and cell states.
            If strTmp.Length = 0 Then
                Return ""
            End If

            '先頭以外の入力値をクリア
            For IdxCol As Integer = 2 To objTmp.ColumnCount - 1
                ' The loop starts at column 2, so column 0 (the command) and column 1 keep their
                ' values while every later input in the row is emptied before the flags are
                ' reapplied.
                objTmp.Cells(IdxRow, IdxCol).text = ""
            Next

            'ノード/アイテム/エレメントの先頭はID入力
            Select Case Left(strTmp, 2)
                Case "CU", "SU", "SO"
                    '点/線/面
                    SprSetFocus(SprObj, IdxRow, 2, True)
                ' For an SA command the column 2 flag follows the next two letters, so SASU gives
                ' True and SA followed by any other pair gives False. An SA command of only two or
                ' three characters makes Substring throw, and the Catch returns the error message
                ' instead.
                Case "SA"
                    'サーフェスメッシュタイプ
                    Select Case strTmp.Substring(2, 2)
                        Case "CU", "SU", "SO"
                            SprSetFocus(SprObj, IdxRow, 2, True)
                        Case Else
                            SprSetFocus(SprObj, IdxRow, 2, False)
                    End Select
                Case Else
                    ' Every command outside CU, SU, SO and SA, including PO, gets False for column
                    ' 2.
                    SprSetFocus(SprObj, IdxRow, 2, False)
            End Select

            '先頭文字列の文字数で設定する列を判定
            Select Case Left(strTmp, 2)
                ' Command families other than PO, CU, SU, SO and SA leave columns 3 to 5
                ' untouched.
                Case "PO"
                    SprSetFocus(SprObj, IdxRow, 3, True)
                    SprSetFocus2(SprObj, IdxRow, 4, 5, False)
                Case "CU", "SU"
                    ' A CU or SU command not listed here leaves columns 3 to 5 as they were.
                    Select Case strTmp
                        Case "CUN", "CUCN", "CUNE", "SUN", "SUNE"
                            SprSetFocus2(SprObj, IdxRow, 3, 5, False)
                        Case "CUCP", "CUSUN", "CUSON", "SUSUN", "SUSON"
                            SprSetFocus(SprObj, IdxRow, 3, True)
                            SprSetFocus2(SprObj, IdxRow, 4, 5, False)
                        Case "CUP", "SUP", "SUCU"
                            SprSetFocus2(SprObj, IdxRow, 3, 4, True)
                            SprSetFocus(SprObj, IdxRow, 5, False)
                        Case "CUSUP", "CUSOP", "SUSUP", "SUSUC", "SUSOP", "SUSOC"
                            SprSetFocus2(SprObj, IdxRow, 3, 5, True)
                    End Select
                Case "SO"
                    ' An SO command not listed here leaves columns 3 to 5 as they were.
                    Select Case strTmp
                        Case "SON", "SONE"
                            SprSetFocus2(SprObj, IdxRow, 3, 5, False)
                        Case "SOP", "SOCU", "SOSU"
                            SprSetFocus2(SprObj, IdxRow, 3, 4, True)
                            SprSetFocus(SprObj, IdxRow, 5, False)
                    End Select
                Case "SA"
                    SprSetFocus(SprObj, IdxRow, 3, True)
                    SprSetFocus2(SprObj, IdxRow, 4, 5, False)
            End Select

            'ノードは[6]から[11]をセット
            If Left(strTmp, 2) = "PO" Then
                ' The PO test comes first, so POCUNE is handled here even though it also ends in
                ' NE. Like POCU, POSU and POSO, it gets True for columns 6 to 8, and every PO
                ' command gets False for columns 9 to 11.
                If strTmp = "POCU" OrElse strTmp = "POSU" OrElse strTmp = "POSO" OrElse strTmp = "POCUNE" Then
                    SprSetFocus2(SprObj, IdxRow, 6, 8, True)
                Else
                    SprSetFocus2(SprObj, IdxRow, 6, 8, False)
                End If
                SprSetFocus2(SprObj, IdxRow, 9, 11, False)
            ElseIf Right(strTmp, 2) = "NE" Or strTmp = "CUCN" Then
                SprSetFocus2(SprObj, IdxRow, 6, 8, True)
                SprSetFocus2(SprObj, IdxRow, 9, 11, False)
            ElseIf Right(strTmp, 1) = "N" Then
                SprSetFocus2(SprObj, IdxRow, 6, 11, True)
            Else
                ' Commands ending in neither N nor NE, such as CUSUP or SASU, get False for all of
                ' columns 6 to 11.
                SprSetFocus2(SprObj, IdxRow, 6, 11, False)
            End If

            '個数/プロパティ番号など
            If Left(strTmp, 4) = "SACU" Or strTmp = "SASU" Then
                ' Columns are counted from the right end of the sheet. With 20 columns this is
                ' column 15, and the range below is columns 16 to 19.
                SprSetFocus(SprObj, IdxRow, objTmp.ColumnCount - 5, True)
            Else
                ' Left(strTmp, 4) matches any command that starts with SACU, but SASU must match
                ' exactly. Everything else, such as CUSUN, gets False for this column.
                SprSetFocus(SprObj, IdxRow, objTmp.ColumnCount - 5, False)
            End If

            'サーブェスアプローチを入力時は、分割メッシュの個数をフォーカス設定
            If Left(strTmp, 2) = "CU" Or strTmp = "SACU" Then
                ' Here SACU must match exactly, while every CU command qualifies. So CUSUN sets
                ' the last four columns True, and SASU sets them False.
                SprSetFocus2(SprObj, IdxRow, objTmp.ColumnCount - 4, objTmp.ColumnCount - 1, True)
            Else
                SprSetFocus2(SprObj, IdxRow, objTmp.ColumnCount - 4, objTmp.ColumnCount - 1, False)
            End If

            objTmp = Nothing

            ' Traced for CUSUN: column 2 True, column 3 True, columns 4 and 5 False, columns 6 to
            ' 11 True, ColumnCount - 5 False, and the last four columns True. The empty string
            ' signals success.
            Return ""
        Catch ex As Exception
            ' Any exception, including a Substring or late-bound member failure, becomes a message
            ' that joins the exception text and stack trace with line feeds. Callers get a
            ' non-empty string instead of a thrown exception.
            Return "｢ID設定｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    ' ****************************************
    ' 機能      : 指定されたシートの分割メッシュのフォーカス設定を行う
    '
    ' 返り値    : 成功「」、失敗「メッセージ」
    '
    ' 機能説明  :
    '
    ' 備考      :
    ' ****************************************
    Function SprFormatCurveMesh(SprObj As Object, ByVal IdxRow As Integer, ByVal IdxCol As Integer) As String
        Dim bLoc As Boolean
        Dim objTmp As Object


        Try
            'シートの選択
            objTmp = SprObj.ActiveSheet()

            '分割方法による入力可否を設定
            Select Case objTmp.ColumnHeader.Cells(0, IdxCol).Text
                Case "エレメント数"
                    ' The cell value is compared late-bound against 0. A value of 0 gives True for
                    ' columns 6 to 9, and any other value gives False.
                    If objTmp.Cells(IdxRow, IdxCol).value = 0 Then
                        bLoc = True
                    Else
                        bLoc = False
                    End If
                    ' The two headers use opposite flags for a value of 0.
                    SprSetFocus2(SprObj, IdxRow, 6, 9, bLoc)
                Case "分割方法"
                    ' For 分割方法, a value of 0 gives False for columns 12 and 13, and any other
                    ' value gives True.
                    If objTmp.Cells(IdxRow, IdxCol).value = 0 Then
                        bLoc = False
                    Else
                        bLoc = True
                    End If
                    SprSetFocus2(SprObj, IdxRow, 12, 13, bLoc)
            End Select

            objTmp = Nothing
            Return ""
        Catch ex As Exception
            Return "｢カーブメッシュ｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ' ****************************************
    ' 機能      : 指定されたシートのサーフェスメッシュアプローチのフォーカス設定を行う
    '
    ' 返り値    : 成功「」、失敗「メッセージ」
    '
    ' 機能説明  :
    '
    ' 備考      :
    ' ****************************************
    Function SprFormatSurfaceMeshApproach(SprObj As Object, ByVal IdxRow As Integer, ByVal IdxCol As Integer) As String
        Dim objTmp As Object
        Dim uRv As Object

        Try
            'シートの選択
            objTmp = SprObj.ActiveSheet()

            'メッシュ育成タイプによる入力可否
            If objTmp.ColumnHeader.Cells(0, IdxCol).Text = "メッシュ育成タイプ" Then
                ' Only an edit to the メッシュ育成タイプ column reaches here. uRv is an Object read from
                ' the cell, so the Case tests compare it late-bound with the integer constants.
                uRv = objTmp.Cells(IdxRow, IdxCol).value()
                ' Values other than 3 to 6 fall to Case Else, which sets all of columns 6 to 9 the
                ' same way.
                Select Case uRv
                    ' Value 3 is the only case that gives True to all of columns 6 to 9.
                    Case 3
                        SprSetFocus2(SprObj, IdxRow, 6, 9, True)
                    ' For 4 or 5, columns 6 to 8 get True and column 9 gets False. For 6, only
                    ' column 6 gets True.
                    Case 4, 5
                        SprSetFocus2(SprObj, IdxRow, 6, 8, True)
                        SprSetFocus2(SprObj, IdxRow, 9, 9, False)
                    Case 6
                        SprSetFocus2(SprObj, IdxRow, 6, 6, True)
                        SprSetFocus2(SprObj, IdxRow, 7, 9, False)
                    Case Else
                        SprSetFocus2(SprObj, IdxRow, 6, 9, False)
                End Select
            End If

            objTmp = Nothing
            Return ""
        Catch ex As Exception
            Return "｢サーフェイスメッシュアプローチ｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
End Module
