' Validation and setup helpers for a FarPoint Spread input grid; all functions but StartDataFlag
' return an empty string on success or a Japanese message, with the exception message and stack
' trace appended when an exception is caught. The cell checks look up the typed ID through InIdx
' into the Gm table and the counts in num. When a check fails, they call SprTopLeftActive so the
' offending cell is scrolled to the top-left and made active before the message goes back.
' CheckSpoint compares the newest Mp entry against every earlier one. StartDataFlag keeps static
' counters across calls, so its result depends on the order in which calls arrive.
Partial Module MdSprChange

    ''' <summary>
    ''' スプレッドシートの初期クリア
    ''' </summary>
    Public Function SprClear(SprObj As Object) As String

        ' Works on frmMain.SprInput, not on the SprObj argument; each sheet's data is cleared
        ' through its data model over its full row and column count, while the sheets themselves
        ' stay.
        Try
            With frmMain.SprInput
                For nSht As Integer = 0 To .Sheets.Count - 1
                    With .Sheets(nSht)
                        CType(.Models.Data, FarPoint.Win.Spread.Model.DefaultSheetDataModel).ClearData(0, 0, .RowCount, .ColumnCount)
                    End With
                Next
                ' After clearing, the first sheet is made active and its top-left cell gets the
                ' application's version string, so that cell is not empty after a successful
                ' clear.
                .ActiveSheetIndex = 0
                .Sheets(0).Cells(0, 0).Text = My.Application.Info.Version.ToString()
            End With
            Return ""
        Catch ex As Exception
            Return "スプレッドシートのクリアで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' スプレッドシートの初期設定
    ''' </summary>
    Public Function SprInit(ByVal SprObj As Object) As String

        Try
            ' SprObj is late-bound, so a member the passed object lacks surfaces as an exception
            ' and comes back as the error message.
            With SprObj
                .TabStripPlacement = CType(1, FarPoint.Win.Spread.TabStripPlacement)
                .TabStrip.ButtonPolicy = CType(2, FarPoint.Win.Spread.TabStripButtonPolicy)
                .TabStrip.DefaultSheetTab.BackColor = Color.LightBlue
                .TabStrip.ActiveSheetTab.BackColor = Color.OrangeRed
                .EditModeReplace = True
                ' Setting the sheet count to zero removes every sheet, so sheets have to be added
                ' after this call before any cell can be addressed.
                .Sheets.Count = 0

            End With
            Return ""
        Catch ex As Exception
            Return "スプレッドシートの初期設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' セルに入力された値のポイントデータの存在チェック
    ''' </summary>
    ''' <param name="SprObj">スプレッドシートオブジェクト</param>
    ''' <param name="Row">行番号</param>
    ''' <param name="Col">列番号</param>
    ''' <param name="iVal">入力された値</param>
    Public Function CellCheckPoint(SprObj As Object, Row As Integer, Col As Integer, iVal As Integer) As String

        Try
            ' When geometry data exists, an ID whose geometry type is in this set is accepted at
            ' once and the point checks are skipped; Math.Abs makes a negative entry look up the
            ' same InIdx slot as its positive value.
            If num.Geometry <> 0 Then
                Select Case Gm(InIdx(Math.Abs(iVal)).Gm).iType
                    Case 600 To 602, 640
                        Return ""
                End Select
            End If
            ' With no points at all, no ID can refer to a point.
            If num.Point = 0 Then
                SprTopLeftActive(SprObj, Row, Col)
                Return "ポイントが入力されていません。"
            End If
            ' A zero Po link in the ID's InIdx slot means the ID has no row on the point sheet.
            If InIdx(Math.Abs(iVal)).Po = 0 Then
                SprTopLeftActive(SprObj, Row, Col)
                Return "ポイントIDが｢ポイント｣シートに入力されていません。"
            End If

            Return ""
        Catch ex As Exception
            Return "ポイントデータの存在チェックで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' セルに入力された値のカーブデータの存在チェック
    ''' </summary>
    ''' <param name="SprObj">スプレッドシートオブジェクト</param>
    ''' <param name="Row">行番号</param>
    ''' <param name="Col">列番号</param>
    ''' <param name="iVal">入力された値</param>
    Public Function CellCheckCurve(SprObj As Object, Row As Integer, Col As Integer, iVal As Integer) As String

        Try
            ' Same pattern as CellCheckPoint, but here an accepted geometry type is the only way
            ' to pass the first test.
            If num.Geometry <> 0 Then
                Select Case Gm(InIdx(Math.Abs(iVal)).Gm).iType
                    Case 610 To 618, 641
                        Return ""
                End Select
            End If
            ' Reached when there is no geometry or the type fell outside the set; with no geometry
            ' the ID cannot name a curve.
            If num.Geometry = 0 Then
                SprTopLeftActive(SprObj, Row, Col)
                Return "カーブIDが入力されていません。"
            End If
            ' A zero Gm link means the ID is on none of the curve-defining sheets; a nonzero link
            ' with a non-matching type falls through and returns an empty string.
            If InIdx(Math.Abs(iVal)).Gm = 0 Then
                SprTopLeftActive(SprObj, Row, Col)
                Return "カーブIDが｢ライン｣、｢カーブ｣、「サークル」、｢スプライン｣及び｢ID設定｣シートに入力されていません。"
            End If
            Return ""
        Catch ex As Exception
            Return "カーブデータの存在チェックで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' セルに入力された値のサーフェイスデータの存在チェック
    ''' </summary>
    ''' <param name="SprObj">スプレッドシートオブジェクト</param>
    ''' <param name="Row">行番号</param>
    ''' <param name="Col">列番号</param>
    ''' <param name="iVal">入力された値</param>
    Public Function CellCheckSurface(SprObj As Object, Row As Integer, Col As Integer, iVal As Integer) As String

        Try
            ' Same steps as CellCheckCurve, with its own accepted type set and surface wording in
            ' the messages.
            If num.Geometry <> 0 Then
                Select Case Gm(InIdx(Math.Abs(iVal)).Gm).iType
                    Case 620 To 629, 642
                        Return ""
                End Select
            End If
            If num.Geometry = 0 Then
                SprTopLeftActive(SprObj, Row, Col)
                Return "サーフェイスが入力されていません。"
            End If
            If InIdx(Math.Abs(iVal)).Gm = 0 Then
                SprTopLeftActive(SprObj, Row, Col)
                Return "サーフェイスIDが｢サーフェイス｣及び｢ID設定｣シートに入力されていません。"
            End If
            Return ""
        Catch ex As Exception
            Return "サーフェイスデータの存在チェックで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' セルに入力された値のソリッドデータの存在チェック
    ''' </summary>
    ''' <param name="SprObj">スプレッドシートオブジェクト</param>
    ''' <param name="Row">行番号</param>
    ''' <param name="Col">列番号</param>
    ''' <param name="iVal">入力された値</param>
    Public Function CellCheckSolid(SprObj As Object, Row As Integer, Col As Integer, iVal As Integer) As String

        Try
            ' Same steps as CellCheckCurve, with its own accepted type set and solid wording in
            ' the messages.
            If num.Geometry <> 0 Then
                Select Case Gm(InIdx(Math.Abs(iVal)).Gm).iType
                    Case 630 To 634, 643
                        Return ""
                End Select
            End If
            If num.Geometry = 0 Then
                SprTopLeftActive(SprObj, Row, Col)
                Return "ソリッドが入力されていません。"
            End If
            If InIdx(Math.Abs(iVal)).Gm = 0 Then
                SprTopLeftActive(SprObj, Row, Col)
                Return "ソリッドIDが｢ソリッド｣及び｢ID設定｣シートに入力されていません。"
            End If
            Return ""
        Catch ex As Exception
            Return "ソリッドデータの存在チェックで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' セルに入力された値のサーフェイスIDの存在チェック
    ''' </summary>
    ''' <param name="SprObj">スプレッドシートオブジェクト</param>
    ''' <param name="Row">行番号</param>
    ''' <param name="Col">列番号</param>
    ''' <param name="iVal">入力された値</param>
    Public Function CellCheckSolidSurface(SprObj As Object, Row As Integer, Col As Integer, iVal As Integer) As String

        Try
            If num.Geometry <> 0 Then
                ' InIdx is indexed by iVal directly here, so a negative value is not folded to its
                ' absolute value; an index below zero throws and the catch turns it into the error
                ' message.
                Select Case Gm(InIdx(iVal).Gm).iType
                    Case 627 To 629, 80, 81, 82, 83
                        Return ""
                End Select
            End If
            If num.Geometry = 0 Then
                SprTopLeftActive(SprObj, Row, Col)
                Return "サーフェイスが入力されていません。"
            End If
            ' Any ID that has geometry but a type outside the set ends here and gets the
            ' not-entered message without SprTopLeftActive being called.
            Return "サーフェイスIDが｢サーフェイス｣及び｢ID設定｣シートに入力されていません。"
        Catch ex As Exception
            Return "サーフェイスIDの存在チェックで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' 有効な自由度のチェック　1～6である。
    ''' </summary>
    Public Function CellCheckComp(SprObj As Object, Row As Integer, Col As Integer, iVal As Integer) As String

        Try
            ' iVal is an Integer, so its text holds only digits unless it is negative; the length
            ' test rejects values of seven digits or more.
            If iVal.ToString.Trim.Length > 6 Then
                SprTopLeftActive(SprObj, Row, Col)
                ' The field name in the message is taken from the column header text in header row
                ' 0 of the active sheet.
                Return SprObj.ActiveSheet.ColumnHeader.Cells(0, Col).Text & "には７文字以上入力出来ません。"
            End If
            ' Each digit is checked on its own and 0 passes, so 120 is accepted while 17 fails on
            ' the 7; a negative value's leading minus sign makes CInt throw, which the catch
            ' reports as an unexpected error.
            For i As Integer = 0 To iVal.ToString.Trim.Length - 1
                If CInt(iVal.ToString.Trim.Substring(i, 1)) > 6 Then
                    SprTopLeftActive(SprObj, Row, Col)
                    Return SprObj.ActiveSheet.ColumnHeader.Cells(0, Col).Text & "は1～6までです。"
                End If
            Next

            Return ""
        Catch ex As Exception
            Return "自由度のチェックで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' 楕円の作図位置のチェック　0～4である。
    ''' </summary>
    Public Function CellCheckEllLoc(SprObj As Object, Row As Integer, Col As Integer, iVal As Integer) As String

        Try
            ' Same digit-by-digit scheme as CellCheckComp with a limit of four digits, each from 0
            ' to 4; for example, 1204 passes and 15 fails on the 5.
            If iVal.ToString.Trim.Length > 4 Then
                SprTopLeftActive(SprObj, Row, Col)
                Return SprObj.ActiveSheet.ColumnHeader.Cells(0, Col).Text & "には４文字以上入力出来ません。"
            End If
            For i As Integer = 0 To iVal.ToString.Trim.Length - 1
                If CInt(iVal.ToString.Trim.Substring(i, 1)) > 4 Then
                    SprTopLeftActive(SprObj, Row, Col)
                    Return SprObj.ActiveSheet.ColumnHeader.Cells(0, Col).Text & "は0又は1～4までです。"
                End If
            Next

            Return ""
        Catch ex As Exception
            Return "楕円の作図位置のチェックで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' スカラーポイントの内容を整理して重複を回避
    ''' </summary>
    Public Function CheckSpoint() As String
        Try
            ' The newest entry is Mp(num.Mpc); with a count of 1 there is no earlier entry to
            ' compare against.
            If num.Mpc = 1 Then Return ""
            Dim n1(6) As Integer
            ' A one-character comp maps to the single scalar point sp, whatever the digit. Longer
            ' comps map each digit to sp plus that digit, so sp 100 with comp 135 gives 101, 103
            ' and 105. Slot 0 of the arrays is unused, and a comp longer than six characters
            ' overruns the seven-slot array and ends in the catch.
            Dim l1 As Integer = Mp(num.Mpc).comp.ToString.Trim.Length
            Select Case l1
                Case 1
                    n1(1) = Mp(num.Mpc).sp
                Case Else
                    For i1 As Integer = 1 To l1
                        n1(i1) = CInt(Mp(num.Mpc).comp.ToString.Trim.Substring(i1 - 1, 1))
                        n1(i1) += Mp(num.Mpc).sp
                    Next
            End Select
            ' Each earlier entry is expanded the same way, so both sides hold comparable scalar
            ' numbers.
            For im As Integer = 1 To num.Mpc - 1
                Dim n2(6) As Integer
                Dim l2 As Integer = Mp(im).comp.ToString.Trim.Length
                Select Case l2
                    Case 1
                        n2(1) = Mp(im).sp
                    Case Else
                        For i2 As Integer = 1 To l2
                            n2(i2) = CInt(Mp(im).comp.ToString.Trim.Substring(i2 - 1, 1))
                            n2(i2) += Mp(im).sp
                        Next
                End Select
                ' Every pair is compared and the first equal pair returns its number; an earlier
                ' entry with sp 103 and a one-character comp would clash with the 103 above.
                For ic As Integer = 1 To l2
                    For is1 As Integer = 1 To l1
                        If n1(is1) = n2(ic) Then
                            Return "スカラーポイント" & n1(is1).ToString.Trim & "は重複しています。"
                        End If
                    Next
                Next
            Next
            Return ""
        Catch ex As Exception
            Return "スカラーポイントの重複チックで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' セルをスプレッドシートの左上にしてアクティブにする。
    ''' </summary>
    ''' <param name="SprObj">スプレッドシートオブジェクト</param>
    ''' <param name="idxRow">アクティブにするセルの行番号</param>
    ''' <param name="idxCol">アクティブにするセルの列番号</param>
    Public Function SprTopLeftActive(SprObj As Object, idxRow As Integer, idxCol As Integer) As String

        Try
            ' Viewport 0 is scrolled so the cell sits at its top-left, then that cell becomes
            ' active on the active sheet; callers in this module ignore the returned message.
            Dim viewportIndex As Integer = 0
            SprObj.SetViewportTopRow(viewportIndex, idxRow)
            SprObj.SetViewportLeftColumn(viewportIndex, idxCol)
            SprObj.ActiveSheet.SetActiveCell(idxRow, idxCol)
            Return ""
        Catch ex As Exception
            Return "セルをアクティブににする操作で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' そのデータ種類の最初のデータか判定するフラグ
    ''' </summary>
    ''' <param name="InitFlag">        初期化を目指すときtrue</param>
    Public Function StartDataFlag(InitFlag As Boolean, iType As Integer) As Boolean

        ' Static locals keep their counts between calls for the life of the program; only a call
        ' with InitFlag True zeroes them.
        Static countTypeNeg As Integer
        Static countType1 As Integer
        Static countType2 As Integer
        Static countType3 As Integer
        Static countType4 As Integer

        ' The reset happens before the type is counted, so the resetting call itself still returns
        ' True for a known type.
        If InitFlag Then
            countTypeNeg = 0
            countType1 = 0
            countType2 = 0
            countType3 = 0
            countType4 = 0
        End If
        ' Each known type bumps its own counter and zeroes the others, so True marks the first of
        ' a run of equal types: the sequence 1, 1, 2, 1 gives True, False, True, True. Types -3 to
        ' -1 share one counter, so -1 followed by -2 returns False for the -2.
        Select Case iType
            Case -3 To -1
                countTypeNeg += 1
                countType1 = 0
                countType2 = 0
                countType3 = 0
                countType4 = 0
                Return countTypeNeg = 1
            Case 1
                countType1 += 1
                countTypeNeg = 0
                countType2 = 0
                countType3 = 0
                countType4 = 0
                Return countType1 = 1
            Case 2
                countType2 += 1
                countTypeNeg = 0
                countType1 = 0
                countType3 = 0
                countType4 = 0
                Return countType2 = 1
            Case 3
                countType3 += 1
                countTypeNeg = 0
                countType1 = 0
                countType2 = 0
                countType4 = 0
                Return countType3 = 1
            Case 4
                countType4 += 1
                countTypeNeg = 0
                countType1 = 0
                countType2 = 0
                countType3 = 0
                Return countType4 = 1
        End Select
        ' Any other type leaves every counter unchanged and returns False.
        Return False
    End Function
End Module
