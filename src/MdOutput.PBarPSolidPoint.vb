' Writes three sections of a text model file: beam properties, solid properties and points. Each
' section is a series of comma-separated records prefixed "BA", "SO" or "PO". Each function walks
' InIdx from 1 to MAX_INDEX, so records come out in ascending ID order whatever the storage order
' of Ba, So and Po. Two locals carry state between records. blnH marks the first record, which
' prints the section header and writes every field. gid0 remembers the previous record, so
' repeated values become blanks of the same width and the columns stay aligned. Each function
' returns "" on success or an error message.
Option Strict Off
Option Explicit On

Imports System.Math
Imports BELVOZA.MdFNC

Partial Module MdOutput

    '剛性 --------------------------------------------------------------------
    Public Function PutFileModelPBar(ByVal wFile) As String
        ' Any exception ends output and produces a message string instead, so callers must treat a
        ' non-empty return as failure.
        Try
            Dim gid1 As Integer = 0
            Dim gid0 As Integer = 0
            Dim sData As String = ""
            ' maxL is the widest trimmed title as measured by LenB, so that PadRightB pads every
            ' title to one column width.
            Dim maxL As Integer = 0
            Dim blnH As Boolean = True
            ' tmaxL plays the same role for the Type column.
            Dim tmaxL As Object = 0

            ' With no beams, nothing is written, not even the header.
            If num.Bar = 0 Then Return ""

            'タイトルの長さ
            For i As Integer = 1 To num.Bar
                ' This scans storage slots 1 to num.Bar directly, independent of ID order, since
                ' the width only needs the maximum.
                If maxL < LenB(Ba(i).Title.Trim) Then maxL = LenB(Ba(i).Title.Trim)
            Next

            '種類の長さ
            For i As Integer = 1 To num.Bar
                If tmaxL < LenB(Ba(i).Type.Trim) Then tmaxL = LenB(Ba(i).Type.Trim)
            Next

            'ID順でソート
            For id As Integer = 1 To MAX_INDEX
                ' An InIdx(id).Ba of 0 means no beam has this ID; any other value is the Ba slot
                ' to print.
                If InIdx(id).Ba = 0 Then Continue For

                gid1 = InIdx(id).Ba
                With Ba(gid1)
                    'ヘッダー
                    If blnH = True Then
                        ' The header is written only once, just before the first beam actually
                        ' printed.
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　梁プロパティデータ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    'データ (共通)
                    sData = "BA    ," & FormInt(FmtL.IntW, .id) & " , " & PadRightB(maxL, .Title.Trim)

                    '材料ID 
                    If blnH = True OrElse .mid <> Ba(gid0).mid Then
                        sData = sData & " ," & FormInt(FmtL.IntW, .mid)
                    Else
                        sData = sData & " ," & Space(FmtL.IntW)
                    End If

                    '梁種類
                    sData = sData & " , " & PadRightB(tmaxL, .Type.Trim)

                    ' In "INPUT" mode the section values are written explicitly. Each is compared
                    ' against zero, not against the previous record. The first record writes every
                    ' value even when zero, while later records blank out zeros.
                    If .Type = "INPUT" Then
                        '入力モード時
                        '断面積
                        If blnH = True OrElse .a <> 0 Then
                            ' Area, I1, I2, J and i12 use the exponent format FormExp. The
                            ' remaining values use FormDou.
                            sData = sData & " ," & FormExp(FmtL.ExpW, FmtL.ExpD, .a)
                        Else
                            sData = sData & " ," & Space(FmtL.ExpW)
                        End If

                        'I1
                        If blnH = True OrElse .i1 <> 0 Then
                            sData = sData & " ," & FormExp(FmtL.ExpW, FmtL.ExpD, .i1)
                        Else
                            sData = sData & " ," & Space(FmtL.ExpW)
                        End If

                        'I2
                        If blnH = True OrElse .i2 <> 0 Then
                            sData = sData & " ," & FormExp(FmtL.ExpW, FmtL.ExpD, .i2)
                        Else
                            sData = sData & " ," & Space(FmtL.ExpW)
                        End If

                        'J
                        If blnH = True OrElse .j <> 0 Then
                            sData = sData & " ," & FormExp(FmtL.ExpW, FmtL.ExpD, .j)
                        Else
                            sData = sData & " ," & Space(FmtL.ExpW)
                        End If

                        '非構造質量
                        If blnH = True OrElse .nsm <> 0 Then
                            sData = sData & " ," & FormDou(FmtL.DouW, FmtL.DouD, .nsm)
                        Else
                            sData = sData & " ," & Space(FmtL.DouW)
                        End If

                        'c1
                        If blnH = True OrElse .c1 <> 0 Then
                            sData = sData & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c1)
                        Else
                            sData = sData & " ," & Space(FmtL.DouW)
                        End If

                        'c2
                        If blnH = True OrElse .c2 <> 0 Then
                            sData = sData & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c2)
                        Else
                            sData = sData & " ," & Space(FmtL.DouW)
                        End If

                        'd1
                        If blnH = True OrElse .d1 <> 0 Then
                            sData = sData & " ," & FormDou(FmtL.DouW, FmtL.DouD, .d1)
                        Else
                            sData = sData & " ," & Space(FmtL.DouW)
                        End If

                        'd2
                        If blnH = True OrElse .d2 <> 0 Then
                            sData = sData & " ," & FormDou(FmtL.DouW, FmtL.DouD, .d2)
                        Else
                            sData = sData & " ," & Space(FmtL.DouW)
                        End If

                        'e1
                        If blnH = True OrElse .e1 <> 0 Then
                            sData = sData & " ," & FormDou(FmtL.DouW, FmtL.DouD, .e1)
                        Else
                            sData = sData & " ," & Space(FmtL.DouW)
                        End If

                        'e2
                        If blnH = True OrElse .e2 <> 0 Then
                            sData = sData & " ," & FormDou(FmtL.DouW, FmtL.DouD, .e2)
                        Else
                            sData = sData & " ," & Space(FmtL.DouW)
                        End If

                        'f1
                        If blnH = True OrElse .f1 <> 0 Then
                            sData = sData & " ," & FormDou(FmtL.DouW, FmtL.DouD, .f1)
                        Else
                            sData = sData & " ," & Space(FmtL.DouW)
                        End If

                        'f2
                        If blnH = True OrElse .f2 <> 0 Then
                            sData = sData & " ," & FormDou(FmtL.DouW, FmtL.DouD, .f2)
                        Else
                            sData = sData & " ," & Space(FmtL.DouW)
                        End If

                        'k1
                        If blnH = True OrElse .k1 <> 0 Then
                            sData = sData & " ," & FormDou(FmtL.DouW, FmtL.DouD, .k1)
                        Else
                            sData = sData & " ," & Space(FmtL.DouW)
                        End If

                        'k2
                        If blnH = True OrElse .k2 <> 0 Then
                            sData = sData & " ," & FormDou(FmtL.DouW, FmtL.DouD, .k2)
                        Else
                            sData = sData & " ," & Space(FmtL.DouW)
                        End If

                        'i12
                        If blnH = True OrElse .i12 <> 0 Then
                            ' i12 is the last field of an INPUT record.
                            sData = sData & " ," & FormExp(FmtL.ExpW, FmtL.ExpD, .i12)
                        Else
                            sData = sData & " ," & Space(FmtL.ExpW)
                        End If

                    ElseIf Not (Left(.Type, 1) = "J" Or Left(.Type, 1) = "U") AndAlso .di1 <> 0 Then
                        '断面リスト時
                        'di(1)-(6)
                        ' di(1)
                        sData = sData & " ," & FormDou(FmtL.DouW, FmtL.DouD, .di1)

                        ' di(2)
                        If .di2 <> 0 Then
                            ' Types starting with "J" or "U", or any record with di1 = 0, end
                            ' after the type column. Otherwise the dimensions di1 to di6 are
                            ' written until the first zero. For example, di1=100, di2=50, di3=0,
                            ' di4=10 writes only 100 and 50, so di4 is dropped.
                            sData = sData & " ," & FormDou(FmtL.DouW, FmtL.DouD, .di2)

                            ' di(3)
                            If .di3 <> 0 Then
                                sData = sData & " ," & FormDou(FmtL.DouW, FmtL.DouD, .di3)

                                ' di(4)
                                If .di4 <> 0 Then
                                    sData = sData & " ," & FormDou(FmtL.DouW, FmtL.DouD, .di4)

                                    ' di(5)
                                    If .di5 <> 0 Then
                                        sData = sData & " ," & FormDou(FmtL.DouW, FmtL.DouD, .di5)

                                        ' di(6)
                                        If .di6 <> 0 Then
                                            sData = sData & " ," & FormDou(FmtL.DouW, FmtL.DouD, .di6)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    'データ出力
                    wFile.WriteLine(sData)

                    '1レコード前のデータを保持
                    gid0 = gid1

                    'ヘッダー出力済
                    blnH = False
                End With
            Next

            ' Reached after every indexed beam has been written.
            Return ""

        Catch ex As Exception
            ' The writer passed in is closed here on failure, so the caller holds a closed writer
            ' afterwards.
            If Not (wFile Is Nothing) Then
                wFile.Close()
                wFile = Nothing
            End If
            ' The message joins the fixed text, the exception message and the stack trace with LF
            ' separators.
            Return "インプットデータ(梁プロパティ)の出力中に予期しないエラーが発生しました。" & ControlChars.Lf & ex.Message & ControlChars.Lf & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' Solid records use the same ID-ordered walk and repeat suppression as beams. Here all three
    ''' numeric fields (material, element shape and mappedlevel) are compared with the previous
    ''' record.
    ''' </summary>
    Public Function PutFileModelPSolid(ByVal wFile) As String
        Try
            Dim gid1 As Integer = 0
            Dim gid0 As Integer = 0
            Dim sData As String = ""
            Dim maxL As Integer = 0
            Dim blnH As Boolean = True

            ' With no solids, the section and its header are omitted.
            If num.Solid = 0 Then Return ""

            'タイトルの長さ
            For i As Integer = 1 To num.Solid
                If maxL < LenB(So(i).Title.Trim) Then maxL = LenB(So(i).Title.Trim)
            Next

            'ID順でソート
            For id As Integer = 1 To MAX_INDEX
                ' A zero So entry means no solid has this ID.
                If InIdx(id).So = 0 Then Continue For

                gid1 = InIdx(id).So
                With So(gid1)
                    'ヘッダー
                    If blnH = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　ソリッドプロパティデータ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    'データ (共通)
                    sData = "SO    ," & FormInt(FmtL.IntW, .id) & " , " & PadRightB(maxL, .Title.Trim)

                    '材料ID
                    If blnH = True OrElse .mid <> So(gid0).mid Then
                        sData = sData & " ," & FormInt(FmtL.IntW, .mid)
                    Else
                        sData = sData & " ," & Space(FmtL.IntW)
                    End If

                    '要素形状
                    If blnH = True OrElse .ElemShape <> So(gid0).ElemShape Then
                        sData = sData & " ," & FormInt(FmtL.IntW, .ElemShape)
                    Else
                        sData = sData & " ," & Space(FmtL.IntW)
                    End If

                    'メッシュサイズ
                    If blnH = True OrElse .mappedlevel <> So(gid0).mappedlevel Then
                        sData = sData & " ," & FormInt(FmtL.IntW, .mappedlevel)
                    Else
                        sData = sData & " ," & Space(FmtL.IntW)
                    End If

                    'データ出力
                    wFile.WriteLine(sData)

                    '1レコード前のデータを保持
                    gid0 = gid1

                    'ヘッダー出力済
                    blnH = False
                End With
            Next

            ' Success returns an empty string, as the other functions do.
            Return ""

        Catch ex As Exception
            ' On failure the writer is closed, as in the beam section.
            If Not (wFile Is Nothing) Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ('板プロパティ)の出力中に予期しないエラーが発生しました。" & ControlChars.Lf & ex.Message & ControlChars.Lf & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' Point records carry only an ID and X, Y, Z. Each coordinate is blanked when it equals the
    ''' previous printed point's value.
    ''' </summary>
    Public Function PutFileModelPoint(ByVal wFile) As String
        Try
            Dim gid1 As Integer = 0
            Dim gid0 As Integer = 0
            Dim sData As String = ""
            Dim blnH As Boolean = True

            ' With num.Point of 0, nothing is written.
            If num.Point = 0 Then Return ""

            'ID順でソート
            For id As Integer = 1 To MAX_INDEX
                ' IDs whose Gm entry has iType 600, 601, 602 or 640 are skipped before Po is
                ' checked. No point record is written for them even when InIdx(id).Po is set, and
                ' if every ID is skipped the header is never written.
                If Gm(InIdx(id).Gm).iType = 600 OrElse Gm(InIdx(id).Gm).iType = 601 OrElse Gm(InIdx(id).Gm).iType = 602 OrElse Gm(InIdx(id).Gm).iType = 640 Then Continue For
                ' A zero Po entry means no point has this ID.
                If InIdx(id).Po = 0 Then Continue For

                gid1 = InIdx(id).Po
                With Po(gid1)
                    'ヘッダー
                    If blnH = True Then
                        ' blnH is only cleared after a record is written, so skipped IDs never
                        ' trigger the header.
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　ポイントデータ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    'データ (共通)
                    sData = "PO    ," & FormInt(FmtL.IntW, .id)

                    'X座標
                    If blnH = True OrElse .x <> Po(gid0).x Then
                        sData = sData & " ," & FormDou(FmtL.DouW, FmtL.DouD, .x)
                    Else
                        sData = sData & " ," & Space(FmtL.DouW)
                    End If

                    'Y座標
                    If blnH = True OrElse .y <> Po(gid0).y Then
                        sData = sData & " ," & FormDou(FmtL.DouW, FmtL.DouD, .y)
                    Else
                        sData = sData & " ," & Space(FmtL.DouW)
                    End If

                    'Z座標
                    If blnH = True OrElse .z <> Po(gid0).z Then
                        sData = sData & " ," & FormDou(FmtL.DouW, FmtL.DouD, .z)
                    Else
                        sData = sData & " ," & Space(FmtL.DouW)
                    End If

                    'データ出力
                    wFile.WriteLine(sData)

                    '1レコード前のデータを保持
                    gid0 = gid1

                    'ヘッダー出力済
                    blnH = False
                End With
            Next

            ' Reached after every remaining indexed point has been written.
            Return ""

        Catch ex As Exception
            ' The same cleanup as the other sections: close the writer and report the error text.
            If Not (wFile Is Nothing) Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(ポイント)の出力中に予期しないエラーが発生しました。" & ControlChars.Lf & ex.Message & ControlChars.Lf & ex.StackTrace
        End Try
    End Function

End Module
