' Reads the rows of the "ワークプレーン設定" sheet into the Wp records, checking each value as it goes, and
' returns an empty string on success or the first error message found. Rows are read top-down
' until a row has no focusable cell with text. Each accepted row takes the next num.WorkId as its
' 1-based index in Wp. An ID is registered in InIdx(id).Wp so later rows can detect duplicates.
' The columns after the fixed ones hold nonzero codes that must each exist in InIdx().Gm, and each
' row's codes are stored in Wp(...).c.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model

Partial Module MdSprGet
    '''=========================================================
    '''<summary>ｼｰﾄより入力値ﾁｪｯｸ(ﾜｰｸﾌﾟﾚｰﾝ定義)</summary>
    '''<param name="SprObj">(MOD)シートコントロールオブジェクト</param>
    '''<returns>取得データ=正常時, エラーメッセージ=エラー時</returns>
    '''<remarks></remarks>
    '''========================================================= 
    Public Function SprGetWorkId(ByVal SprObj As Object) As String
        ' Holds the code values of the current row, indexed by column minus 3; it is rebuilt for
        ' every row.
        Dim iCode() As Integer
        Try

            '入力値
            Dim inVal As Integer

            'エラーメッセージ
            Dim kind As String = ""
            ' On failure the message is returned at once after the offending cell has been made
            ' active, so only the first error is reported.
            Dim Msg As String = ""

            '閾値(最小,最大)
            Dim min As Integer
            ' Bounds of the inclusive ID range that a code cell refers to, checked against
            ' InIdx().Gm.
            Dim max As Integer

            ' Becomes True once any ID in the min..max range has a nonzero Gm entry.
            Dim flg As Boolean

            'シート選択
            With SprObj
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "ワークプレーン設定")

                With .ActiveSheet

                    ' Rows are processed in sheet order because blank cells inherit TYPE and WID
                    ' from the row above.
                    For r As Integer = 0 To .RowCount - 1 Step 1
                        Dim getCatYFlg As Boolean = False
                        For c As Integer = 0 To .ColumnCount - 1 Step 1
                            ' Only focusable cells count, so text in locked cells does not keep
                            ' reading going past the last real row.
                            If CBool(.Cells(r, c).CanFocus) AndAlso .Cells(r, c).Text.Trim().Length <> 0 Then
                                getCatYFlg = True
                                Exit For
                            End If
                        Next

                        ' The first row with no focusable text ends the read, and any rows below
                        ' it are ignored.
                        If (Not getCatYFlg) Then
                            Exit For
                        End If

                        ' num.WorkId is not reset here, so this first-row check runs only when the
                        ' caller has set it to 0 first; columns 0 to 3 must be filled there
                        ' because later rows inherit from it.
                        If num.WorkId = 0 Then
                            For c As Integer = 0 To 3 Step 1
                                If .Cells(r, c).Text.Length = 0 Then
                                    MdSprChange.SprTopLeftActive(SprObj, r, c)
                                    Msg = "最初の行の" & .ColumnHeader.Cells(0, c).Text & "は必ず入力して下さい。"
                                    Return Msg
                                End If
                            Next
                        End If
                        ' Incrementing before the cells are read makes Wp 1-based, so the first
                        ' row fills Wp(1).
                        num.WorkId = num.WorkId + 1
                        ' Erase sets iCode to Nothing, so a row with no code values stores Nothing
                        ' and does not reuse the previous row's array.
                        Erase iCode

                        For c As Integer = 0 To .ColumnCount - 1 Step 1 'c:列
                            If .Cells(r, c).Text.Length <> 0 Then
                                ' Columns are matched by header text, not by position, except the
                                ' code columns, whose index comes from the column number.
                                Select Case .ColumnHeader.Cells(0, c).Text
                                    '-------------------------------------------
                                    Case "TYPE"
                                        Wp(num.WorkId).iType = CInt(.Cells(r, c).value)
                                        '-------------------------------------------
                                    Case "ID"
                                        If Integer.TryParse(.Cells(r, c).Text, inVal) = False Then
                                            'エラー処理
                                            MdSprChange.SprTopLeftActive(SprObj, r, c)
                                            Msg = .ColumnHeader.Cells(0, c).Text & "には整数を入力して下さい。"
                                            Return Msg
                                        Else
                                            If inVal <= 0 Then
                                                MdSprChange.SprTopLeftActive(SprObj, r, c)
                                                Msg = .ColumnHeader.Cells(0, c).Text & "には1以上を入力して下さい。"
                                                Return Msg
                                            Else
                                                ' A nonzero InIdx(inVal).Wp means an earlier row
                                                ' already took this ID.
                                                If InIdx(inVal).Wp <> 0 Then
                                                    '先に入力したワークプレーンのIDと重複
                                                    MdSprChange.SprTopLeftActive(SprObj, r, c)
                                                    Msg = "入力のIDが重複しています。IDを確認して下さい。"
                                                    Return Msg
                                                    '重複するIDが設定されていない場合
                                                Else
                                                    ' Recording the row number under the ID lets later
                                                    ' rows find it and detect duplicates.
                                                    InIdx(inVal).Wp = num.WorkId
                                                    Wp(num.WorkId).id = inVal
                                                End If
                                            End If
                                        End If

                                        '-------------------------------------------
                                    Case "WID"
                                        If Integer.TryParse(.Cells(r, c).Text, inVal) = False Then
                                            MdSprChange.SprTopLeftActive(SprObj, r, c)
                                            Msg = .ColumnHeader.Cells(0, c).Text & "には整数を入力して下さい。"
                                            Return Msg
                                        Else
                                            If inVal < 0 Then
                                                MdSprChange.SprTopLeftActive(SprObj, r, c)
                                                Msg = .ColumnHeader.Cells(0, c).Text & "には0以上を入力して下さい。"
                                                Return Msg
                                            ElseIf inVal <> 0 Then
                                                ' A nonzero WID is accepted only if InIdx(inVal).Ws
                                                ' is already set, so those entries must be filled
                                                ' before this function runs. A WID of 0 is stored
                                                ' without this check.
                                                If InIdx(inVal).Ws = 0 Then
                                                    'カレント軸ID上位作成失敗
                                                    MdSprChange.SprTopLeftActive(SprObj, r, c)
                                                    Msg = "入力のWIDがありません。ワークプレーンにIDがあるか確認して下さい。"
                                                    Return Msg
                                                End If
                                            End If
                                            Wp(num.WorkId).wid = inVal
                                        End If

                                        '-------------------------------------------
                                    Case Else
                                        ' The first code column is column 3, so code 0 is that
                                        ' column and code k also indexes iCode.
                                        Dim code As Integer = c - 3
                                        If Integer.TryParse(.Cells(r, c).Text, inVal) = False Then
                                            MdSprChange.SprTopLeftActive(SprObj, r, c)
                                            Msg = .ColumnHeader.Cells(0, c).Text & "には整数を入力して下さい。"
                                            Return Msg

                                        ElseIf inVal = 0 Then
                                            'エラー処理
                                            MdSprChange.SprTopLeftActive(SprObj, r, c)
                                            Msg = .ColumnHeader.Cells(0, c).Text & "には0以外を入力して下さい。"
                                            Return Msg
                                        Else
                                            ' After the first code, a negative value marks the end
                                            ' of a range that continues from the previous code.
                                            ' Its absolute value must exceed the previous value;
                                            ' for example, -5 after 5 is rejected and -8 after 5
                                            ' is accepted.
                                            If c - 3 <> 0 Then
                                                If inVal < 0 AndAlso Math.Abs(inVal) <= Math.Abs(iCode(code - 1)) Then
                                                    'エラー処理
                                                    MdSprChange.SprTopLeftActive(SprObj, r, c)
                                                    Msg = .ColumnHeader.Cells(0, c).Text & "には" & .ColumnHeader.Cells(0, c - 1).Text & "より大きい値を入力して下さい。"
                                                    Return Msg
                                                End If
                                            Else
                                                ' The first code has no previous value to form a
                                                ' range with, so only positive values are allowed
                                                ' there.
                                                If inVal < 0 Then
                                                    'エラー処理
                                                    MdSprChange.SprTopLeftActive(SprObj, r, c)
                                                    Msg = .ColumnHeader.Cells(0, c).Text & "には1以上を入力して下さい。"
                                                    Return Msg
                                                End If
                                            End If
                                        End If

                                        ' A positive value names a single ID, so min = max. For
                                        ' example, 5 gives the range 5..5.
                                        If inVal > 0 Then
                                            min = Math.Abs(inVal)
                                            max = min
                                        Else
                                            If c - 3 <> 0 Then
                                                ' The range starts just after the previous code. For
                                                ' example, a previous value of 5 and -8 give min = 6
                                                ' and max = 8, so IDs 6 to 8 are checked.
                                                min = Math.Abs(iCode(code - 1)) + 1
                                            Else
                                                min = Math.Abs(iCode(code - 1))
                                            End If
                                            max = Math.Abs(inVal)
                                        End If

                                        flg = False
                                        ' Column 0 of the row decides the message label. Both "C"
                                        ' and "S" check InIdx().Gm, and any other text leaves flg
                                        ' False, so the value is reported as missing.
                                        Select Case .Cells(r, 0).Text
                                            Case "C"
                                                For i As Integer = min To max
                                                    If InIdx(i).Gm <> 0 Then
                                                        flg = True
                                                        Exit For
                                                    End If
                                                Next
                                                kind = "カーブID:"
                                            Case "S"
                                                For i As Integer = min To max
                                                    If InIdx(i).Gm <> 0 Then
                                                        flg = True
                                                        Exit For
                                                    End If
                                                Next
                                                kind = "サーフェイスID:"
                                        End Select

                                        If flg = False Then
                                            ' A single ID and a range get different wording; for
                                            ' example "カーブID:5は存在しません。" or "…6～8にIDは存在しません。".
                                            If min = max Then
                                                Msg = kind & min.ToString() & "は存在しません。"
                                            Else
                                                Msg = kind & min.ToString() & "～" & max.ToString() & "にIDは存在しません。"
                                            End If
                                            Return Msg
                                        End If

                                        ' ReDim Preserve grows the array to code+1 elements and
                                        ' keeps the earlier codes, which the range check on the
                                        ' next column reads back as iCode(code - 1).
                                        ReDim Preserve iCode(code)
                                        iCode(code) = inVal
                                End Select
                            Else
                                ' On rows after the first, blank cells are filled from the row
                                ' above instead of being rejected. On the first row a blank cell
                                ' is simply skipped.
                                If num.WorkId <> 1 Then
                                    Select Case .ColumnHeader.Cells(0, c).Text
                                        '-------------------------------------------
                                        Case "TYPE"
                                            Wp(num.WorkId).iType = Wp(num.WorkId - 1).iType
                                            '-------------------------------------------
                                        Case "ID"
                                            MdSprChange.SprTopLeftActive(SprObj, r, c)
                                            Msg = .ColumnHeader.Cells(0, c).Text & "は必ず入力して下さい。"
                                            Return Msg
                                            '-------------------------------------------
                                        Case "WID"
                                            Wp(num.WorkId).wid = Wp(num.WorkId - 1).wid
                                            '-------------------------------------------
                                        Case Else
                                            ' A blank code column ends the row's codes, so any
                                            ' codes further right in the same row are not read.
                                            Exit For
                                    End Select
                                End If
                            End If

                        Next c
                        ' The row's code array, or Nothing if the row had none, becomes the
                        ' record's code list; the next row's Erase and ReDim give it a new array,
                        ' so this one stays unchanged.
                        Wp(num.WorkId).c = iCode

                    Next r
                End With
            End With
            ' An empty string tells the caller that every row was read without error.
            Return ""

        Catch ex As Exception
            ' Any unexpected exception becomes a returned message that includes the exception text
            ' and stack trace, so callers only need to check the returned string.
            Return ("｢ワークプレーン設定｣シートの読込み中に予期しないエラーが発生しました。" + vbLf + ex.Message + vbLf + ex.StackTrace)
        End Try

    End Function
End Module
