' Expands the repeat-copy records for solid-edit and solid-slice geometry into new entries of the
' shared geometry table Gm. Each function walks its copy-record array. For every existing ID in a
' record's range, it appends a duplicate to Gm, increments num.Geometry and registers the new ID
' in InIdx, so later lookups and duplicate checks in the same run see it. IDs referenced inside
' each copy are shifted by the record's matching increment times the repetition number. Both
' functions return an empty string on success, or the first problem's message at once, leaving
' entries already appended in place.
Partial Module MdInput
#Region "ソリッド生成"
    ''' <summary>
    ''' ソリッド生成(｢ソリッド編集｣(コピー))入力補間処理
    ''' </summary>
    ''' <returns>エラーメッセージ</returns>
    ''' <remarks></remarks>
    Public Function ModelCopyEditSolid() As String
        ' Holds the most recently generated ID. It is declared outside the loops so that each
        ' later stage can use it as the end of its source range; it stays 0 if nothing has been
        ' copied yet.
        Dim wb As Integer
        Try
            Dim w As String
            ' Copy records are 1-based, running from 1 to num.CopyEso; an empty set just falls
            ' through to the success return.
            For i = 1 To num.CopyEso
                With CopyEso(i)
                    ' The range starts as idf..idl. The inc, incCu, incSu and incSo arrays are
                    ' indexed by stage j, parallel to n.
                    Dim ji1 = .idf
                    Dim ji2 = .idl
                    Dim incw1 = .inc
                    Dim incCu1 = .incCu
                    Dim incSu1 = .incSu
                    Dim incSo1 = .incSo
                    ' Each stage j makes n(j) copies. From the second stage on, the source range
                    ' runs from idf to the last ID generated so far, so earlier copies are copied
                    ' again.
                    For j = 0 To .n.Length - 1
                        ' Example: idf=10, idl=12, inc(0)=100, n(0)=2 creates 110-112 and 210-212,
                        ' leaving wb=212. Stage 1 then copies every existing ID in 10..212 by
                        ' inc(1).
                        If j <> 0 Then
                            ji2 = wb
                        End If
                        For k = 1 To .n(j)
                            For jj = ji1 To ji2
                                ' Gaps in the ID range are skipped; only IDs that already map to a
                                ' geometry entry are copied.
                                If InIdx(jj).Gm <> 0 Then
                                    ' The new ID is the source ID plus the stage increment times
                                    ' the repetition count, e.g. jj=11, inc=100, k=2 gives 211.
                                    wb = jj + incw1(j) * k
                                    ' A target ID that is already occupied aborts the whole
                                    ' operation, so the increment must clear every ID in the range
                                    ' for every repetition.
                                    If InIdx(wb).Gm <> 0 Then
                                        w = "ソリッド編集データのコピーID:" + jj.ToString + "が既存ID:" + wb.ToString + "データと重複しました。" + vbLf +
                                            "最初のID:" + .idf.ToString + "と最後のID:" + .idl.ToString + "の形状の繰り返しデータの増分値をチェックして下さい。"
                                        Return w
                                    End If


                                    ' The new geometry is appended at the end of Gm, and InIdx
                                    ' maps the new ID to that slot; the source slot ik is read
                                    ' before anything else changes.
                                    num.Geometry += 1
                                    Dim ik = InIdx(jj).Gm
                                    With Gm(num.Geometry)
                                        .id = wb
                                        InIdx(wb).Gm = num.Geometry
                                        .iType = Gm(ik).iType

                                        ' Only types 180-190 get parameters and references copied;
                                        ' any other type keeps just its ID and type.
                                        Select Case .iType
                                            Case 180 To 190
                                                ' The record's iType says which kind of ID the user
                                                ' supplied: 0 for 182/183, 1 for 180/185, 2 for 181
                                                ' and 186-190, and 3 for 184. Any mismatch returns
                                                ' an error naming the offending source ID.
                                                Select Case .iType
                                                    Case 182, 183
                                                        If CopyEso(i).iType <> 0 Then
                                                            w = "ソリッド編集データのコピー中にエラーが発生しました。" + vbLf +
                                                                "コピーID:" + ji1.ToString + "～" + ji2.ToString + "のID" + jj.ToString + "はカーブIDで入力されています。"
                                                            Return w
                                                        End If
                                                    Case 180, 185
                                                        If CopyEso(i).iType <> 1 Then
                                                            w = "ソリッド編集データのコピー中にエラーが発生しました。" + vbLf +
                                                                "コピーID:" + ji1.ToString + "～" + ji2.ToString + "のID" + jj.ToString + "はサーフェイIDで入力されています。"
                                                            Return w
                                                        End If
                                                    Case 181, 186 To 190
                                                        If CopyEso(i).iType <> 2 Then
                                                            w = "ソリッド編集データのコピー中にエラーが発生しました。" + vbLf +
                                                                "コピーID:" + ji1.ToString + "～" + ji2.ToString + "のID" + jj.ToString + "はソリッドIDで入力されています。"
                                                            Return w
                                                        End If
                                                    Case 184
                                                        If CopyEso(i).iType <> 3 Then
                                                            w = "ソリッド編集データのコピー中にエラーが発生しました。" + vbLf +
                                                                "コピーID:" + ji1.ToString + "～" + ji2.ToString + "のID" + jj.ToString + "はソリッドIDとサーフェイスIDで入力されています。"
                                                            Return w
                                                        End If
                                                End Select
                                                ' Scalar parameters are copied unchanged. The p1/p2
                                                ' references are shifted by the solid increment, but
                                                ' only when nonzero, so an unset reference stays 0.
                                                Select Case .iType
                                                    Case 180
                                                        .Tol = Gm(ik).Tol
                                                    Case 182
                                                        .Rad = Gm(ik).Rad
                                                    Case 183
                                                        .Leng = Gm(ik).Leng
                                                    Case 184
                                                        .Thic = Gm(ik).Thic
                                                        If Gm(ik).p1 <> 0 Then .p1 = Gm(ik).p1 + incSo1(j) * k
                                                    Case 187
                                                        If Gm(ik).p1 <> 0 Then .p1 = Gm(ik).p1 + incSo1(j) * k
                                                    Case 188, 189
                                                        If Gm(ik).p1 <> 0 Then .p1 = Gm(ik).p1 + incSo1(j) * k
                                                        If Gm(ik).p2 <> 0 Then .p2 = Gm(ik).p2 + incSo1(j) * k
                                                End Select
                                                ' Reference lists are shifted by the curve, surface
                                                ' or solid increment according to type. Types 188
                                                ' and 189 copy no list here.
                                                Select Case .iType
                                                    Case 182, 183
                                                        Dim w1(Gm(ik).lid.Length - 1) As Integer
                                                        For l = 0 To Gm(ik).lid.Length - 1
                                                            ' The offset is applied to the magnitude and the
                                                            ' sign is restored, e.g. lid=-12, incCu=100, k=2
                                                            ' gives -(12+200)=-212. A zero entry makes the
                                                            ' division NaN, so CInt throws and the Catch reports
                                                            ' it.
                                                            w1(l) = CInt(Gm(ik).lid(l) / Math.Abs(Gm(ik).lid(l)) * (Math.Abs(Gm(ik).lid(l)) + incCu1(j) * k))
                                                        Next
                                                        .nId = Gm(ik).nId
                                                        .lid = w1
                                                    Case 180, 184, 185
                                                        Dim w4(Gm(ik).lid.Length - 1) As Integer
                                                        For l = 0 To Gm(ik).lid.Length - 1
                                                            w4(l) = CInt(Gm(ik).lid(l) / Math.Abs(Gm(ik).lid(l)) * (Math.Abs(Gm(ik).lid(l)) + incSu1(j) * k))
                                                        Next
                                                        .nId = Gm(ik).nId
                                                        .lid = w4
                                                    Case 181, 186, 187, 190
                                                        Dim w4(Gm(ik).lid.Length - 1) As Integer
                                                        For l = 0 To Gm(ik).lid.Length - 1
                                                            w4(l) = CInt(Gm(ik).lid(l) / Math.Abs(Gm(ik).lid(l)) * (Math.Abs(Gm(ik).lid(l)) + incSo1(j) * k))
                                                        Next
                                                        .nId = Gm(ik).nId
                                                        .lid = w4
                                                End Select
                                            ' Types outside 180-190 are left with only their id
                                            ' and iType set.
                                            Case Else

                                        End Select

                                    End With
                                End If
                            Next
                        Next
                    Next

                End With

            Next
            ' An empty string signals success to the caller.
            Return ""
        Catch ex As Exception
            ' Any exception, such as an index outside InIdx or Gm, is turned into a message with
            ' the exception text and stack trace instead of propagating.
            Return "｢ソリッド編集｣データのコピー中に予期しないエラーが発生しました。" + vbLf +
                   ex.Message + vbLf + ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' ソリッド生成(｢ソリッド分割｣(コピー))入力補間処理
    ''' </summary>
    ''' <returns>エラーメッセージ</returns>
    ''' <remarks></remarks>
    Public Function ModelCopySliceSolid() As String
        ' As in the edit copy, this keeps the last generated ID so that later stages can extend
        ' their source range to it.
        Dim wb As Integer
        Try
            Dim w As String
            ' The CopySso records are processed in order from 1 to num.CopySso, each with its own
            ' stage arrays inc, incSu, incSo and n.
            For i = 1 To num.CopySso
                With CopySso(i)
                    Dim ji1 = .idf
                    Dim ji2 = .idl
                    Dim incw1 = .inc
                    Dim incSu1 = .incSu
                    Dim incSo1 = .incSo
                    Dim ik As Integer

                    For j = 0 To .n.Length - 1
                        ' For stages after the first, the range end moves to the last generated
                        ' ID, so earlier copies are replicated too. If nothing was copied yet, wb
                        ' is 0 and the range is empty.
                        If j <> 0 Then
                            ji2 = wb
                        End If
                        For k = 1 To .n(j)
                            For jj = ji1 To ji2
                                If InIdx(jj).Gm <> 0 Then
                                    ' The target ID is computed the same way: source ID plus stage
                                    ' increment times repetition.
                                    wb = jj + incw1(j) * k
                                    ' An occupied target ID stops processing and returns the
                                    ' duplicate message; earlier copies stay in Gm.
                                    If InIdx(wb).Gm <> 0 Then
                                        w = "ソリッド分割データのコピーID:" + jj.ToString + "が既存ID:" + wb.ToString + "データと重複しました。" + vbLf +
                                            "最初のID:" + .idf.ToString + "と最後のID:" + .idl.ToString + "の形状の繰り返しデータの増分値をチェックして下さい。"
                                        Return w
                                    End If


                                    ' The entry is appended and registered in InIdx before its
                                    ' fields are filled from the source slot ik.
                                    num.Geometry += 1
                                    ik = InIdx(jj).Gm
                                    With Gm(num.Geometry)
                                        .id = wb
                                        InIdx(wb).Gm = num.Geometry
                                        .iType = Gm(ik).iType
                                        ' DradL is copied for every type, including those that
                                        ' fall to Case Else.
                                        .DradL = Gm(ik).DradL
                                        Select Case .iType

                                            Case 200 To 213
                                                ' The type must match the record's iType: 200, 201,
                                                ' 210 and 211 need 1, while 202, 203 and 213 need 0.
                                                ' Type 212 has no check.
                                                Select Case .iType
                                                    Case 200, 201, 210, 211
                                                        If CopySso(i).iType <> 1 Then
                                                            w = "ソリッド分割データのコピー中にエラーが発生しました。" + vbLf +
                                                                "コピーID:" + ji1.ToString + "～" + ji2.ToString + "のID" + jj.ToString + "はソリッドIDで入力されています。"
                                                            Return w
                                                        End If
                                                    Case 202, 203, 213
                                                        If CopySso(i).iType <> 0 Then
                                                            w = "ソリッド分割データのコピー中にエラーが発生しました。" + vbLf +
                                                                "コピーID:" + ji1.ToString + "～" + ji2.ToString + "のID" + jj.ToString + "はサーフェイIDで入力されています。"
                                                            Return w
                                                        End If
                                                End Select
                                                ' The geometric parameters for each type are copied
                                                ' as they stand; only the t1 reference moves.
                                                Select Case .iType
                                                    Case 200, 201
                                                        .p1 = Gm(ik).p1
                                                        .p2 = Gm(ik).p2
                                                        .p3 = Gm(ik).p3
                                                    Case 202
                                                        ' The t1 reference is shifted by the surface
                                                        ' increment when set, e.g. t1=5, incSu=50, k=3 gives
                                                        ' 155; 0 stays 0.
                                                        If Gm(ik).t1 <> 0 Then .t1 = Gm(ik).t1 + incSu1(j) * k
                                                    Case 203
                                                        .iDirMode = Gm(ik).iDirMode
                                                        .iOperation = Gm(ik).iOperation
                                                        .Leng = Gm(ik).Leng
                                                        .p1 = Gm(ik).p1
                                                        .p2 = Gm(ik).p2
                                                        If Gm(ik).t1 <> 0 Then .t1 = Gm(ik).t1 + incSu1(j) * k
                                                    Case 210, 211
                                                        .iRota = Gm(ik).iRota
                                                        .c1 = Gm(ik).c1
                                                        .sVe1 = Gm(ik).sVe1
                                                        .sVe2 = Gm(ik).sVe2
                                                    Case 213
                                                        .iRota = Gm(ik).iRota
                                                        .iDirMode = Gm(ik).iDirMode
                                                        .iOperation = Gm(ik).iOperation
                                                        .sVe1 = Gm(ik).sVe1
                                                        .sVe2 = Gm(ik).sVe2
                                                        .Leng = Gm(ik).Leng
                                                        If Gm(ik).t1 <> 0 Then .t1 = Gm(ik).t1 + incSu1(j) * k
                                                End Select

                                                ' Only types 200, 201, 210 and 211 carry a reference
                                                ' list, shifted by the solid increment with its sign
                                                ' kept.
                                                Select Case .iType
                                                    Case 200, 201, 210, 211
                                                        Dim w4(Gm(ik).lid.Length - 1) As Integer
                                                        For l = 0 To Gm(ik).lid.Length - 1
                                                            ' The sign is taken from lid/|lid| and the increment
                                                            ' is added to the magnitude, so a reversed reference
                                                            ' stays reversed after the shift.
                                                            w4(l) = CInt(Gm(ik).lid(l) / Math.Abs(Gm(ik).lid(l)) *
                                                                    (Math.Abs(Gm(ik).lid(l)) + incSo1(j) * k))
                                                        Next
                                                        .nId = Gm(ik).nId
                                                        .lid = w4
                                                End Select
                                            ' Types outside 200-213 keep their id, iType and DradL
                                            ' only.
                                            Case Else

                                        End Select

                                    End With
                                End If
                            Next
                        Next
                    Next

                End With

            Next
            ' An empty string tells the caller that every copy record was expanded.
            Return ""
        Catch ex As Exception
            ' Unexpected exceptions are returned as a message with the exception text and stack
            ' trace.
            Return "｢ソリッド編集｣データのコピー中に予期しないエラーが発生しました。" + vbLf +
                   ex.Message + vbLf + ex.StackTrace
        End Try
    End Function

#End Region

End Module
