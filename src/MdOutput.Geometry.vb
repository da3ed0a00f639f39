Option Strict Off
Option Explicit On

Partial Module MdOutput

    ''-------------------------------------------------------------------------------
    ''   ラインデータ出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelLine(ByVal wFile As Object) As String

        ' iLin walks the InIdx positions and LinPre holds the Gm slot of the record being written.
        ' GmPre holds the slot of the last line actually written. Flg stays True until the first
        ' line record is out; it controls both the section header and whether the
        ' repeat-suppression below may apply.
        Dim iLin As Integer
        Dim LinPre As Integer
        Dim GmPre As Integer
        Dim Cmd As String
        Dim i As Integer
        Dim Flg As Boolean

        ' Any exception inside the loop ends in the Catch below, so the return value is the
        ' status: an empty string on success, otherwise a message for the user. wFile is typed
        ' Object and Option Strict is Off, so WriteLine and Close are late-bound calls on whatever
        ' writer the caller passes in.
        Try

            ' With no geometry records there is nothing to scan. Returning the empty string
            ' reports success, and no section header is written.
            If num.Geometry = 0 Then Return ""

            ' GmPre starts at 0, but Gm(0) is never read for the first record. The Flg = True test
            ' comes first in each OrElse chain below and short-circuits the comparisons.
            GmPre = 0
            Cmd = ""
            Flg = True
            ' Records are visited in InIdx order, not in Gm storage order, and an entry whose Gm
            ' is 0 is skipped. The other geometry writers in this file walk the same InIdx table
            ' and keep only their own iType ranges, which do not overlap. A geometry record
            ' therefore appears in at most one section.
            For iLin = 1 To MAX_INDEX
                If InIdx(iLin).Gm = 0 Then Continue For
                LinPre = InIdx(iLin).Gm

                With Gm(LinPre)
                    ' Only iType 0 to 18 are line records. 0-9 refer to existing points or curves,
                    ' and 10-18 are the variants marked in their comments as taking coordinates.
                    ' Any other type is left to the curve, circle, spline, edit and ID writers.
                    If .iType < 0 OrElse .iType > 18 Then Continue For
                    ' The header goes out just before the first accepted record, so a model
                    ' without any line types gets no line section at all.
                    If Flg = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　ラインデータ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    ' Every command name here is six characters padded with spaces and followed by
                    ' a comma. The id that comes right after it therefore starts in the same
                    ' column on every line record.
                    Select Case .iType
                        Case 0                                          '2点
                            Cmd = "LIP   ,"
                        Case 1                                          '水平線
                            Cmd = "LIPH  ,"
                        Case 2                                          '鉛直線
                            Cmd = "LIPV  ,"
                        Case 3                                          '平行線
                            Cmd = "LIPP  ,"
                        Case 4                                          '角度線
                            Cmd = "LIPA  ,"
                        Case 5                                          '角度線(ラインからの角度)
                            Cmd = "LIPC  ,"
                        Case 6                                          '点と接線
                            Cmd = "LIPT  ,"
                        Case 7                                          'オフセット
                            Cmd = "LIPO  ,"
                        Case 8                                          '線と接線
                            Cmd = "LICC  ,"
                        Case 9                                          '中線
                            Cmd = "LICM  ,"
                        Case 10                                         '2点(座標)
                            Cmd = "LIN   ,"
                        Case 11                                         '水平線(座標)
                            Cmd = "LINH  ,"
                        Case 12                                         '鉛直線(座標)
                            Cmd = "LINV  ,"
                        Case 13                                         '平行線(座標)
                            Cmd = "LINP  ,"
                        Case 14                                         '角度線(座標)
                            Cmd = "LINA  ,"
                        Case 15                                         '角度線(ラインからの角度、座標)
                            Cmd = "LINC  ,"
                        Case 16                                         '点と接線(座標)
                            Cmd = "LINT  ,"
                        Case 17                                         'オフセット(座標)
                            Cmd = "LINO  ,"
                        Case 18                                         '線と接線(座標)
                            Cmd = "LICN  ,"
                    End Select

                    ' No separator is added before the id because the command string already ends
                    ' in a comma. Every later field is preceded by " ,".
                    Cmd = Cmd & FormInt(FmtL.IntW, .id)
                    'pid 空欄は直前のラインの値
                    If Flg = True OrElse .pid <> Gm(GmPre).pid Then
                        ' pid is written on the first record and whenever it differs from the pid
                        ' of the previously written line. Otherwise the column is left blank,
                        ' which the comment above defines as the previous line's value. Because
                        ' GmPre changes only after a line is written, skipped entries never take
                        ' part in the comparison. Example: three lines with pid 5, 5 and 7 give 5,
                        ' blank, 7.
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .pid)
                    Else
                        ' The blank uses the same width argument as the FormInt call, so the
                        ' fields after it keep their column positions.
                        Cmd = Cmd & " ," & Space(FmtL.IntW)
                    End If

                    'カーブ
                    Select Case .iType
                        ' t1 is written for types 3, 5, 6, 7, 8 and 9 and for the coordinate types
                        ' 13, 15, 16, 17 and 18. The coordinate range ends at 18, so type 9 has no
                        ' coordinate counterpart among line records.
                        Case 3, 5, 6, 7, 8, 9,
                             13, 15, 16, 17, 18
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .t1)
                    End Select
                    Select Case .iType
                        Case 8, 9, 18
                            ' A second curve t2 is written only for 8, 9 and 18. Type 9 is built
                            ' from its two curves alone.
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .t2)
                    End Select

                    'ポイント
                    Select Case .iType
                        Case 0 To 8
                            ' p1 is written for every point-based type 0 to 8. Type 9 writes no
                            ' point, only the two curves above.
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p1)
                    End Select
                    Select Case .iType
                        Case 0, 6, 7
                            ' A second point p2 exists only for the two-point line (0), the
                            ' point-and-tangent line (6) and the offset (7).
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p2)
                    End Select

                    '節点座標点
                    Select Case .iType
                        Case 10 To 18
                            For i = 0 To 2
                                ' Coordinate types 10-18 write a triple c1(0..2) in place of p1.
                                ' FormDou rounds each value to FmtL.DouD decimals, right-aligns
                                ' the integer part in DouW-DouD-1 characters and left-aligns the
                                ' decimals. Example with DouW 10 and DouD 3: 1.5 becomes "     1"
                                ' plus ".5  ", ten characters in all; 2.0 has no decimal part
                                ' after Split and becomes "     2.0  ".
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c1(i))
                            Next i
                    End Select
                    Select Case .iType
                        Case 10, 16, 17
                            For i = 0 To 2
                                ' c2 mirrors p2: types 10, 16 and 17 are the coordinate versions
                                ' of 0, 6 and 7, so they need a second triple.
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c2(i))
                            Next i
                    End Select

                    '長さ、角度
                    Select Case .iType
                        Case 1 To 5, 11 To 15
                            ' Leng is written for the horizontal, vertical, parallel and both
                            ' angle forms (1-5) and for their coordinate versions (11-15).
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Leng)
                    End Select
                    Select Case .iType
                        Case 4, 5, 14, 15
                            ' Ang follows Leng only for the two angle forms and their coordinate
                            ' versions. On those records the angle is the last value before the
                            ' divisions group.
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Ang)
                    End Select

                    '分割数とY軸 4つとも直前のラインと同じ時は空欄
                    If Flg = True OrElse .dv <> Gm(GmPre).dv OrElse
                        .x <> Gm(GmPre).x OrElse
                        .y <> Gm(GmPre).y OrElse
                        .z <> Gm(GmPre).z Then
                        ' The division count and the x, y, z axis values are treated as one group.
                        ' If any of the four differs from the previous written line, or this is
                        ' the first line, all four are written. The whole group is blank only when
                        ' all four match. Example: previous dv 4 with axis (0,1,0) and current dv
                        ' 4 with axis (0,0,1) writes all four values, not just z.
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .dv)
                        Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .x)
                        Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .y)
                        Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .z)
                    Else
                        ' One integer-width blank and three real-width blanks take the places of
                        ' dv, x, y and z. The suppressed record therefore has the same number of
                        ' columns as a fully written one.
                        Cmd = Cmd & " ," & Space(FmtL.IntW)
                        Cmd = Cmd & " ," & Space(FmtL.DouW)
                        Cmd = Cmd & " ," & Space(FmtL.DouW)
                        Cmd = Cmd & " ," & Space(FmtL.DouW)
                    End If

                    ' Cmd holds the whole record and is written in one call. An exception while
                    ' formatting therefore leaves no partial line for this record in the file.
                    wFile.WriteLine(Cmd)

                    ' GmPre takes the slot of the record just written. The pid and divisions
                    ' comparisons always look back to the last line output, never to a skipped
                    ' non-line entry in between.
                    GmPre = LinPre
                    ' From here on the header is suppressed and the blank-on-repeat rules for pid
                    ' and divisions can apply.
                    Flg = False
                End With
            Next iLin

            ' An empty string is the success result that every writer in this file returns.
            Return ""

        Catch ex As Exception
            ' On any exception the writer is closed before the message is returned. wFile is
            ' passed ByVal, so setting it to Nothing clears only this procedure's copy. The
            ' caller's variable still refers to the closed writer.
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            ' The message joins the section name, the exception text and the stack trace with line
            ' feeds. The caller receives it as the return value rather than as an exception.
            Return "インプットデータ(ライン)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    ''-------------------------------------------------------------------------------
    ''   カーブデータ出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelCurve(ByVal wFile As Object) As String

        ' Same InIdx scan as the line writer, but with no GmPre. Curve records write pid and
        ' divisions on every line, so nothing is compared with the previous record.
        Dim iLin As Integer
        Dim LinPre As Integer
        Dim Cmd As String
        Dim i As Integer
        Dim Flg As Boolean

        Try

            If num.Geometry = 0 Then Return ""

            Cmd = ""
            Flg = True
            For iLin = 1 To MAX_INDEX
                If InIdx(iLin).Gm = 0 Then Continue For
                LinPre = InIdx(iLin).Gm

                With Gm(LinPre)
                    ' Curve types are accepted from 20 to 35. The next test drops 26-29, leaving
                    ' 20-25 and 30-35.
                    If .iType < 20 OrElse .iType > 35 Then Continue For
                    If .iType > 25 AndAlso .iType < 30 Then Continue For
                    If Flg = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　カーブデータ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    ' Types 20-25 give the CUP commands built from point IDs. Types 30-35 give the
                    ' CUN commands with the same suffixes built from coordinates, so 30 pairs with
                    ' 20, 31 with 21, and so on up to 35 with 25.
                    Select Case .iType
                        Case 20                                         '3点
                            Cmd = "CUP3P ,"
                        Case 21                                         '中心、始点と終点
                            Cmd = "CUPCSE,"
                        Case 22                                         '始点、終点と半径
                            Cmd = "CUPSER,"
                        Case 23                                         '始点、終点と角度
                            Cmd = "CUPSEA,"
                        Case 24                                         '中心、始点と角度
                            Cmd = "CUPCSA,"
                        Case 25                                         '中心、始点と長さ
                            Cmd = "CUPCSL,"
                        Case 30
                            Cmd = "CUN3P ,"
                        Case 31
                            Cmd = "CUNCSE,"
                        Case 32
                            Cmd = "CUNSER,"
                        Case 33
                            Cmd = "CUNSEA,"
                        Case 34
                            Cmd = "CUNCSA,"
                        Case 35
                            Cmd = "CUNCSL,"
                    End Select

                    Cmd = Cmd & FormInt(FmtL.IntW, .id)
                    ' Unlike line records, pid is never blanked here; every curve line carries its
                    ' own.
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .pid)

                    Select Case .iType
                        ' The three-point arc (20) and the center-start-end arc (21) both take
                        ' three point IDs.
                        Case 20, 21                                     'ポイント3点
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p1)
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p2)
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p3)

                        ' Types 22 to 25 take two point IDs. The third quantity, a radius, angle
                        ' or length, is added by the next Select.
                        Case 22 To 25                                   'ポイント2点
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p1)
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p2)

                        ' Types 30 and 31 mirror 20 and 21 with nine values: the triples c1, c2
                        ' and c3 in that order.
                        Case 30, 31                                     'x,y,z * 3
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c1(i))
                            Next i
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c2(i))
                            Next i
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c3(i))
                            Next i

                        ' Types 32-35 mirror 22-25 with two coordinate triples, c1 then c2.
                        Case 32 To 35                                   'x,y,z * 2
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c1(i))
                            Next i
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c2(i))
                            Next i
                    End Select

                    '半径、角度、長さ
                    Select Case .iType
                        ' Exactly one scalar follows for 22-25 and 32-35, chosen by the last
                        ' digit: 2 writes the radius, 3 and 4 the angle, 5 the length. Types 20,
                        ' 21, 30 and 31 add none. Example: type 34 (CUNCSA) writes c1, c2 and then
                        ' Ang.
                        Case 22, 32
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Rad)
                        Case 23, 24, 33, 34
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Ang)
                        Case 25, 35
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Leng)
                    End Select

                    '分割数とY軸
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .dv)
                    ' For curves the division count and axis are always written in full, with no
                    ' repeat suppression, so these four values end every curve record.
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .x)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .y)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .z)

                    wFile.WriteLine(Cmd)

                    Flg = False
                End With
            Next iLin

            Return ""

        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(カーブ)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    ''-------------------------------------------------------------------------------
    ''   サークルデータ出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelCircle(ByVal wFile As Object) As String

        Dim iLin As Integer
        Dim LinPre As Integer
        Dim Cmd As String
        Dim i As Integer
        Dim Flg As Boolean

        Try

            If num.Geometry = 0 Then Return ""

            Cmd = ""
            Flg = True
            For iLin = 1 To MAX_INDEX
                If InIdx(iLin).Gm = 0 Then Continue For
                LinPre = InIdx(iLin).Gm

                With Gm(LinPre)
                    ' Circle types are 40-48 (CIP, point-based) and 50-56 (CIN, coordinate-based);
                    ' 49 is excluded explicitly. The range stops at 56, so the two-tangent form
                    ' (47) and the circle-and-radius form (48) have no coordinate counterpart in
                    ' this writer.
                    If .iType < 40 OrElse .iType > 56 OrElse .iType = 49 Then Continue For
                    If Flg = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　サークルデータ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    ' Each Case shares its line with the assignment. Every command is six
                    ' characters plus a comma.
                    Select Case .iType
                        Case 40 : Cmd = "CIP3P ,"                       '3点
                        Case 41 : Cmd = "CIP2P ,"                       '中心と半径の通る点
                        Case 42 : Cmd = "CIP2PD,"                       '直径の2点
                        Case 43 : Cmd = "CIPCPD,"                       '中心と直径
                        Case 44 : Cmd = "CIPCPR,"                       '中心と半径
                        Case 45 : Cmd = "CIP2PR,"                       '2点と半径
                        Case 46 : Cmd = "CIPC  ,"                       '中心と接線
                        Case 47 : Cmd = "CICCR ,"                       '2接線と半径
                        Case 48 : Cmd = "CICR  ,"                       '円と半径
                        Case 50 : Cmd = "CIN3P ,"
                        Case 51 : Cmd = "CIN2P ,"
                        Case 52 : Cmd = "CIN2PD,"
                        Case 53 : Cmd = "CINCPD,"
                        Case 54 : Cmd = "CINCPR,"
                        Case 55 : Cmd = "CIN2PR,"
                        Case 56 : Cmd = "CINC  ,"
                    End Select

                    Cmd = Cmd & FormInt(FmtL.IntW, .id)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .pid)

                    ' Point-based forms always put exactly three fields between pid and the
                    ' divisions, with blanks in unused slots. Types 41 and 42 write p1, p2 and a
                    ' blank; 43 writes p1, a blank and Dia; 46 writes p1, t2 and a blank. The
                    ' divisions and axis therefore sit in the same column for every type from 40
                    ' to 48.
                    Select Case .iType
                        Case 40
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p1)
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p2)
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p3)

                        Case 41, 42
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p1)
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p2)
                            Cmd = Cmd & " ," & Space(FmtL.IntW)

                        ' Type 43 uses a diameter and 44 a radius. Both put a blank in the second
                        ' slot and the size in the third.
                        Case 43
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p1)
                            Cmd = Cmd & " ," & Space(FmtL.IntW)
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Dia)

                        Case 44
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p1)
                            Cmd = Cmd & " ," & Space(FmtL.IntW)
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Rad)

                        Case 45
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p1)
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p2)
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Rad)

                        Case 46
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p1)
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .t2)
                            Cmd = Cmd & " ," & Space(FmtL.IntW)

                        ' Types 47 and 48 refer to curves through t1, plus t2 for 47, instead of
                        ' points, and end with the radius.
                        Case 47
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .t1)
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .t2)
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Rad)

                        Case 48
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .t1)
                            Cmd = Cmd & " ," & Space(FmtL.IntW)
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Rad)

                        ' Coordinate forms are not padded, so their field count depends on the
                        ' type. Type 50 writes c1, c2 and c3 (nine values). Types 51 and 52 write
                        ' c1 and c2. Type 55 adds Rad after c1 and c2. Types 53, 54 and 56 write
                        ' c1 followed by Dia, Rad or t2. The divisions column therefore moves
                        ' between CIN types.
                        Case 50 To 56
                            '節点座標点
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c1(i))
                            Next i
                            Select Case .iType
                                Case 50, 51, 52, 55
                                    For i = 0 To 2
                                        Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c2(i))
                                    Next i
                            End Select
                            Select Case .iType
                                Case 50
                                    For i = 0 To 2
                                        Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c3(i))
                                    Next i
                                Case 53
                                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Dia)
                                Case 54, 55
                                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Rad)
                                Case 56
                                    ' Type 56 is the only coordinate form that includes a curve
                                    ' ID, matching the t2 written by its point form 46.
                                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .t2)
                            End Select
                    End Select

                    '分割数とY軸
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .dv)
                    ' The division count and axis end every circle record, whatever its type.
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .x)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .y)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .z)

                    wFile.WriteLine(Cmd)

                    Flg = False
                End With
            Next iLin

            Return ""

        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(サークル)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    ''-------------------------------------------------------------------------------
    ''   スプラインデータ出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelSpline(ByVal wFile As Object) As String

        ' The spline writer uses the same InIdx scan and the same header logic as the curve
        ' writer.
        Dim iLin As Integer
        Dim LinPre As Integer
        Dim Cmd As String
        Dim i As Integer
        Dim Flg As Boolean

        Try

            If num.Geometry = 0 Then Return ""

            Cmd = ""
            Flg = True
            For iLin = 1 To MAX_INDEX
                If InIdx(iLin).Gm = 0 Then Continue For
                LinPre = InIdx(iLin).Gm

                With Gm(LinPre)
                    ' Spline types are 60-66 (SPP, IDs) and 70-76 (SPN, coordinates). The next
                    ' test removes 67-69.
                    If .iType < 60 OrElse .iType > 76 Then Continue For
                    If .iType > 66 AndAlso .iType < 70 Then Continue For
                    If Flg = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　スプラインデータ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    ' Each pair shares a final letter: 60 and 70 end in F, 61 and 71 in C, and so
                    ' on through 66 and 76 in B.
                    Select Case .iType
                        Case 60 : Cmd = "SPPF  ,"                       '投影ポイント
                        Case 61 : Cmd = "SPPC  ,"                       '投影コントロールポイント
                        Case 62 : Cmd = "SPPE  ,"                       '楕円
                        Case 63 : Cmd = "SPPP  ,"                       '放物線
                        Case 64 : Cmd = "SPPH  ,"                       '双曲線
                        Case 65 : Cmd = "SPPT  ,"                       '接線
                        Case 66 : Cmd = "SPPB  ,"                       'ブレンド
                        Case 70 : Cmd = "SPNF  ,"
                        Case 71 : Cmd = "SPNC  ,"
                        Case 72 : Cmd = "SPNE  ,"
                        Case 73 : Cmd = "SPNP  ,"
                        Case 74 : Cmd = "SPNH  ,"
                        Case 75 : Cmd = "SPNT  ,"
                        Case 76 : Cmd = "SPNB  ,"
                    End Select

                    Cmd = Cmd & FormInt(FmtL.IntW, .id)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .pid)

                    Select Case .iType
                        Case 60, 61
                            'ポイントIDの並び
                            If .sPoi IsNot Nothing Then
                                ' The point list has variable length, so it is closed by the END
                                ' marker. When sPoi is Nothing no IDs are written, and the record
                                ' still carries END before the divisions.
                                For i = 0 To .sPoi.Length - 1
                                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .sPoi(i))
                                Next i
                            End If
                            ' END is appended in both branches, so the divisions group always
                            ' follows it directly.
                            Cmd = Cmd & " , END"

                        Case 70, 71
                            '座標の並び
                            If .sPox IsNot Nothing Then
                                ' The coordinate list reads three parallel arrays, with the loop
                                ' length taken from sPox alone. sPoy and sPoz must be at least as
                                ' long, or the index error is reported through the Catch. Each
                                ' point adds three values; two points give six values and then
                                ' END.
                                For i = 0 To .sPox.Length - 1
                                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .sPox(i))
                                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .sPoy(i))
                                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .sPoz(i))
                                Next i
                            End If
                            Cmd = Cmd & " , END"

                        Case 62, 72
                            ' Types 62 and 72 write Rad, RadE and the integer DradL first. Then
                            ' comes the point ID p1 for 62 or the triple c1 for 72, and last the
                            ' vector sVe1.
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Rad)
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .RadE)
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .DradL)
                            If .iType = 62 Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p1)
                            Else
                                For i = 0 To 2
                                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c1(i))
                                Next i
                            End If
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .sVe1(i))
                            Next i

                        ' Type 63 uses three point IDs. Its coordinate form 73 writes three
                        ' triples, c1, c2 and c3.
                        Case 63
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p1)
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p2)
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p3)

                        Case 73
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c1(i))
                            Next i
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c2(i))
                            Next i
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c3(i))
                            Next i

                        ' Types 64 and 74 both start with Ang and Hei, but the rest is ordered
                        ' differently. Type 64 writes p1, p2 and then sVe1. Type 74 writes c1,
                        ' sVe1 and then c2, so the vector sits between the two coordinate triples.
                        Case 64
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Ang)
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Hei)
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p1)
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p2)
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .sVe1(i))
                            Next i

                        Case 74
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Ang)
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Hei)
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c1(i))
                            Next i
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .sVe1(i))
                            Next i
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c2(i))
                            Next i

                        ' Type 65 writes two point IDs and then both vectors. Type 75 instead
                        ' alternates c1, sVe1, c2, sVe2, each coordinate triple followed by its
                        ' own vector.
                        Case 65
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p1)
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p2)
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .sVe1(i))
                            Next i
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .sVe2(i))
                            Next i

                        Case 75
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c1(i))
                            Next i
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .sVe1(i))
                            Next i
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c2(i))
                            Next i
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .sVe2(i))
                            Next i

                        ' Types 66 and 76 share t1, t2 and Fact. The type test then picks the
                        ' point IDs p1 and p2 for 66, or the triples c1 and c2 for 76.
                        Case 66, 76
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .t1)
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .t2)
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Fact)
                            If .iType = 66 Then
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p1)
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p2)
                            Else
                                For i = 0 To 2
                                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c1(i))
                                Next i
                                For i = 0 To 2
                                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c2(i))
                                Next i
                            End If
                    End Select

                    '分割数とY軸
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .dv)
                    ' The division count and axis end every spline record, after the END marker on
                    ' the list forms.
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .x)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .y)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .z)

                    wFile.WriteLine(Cmd)

                    Flg = False
                End With
            Next iLin

            Return ""

        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(スプライン)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    ''-------------------------------------------------------------------------------
    ''   カーブ編集データ出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelEditCurve(ByVal wFile As Object) As String

        ' Edit records are found through InIdx like the other geometry sections, but most field
        ' choices below depend on the last digit of iType.
        Dim iLin As Integer
        Dim LinPre As Integer
        Dim Cmd As String
        Dim i As Integer
        Dim Flg As Boolean

        Try

            If num.Geometry = 0 Then Return ""

            Cmd = ""
            Flg = True
            For iLin = 1 To MAX_INDEX
                If InIdx(iLin).Gm = 0 Then Continue For
                LinPre = InIdx(iLin).Gm

                With Gm(LinPre)
                    ' Edit types are 140-145 (ECP, point IDs) and 150-155 (ECN, coordinates); the
                    ' Mod 10 test drops 146-149. The last digit selects the operation and the tens
                    ' digit the point style, so most Selects below switch on iType Mod 10 and
                    ' cover both styles at once.
                    If .iType < 140 OrElse .iType > 155 Then Continue For
                    If .iType Mod 10 > 5 Then Continue For
                    If Flg = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　カーブ編集データ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    Select Case .iType
                        Case 140 : Cmd = "ECPTR ,"                      'トリミング
                        Case 141 : Cmd = "ECPEX ,"                      '延長
                        Case 142 : Cmd = "ECPJO ,"                      'ジョイン
                        Case 143 : Cmd = "ECPFI ,"                      'フィレット
                        Case 144 : Cmd = "ECPCH ,"                      '面取り
                        Case 145 : Cmd = "ECPBR ,"                      'ブレイク
                        Case 150 : Cmd = "ECNTR ,"
                        Case 151 : Cmd = "ECNEX ,"
                        Case 152 : Cmd = "ECNJO ,"
                        Case 153 : Cmd = "ECNFI ,"
                        Case 154 : Cmd = "ECNCH ,"
                        Case 155 : Cmd = "ECNBR ,"
                    End Select

                    Cmd = Cmd & FormInt(FmtL.IntW, .id)

                    'pid
                    Select Case .iType Mod 10
                        ' pid is written only for last digits 3, 4 and 5. Trim, extend and join
                        ' records have no pid column at all, not a blank one.
                        Case 3, 4, 5
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .pid)
                    End Select

                    'カーブ
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .t1)
                    ' t1 is always written. A second curve t2 follows for digits 0, 2, 3 and 4, so
                    ' extend (1) and break (5) name a single curve.
                    Select Case .iType Mod 10
                        Case 0, 2, 3, 4
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .t2)
                    End Select

                    'ポイント
                    If .iType < 150 Then
                        ' Point-style types, below 150, give one point ID; coordinate-style types
                        ' give the triple c1.
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p1)
                    Else
                        For i = 0 To 2
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c1(i))
                        Next i
                    End If

                    '半径、長さ
                    Select Case .iType Mod 10
                        ' Digit 3 adds Rad, and digit 4 adds two lengths, Leng and then Leng2. The
                        ' other digits add nothing here.
                        Case 3
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Rad)
                        Case 4
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Leng)
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Leng2)
                    End Select

                    'トリム
                    Select Case .iType Mod 10
                        Case 2, 3, 4, 5
                            ' iTrim goes through CInt before formatting and is written only for
                            ' digits 2 to 5.
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, CInt(.iTrim))
                    End Select

                    '分割数とY軸
                    Select Case .iType Mod 10
                        ' The divisions and axis are written only for digits 3, 4 and 5, the same
                        ' digits that carry pid. Example: 143 writes ECPFI, id, pid, t1, t2, p1,
                        ' Rad, iTrim, dv, x, y, z, while 140 writes ECPTR, id, t1, t2, p1 and
                        ' nothing more.
                        Case 3, 4, 5
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .dv)
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .x)
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .y)
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .z)
                    End Select

                    wFile.WriteLine(Cmd)

                    Flg = False
                End With
            Next iLin

            Return ""

        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(カーブ編集)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    ''-------------------------------------------------------------------------------
    ''   ID設定データ出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelIdSet(ByVal wFile As Object) As String

        ' The ID-setting writer differs from the other geometry writers: Cmd is cleared for each
        ' record, and the header is written only after a command has been found.
        Dim iLin As Integer
        Dim LinPre As Integer
        Dim Cmd As String
        Dim i As Integer
        Dim Flg As Boolean

        Try

            If num.Geometry = 0 Then Return ""

            Flg = True
            For iLin = 1 To MAX_INDEX
                If InIdx(iLin).Gm = 0 Then Continue For
                LinPre = InIdx(iLin).Gm

                With Gm(LinPre)
                    ' The range test only narrows the scan. Types inside 600-643 that have no Case
                    ' below, and type 600 with an unlisted iSub, leave Cmd empty and are dropped
                    ' by the length check.
                    If .iType < 600 OrElse .iType > 643 Then Continue For

                    ' Cmd must be cleared here because the emptiness test after the Select depends
                    ' on it.
                    Cmd = ""
                    Select Case .iType
                        Case 600                                        'ポイント
                            ' Type 600 picks its command by iSub: 0, 1, 2, 11, 12, 21, 22, 31 and
                            ' 32 each have their own name. Several names in this Select are longer
                            ' than six letters, so these commands are not column-aligned; for
                            ' example "IDPOCUNE," is nine characters.
                            Select Case .iSub
                                Case 0 : Cmd = "IDPOCU,"
                                Case 1 : Cmd = "IDPOCUNE,"
                                Case 2 : Cmd = "IDPOCUCE,"
                                Case 11 : Cmd = "IDPOCUX1,"
                                Case 12 : Cmd = "IDPOCUX2,"
                                Case 21 : Cmd = "IDPOCUY1,"
                                Case 22 : Cmd = "IDPOCUY2,"
                                Case 31 : Cmd = "IDPOCUZ1,"
                                Case 32 : Cmd = "IDPOCUZ2,"
                            End Select
                        Case 601 : Cmd = "IDPOSU,"
                        Case 602 : Cmd = "IDPOSO,"
                        Case 610 : Cmd = "IDCUN ,"                      'カーブ
                        Case 611 : Cmd = "IDCUP ,"
                        Case 612 : Cmd = "IDCUCN,"
                        Case 613 : Cmd = "IDCUCP,"
                        Case 614 : Cmd = "IDCUNE,"
                        Case 615 : Cmd = "IDCUSUN,"
                        Case 616 : Cmd = "IDCUSUP,"
                        Case 617 : Cmd = "IDCUSON,"
                        Case 618 : Cmd = "IDCUSOP,"
                        Case 620 : Cmd = "IDSUN ,"                      'サーフェイス
                        Case 621 : Cmd = "IDSUP ,"
                        Case 622 : Cmd = "IDSUNE,"
                        Case 623 : Cmd = "IDSUCU,"
                        Case 624 : Cmd = "IDSUSUN,"
                        Case 625 : Cmd = "IDSUSUP,"
                        Case 626 : Cmd = "IDSUSUC,"
                        Case 627 : Cmd = "IDSUSON,"
                        Case 628 : Cmd = "IDSUSOP,"
                        Case 629 : Cmd = "IDSUSOC,"
                        Case 630 : Cmd = "IDSON ,"                      'ソリッド
                        Case 631 : Cmd = "IDSOP ,"
                        Case 632 : Cmd = "IDSONE,"
                        Case 633 : Cmd = "IDSOCU,"
                        Case 634 : Cmd = "IDSOSU,"
                        Case 640 : Cmd = "IDSAPO,"
                        Case 641 : Cmd = "IDSACU,"
                        Case 642 : Cmd = "IDSASU,"
                        Case 643 : Cmd = "IDSASO,"
                    End Select
                    ' The check comes before the header, so a model that holds only unmatched
                    ' types writes no ID section.
                    If Cmd.Length = 0 Then Continue For

                    If Flg = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　ID設定データ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    Cmd = Cmd & FormInt(FmtL.IntW, .id)

                    'pid
                    Select Case .iType
                        ' A pid column exists for 610-618, 620-634 and 641-643. Types 600-602 and
                        ' 640 have none.
                        Case 610 To 618, 620 To 634, 641 To 643
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .pid)
                    End Select

                    '元のID
                    Select Case .iType
                        ' p1 is written for the listed types, and p2 and p3 follow only for their
                        ' shorter lists, so the number of ID fields varies by type. Example: 616
                        ' writes pid, p1, p2, p3 and then the divisions and axis; 610 writes pid,
                        ' c1, c2 and then the divisions and axis.
                        Case 600 To 602, 611, 613, 615 To 618, 621, 623 To 629, 631, 633, 634, 640 To 643
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p1)
                    End Select
                    Select Case .iType
                        Case 611, 616, 618, 621, 623, 625, 626, 628, 629, 631, 633, 634
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p2)
                    End Select
                    Select Case .iType
                        Case 616, 618, 625, 626, 628, 629
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p3)
                    End Select

                    '座標
                    Select Case .iType
                        Case 600
                            ' For 600, coordinates follow only for iSub 0 and 1; the other
                            ' sub-forms end after p1. A negative iSub also passes this test, but
                            ' it has no command, so such a record was already dropped.
                            If .iSub <= 1 Then
                                For i = 0 To 2
                                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c1(i))
                                Next i
                            End If
                        ' Every type with a c1 triple here writes it after its ID fields and
                        ' before any c2.
                        Case 601, 602, 610, 612, 614, 615, 617, 620, 622, 624, 627, 630, 632
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c1(i))
                            Next i
                    End Select
                    Select Case .iType
                        ' A second triple c2 follows only for 610, 615, 617, 620, 624, 627 and
                        ' 630, and each of these has already written c1.
                        Case 610, 615, 617, 620, 624, 627, 630
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .c2(i))
                            Next i
                    End Select

                    '反転
                    Select Case .iType
                        Case 641, 642
                            ' iRev is written only for 641 and 642.
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .iRev)
                    End Select

                    '分割数とY軸
                    Select Case .iType
                        ' The divisions and axis end the record only for the curve range 610-618
                        ' and for 641. All other ID records stop earlier.
                        Case 610 To 618, 641
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .dv)
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .x)
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .y)
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .z)
                    End Select

                    wFile.WriteLine(Cmd)

                    Flg = False
                End With
            Next iLin

            Return ""

        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(ID設定)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    ''-------------------------------------------------------------------------------
    ''   カーブメッシュサイズデータ出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelCurveMesh(ByVal wFile As Object) As String

        ' This writer and the ones after it loop from 1 to the count in num over their own arrays,
        ' without InIdx. A count of 0 skips the loop, writes no header and returns success.
        Dim iCum As Integer
        Dim Cmd As String
        Dim Flg As Boolean

        Try

            Flg = True
            For iCum = 1 To num.CurveMesh
                With Cum(iCum)
                    If Flg = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　カーブメッシュサイズデータ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    Cmd = "MCUSI ," & FormInt(FmtL.IntW, .id)
                    '適用範囲 最初のIDが 0 の時、最後のIDと増分は空欄
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .idf)
                    ' The range runs from idf to idl in steps of inc. When idf is 0, idl and inc
                    ' are blanked whatever their values, and each is also blanked when it is 0
                    ' itself. Example: idf 0, idl 20, inc 2 gives 0, blank, blank; idf 5, idl 20,
                    ' inc 0 gives 5, 20, blank.
                    If .idf = 0 OrElse .idl = 0 Then
                        Cmd = Cmd & " ," & Space(FmtL.IntW)
                    Else
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .idl)
                    End If
                    If .idf = 0 OrElse .inc = 0 Then
                        Cmd = Cmd & " ," & Space(FmtL.IntW)
                    Else
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .inc)
                    End If
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .numElem)
                    'エレメント数を指定した時 (0:計算 以外)、エレメントサイズと最小分割数は空欄
                    If .numElem = 0 Then
                        ' When numElem is 0, meshSize and the three minimum counts are written.
                        ' Any other value writes one real-width and three integer-width blanks, so
                        ' biasMethod stays the tenth field counting the id.
                        Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .meshSize)
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .minLine)
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .minClosed)
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .minOther)
                    Else
                        Cmd = Cmd & " ," & Space(FmtL.DouW)
                        Cmd = Cmd & " ," & Space(FmtL.IntW)
                        Cmd = Cmd & " ," & Space(FmtL.IntW)
                        Cmd = Cmd & " ," & Space(FmtL.IntW)
                    End If
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .biasMethod)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .spacing)
                    '分割方法が等間隔 (0) の時、バイアス値とバイアス位置は空欄
                    If .biasMethod <> 0 Then
                        ' bias and biasLoc are written only for a non-zero biasMethod, while
                        ' spacing is written either way. Every MCUSI record therefore has thirteen
                        ' fields counting the id.
                        Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .bias)
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .biasLoc)
                    Else
                        Cmd = Cmd & " ," & Space(FmtL.DouW)
                        Cmd = Cmd & " ," & Space(FmtL.IntW)
                    End If

                    wFile.WriteLine(Cmd)

                    Flg = False
                End With
            Next iCum

            Return ""

        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(カーブメッシュサイズ)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    ''-------------------------------------------------------------------------------
    ''   サーフェイスメッシュアプローチデータ出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelSurfaceMeshApproach(ByVal wFile As Object) As String

        Dim iSua As Integer
        Dim Cmd As String
        Dim i As Integer
        Dim Flg As Boolean

        Try

            Flg = True
            For iSua = 1 To num.SurfMeshAppr
                With Sua(iSua)
                    If Flg = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　サーフェイスメッシュアプローチデータ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    Cmd = "MSUAP ," & FormInt(FmtL.IntW, .id)
                    '適用範囲 0 の最後のIDと増分は空欄
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .idf)
                    ' Here idl and inc are each blanked only when they are 0 themselves, and idf
                    ' is not consulted. The MCUSI, MSUSI, MSUAU, MSOSI and MSOAU writers test idf
                    ' as well. Example: idf 0 with idl 12 writes 0 and 12.
                    If .idl = 0 Then
                        Cmd = Cmd & " ," & Space(FmtL.IntW)
                    Else
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .idl)
                    End If
                    If .inc = 0 Then
                        Cmd = Cmd & " ," & Space(FmtL.IntW)
                    Else
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .inc)
                    End If
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .Approach)
                    'コーナーのポイント(4つまで) 0 は空欄
                    If .p IsNot Nothing Then
                        ' At most four corner points are written, in array order, and a 0 entry
                        ' becomes a blank so the later corners keep their positions. Example: p =
                        ' {3, 0, 7, 9, 12} gives 3, blank, 7, 9 and leaves 12 out. A shorter array
                        ' gives fewer fields, and Nothing gives none.
                        For i = 0 To Math.Min(.p.Length, 4) - 1
                            If .p(i) = 0 Then
                                Cmd = Cmd & " ," & Space(FmtL.IntW)
                            Else
                                Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p(i))
                            End If
                        Next i
                    End If

                    wFile.WriteLine(Cmd)

                    Flg = False
                End With
            Next iSua

            Return ""

        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(サーフェイスメッシュアプローチ)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    ''-------------------------------------------------------------------------------
    ''   サーフェイスメッシュサイズデータ出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelSurfaceMeshSize(ByVal wFile As Object) As String

        Dim iSum As Integer
        Dim Cmd As String
        Dim Flg As Boolean

        Try

            Flg = True
            For iSum = 1 To num.SurfMeshSize
                With Sum(iSum)
                    If Flg = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　サーフェイスメッシュサイズデータ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    Cmd = "MSUSI ," & FormInt(FmtL.IntW, .id)
                    '適用範囲 最初のIDが 0 の時、最後のIDと増分は空欄
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .idf)
                    If .idf = 0 OrElse .idl = 0 Then
                        Cmd = Cmd & " ," & Space(FmtL.IntW)
                    Else
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .idl)
                    End If
                    If .idf = 0 OrElse .inc = 0 Then
                        Cmd = Cmd & " ," & Space(FmtL.IntW)
                    Else
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .inc)
                    End If
                    ' After the range fields, nine settings follow in fixed order with no
                    ' blanking. Reals go through FormDou at FmtL.DouW and counts through FormInt
                    ' at FmtL.IntW, so switching a field between the two changes its width in the
                    ' output.
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .MeshSize)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .MinEdge)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .MaxAngle)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .MaxOnSmall)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .SmallSize)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .VertexAspect)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .MappedRefinement)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .GrowthFactor)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .RefineRatio)

                    wFile.WriteLine(Cmd)

                    Flg = False
                End With
            Next iSum

            Return ""

        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(サーフェイスメッシュサイズ)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    ''-------------------------------------------------------------------------------
    ''   サーフェイスオートメッシュデータ出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelSurfaceAutoMesh(ByVal wFile As Object) As String

        Dim iSup As Integer
        Dim Cmd As String
        Dim Flg As Boolean

        Try

            Flg = True
            For iSup = 1 To num.SurfAutoMesh
                With Sup(iSup)
                    If Flg = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　サーフェイスオートメッシュデータ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    Cmd = "MSUAU ," & FormInt(FmtL.IntW, .id)
                    '適用範囲 最初のIDが 0 の時、最後のIDと増分は空欄
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .idf)
                    If .idf = 0 OrElse .idl = 0 Then
                        Cmd = Cmd & " ," & Space(FmtL.IntW)
                    Else
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .idl)
                    End If
                    If .idf = 0 OrElse .inc = 0 Then
                        Cmd = Cmd & " ," & Space(FmtL.IntW)
                    Else
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .inc)
                    End If
                    ' Twenty-four settings follow the range fields in fixed order, and none of
                    ' them is blanked. Each value's meaning comes only from its position, so
                    ' inserting or removing a field here shifts every later column of the MSUAU
                    ' record.
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .ElemShape)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .Mesher)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .MidsideGeom)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .MidsideAngle)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .ConnectEdgeNodeTol)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .SmoothLaplacian)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .SmoothIter)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .SmoothTolerance)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .OffsetFrom)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Offset)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .MapPedLevel)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .MapAngleDeviation)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .MapMinCornerAngle)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .MapEqualOnly)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .MapSubdivisions)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .MapSplitQuads)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .MapAltTri)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .MapRightBias)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .PostMeshCleanup)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .QuadMeshLayers)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .QuadCutAngle)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .MinBetween)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .MaxAspect)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .QuickCutNodes)

                    wFile.WriteLine(Cmd)

                    Flg = False
                End With
            Next iSup

            Return ""

        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(サーフェイスオートメッシュ)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    ''-------------------------------------------------------------------------------
    ''   ソリッドメッシュサイズデータ出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelSolidMeshSize(ByVal wFile As Object) As String

        Dim iSom As Integer
        Dim Cmd As String
        Dim Flg As Boolean

        Try

            Flg = True
            For iSom = 1 To num.SolidMeshSize
                With Som(iSom)
                    If Flg = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　ソリッドメッシュサイズデータ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    Cmd = "MSOSI ," & FormInt(FmtL.IntW, .id)
                    '適用範囲 最初のIDが 0 の時、最後のIDと増分は空欄
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .idf)
                    If .idf = 0 OrElse .idl = 0 Then
                        Cmd = Cmd & " ," & Space(FmtL.IntW)
                    Else
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .idl)
                    End If
                    If .idf = 0 OrElse .inc = 0 Then
                        Cmd = Cmd & " ," & Space(FmtL.IntW)
                    Else
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .inc)
                    End If
                    ' Fourteen settings follow the range fields in fixed order with no blanking.
                    ' As in the other mesh records, position alone identifies each value.
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .hexmesh)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .meshsize)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .replaceall)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .minedge)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .maxangle)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .maxonsmall)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .smallsize)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .vertexaspect)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .mappedrefinement)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .growthfactor)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .refineratio)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .refinesurf)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .matchadjacent)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .adjustcolor)

                    wFile.WriteLine(Cmd)

                    Flg = False
                End With
            Next iSom

            Return ""

        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(ソリッドメッシュサイズ)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    ''-------------------------------------------------------------------------------
    ''   ソリッドオートメッシュデータ出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelSolidAutoMesh(ByVal wFile As Object) As String

        Dim iSop As Integer
        Dim Cmd As String
        Dim Flg As Boolean

        Try

            Flg = True
            For iSop = 1 To num.SolidAutoMesh
                With Sop(iSop)
                    If Flg = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　ソリッドオートメッシュデータ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    Cmd = "MSOAU ," & FormInt(FmtL.IntW, .id)
                    '適用範囲 最初のIDが 0 の時、最後のIDと増分は空欄
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .idf)
                    If .idf = 0 OrElse .idl = 0 Then
                        Cmd = Cmd & " ," & Space(FmtL.IntW)
                    Else
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .idl)
                    End If
                    If .idf = 0 OrElse .inc = 0 Then
                        Cmd = Cmd & " ," & Space(FmtL.IntW)
                    Else
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .inc)
                    End If
                    ' Seven settings follow the range fields in fixed order, mixing integer flags
                    ' and real tolerances.
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .elemshape)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .surfacemeshonly)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .tetgrowth)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .checksurfelem)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .deleteSurfElem)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .midsidegeom)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .midsideangle)

                    wFile.WriteLine(Cmd)

                    Flg = False
                End With
            Next iSop

            Return ""

        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(ソリッドオートメッシュ)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    ''-------------------------------------------------------------------------------
    ''   節点質量データ出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelNodeMass(ByVal wFile As Object) As String

        Dim iMs As Integer
        Dim Cmd As String
        Dim Flg As Boolean

        Try

            Flg = True
            For iMs = 1 To num.Mass
                With Ms(iMs)
                    If Flg = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　節点質量データ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    ' iType 2 places the mass at a point ID and writes NMP. Any other iType falls
                    ' through to NMN with coordinates, so no iType value is rejected.
                    If .iType = 2 Then
                        Cmd = "NMP   ,"                                 'ポイントID
                    Else
                        Cmd = "NMN   ,"                                 '節点座標
                    End If
                    Cmd = Cmd & FormInt(FmtL.IntW, .id)
                    ' The mass and its three offsets are common to both forms. Only the location
                    ' at the end differs: the single ID p, or x, y and z.
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Mass)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Offx)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Offy)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Offz)
                    If .iType = 2 Then
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p)
                    Else
                        Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .x)
                        Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .y)
                        Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .z)
                    End If

                    wFile.WriteLine(Cmd)

                    Flg = False
                End With
            Next iMs

            Return ""

        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(節点質量)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    ''-------------------------------------------------------------------------------
    ''   剛体要素データ出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelRigid(ByVal wFile As Object) As String

        Dim iRb As Integer
        Dim Cmd As String
        Dim i As Integer
        Dim Flg As Boolean

        Try

            Flg = True
            For iRb = 1 To num.Rigid
                With Rb(iRb)
                    If Flg = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　剛体要素データ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    '要素の種類 + 主側 + 従側(主側と同じ時は省略)  例 RBE2P、RBE3PN
                    Select Case .Type Mod 10
                        ' The last digit of Type picks the element family: 1 gives ELAS, 2 RBE2
                        ' and 3 RBE3. For example, Type 13 gives RBE3.
                        Case 1 : Cmd = "ELAS"
                        Case 2 : Cmd = "RBE2"
                        Case 3 : Cmd = "RBE3"
                    End Select
                    ' MainType and SubType share one letter code: N for 1, P for 2, C for 3 and S
                    ' for 4.
                    Select Case .MainType
                        Case 1 : Cmd = Cmd & "N"                        '節点座標
                        Case 2 : Cmd = Cmd & "P"                        'ポイント
                        Case 3 : Cmd = Cmd & "C"                        'カーブ
                        Case 4 : Cmd = Cmd & "S"                        'サーフェイス
                    End Select
                    ' The sub-side letter is added only when it differs from the main side.
                    ' Example: RBE3 with MainType 2 and SubType 1 gives RBE3PN, while with both
                    ' set to 2 it gives RBE3P.
                    If .SubType <> .MainType Then
                        Select Case .SubType
                            Case 1 : Cmd = Cmd & "N"
                            Case 2 : Cmd = Cmd & "P"
                            Case 3 : Cmd = Cmd & "C"
                            Case 4 : Cmd = Cmd & "S"
                        End Select
                    End If
                    ' The built name is padded to six characters so the comma falls in the same
                    ' column as the literal six-character commands. A name that is already six
                    ' letters, such as RBE3PN, gets no padding.
                    Cmd = Cmd.PadRight(6) & ","

                    Cmd = Cmd & FormInt(FmtL.IntW, .id)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .comp1)
                    '係数と自由度2は ELAS、RBE3 のみ
                    If .Type Mod 10 = 2 Then
                        ' RBE2 records have no factor and no second component, so both columns are
                        ' blanked. ELAS and RBE3 write Factor and comp2.
                        Cmd = Cmd & " ," & Space(FmtL.DouW)
                        Cmd = Cmd & " ," & Space(FmtL.IntW)
                    Else
                        Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .Factor)
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .comp2)
                    End If

                    '主側
                    If .MainType = 1 Then
                        ' On the main side a MainType of 1 writes a coordinate triple; any other
                        ' MainType writes the single ID MainId.
                        Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .MainX)
                        Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .MainY)
                        Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .MainZ)
                    Else
                        Cmd = Cmd & " ," & FormInt(FmtL.IntW, .MainId)
                    End If

                    '従側
                    If .SubType = 1 Then
                        ' The sub side is a list: one x, y, z triple per entry from the parallel
                        ' arrays for SubType 1, otherwise the IDs in Subp. These arrays are read
                        ' without a Nothing test, so a record must carry them, or the exception
                        ' ends the section through the Catch.
                        For i = 0 To .x.Length - 1
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .x(i))
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .y(i))
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .z(i))
                        Next i
                    Else
                        For i = 0 To .Subp.Length - 1
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .Subp(i))
                        Next i
                    End If

                    wFile.WriteLine(Cmd)

                    Flg = False
                End With
            Next iRb

            Return ""

        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(剛体要素)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    ''-------------------------------------------------------------------------------
    ''   座標系データ出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelCoordSys(ByVal wFile As Object) As String

        Dim iCs As Integer
        Dim Cmd As String
        Dim wNameL As Integer
        Dim Flg As Boolean

        Try

            'タイトルの長さ
            wNameL = 0
            ' A first pass finds the widest trimmed title in Shift JIS bytes, so every title can
            ' be padded to one width. Concatenating with "" turns a Nothing title into an empty
            ' string before Trim.
            For iCs = 1 To num.Csys
                If wNameL < LenB(("" & Cs(iCs).Title).Trim) Then
                    wNameL = LenB(("" & Cs(iCs).Title).Trim)
                End If
            Next iCs

            Flg = True
            For iCs = 1 To num.Csys
                With Cs(iCs)
                    If Flg = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　座標系データ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    Cmd = "CS    ," & FormInt(FmtL.IntW, .id)
                    ' PadRightB pads by Shift JIS bytes rather than characters, so full-width and
                    ' half-width titles line up. Example: titles "A" and "座標" give wNameL 4, so
                    ' "A" gets three spaces and "座標" none. An empty title becomes wNameL spaces.
                    Cmd = Cmd & " , " & PadRightB(wNameL, ("" & .Title).Trim)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .type)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .x)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .y)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .z)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .rotx)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .roty)
                    Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .rotz)

                    wFile.WriteLine(Cmd)

                    Flg = False
                End With
            Next iCs

            Return ""

        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(座標系)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    ''-------------------------------------------------------------------------------
    ''   座標系設定データ出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelLocalId(ByVal wFile As Object) As String

        Dim iLn As Integer
        Dim Cmd As String
        Dim i As Integer
        Dim Flg As Boolean

        Try

            Flg = True
            For iLn = 1 To num.LocalId
                With Ln(iLn)
                    If Flg = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　座標系設定データ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    ' A negative iType is an axis form (-1 X, -2 Y, -3 Z), 1 uses node
                    ' coordinates, and the remaining listed codes refer to IDs.
                    Select Case .iType
                        Case -1 : Cmd = "LNPX  ,"                       'X座標
                        Case -2 : Cmd = "LNPY  ,"                       'Y座標
                        Case -3 : Cmd = "LNPZ  ,"                       'Z座標
                        Case 1 : Cmd = "LNNO  ,"                        '節点座標
                        Case 2 : Cmd = "LNPO  ,"                        'ポイント
                        Case 3 : Cmd = "LNCU  ,"                        'カーブ
                        Case 4 : Cmd = "LNSU  ,"                        'サーフェイス
                        Case 5 : Cmd = "LNSO  ,"                        'ソリッド
                        Case 6 : Cmd = "LNID  ,"                        'ID設定
                        Case 11 : Cmd = "LNMA  ,"
                        Case 12 : Cmd = "LNRI  ,"
                        Case 13 : Cmd = "LNMP  ,"
                        Case 14 : Cmd = "LNBC  ,"
                        Case 15 : Cmd = "LNST  ,"
                    End Select

                    Cmd = Cmd & FormInt(FmtL.IntW, .id)
                    ' defCsys and outCsys follow the id on every record, before the type-dependent
                    ' values.
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .defCsys)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .outCsys)
                    Select Case .iType
                        Case -3 To -1
                            ' The axis forms write the single value coord.
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .coord)
                        Case 1
                            ' Type 1 writes one x, y, z triple per entry, with the count taken
                            ' from x alone.
                            For i = 0 To .x.Length - 1
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .x(i))
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .y(i))
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .z(i))
                            Next i
                        Case Else
                            ' Every other type writes the ID list in p. A Nothing list leaves the
                            ' record with only its three leading fields.
                            If .p IsNot Nothing Then
                                For i = 0 To .p.Length - 1
                                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p(i))
                                Next i
                            End If
                    End Select

                    wFile.WriteLine(Cmd)

                    Flg = False
                End With
            Next iLn

            Return ""

        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(座標系設定)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    ''-------------------------------------------------------------------------------
    ''   ワークプレーンデータ出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelWorkSys(ByVal wFile As Object) As String

        Dim iWs As Integer
        Dim Cmd As String
        Dim i As Integer
        Dim Flg As Boolean

        Try

            Flg = True
            For iWs = 1 To num.WorkSys
                With Ws(iWs)
                    If Flg = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　ワークプレーンデータ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    ' Case Else sends every iType other than -3 to -1 and 1 to WSP. Only iType 2
                    ' writes point IDs below, so any other value gives a WSP record with just id
                    ' and type.
                    Select Case .iType
                        Case -1 : Cmd = "WSX   ,"                       'X軸
                        Case -2 : Cmd = "WSY   ,"                       'Y軸
                        Case -3 : Cmd = "WSZ   ,"                       'Z軸
                        Case 1 : Cmd = "WSN   ,"                        '節点座標
                        Case Else : Cmd = "WSP   ,"                     'ポイント
                    End Select

                    Cmd = Cmd & FormInt(FmtL.IntW, .id)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .type)
                    Select Case .iType
                        Case -3 To -1
                            ' The axis forms write only the first element of x, y and z.
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .x(0))
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .y(0))
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .z(0))
                        Case 1
                            ' The node form writes three points, nine values in all, so x, y and z
                            ' each need at least three elements.
                            For i = 0 To 2
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .x(i))
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .y(i))
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .z(i))
                            Next i
                        Case 2
                            ' The point form writes every ID in p, and nothing when p is Nothing.
                            If .p IsNot Nothing Then
                                For i = 0 To .p.Length - 1
                                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p(i))
                                Next i
                            End If
                    End Select

                    wFile.WriteLine(Cmd)

                    Flg = False
                End With
            Next iWs

            Return ""

        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(ワークプレーン)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    ''-------------------------------------------------------------------------------
    ''   ワークプレーン設定データ出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelWorkId(ByVal wFile As Object) As String

        Dim iWp As Integer
        Dim Cmd As String
        Dim i As Integer
        Dim Flg As Boolean

        Try

            Flg = True
            For iWp = 1 To num.WorkId
                With Wp(iWp)
                    If Flg = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　ワークプレーン設定データ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    ' iType 4 gives the surface command WPS; every other value gives the curve
                    ' command WPC.
                    If .iType = 4 Then
                        Cmd = "WPS   ,"                                 'サーフェイス
                    Else
                        Cmd = "WPC   ,"                                 'カーブ
                    End If
                    Cmd = Cmd & FormInt(FmtL.IntW, .id)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .wid)
                    ' wid is followed by the IDs from c in array order. When c is Nothing the
                    ' record ends after wid.
                    If .c IsNot Nothing Then
                        For i = 0 To .c.Length - 1
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .c(i))
                        Next i
                    End If

                    wFile.WriteLine(Cmd)

                    Flg = False
                End With
            Next iWp

            Return ""

        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(ワークプレーン設定)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    ''-------------------------------------------------------------------------------
    ''   レイヤデータ出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelLayerSys(ByVal wFile As Object) As String

        Dim iLs As Integer
        Dim Cmd As String
        Dim Flg As Boolean

        Try

            Flg = True
            For iLs = 1 To num.LayerSys
                With Ls(iLs)
                    If Flg = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　レイヤデータ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    Cmd = "LS    ," & FormInt(FmtL.IntW, .id)
                    ' The title is trimmed but not padded, unlike the coordinate-system titles. It
                    ' is the last field, so its length does not move any other column.
                    Cmd = Cmd & " , " & ("" & .Title).Trim

                    wFile.WriteLine(Cmd)

                    Flg = False
                End With
            Next iLs

            Return ""

        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(レイヤ)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    ''-------------------------------------------------------------------------------
    ''   レイヤ設定データ出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelLayerId(ByVal wFile As Object) As String

        Dim iLy As Integer
        Dim Cmd As String
        Dim i As Integer
        Dim Flg As Boolean

        Try

            Flg = True
            For iLy = 1 To num.LayerId
                With Ly(iLy)
                    If Flg = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　レイヤ設定データ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    ' Only iType 2, 3 and 4 have layer commands, for points, curves and surfaces.
                    Select Case .iType
                        Case 2 : Cmd = "LYP   ,"                        'ポイント
                        Case 3 : Cmd = "LYC   ,"                        'カーブ
                        Case 4 : Cmd = "LYS   ,"                        'サーフェイス
                    End Select
                    Cmd = Cmd & FormInt(FmtL.IntW, .id)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .Layer)
                    ' Layer is followed by the IDs from c in array order; Nothing writes none.
                    If .c IsNot Nothing Then
                        For i = 0 To .c.Length - 1
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .c(i))
                        Next i
                    End If

                    wFile.WriteLine(Cmd)

                    Flg = False
                End With
            Next iLy

            Return ""

        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(レイヤ設定)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    ''-------------------------------------------------------------------------------
    ''   多点拘束データ出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelCupling(ByVal wFile As Object) As String

        Dim iMp As Integer
        Dim Cmd As String
        Dim i As Integer
        Dim Flg As Boolean

        Try

            Flg = True
            For iMp = 1 To num.Mpc
                With Mp(iMp)
                    If Flg = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　多点拘束データ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    Select Case .iType
                        Case 1 : Cmd = "MPN   ,"                        '節点座標
                        Case 2 : Cmd = "MPP   ,"                        'ポイント
                        Case 3 : Cmd = "MPC   ,"                        'カーブ
                        Case 4 : Cmd = "MPS   ,"                        'サーフェイス
                        Case 11 : Cmd = "MPNP  ,"                       '節点座標とポイント
                        Case 12 : Cmd = "MPPN  ,"                       'ポイントと節点座標
                    End Select
                    Cmd = Cmd & FormInt(FmtL.IntW, .id)
                    ' mid, sp and comp follow the id on every record.
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .mid)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .sp)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .comp)

                    '主側
                    Select Case .iType
                        ' The main side reads index 0 and the sub side index 1 of the same arrays,
                        ' whatever their kind. Type 11 writes x(0), y(0), z(0) and then p(1); type
                        ' 12 writes p(0) and then x(1), y(1), z(1). The mixed forms still need
                        ' two-element arrays, although one element of each is not written.
                        Case 1, 11
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .x(0))
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .y(0))
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .z(0))
                        Case 2 To 4, 12
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p(0))
                    End Select
                    '従側
                    Select Case .iType
                        Case 1, 12
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .x(1))
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .y(1))
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .z(1))
                        Case 2 To 4, 11
                            Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p(1))
                    End Select

                    wFile.WriteLine(Cmd)

                    Flg = False
                End With
            Next iMp

            Return ""

        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(多点拘束)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    ''-------------------------------------------------------------------------------
    ''   拘束条件データ出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelBoundary(ByVal wFile As Object) As String

        Dim iBc As Integer
        Dim Cmd As String
        Dim i As Integer
        Dim Flg As Boolean

        Try

            Flg = True
            For iBc = 1 To num.Boundary
                With Bc(iBc)
                    If Flg = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　拘束条件データ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    ' The iType codes follow the same scheme as the coordinate-system settings:
                    ' negative for one axis value, 1 for coordinate triples, and other values for
                    ' an ID list.
                    Select Case .iType
                        Case -1 : Cmd = "BCX   ,"                       'X座標
                        Case -2 : Cmd = "BCY   ,"                       'Y座標
                        Case -3 : Cmd = "BCZ   ,"                       'Z座標
                        Case 1 : Cmd = "BCN   ,"                        '節点座標
                        Case 2 : Cmd = "BCP   ,"                        'ポイント
                        Case 3 : Cmd = "BCC   ,"                        'カーブ
                        Case 4 : Cmd = "BCS   ,"                        'サーフェイス
                    End Select
                    Cmd = Cmd & FormInt(FmtL.IntW, .id)
                    ' sid and comp follow the id on every record, before the type-dependent
                    ' values.
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .sid)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .comp)
                    Select Case .iType
                        Case -3 To -1
                            ' The axis forms write the single value coord.
                            Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .coord)
                        Case 1
                            ' Node coordinates are written as one triple per entry, with the count
                            ' taken from x.
                            For i = 0 To .x.Length - 1
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .x(i))
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .y(i))
                                Cmd = Cmd & " ," & FormDou(FmtL.DouW, FmtL.DouD, .z(i))
                            Next i
                        Case Else
                            ' Every other type writes the IDs in p, and nothing when p is Nothing.
                            If .p IsNot Nothing Then
                                For i = 0 To .p.Length - 1
                                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .p(i))
                                Next i
                            End If
                    End Select

                    wFile.WriteLine(Cmd)

                    Flg = False
                End With
            Next iBc

            Return ""

        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(拘束条件)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


    ''-------------------------------------------------------------------------------
    ''   サポートデータ出力
    ''-------------------------------------------------------------------------------
    Public Function PutFileModelSupport(ByVal wFile As Object) As String

        Dim iVs As Integer
        Dim Cmd As String
        Dim Flg As Boolean

        Try

            Flg = True
            For iVs = 1 To num.Support
                With Vs(iVs)
                    If Flg = True Then
                        wFile.WriteLine("$----------------------------------------------------")
                        wFile.WriteLine("$　サポートデータ")
                        wFile.WriteLine("$----------------------------------------------------")
                    End If

                    ' Support records carry only the id and comp, with no type-dependent fields.
                    Cmd = "VS    ," & FormInt(FmtL.IntW, .id)
                    Cmd = Cmd & " ," & FormInt(FmtL.IntW, .comp)

                    wFile.WriteLine(Cmd)

                    Flg = False
                End With
            Next iVs

            Return ""

        Catch ex As Exception
            If wFile IsNot Nothing Then
                wFile.Close()
                wFile = Nothing
            End If
            Return "インプットデータ(サポート)の出力中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
