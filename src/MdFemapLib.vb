''' <summary>
''' Renumbers FEMAP model entities (points, curves, nodes, elements and surfaces) through the shared
''' femap application object. Each entity type has two routines: a plain one that calls feRenumber
''' starting at 1, and an Opt one that calls feRenumberOpt in three passes over the same set. Every
''' routine clears femap.feSet, fills it with all entities of one zDataType, and passes that set's
''' id to the renumber call. An empty string means success. A fixed Japanese message means the API
''' call returned 0, and a caught exception yields its message and stack trace joined by line feeds.
''' </summary>
Module MdFemapLib
    ''' <summary>
    ''' ポイントの番号を1から採番し直します。
    ''' </summary>
    ''' <returns>エラー文言。成功した場合は空の文字列""を返します。</returns>
    Public Function RenumberPoint() As String

        Try
            Dim feSet As Object = femap.feSet
            Dim fePoint As Object = femap.fePoint
            ' Clearing first drops any ids the set already held, so the renumber call below acts
            ' only on what AddAll puts in; the value Clear returns into iret is not checked.
            Dim iret As Integer = feSet.Clear()
            ' AddAll puts every point currently in the model into the set, and feRenumber
            ' identifies its targets by that set's id.
            feSet.AddAll(Global.femap.zDataType.FT_POINT)
            ' The third argument, 1, is the first new id. A return of 0 is treated as failure and
            ' produces the error text; any other value falls through to the empty-string return.
            If femap.feRenumber(Global.femap.zDataType.FT_POINT, feSet.id, 1) = 0 Then
                Return "ポイント番号のリナンバに失敗しました。"
            End If
            ' Reached only on success, because the failure branch above returns before this line.
            feSet = Nothing
        Catch ex As Exception
            ' Exceptions are not rethrown, so the caller learns of them only from this text: fixed
            ' message, exception message and stack trace, each on its own line.
            Return "ポイント番号のリナンバ中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' ポイントの番号を最適かつ、いい感じにリナンバします。
    ''' </summary>
    ''' <returns>エラー文言。成功した場合は空の文字列""を返します。</returns>
    Public Function RenumberPointOpt() As String

        Try
            Dim feSet As Object = femap.feSet
            Dim fePoint As Object = femap.fePoint
            Dim iret As Integer
            iret = feSet.Clear()
            feSet.AddAll(Global.femap.zDataType.FT_POINT)
            Dim i As Integer
            ' The set is passed three times with i = 4, 5 and 6, each pass starting at 1. Because
            ' iret is overwritten on every pass, only the result of the i = 6 call reaches the
            ' check below.
            For i = 4 To 6
                iret = femap.feRenumberOpt(Global.femap.zDataType.FT_POINT, feSet.id, 1, i, 0, False, False, False)
            Next
            ' For example, if the i = 4 call returns 0 but the i = 6 call returns nonzero, the
            ' function still returns "".
            If iret = 0 Then
                Return "ポイント番号のリナンバに失敗しました。"
            End If

            feSet = Nothing
        Catch ex As Exception
            Return "ポイント番号のリナンバ中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
        Return ""
    End Function


    ''' <summary>
    ''' カーブを1から採番し直します。
    ''' </summary>
    ''' <returns>エラー文言。成功した場合は空の文字列""を返します。</returns>
    Public Function RenumberCurve() As String

        Try
            Dim feSet As Object = femap.feSet
            Dim feCurve As Object = femap.feCurve
            ' This follows the same sequence as RenumberPoint, but with FT_CURVE, so only curves
            ' are collected and renumbered.
            Dim iret As Integer = feSet.Clear()
            feSet.AddAll(Global.femap.zDataType.FT_CURVE)
            If femap.feRenumber(Global.femap.zDataType.FT_CURVE, feSet.id, 1) = 0 Then
                Return "カーブ番号のリナンバに失敗しました。"
            End If
            feSet = Nothing
        Catch ex As Exception
            Return "カーブ番号のリナンバ中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
        Return ""
    End Function


    ''' <summary>
    ''' カーブの番号を最適かつ、いい感じにリナンバします。
    ''' </summary>
    ''' <returns>エラー文言。成功した場合は空の文字列""を返します。</returns>
    Public Function RenumberCurveOpt() As String

        Try
            Dim feSet As Object = femap.feSet
            Dim feCurve As Object = femap.feCurve
            Dim iret As Integer
            iret = feSet.Clear()
            feSet.AddAll(Global.femap.zDataType.FT_CURVE)
            Dim i As Integer
            For i = 4 To 6
                ' As with points, the fourth argument cycles through 4, 5 and 6, and the last call
                ' alone decides the outcome.
                iret = femap.feRenumberOpt(Global.femap.zDataType.FT_CURVE, feSet.id, 1, i, 0, False, False, False)
            Next
            If iret = 0 Then
                Return "カーブ番号のリナンバに失敗しました。"
            End If

            feSet = Nothing
        Catch ex As Exception
            Return "カーブ番号のリナンバ中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' 節点を1から採番し直します。
    ''' </summary>
    ''' <returns>エラー文言。成功した場合は空の文字列""を返します。</returns>
    Public Function RenumberNode() As String

        Try
            Dim feSet As Object = femap.feSet
            ' Node renumbering uses the same clear, fill and renumber order, applied to FT_NODE.
            Dim iret As Integer = feSet.Clear()
            feSet.AddAll(Global.femap.zDataType.FT_NODE)
            ' A result of 0 here returns the node-specific message instead of the empty string.
            If femap.feRenumber(Global.femap.zDataType.FT_NODE, feSet.id, 1) = 0 Then
                Return "節点番号のリナンバに失敗しました。"
            End If
            feSet = Nothing
        Catch ex As Exception
            Return "節点番号のリナンバ中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
        Return ""
    End Function


    ''' <summary>
    ''' 節点を最適かつ、いい感じにリナンバします。
    ''' </summary>
    ''' <returns>エラー文言。成功した場合は空の文字列""を返します。</returns>
    Public Function RenumberNodeOpt() As String

        Try
            Dim feSet As Object = femap.feSet
            Dim iret As Integer
            iret = feSet.Clear()
            feSet.AddAll(Global.femap.zDataType.FT_NODE)
            Dim i As Integer
            For i = 4 To 6
                iret = femap.feRenumberOpt(Global.femap.zDataType.FT_NODE, feSet.id, 1, i, 0, False, False, False)
            Next

            If iret = 0 Then
                Return "節点番号のリナンバに失敗しました。"
            End If
            feSet = Nothing
        Catch ex As Exception
            Return "節点番号のリナンバ中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
        Return ""
    End Function


    ''' <summary>
    ''' 要素を1から採番し直します。
    ''' </summary>
    ''' <returns>エラー文言。成功した場合は空の文字列""を返します。</returns>
    Public Function RenumberElemment() As String

        Try
            Dim feSet As Object = femap.feSet
            Dim feElem As Object = femap.feElem
            ' This repeats the clear, fill and renumber steps for elements (FT_ELEM).
            Dim iret As Integer = feSet.Clear()
            feSet.AddAll(Global.femap.zDataType.FT_ELEM)
            If femap.feRenumber(Global.femap.zDataType.FT_ELEM, feSet.id, 1) = 0 Then
                Return "要素番号のリナンバに失敗しました。"
            End If
            feSet = Nothing
        Catch ex As Exception
            Return "要素番号のリナンバ中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' 要素を最適かつ、いい感じにリナンバします。
    ''' </summary>
    ''' <returns>エラー文言。成功した場合は空の文字列""を返します。</returns>
    Public Function RenumberElemmentOpt() As String

        Try
            Dim feSet As Object = femap.feSet
            Dim feElem As Object = femap.feElem
            Dim iret As Integer
            iret = feSet.Clear()
            feSet.AddAll(Global.femap.zDataType.FT_ELEM)

            Dim i As Integer
            For i = 4 To 6
                ' As in the other Opt routines, the loop runs with i from 4 to 6 and keeps only
                ' the last return code.
                iret = femap.feRenumberOpt(Global.femap.zDataType.FT_ELEM, feSet.id, 1, i, 0, False, False, False)
            Next
            If iret = 0 Then
                Return "要素番号のリナンバに失敗しました。"
            End If
            feSet = Nothing
        Catch ex As Exception
            Return "要素番号のリナンバ中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
        Return ""
    End Function


    ''' <summary>
    ''' サーフェイスを1から採番し直します。
    ''' </summary>
    ''' <returns>エラー文言。成功した場合は空の文字列""を返します。</returns>
    Public Function RenumberSurface() As String

        Try
            Dim feSet As Object = femap.feSet
            Dim sfc As Object = femap.fesurface
            ' Surfaces use FT_SURF in both AddAll and feRenumber, so the set and the renumber call
            ' must name the same type.
            Dim iret As Integer = feSet.Clear()
            feSet.AddAll(Global.femap.zDataType.FT_SURF)
            If femap.feRenumber(Global.femap.zDataType.FT_SURF, feSet.id, 1) = 0 Then
                Return "サーフェイス番号のリナンバに失敗しました。"
            End If
            feSet = Nothing
        Catch ex As Exception
            Return "サーフェイス番号のリナンバ中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' サーフェイスの番号を最適かつ、いい感じにリナンバします。
    ''' </summary>
    ''' <returns>エラー文言。成功した場合は空の文字列""を返します。</returns>
    Public Function RenumberSurfaceOpt() As String

        Try
            Dim feSet As Object = femap.feSet
            Dim sfc As Object = femap.fesurface
            Dim iret As Integer
            iret = feSet.Clear()
            feSet.AddAll(Global.femap.zDataType.FT_SURF)

            Dim i As Integer
            For i = 4 To 6
                ' The final surface pass with i = 6 supplies the iret checked below.
                iret = femap.feRenumberOpt(Global.femap.zDataType.FT_SURF, feSet.id, 1, i, 0, False, False, False)
            Next
            If iret = 0 Then
                Return "サーフェイス番号のリナンバに失敗しました。"
            End If
            feSet = Nothing
        Catch ex As Exception
            Return "サーフェイス番号のリナンバ中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
        ' Success is reported only by this empty string, so callers should test the result for
        ' emptiness rather than for a particular message.
        Return ""
    End Function


End Module
