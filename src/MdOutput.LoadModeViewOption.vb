' Writes the static-load, eigenvalue, dynamic-load, view and option sections of a comma-separated
' input file, one record line per entry. Each writer walks InIdx from 1 to MAX_INDEX, takes a
' non-zero slot as an index into the shared arrays Lo, Eg, Dl or Vi, and writes a dashed header
' block before its first record. Numeric fields get fixed widths from FmtL through FormInt and
' FormDou. The load and dynamic-load writers compare each field with an earlier row and may write
' spaces of the same width instead. Each writer returns an empty string on success, or closes the
' file and returns an error message.
Partial Module MdOutput
    ''' <summary>
    ''' Writes one LO line per static load: id, Lid, padded title, a type token, scale, vector or
    ''' coefficient components and the point list. Several indices into Lo remember the last row of
    ''' each kind so repeated values can be written as spaces.
    ''' </summary>
    Public Function PutFileModelLoad(wFile As Object) As String
        Try
            If num.Load <> 0 Then
                Dim iel As Integer = 0              'データ番号
                ' Index of the previously written Lo row. It decides whether the type token and
                ' the scale are repeated.
                Dim ifx As Integer = 0              '一つ前のデータ
                Dim IntDouSame As Boolean = False   'IDより後の項目が同じフラグ
                Dim TypeSame As Boolean = False     'タイプが同じフラグ
                ' Index of the last row of types 26, 36, 46, 56, 66 or 81 to 86. Their two points
                ' are compared against this row.
                Dim ipr As Integer = 0              '一つ前の圧力のデータ
                ' iel_Fx counts consecutive force-type rows, and TypeSame is True only when it is
                ' 1. Types 24 and 26 reset it to 0.
                Dim iel_Fx As Integer = 0           '荷重データ番号
                Dim iel_PR As Integer = 0           '圧力データ番号
                ' Counts consecutive rows of types 31, 41, 51 and 61. Any other handled type
                ' resets it.
                Dim iel_Fe As Integer = 0
                ' Index of the last row of types 31, 41, 51 and 61. Its x, y and z arrays are
                ' compared with the current row's.
                Dim iln As Integer = 0
                Dim ivc As Integer = 0              '一つ前のベクトルのデータ
                Dim ipc As Integer = 0              '一つ前の係数(PC,PB)のデータ
                Dim s As String = ""
                Dim TitleLength As Integer = 0 'デフォルトは何も設定しない
                Dim wFirst As Boolean = True
                ' Keeps the type token from the last row whose type differed from its predecessor.
                ' It is not recomputed while the type repeats.
                Dim typ_save As String = ""

                ' The title column is padded to the longest trimmed title of all num.Load entries,
                ' so every LO line aligns.
                For i = 1 To num.Load
                    If TitleLength < LenB(Lo(i).Title.Trim) Then TitleLength = LenB(Lo(i).Title.Trim) 'タイトルの最大長
                Next

                ' Rows are emitted in InIdx order, not in Lo order. InIdx(ilo).Lo = 0 marks an
                ' unused slot.
                For ilo = 1 To MAX_INDEX
                    If InIdx(ilo).Lo <> 0 Then
                        iel = InIdx(ilo).Lo
                        With Lo(iel)
                            If wFirst Then
                                wFile.WriteLine("$----------------------------------------------------")
                                wFile.WriteLine("$　静荷重データ")
                                wFile.WriteLine("$----------------------------------------------------")
                            End If
                            '
                            s = "LO    ," & FormInt(FmtL.IntW, .id) & " , " & FormInt(FmtL.IntW, .Lid)
                            'タイトル
                            If TitleLength <> 0 Then
                                s = s & " , " & PadRightB(TitleLength, .Title.Trim)
                            Else
                                s = s & " , " & Space(TitleLength)
                            End If
                            '同じデータがある時の処理をする(IDより後の項目が同じデータ）
                            If ifx = 0 Then
                                ' The first written row has no predecessor, so its type token is
                                ' always written.
                                IntDouSame = False
                            Else
                                ' A type equal to the previous row's gets five spaces instead of
                                ' its four-letter token. The column width stays the same and the
                                ' reader can reuse the earlier type.
                                If .iType = Lo(ifx).iType Then
                                    '同じデータがある時
                                    s = s & " ,     "
                                    IntDouSame = True
                                Else
                                    '同じデータがない時
                                    IntDouSame = False
                                End If
                            End If

                            ' The token is a three-letter family plus a one-letter variant. For
                            ' example, iType 42 gives "MOM" then "P", making "MOMP". Types 35, 45,
                            ' 55 and 65 match no suffix case and keep only the family.
                            Select Case .iType
                                Case 31 To 36, 41 To 46, 51 To 56, 61 To 66
                                    If IntDouSame = False Then
                                        Select Case .iType
                                            Case 31 To 36
                                                typ_save = "FOR"
                                            Case 41 To 46
                                                typ_save = "MOM"
                                            Case 51 To 56
                                                typ_save = "DIS"
                                            Case 61 To 66
                                                typ_save = "ROT"
                                        End Select
                                        Select Case .iType
                                            Case 31, 41, 51, 61
                                                typ_save += "N"
                                            Case 32, 42, 52, 62
                                                typ_save += "P"
                                            Case 33, 43, 53, 63
                                                typ_save += "C"
                                            Case 34, 44, 54, 64
                                                typ_save += "S"
                                            Case 36, 46, 56, 66
                                                typ_save += "B"
                                        End Select
                                    End If
                            End Select

                            ' Coefficient rows use a two-letter family from the tens digit and a
                            ' suffix from iType Mod 10. For example, 73 gives "PC" and 3 gives
                            ' "FZ", making "PCFZ", and 86 gives "PBYE".
                            Select Case .iType
                                Case 71 To 76, 81 To 86
                                    If IntDouSame = False Then
                                        Select Case .iType
                                            Case 71 To 76
                                                typ_save = "PC"
                                            Case 81 To 86
                                                typ_save = "PB"
                                        End Select
                                        Select Case .iType Mod 10
                                            Case 1
                                                typ_save = typ_save & "FX"
                                            Case 2
                                                typ_save = typ_save & "FY"
                                            Case 3
                                                typ_save = typ_save & "FZ"
                                            Case 4
                                                typ_save = typ_save & "XE"
                                            Case 5
                                                typ_save = typ_save & "ZE"
                                            Case 6
                                                typ_save = typ_save & "YE"
                                        End Select
                                    End If
                            End Select
                            ' Besides adding the token, each case updates the run counters, which
                            ' decide TypeSame (full vector output) and wFirst (full coordinate
                            ' output) for this row.
                            Select Case .iType
                                Case 11
                                    If IntDouSame = False Then
                                        s = s & " , " & "GRAV"
                                    End If
                                    iel_Fx += 1
                                    ' Gravity counts toward the same run as the 31 to 66 and 71 to
                                    ' 86 force rows. Only the first row of such a run forces all
                                    ' components.
                                    TypeSame = (iel_Fx = 1)
                                    iel_Fe = 0
                                    iel_PR = 0
                                    wFirst = False
                                Case 24
                                    If IntDouSame = False Then
                                        s = s & " , " & "PRES"
                                    End If
                                    ' Pressure rows end every run, so the next force row starts
                                    ' with TypeSame True.
                                    iel_Fx = 0
                                    TypeSame = False
                                    iel_Fe = 0
                                    iel_PR = 0
                                    wFirst = False
                                Case 26
                                    If IntDouSame = False Then
                                        s = s & " , " & "PREB"
                                    End If
                                    iel_Fx = 0
                                    TypeSame = False
                                    iel_Fe = 0
                                    iel_PR += 1
                                    ' Only the first of consecutive rows of types 26, 36, 46, 56,
                                    ' 66 and 81 to 86 has wFirst True. It then writes both points
                                    ' in full.
                                    wFirst = (iel_PR = 1)

                                Case 31, 41, 61, 51
                                    If IntDouSame = False Then
                                        s = s & " , " & typ_save '2016.01.08
                                    End If
                                    iel_Fx += 1
                                    TypeSame = (iel_Fx = 1)
                                    iel_Fe = iel_Fe + 1
                                    iel_PR = 0
                                    ' Only the first of a run of 31/41/51/61 rows writes all
                                    ' coordinates. Later rows blank values equal to the
                                    ' previous row of the group.
                                    wFirst = (iel_Fe = 1)

                                ' These types count toward the force run but set wFirst False.
                                ' Their values come from the integer list p, which is never
                                ' blanked.
                                Case 32 To 34, 42 To 44, 52 To 54, 62 To 64, 71 To 76
                                    If IntDouSame = False Then
                                        s = s & " , " & typ_save '2016.01.08
                                    End If
                                    iel_Fx = iel_Fx + 1
                                    TypeSame = (iel_Fx = 1)
                                    iel_Fe = 0
                                    iel_PR = 0
                                    wFirst = False

                                ' These types share iel_PR with type 26. A run mixing them with 26
                                ' rows forces full points only on its first row.
                                Case 36, 46, 56, 66, 81 To 86   '1.6.33改 対応分追加
                                    If IntDouSame = False Then
                                        s = s & " , " & typ_save '2016.01.08
                                    End If
                                    iel_Fx = iel_Fx + 1
                                    TypeSame = (iel_Fx = 1)
                                    iel_Fe = 0
                                    iel_PR += 1
                                    wFirst = (iel_PR = 1)

                            End Select

                            'SCale
                            If ifx = 0 OrElse .sc <> Lo(ifx).sc Then
                                ' The scale is written on the first row and whenever it differs
                                ' from the previous row. Otherwise the field holds DouW spaces.
                                s = s & " ," & FormDou(FmtL.DouW, FmtL.DouD, .sc)
                            Else
                                s = s & " ," & Space(FmtL.DouW)
                            End If
                            '
                            Select Case .iType
                                Case 11, 31 To 36, 41 To 46, 51 To 56, 61 To 66
                                    ' Components are compared with Lo(ivc), the last row of this
                                    ' group, from which the reader fills a blank component.
                                    ' TypeSame forces all three values on the first row of a run
                                    ' of force-type rows.
                                    If TypeSame OrElse .Loadx <> Lo(ivc).Loadx Then
                                        s = s & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Loadx)
                                    Else
                                        s = s & " ," & Space(FmtL.DouW)
                                    End If
                                    If TypeSame OrElse .Loady <> Lo(ivc).Loady Then
                                        s = s & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Loady)
                                    Else
                                        s = s & " ," & Space(FmtL.DouW)
                                    End If
                                    If TypeSame OrElse .Loadz <> Lo(ivc).Loadz Then
                                        s = s & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Loadz)
                                    Else
                                        s = s & " ," & Space(FmtL.DouW)
                                    End If
                                    ' The next force-type row compares its components against this
                                    ' row.
                                    ivc = iel

                                Case 71 To 76, 81 To 86
                                    ' Coefficient rows have only two components. Unlike force
                                    ' rows, they are compared with Lo(ipc), the last coefficient
                                    ' row.
                                    If TypeSame OrElse .Loadx <> Lo(ipc).Loadx Then
                                        s = s & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Loadx)
                                    Else
                                        s = s & " ," & Space(FmtL.DouW)
                                    End If
                                    If TypeSame OrElse .Loady <> Lo(ipc).Loady Then
                                        s = s & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Loady)
                                    Else
                                        s = s & " ," & Space(FmtL.DouW)
                                    End If
                                    ipc = iel

                            End Select
                            '荷重値
                            Select Case .iType
                                ' Integer lists from p are written in full, one IntW field per
                                ' element, whatever the previous row held.
                                Case 24, 32 To 34, 42 To 44, 52 To 54, 62 To 64, 71 To 76
                                    For i = 0 To .p.Length - 1
                                        s = s & " ," & FormInt(FmtL.IntW, .p(i))
                                    Next
                                Case 31, 41, 51, 61
                                    For i = 0 To .x.Length - 1
                                        ' y and z are indexed by the length of x. A point past
                                        ' the end of Lo(iln) is written in full.
                                        If wFirst OrElse i >= Lo(iln).x.Length OrElse .x(i) <> Lo(iln).x(i) Then
                                            s = s & " ," & FormDou(FmtL.DouW, FmtL.DouD, .x(i))
                                        Else
                                            s = s & " ," & Space(FmtL.DouW)
                                        End If
                                        If wFirst OrElse i >= Lo(iln).y.Length OrElse .y(i) <> Lo(iln).y(i) Then
                                            s = s & " ," & FormDou(FmtL.DouW, FmtL.DouD, .y(i))
                                        Else
                                            s = s & " ," & Space(FmtL.DouW)
                                        End If
                                        If wFirst OrElse i >= Lo(iln).z.Length OrElse .z(i) <> Lo(iln).z(i) Then
                                            s = s & " ," & FormDou(FmtL.DouW, FmtL.DouD, .z(i))
                                        Else
                                            s = s & " ," & Space(FmtL.DouW)
                                        End If
                                    Next
                                    ' The next row of types 31, 41, 51 or 61 compares its points
                                    ' against this row.
                                    iln = iel
                                ' Exactly two points, indices 0 and 1, are written. Each
                                ' coordinate is compared with Lo(ipr) unless wFirst forces it.
                                Case 26, 36, 46, 56, 66, 81 To 86   '2015.02.26
                                    For i1 = 0 To 1
                                        If wFirst OrElse .x(i1) <> Lo(ipr).x(i1) Then
                                            s = s & " ," & FormDou(FmtL.DouW, FmtL.DouD, .x(i1))
                                        Else
                                            s = s & " ," & Space(FmtL.DouW)
                                        End If
                                        If wFirst OrElse .y(i1) <> Lo(ipr).y(i1) Then
                                            s = s & " ," & FormDou(FmtL.DouW, FmtL.DouD, .y(i1))
                                        Else
                                            s = s & " ," & Space(FmtL.DouW)
                                        End If
                                        If wFirst OrElse .z(i1) <> Lo(ipr).z(i1) Then
                                            s = s & " ," & FormDou(FmtL.DouW, FmtL.DouD, .z(i1))
                                        Else
                                            s = s & " ," & Space(FmtL.DouW)
                                        End If

                                    Next
                                    ' The next row of these types compares its points against this
                                    ' row.
                                    ipr = iel
                            End Select

                            wFile.WriteLine(s)
                            ' This row becomes the reference for the next row's type token and
                            ' scale comparisons.
                            ifx = iel
                            wFirst = False

                        End With
                    End If
                Next
            End If
            Return ""
        Catch ex As Exception
            ' Any exception closes the writer. Clearing wFile only affects this method's copy of
            ' the reference, because the parameter is passed ByVal.
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            ' The returned text holds the exception message and stack trace. Callers can tell
            ' failure from success by a non-empty result.
            Return "インプットデータ(静荷重条件)の出力中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' モデルCUI対応 固有値解析条件出力
    ''' </summary>
    ''' <param name="wFile"></param>
    ''' <returns></returns>
    Public Function PutFileModelMode(wFile As Object) As String
        Try
            ' Writes one EI line per eigenvalue entry in InIdx order, holding its id and maximum
            ' frequency. Nothing is written when num.Eigen is 0.
            If num.Eigen <> 0 Then
                Dim ie As Integer
                Dim s As String = ""
                Dim wFirst As Boolean = True

                ' Slots with InIdx(ilo).Eg = 0 are skipped. The header prints before the first
                ' entry found, because wFirst is cleared after each line.
                For ilo = 1 To MAX_INDEX
                    If InIdx(ilo).Eg <> 0 Then
                        ie = InIdx(ilo).Eg
                        With Eg(ie)
                            If wFirst Then
                                wFile.WriteLine("$----------------------------------------------------")
                                wFile.WriteLine("$　固有値解析データ")
                                wFile.WriteLine("$----------------------------------------------------")
                            End If
                            ' One EI line is written per entry, with the maximum frequency. No
                            ' fields are blanked here.
                            s = "EI    ," & FormInt(FmtL.IntW, .id) & " ," & FormDou(FmtL.DouW, FmtL.DouD, .FreqMax)  '最大振動数　2016.01.12 追加
                            wFile.WriteLine(s)
                            wFirst = False
                        End With
                    End If
                Next
            End If
            Return ""
        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(固有値解析条件)の出力中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' モデルCUI対応 動荷重条件出力
    ''' </summary>
    ''' <param name="wFile"></param>
    ''' <returns></returns>
    Public Function PutFileModeDload(wFile As Object) As String
        Try
            ' Writes one DL line per dynamic load: id, two scale factors, tid, damping, then the
            ' optional sheet and condition columns.
            If num.Dload <> 0 Then
                Dim idl As Integer = 0
                ' Index of the previously written Dl entry. It starts at 0, and OrElse skips the
                ' Dl(Last) comparison while wFirst is True.
                Dim Last As Integer = 0
                Dim s As String = ""
                Dim wFirst As Boolean = True
                Dim TitleLength As Integer = 0 'デフォルトは何も設定しない
                Dim CondLength As Integer = 0

                ' A sheet column is written only when some entry has a non-empty trimmed sheet.
                ' Its width is the largest LenB of the trimmed sheet names.
                For i = 1 To num.Dload
                    If TitleLength < LenB(Dl(i).Sheet.Trim) Then TitleLength = LenB(Dl(i).Sheet.Trim) 'タイトルの最大長
                Next

                ' Condition texts get their own column width, computed the same way from the
                ' trimmed Cond values.
                For i = 1 To num.Dload
                    If CondLength < LenB(Dl(i).Cond.Trim) Then CondLength = LenB(Dl(i).Cond.Trim)
                Next

                For ilo = 1 To MAX_INDEX
                    If InIdx(ilo).Dl <> 0 Then
                        idl = InIdx(ilo).Dl
                        With Dl(idl)
                            If wFirst Then
                                wFile.WriteLine("$----------------------------------------------------")
                                wFile.WriteLine("$　動荷重データ")
                                wFile.WriteLine("$----------------------------------------------------")
                            End If
                            s = "DL    ," & FormInt(FmtL.IntW, .id)

                            ' Each field is written when wFirst is True or its value differs from
                            ' Dl(Last). Otherwise spaces of the same width keep the columns
                            ' aligned.
                            If wFirst OrElse .sc1 <> Dl(Last).sc1 Then
                                s = s & " ," & FormDou(FmtL.DouW, FmtL.DouD, .sc1)
                            Else
                                s = s & " ," & Space(FmtL.DouW)
                            End If

                            If wFirst OrElse .sc2 <> Dl(Last).sc2 Then
                                s = s & " ," & FormDou(FmtL.DouW, FmtL.DouD, .sc2)
                            Else
                                s = s & " ," & Space(FmtL.DouW)
                            End If

                            ' tid is an integer field, so its space filler uses IntW rather than
                            ' DouW.
                            If wFirst OrElse .tid <> Dl(Last).tid Then
                                s = s & " ," & FormInt(FmtL.IntW, .tid)
                            Else
                                s = s & " ," & Space(FmtL.IntW)
                            End If

                            If wFirst OrElse .damp <> Dl(Last).damp Then
                                s = s & " ," & FormDou(FmtL.DouW, FmtL.DouD, .damp)
                            Else
                                s = s & " ," & Space(FmtL.DouW)
                            End If

                            ' With a width of 0 the whole sheet column, separator included, is
                            ' left out of every line.
                            If TitleLength <> 0 Then
                                If wFirst OrElse .Sheet.Trim <> Dl(Last).Sheet.Trim Then
                                    s = s & " , " & PadRightB(TitleLength, .Sheet.Trim)
                                Else
                                    s = s & " , " & Space(TitleLength)
                                End If
                            End If
                            If CondLength <> 0 Then

                                If wFirst OrElse .Cond.Trim <> Dl(Last).Cond.Trim Then
                                    s = s & " , " & PadRightB(CondLength, .Cond.Trim)
                                Else
                                    s = s & " , " & Space(TitleLength)
                                End If
                            End If


                            wFile.WriteLine(s)
                            ' The next row compares its fields against this entry.
                            Last = idl
                        End With
                    End If
                Next
            End If
            Return ""
        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(動荷重)の出力中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' モデルCUI対応 ビューデータ出力
    ''' </summary>
    ''' <param name="wFile"></param>
    ''' <returns></returns>
    Public Function PutFileModelView(wFile As Object) As String
        Try
            ' Writes one VIRO line per view: id, padded title, a one-letter view code and, for
            ' code 0 only, three rotation angles.
            If num.View <> 0 Then
                Dim iv As Integer = 0
                Dim s As String = ""
                Dim wFirst As Boolean = True
                ' .iType indexes this array directly, so it must lie in 0 to 9. Index 0 maps to a
                ' blank code and is the only case that writes RotaX, RotaY and RotaZ.
                Dim VieType() = {" ", "T", "B", "R", "L", "F", "K", "O", "E", "I"}
                Dim TitleLength As Integer = 0

                For i = 1 To num.View
                    ' Titles are padded to the longest trimmed title so the code column aligns
                    ' across all VIRO lines.
                    If TitleLength < LenB(Vi(i).Title.Trim) Then TitleLength = LenB(Vi(i).Title.Trim) 'タイトルの最大長
                Next

                For ilo = 1 To MAX_INDEX
                    If InIdx(ilo).Vi <> 0 Then
                        iv = InIdx(ilo).Vi
                        With Vi(iv)
                            If wFirst Then
                                wFile.WriteLine("$----------------------------------------------------")
                                wFile.WriteLine("$　ビューデータ")
                                wFile.WriteLine("$----------------------------------------------------")
                            End If
                            ' The title is always padded here, even when every title is empty and
                            ' TitleLength is 0.
                            s = "VIRO  , " & FormInt(FmtL.IntW, .id) & " , " & PadRightB(TitleLength, .Title.Trim) & " , " & VieType(.iType)
                            If .iType = 0 Then
                                s = s & " , " & FormDou(FmtL.DouW, FmtL.DouD, .RotaX) & " , " _
                                & FormDou(FmtL.DouW, FmtL.DouD, .RotaY) & " , " _
                                & FormDou(FmtL.DouW, FmtL.DouD, .RotaZ)
                            End If
                            wFile.WriteLine(s)
                            wFirst = False
                        End With
                    End If
                Next
            End If
            Return ""
        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(ビュー)の出力中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' モデルCUI対応 オプション
    ''' </summary>
    ''' <param name="wFile"></param>
    ''' <returns></returns>
    Public Function PutFileModelOption(wFile As Object) As String
        Try
            Dim s As String = ""

            ' Unlike the other writers, the option section is written unconditionally, with no
            ' count check.
            wFile.WriteLine("$----------------------------------------------------")
            wFile.WriteLine("$　オプション")
            wFile.WriteLine("$----------------------------------------------------")

            'OPEX.
            With Opt

                ' A blank command name is filled from the application's saved settings, section
                ' "Option". The key is the solver's name plus "_Com" and the default is empty. The
                ' value is stored back into Opt, so later calls see it.
                If .CommandName.Trim.Length = 0 Then .CommandName = GetSetting(My.Application.Info.ProductName, "Option", SolVerName(Main.Solver) & "_Com", "")

                ' The command name and its parameters are written as given, with no width
                ' formatting.
                s = "OPEX  , " & .CommandName & " , " & .CommandPara
                wFile.WriteLine(s)

                'OPaND 千分率
                s = "OPND  , " & CStr(.ErDou) & " , " & CStr(.ErDoa) & " , " & CStr(.ErRbe) & " , " & CStr(.ErMpc)
                ' The four tolerance values are written with CStr rather than FmtL widths.
                wFile.WriteLine(s)


                s = "OPBA  , "

                ' The bar-calculation flag is written as 1 or 0. Four rounding and decimal pairs
                ' follow: A, I, O and K.
                If Opt.flagBarCalc Then
                    s &= " 1 , "
                Else
                    s &= " 0 , "
                End If
                s &= CStr(.iRoundA) & " , " & CStr(.iDecA) & " , " &
                     CStr(.iRoundI) & " , " & CStr(.iDecI) & " , " &
                     CStr(.iRoundO) & " , " & CStr(.iDecO) & " , " &
                     CStr(.iRoundK) & " , " & CStr(.iDecK)
                wFile.WriteLine(s)

                'OPOU
                With FmtL
                    ' Records the FmtL widths and decimals that size every numeric field written
                    ' by the other methods in this file.
                    s = "OPOU  , " & CStr(.IntW) & " , " & CStr(.DouW) & " , " & CStr(.DouD) & " , " & CStr(.ExpW) & " , " & CStr(.ExpD)
                    wFile.WriteLine(s)
                End With
            End With
            ' Returning an empty string signals that all four option lines were written.
            Return ""
        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(オプション)の出力中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' Right-aligns an integer in a field of iw characters. For example, FormInt(5, 42) gives "
    ''' 42". A value longer than iw is returned unpadded, because PadLeft never truncates, so that
    ''' field widens.
    ''' </summary>
    Public Function FormInt(ByVal iw As Integer, ByVal ival As Integer) As String
        FormInt = ival.ToString.PadLeft(iw, " "c)
    End Function

End Module
