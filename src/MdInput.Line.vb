Option Strict Off
Option Explicit On

Imports System
Imports System.Windows.Forms

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports PropertyNames = FarPoint.Win.Spread.PropertyNames

Imports VB = Microsoft.VisualBasic
Imports femm = femap.Model
Imports fema = femap

Partial Module MdInput

    ''' <summary>
    ''' ラインデータの読込み
    ''' </summary>
    Public Function GetFileLine(ByVal numRow, ByVal str, ByRef FlagCrear) As String
        ' Returns an empty string when the row is accepted, otherwise a message naming row numRow.
        ' str(0) is the type code, str(1) the id and str(2) the pid, followed by the type-specific
        ' fields, the division count, and x, y, z.
        Try
            ' Msg is set only once, to the empty string, just before the normal return. Every
            ' refusal assigns its message to the function name and leaves with Exit Function
            ' instead, so a non-empty result always means the row was refused.
            Dim Msg As String
            ' strAry is chosen by the type code and has two uses: naming the field in messages,
            ' and, for types 0 to 9, bounding which empty fields need an earlier value. Its length
            ' is always numtmp + 2, e.g. 7 for LIP, where numtmp is 5.
            Dim strAry() As String

            ' Each label table lists the field names of one layout, starting at pid. A field at
            ' index i is named by strAry(i - 2) in messages.
            Dim strLine() As String = {"pid", "ポイント1", "ポイント2", "ライン分割数", "x", "y", "z"}
            ' Several codes share one table: LIPH and LIPV use strLipt, LIPT and LIPO use strLipc,
            ' and LIPC uses strLipo2. Only the Select Case on .Type fixes which table a code gets.
            Dim strLipt() As String = {"pid", "ポイント1", "長さ", "ライン分割数", "x", "y", "z"}
            ' Entries must stay in the order the fields are read, because the message for the
            ' field at index i is strAry(i - 2). Inserting a label would shift every later message
            ' by one field.
            Dim strLipp() As String = {"pid", "カーブ1", "ポイント1", "オフセット距離", "ライン分割数", "x", "y", "z"}
            Dim strLipo() As String = {"pid", "ポイント1", "長さ", "角度", "ライン分割数", "x", "y", "z"}
            Dim strLipo2() As String = {"pid", "カーブ1", "ポイント1", "長さ", "角度", "ライン分割数", "x", "y", "z"}
            Dim strLipc() As String = {"pid", "カーブ1", "ポイント1", "ポイント2", "ライン分割数", "x", "y", "z"}
            Dim strLicc() As String = {"pid", "カーブ1", "カーブ2", "ポイント1", "ライン分割数", "x", "y", "z"}
            Dim strLicm() As String = {"pid", "カーブ1", "カーブ2", "ライン分割数", "x", "y", "z"}

            '<連結構造解析>
            Dim strLine_R() As String = {"pid", "X座標1", "Y座標1", "Z座標1", "X座標2", "Y座標2", "Z座標2", "ライン分割数", "x", "y", "z"}
            ' In the coordinate tables each point number of the matching point layout becomes
            ' three real coordinates. So strLine_R has 11 entries where strLine has 7: pid, two X,
            ' Y, Z triples, the division count, then x, y, z.
            Dim strLins_R() As String = {"pid", "X座標1", "Y座標1", "Z座標1", "長さ", "ライン分割数", "x", "y", "z"}
            Dim strLipp_R() As String = {"pid", "カーブ1", "X座標1", "Y座標1", "Z座標1", "オフセット距離", "ライン分割数", "x", "y", "z"}
            Dim strLins_R2() As String = {"pid", "X座標1", "Y座標1", "Z座標1", "長さ", "角度", "ライン分割数", "x", "y", "z"}
            Dim strLipp_R2() As String = {"pid", "カーブ1", "X座標1", "Y座標1", "Z座標1", "長さ", "角度", "ライン分割数", "x", "y", "z"}
            Dim strLinc_R() As String = {"pid", "カーブ1", "X座標1", "Y座標1", "Z座標1", "X座標2", "Y座標2", "Z座標2", "ライン分割数", "x", "y", "z"}
            ' strLicc_R serves LICN, the only coordinate layout that starts with two curve
            ' numbers, so its coordinate triple begins at index 5.
            Dim strLicc_R() As String = {"pid", "カーブ1", "カーブ2", "X座標1", "Y座標1", "Z座標1", "ライン分割数", "x", "y", "z"}

            ' These indexes persist across calls and point into Gm. ilpid is the previous row of
            ' any type. illine, iemib, ilid, ilnd, iemic, iedtb, iedtc and iedtd each point at the
            ' latest row whose type carries a given field. Zero means no such row has been read
            ' since the last clear.
            Static ilpid As Integer
            ' A Static initializer runs only on the first call, so these declarations do not reset
            ' the values between files. Only the FlagCrear block below puts them back to zero.
            ' ilpid has no initializer and starts at the Integer default of 0.
            Static ilid As Integer = 0
            Static ilnd As Integer = 0
            Static illine As Integer = 0
            Static iemib As Integer = 0
            Static iemic As Integer = 0
            Static iedtb As Integer = 0
            Static iedtc As Integer = 0
            Static iedtd As Integer = 0


            ' ixtx first receives the parsed id and is then the target of every integer parse in
            ' the field loop. After the loop it holds the last integer field read, not the id.
            Dim ixtx As Integer
            ' dataType holds the last field parsed as Double. Real fields such as 長さ, 角度, the
            ' coordinates and x, y, z are copied out of it right after their own parse, before the
            ' next field can overwrite it.
            Dim dataType As Double

            ' Dim c1(2) gives three elements, indexes 0 to 2, for one X, Y, Z triple, all starting
            ' at 0. c1 holds the first coordinate and c2 the second, and both are new arrays on
            ' each call.
            Dim c1(2) As Double
            Dim c2(2) As Double

            '<ファイル先頭でのクリア>
            If FlagCrear Then
                ' The clear runs before any check of the row. If the first row of a file is
                ' refused, the indexes therefore stay at zero and the next row is checked as if it
                ' were the first.
                ilpid = 0
                ilid = 0
                ilnd = 0
                illine = 0
                iemib = 0
                iemic = 0
                iedtb = 0
                iedtc = 0
                iedtd = 0
                ' FlagCrear is passed ByRef, so setting it to False resets the caller's flag. The
                ' clear then happens only on the first call after the caller sets the flag again.
                FlagCrear = False
            End If

            'データ数が不足する時、その分を空白で確保
            Dim i As Integer
            ' Short rows are padded with empty strings up to index 13, so every fixed index below
            ' exists. The longest layout (LINT/LINO) ends its z field at 10 + 3 = 13.
            For i = str.Length To 13
                ' ReDim Preserve builds a longer array and assigns it to the ByVal parameter str,
                ' so the caller's array keeps its own length. A row that already has 14 or more
                ' fields is left as it is, since the loop starts at str.Length.
                ReDim Preserve str(i)
                str(i) = ""
            Next

            '<IDのチェック>
            If str(1).trim.Length = 0 Then
                '未入力であることをチェック
                GetFileLine = numRow.ToString & "行目のラインデータのIDをチェックして下さい。" & vbLf & "idは必ず入力して下さい。"
                ' A field holding only spaces also counts as missing, because it is trimmed before
                ' its length is tested.
                Exit Function
            ElseIf Integer.TryParse(str(1), ixtx) = False Then
                '区分が整数であることのチェック
                GetFileLine = numRow.ToString & "行目のラインデータの" & str(1) & "をチェックして下さい。" & vbLf & "idには整数を入力して下さい。"
                ' Integer.TryParse with its default styles accepts surrounding spaces and a sign
                ' but no decimal point. So an id of "12" passes, and "12.0" or "abc" gets this
                ' message.
                Exit Function
            ElseIf num.Geometry = 99999 Then
                '要素数が制限以下であることのチェック
                GetFileLine = numRow.ToString & "行目のラインデータをチェックして下さい。" & vbLf & "ラインデータ数が制限" & CType(99999, String) & "を超えています。"
                ' The count test comes before the id range tests. Once num.Geometry has reached
                ' 99999, every further row is refused whatever its id, and nothing is stored.
                Exit Function
            ElseIf ixtx > 99999 Then
                '識別番号が制限以下であることのチェック
                GetFileLine = numRow.ToString & "行目のラインデータのIDをチェックして下さい。" & vbLf & "idが制限" & CType(99999, String) & "を超えています。"
                ' Together with the next test, this keeps the id between 1 and 99999 before it is
                ' used as an index into InIdx. An id of 100000, for example, stops here and never
                ' reaches the duplicate lookup.
                Exit Function
            ElseIf ixtx <= 0 Then
                '識別番号が１以上であることのチェック
                GetFileLine = numRow.ToString & "行目のライントデータのIDをチェックして下さい。" & vbLf & "idには1以上を入力して下さい。"
                ' Ids of 0 and negative ids such as -5 stop here.
                Exit Function
            ElseIf InIdx(ixtx).Gm <> 0 Then
                '重複チェック
                GetFileLine = numRow.ToString & "行目のラインデータのIDをチェックして下さい。" & vbLf & "idが重複しています。"
                ' A nonzero InIdx(ixtx).Gm marks an id already claimed by a stored row. The slot
                ' number written just below is what makes later rows with the same id fail here.
                Exit Function
            End If
            '<各データの格納>
            '区分の変換　小文字は大文字に変換
            num.Geometry += 1
            ' The id is registered and the slot taken before the type code is validated.
            InIdx(ixtx).Gm = num.Geometry
            ' All writes in the With block go to the slot just claimed. The count was raised
            ' before use, so after a count of 0 the first row lands in Gm(1), and the slot kept in
            ' InIdx is never the 0 that the duplicate test treats as free.
            With Gm(num.Geometry)
                ' The type code is trimmed and upper-cased, so lowercase codes are accepted.
                .Type = str(0).ToUpper.Trim
                ' Types 0 to 9 refer to points and curves by number, while types 10 to 18 carry X,
                ' Y, Z coordinates, as their label tables show. The iType set here drives every
                ' later branch.
                Select Case .Type
                    Case "LIP"
                        .iType = 0
                        strAry = strLine
                    Case "LIPH"
                        .iType = 1
                        strAry = strLipt
                    Case "LIPV"
                        .iType = 2
                        strAry = strLipt
                    Case "LIPP"
                        .iType = 3
                        strAry = strLipp
                    Case "LIPA"
                        .iType = 4
                        strAry = strLipo
                    Case "LIPC"
                        .iType = 5
                        strAry = strLipo2
                    Case "LIPT"
                        .iType = 6
                        strAry = strLipc
                    Case "LIPO"
                        .iType = 7
                        strAry = strLipc
                    Case "LICC"
                        .iType = 8
                        strAry = strLicc
                    Case "LICM"
                        .iType = 9
                        strAry = strLicm
                    Case "LIN"
                        .iType = 10
                        strAry = strLine_R
                    Case "LINH"
                        .iType = 11
                        strAry = strLins_R
                    Case "LINV"
                        .iType = 12
                        strAry = strLins_R
                    Case "LINP"
                        .iType = 13
                        strAry = strLipp_R
                    Case "LINA"
                        .iType = 14
                        strAry = strLins_R2
                    Case "LINC"
                        .iType = 15
                        strAry = strLipp_R2
                    Case "LINT"
                        .iType = 16
                        strAry = strLinc_R
                    Case "LINO"
                        .iType = 17
                        strAry = strLinc_R
                    Case "LICN"
                        .iType = 18
                        strAry = strLicc_R
                    Case Else
                        ' The message quotes str(0) as it was read, not the trimmed upper-case
                        ' code.
                        GetFileLine = numRow.ToString & "行目のラインデータをチェックして下さい。" & vbLf & _
                                    "最初の文字の" & str(0) & "は使用出ません。"
                        Exit Function
                End Select

                ' ixtx still holds the parsed id at this point, and the field loop below reuses
                ' ixtx as its integer parse target. So the id must be stored before the loop
                ' starts.
                .id = ixtx
                Dim numtmp As Integer
                ' numtmp is the index of the division count (ライン分割数), and x, y, z follow at
                ' numtmp+1 to numtmp+3. For LIN, str(2) is pid and str(3) to str(8) are the two
                ' coordinates. That puts the count at 9 and x, y, z at 10 to 12.
                Select Case .iType
                    ' Every iType from 0 to 18 appears in exactly one case, so numtmp is always
                    ' set. It equals strAry.Length - 2, e.g. 12 - 2 = 10 for LINT and 7 - 2 = 5
                    ' for LIP, and a new type must keep the two in step.
                    Case 0, 1, 2, 9
                        numtmp = 5
                    Case 3, 4, 6, 7, 8
                        numtmp = 6
                    Case 5
                        numtmp = 7
                    Case 11, 12
                        numtmp = 7
                    Case 13, 14, 18
                        numtmp = 8
                    Case 10, 15
                        numtmp = 9
                    Case 16, 17
                        numtmp = 10

                End Select

                ' Index 0 (type) and index 1 (id) are already handled, so fields start at index 2.
                For i = 2 To str.Length - 1
                    ' A field of only spaces counts as empty. The Else branch then fills it from
                    ' an earlier row, or refuses the row when no earlier row supplies that field.
                    If str(i).Trim.Length <> 0 Then
                        Dim ixtx2 As Integer
                        ' Fields 2 through ixtx2 are parsed as integers: pid, then the point and
                        ' curve numbers the layout starts with. For LIP this is pid, ポイント1, ポイント2,
                        ' so ixtx2 = 4.
                        Select Case .iType
                            Case 10, 11, 12, 14
                                ixtx2 = 2
                            Case 1, 2, 4, 13, 15, 16, 17
                                ixtx2 = 3
                            Case 0, 3, 5, 9, 18
                                ixtx2 = 4
                            Case 6, 7, 8
                                ixtx2 = 5

                        End Select

                        ' Only the leading integer fields and the division count go through
                        ' Integer.TryParse. Every other non-empty field must parse as Double.
                        If (i <= ixtx2 Or i = numtmp) Then
                            ' Example for LIPT: ixtx2 is 5 and numtmp is 6. So pid, カーブ1, ポイント1,
                            ' ポイント2 and ライン分割数 go through this integer parse, while x, y, z use
                            ' Double.TryParse.
                            If Not Integer.TryParse(str(i), ixtx) Then
                                '区分が整数であることのチェック
                                GetFileLine = numRow.ToString & "行目のラインデータの" & strAry(i - 2) & "をチェックして下さい。" & vbLf & _
                                                strAry(i - 2) & "には整数を入力して下さい。"
                                Exit Function
                            End If
                            ' pid may be 0. Point and curve numbers must be at least 1. The
                            ' division count may be 0.
                            If i = 2 AndAlso ixtx < 0 Then
                                '第１データであれば0以上の整数であることのチェック
                                GetFileLine = numRow.ToString & "行目のラインデータの" & strAry(i - 2) & "をチェックして下さい。" & vbLf & _
                                                strAry(i - 2) & "には0以上を入力して下さい。"
                                Exit Function
                            ElseIf i >= 3 AndAlso i <= ixtx2 AndAlso ixtx <= 0 Then
                                '第２データ（要素１）、第３データ（要素２）であれば0より大きい値であることのチェック
                                GetFileLine = numRow.ToString & "行目のラインデータの" & strAry(i - 2) & "をチェックして下さい。" & vbLf & _
                                                strAry(i - 2) & "には0より大きい値を入力して下さい。"
                                Exit Function
                            ElseIf i = numtmp AndAlso ixtx < 0 Then
                                '第４データ（ライン分割数）であれば0以上の整数であることのチェック
                                GetFileLine = numRow.ToString & "行目のラインデータの" & strAry(i - 2) & "をチェックして下さい。" & vbLf & _
                                                strAry(i - 2) & "には0以上を入力して下さい。"
                                Exit Function
                            End If
                        Else
                            ' Double.TryParse without a format provider follows the current
                            ' culture, so the decimal separator it accepts depends on the
                            ' machine's regional settings.
                            If Not Double.TryParse(str(i), dataType) Then
                                '数値が数字であることのチェック
                                GetFileLine = numRow.ToString & "行目のラインデータの" & strAry(i - 2) & "をチェックして下さい。" & vbLf & _
                                                strAry(i - 2) & "には実数を入力して下さい。"
                                Exit Function
                            End If
                        End If

                        ' Every layout has pid at index 2, so it is stored here once for all
                        ' types, not in the per-type Select below.
                        If i = 2 Then
                            .pid = ixtx
                        End If

                        ' Integer fields are stored from ixtx and real fields from dataType. Each
                        ' variable keeps the value of its latest successful parse. A field is only
                        ' current in the variable its index was parsed into by the ixtx2/numtmp
                        ' test above.
                        Select Case .iType
                            ' The index-to-member map below must agree with the label table chosen
                            ' for the type. For LIP, index 3 is ポイント1 (.p1) and index 4 is ポイント2
                            ' (.p2). Indexes not listed, such as the division count, are stored by
                            ' the numtmp block after this Select.
                            Case 0
                                Select Case i
                                    Case 3
                                        .p1 = ixtx
                                    Case 4
                                        .p2 = ixtx
                                End Select
                            ' LIPH and LIPV fill the same members in the same way. Within this
                            ' function only .iType and .Type tell them apart.
                            Case 1, 2
                                Select Case i
                                    Case 3
                                        .p1 = ixtx
                                    Case 4
                                        .Leng = dataType
                                End Select
                            ' For LIPP the オフセット距離 at index 5 is stored in .Leng, the member that
                            ' holds 長さ for other types. An offset and a length can therefore be
                            ' copied between rows through iedtc. Because カーブ1 comes first, .p1 is
                            ' read from index 4 here, not 3.
                            Case 3
                                Select Case i
                                    Case 3
                                        .t1 = ixtx
                                    Case 4
                                        .p1 = ixtx
                                    Case 5
                                        .Leng = dataType
                                End Select
                            Case 4
                                Select Case i
                                    Case 3
                                        .p1 = ixtx
                                    Case 4
                                        .Leng = dataType
                                    Case 5
                                        .Ang = dataType
                                End Select
                            ' LIPC moves LIPA's ポイント1, 長さ and 角度 one place right to make room for
                            ' カーブ1 at index 3.
                            Case 5
                                Select Case i
                                    Case 3
                                        .t1 = ixtx
                                    Case 4
                                        .p1 = ixtx
                                    Case 5
                                        .Leng = dataType
                                    Case 6
                                        .Ang = dataType
                                End Select
                            ' LIPT and LIPO are stored identically: カーブ1 in .t1, then the two
                            ' point numbers in .p1 and .p2.
                            Case 6, 7
                                Select Case i
                                    Case 3
                                        .t1 = ixtx
                                    Case 4
                                        .p1 = ixtx
                                    Case 5
                                        .p2 = ixtx
                                End Select
                            ' For LICC the order is カーブ1, カーブ2, ポイント1, so .p1 comes from index 5.
                            Case 8
                                Select Case i
                                    Case 3
                                        .t1 = ixtx
                                    Case 4
                                        .t2 = ixtx
                                    Case 5
                                        .p1 = ixtx
                                End Select
                            ' LICM has no point number, only the two curve numbers in .t1 and .t2.
                            Case 9
                                Select Case i
                                    Case 3
                                        .t1 = ixtx
                                    Case 4
                                        .t2 = ixtx
                                End Select

                            ' Coordinates are collected in the local c1 and c2 and attached to the
                            ' record after the loop.
                            Case 10
                                ' For LIN the first triple at indexes 3 to 5 goes to c1 and the
                                ' second at 6 to 8 goes to c2. Each component comes from dataType,
                                ' which the Double parse of the same index has just set.
                                Select Case i
                                    Case 3
                                        c1(0) = dataType
                                    Case 4
                                        c1(1) = dataType
                                    Case 5
                                        c1(2) = dataType
                                    Case 6
                                        c2(0) = dataType
                                    Case 7
                                        c2(1) = dataType
                                    Case 8
                                        c2(2) = dataType
                                End Select

                            ' LINH and LINV share one layout: a start coordinate at 3 to 5 and 長さ
                            ' at 6.
                            Case 11, 12
                                Select Case i
                                    Case 3
                                        c1(0) = dataType
                                    Case 4
                                        c1(1) = dataType
                                    Case 5
                                        c1(2) = dataType
                                    Case 6
                                        .Leng = dataType
                                End Select
                            ' As with LIPP, the オフセット距離 of LINP at index 7 is kept in .Leng.
                            Case 13
                                Select Case i
                                    Case 3
                                        .t1 = ixtx
                                    Case 4
                                        c1(0) = dataType
                                    Case 5
                                        c1(1) = dataType
                                    Case 6
                                        c1(2) = dataType
                                    Case 7
                                        .Leng = dataType
                                End Select
                            ' LINA is LINH with an extra 角度 at index 7.
                            Case 14
                                Select Case i
                                    Case 3
                                        c1(0) = dataType
                                    Case 4
                                        c1(1) = dataType
                                    Case 5
                                        c1(2) = dataType
                                    Case 6
                                        .Leng = dataType
                                    Case 7
                                        .Ang = dataType
                                End Select
                            ' LINC is LINA with カーブ1 inserted at index 3. That moves the triple to
                            ' 4 to 6, 長さ to 7 and 角度 to 8.
                            Case 15
                                Select Case i
                                    Case 3
                                        .t1 = ixtx
                                    Case 4
                                        c1(0) = dataType
                                    Case 5
                                        c1(1) = dataType
                                    Case 6
                                        c1(2) = dataType
                                    Case 7
                                        .Leng = dataType
                                    Case 8
                                        .Ang = dataType
                                End Select
                            ' LINT and LINO put カーブ1 first, then the start triple in c1 at 4 to 6
                            ' and the end triple in c2 at 7 to 9.
                            Case 16, 17
                                Select Case i
                                    Case 3
                                        .t1 = ixtx
                                    Case 4
                                        c1(0) = dataType
                                    Case 5
                                        c1(1) = dataType
                                    Case 6
                                        c1(2) = dataType
                                    Case 7
                                        c2(0) = dataType
                                    Case 8
                                        c2(1) = dataType
                                    Case 9
                                        c2(2) = dataType
                                End Select

                            ' LICN stores カーブ1 and カーブ2 in .t1 and .t2, then one triple in c1 at 5
                            ' to 7.
                            Case 18
                                Select Case i
                                    Case 3
                                        .t1 = ixtx
                                    Case 4
                                        .t2 = ixtx
                                    Case 5
                                        c1(0) = dataType
                                    Case 6
                                        c1(1) = dataType
                                    Case 7
                                        c1(2) = dataType
                                End Select
                        End Select

                        ' The division count and x, y, z sit at the same offset from numtmp in
                        ' every layout. That lets one block store them for all types.
                        Select Case i - numtmp
                            ' Worked for LINA: numtmp is 8, so index 8 sets .dv from ixtx, and 9,
                            ' 10 and 11 set x, y, z from dataType. The parse branch above put each
                            ' of these indexes into the matching variable.
                            Case 0
                                .dv = ixtx
                            Case 1
                                .x = dataType
                            Case 2
                                .y = dataType
                            Case 3
                                .z = dataType
                        End Select
                    Else
                        '<要素のチェック（前出のデータが入っていること）>
                        Select Case .iType
                            ' For types 0 to 9 the checks come first and the copies after. A field
                            ' between pid and the division count is refused only when the static
                            ' index it would copy from is still 0.
                            Case 0 To 9
                                Select Case .iType
                                    Case 0
                                        ' For types 0 to 9, i runs from the first field after pid
                                        ' up to the field just before the division count. For LIP,
                                        ' strAry has length 7, so i covers 3 and 4.
                                        If i > 2 AndAlso i <= strAry.Length - 3 Then
                                            ' Example: the first LIP row of a file with an empty
                                            ' ポイント1 is refused here, because no row of types 0 to
                                            ' 8 has set ilid yet. A later LIP row with the same
                                            ' gap takes ポイント1 from the latest such row.
                                            If (i = 3 AndAlso ilid = 0) Or _
                                               (i = 4 AndAlso ilnd = 0) Then
                                                GetFileLine = numRow.ToString & "行目のラインデータの" & strAry(i - 2) & "をチェックして下さい。" & vbLf & _
                                                                "最初の" & strAry(i - 2) & "は入力して下さい。"
                                                Exit Function
                                            End If
                                        End If
                                    Case 1, 2
                                        If i > 2 AndAlso i <= strAry.Length - 3 Then
                                            ' For LIPH and LIPV an empty 長さ needs an earlier row
                                            ' whose type sets iedtc. That includes LINH through
                                            ' LINC as well as LIPH through LIPC.
                                            If (i = 3 AndAlso ilid = 0) Or _
                                               (i = 4 AndAlso iedtc = 0) Then
                                                GetFileLine = numRow.ToString & "行目のラインデータの" & strAry(i - 2) & "をチェックして下さい。" & vbLf & _
                                                                "最初の" & strAry(i - 2) & "は入力して下さい。"
                                                Exit Function
                                            End If
                                        End If
                                    Case 3
                                        If i > 2 AndAlso i <= strAry.Length - 3 Then
                                            ' Here カーブ1 needs illine, ポイント1 needs ilid, and the
                                            ' オフセット距離 needs iedtc, the same index that serves 長さ.
                                            If (i = 3 AndAlso illine = 0) Or _
                                               (i = 4 AndAlso ilid = 0) Or _
                                               (i = 5 AndAlso iedtc = 0) Then
                                                GetFileLine = numRow.ToString & "行目のラインデータの" & strAry(i - 2) & "をチェックして下さい。" & vbLf & _
                                                                "最初の" & strAry(i - 2) & "は入力して下さい。"
                                                Exit Function
                                            End If
                                        End If
                                    Case 4
                                        If i > 2 AndAlso i <= strAry.Length - 3 Then
                                            ' 角度 at index 5 relies on iedtd, which only LIPA,
                                            ' LIPC, LINA and LINC set.
                                            If (i = 3 AndAlso ilid = 0) Or _
                                               (i = 4 AndAlso iedtc = 0) Or _
                                               (i = 5 AndAlso iedtd = 0) Then
                                                GetFileLine = numRow.ToString & "行目のラインデータの" & strAry(i - 2) & "をチェックして下さい。" & vbLf & _
                                                                "最初の" & strAry(i - 2) & "は入力して下さい。"
                                                Exit Function
                                            End If
                                        End If
                                    Case 5
                                        If i > 2 AndAlso i <= strAry.Length - 3 Then
                                            If (i = 3 AndAlso illine = 0) Or _
                                               (i = 4 AndAlso ilid = 0) Or _
                                               (i = 5 AndAlso iedtc = 0) Or _
                                               (i = 6 AndAlso iedtd = 0) Then
                                                GetFileLine = numRow.ToString & "行目のラインデータの" & strAry(i - 2) & "をチェックして下さい。" & vbLf & _
                                                                "最初の" & strAry(i - 2) & "は入力して下さい。"
                                                Exit Function
                                            End If
                                        End If
                                    Case 6, 7
                                        If i > 2 AndAlso i <= strAry.Length - 3 Then
                                            ' ポイント2 at index 5 needs ilnd, which only LIP, LIPT
                                            ' and LIPO set. A LIPH or LIPA row in between
                                            ' therefore never counts as its source.
                                            If (i = 3 AndAlso illine = 0) Or _
                                               (i = 4 AndAlso ilid = 0) Or _
                                               (i = 5 AndAlso ilnd = 0) Then
                                                GetFileLine = numRow.ToString & "行目のラインデータの" & strAry(i - 2) & "をチェックして下さい。" & vbLf & _
                                                                "最初の" & strAry(i - 2) & "は入力して下さい。"
                                                Exit Function
                                            End If
                                        End If
                                    Case 8
                                        If i > 2 AndAlso i <= strAry.Length - 3 Then
                                            ' LICC checks カーブ2 against iemib, which LICC, LICM and
                                            ' LICN set.
                                            If (i = 3 AndAlso illine = 0) Or _
                                               (i = 4 AndAlso iemib = 0) Or _
                                               (i = 5 AndAlso ilid = 0) Then
                                                GetFileLine = numRow.ToString & "行目のラインデータの" & strAry(i - 2) & "をチェックして下さい。" & vbLf & _
                                                                "最初の" & strAry(i - 2) & "は入力して下さい。"
                                                Exit Function
                                            End If
                                        End If
                                    Case 9
                                        If i > 2 AndAlso i <= strAry.Length - 3 Then
                                            If (i = 3 AndAlso illine = 0) Or _
                                               (i = 4 AndAlso iemib = 0) Then
                                                GetFileLine = numRow.ToString & "行目のラインデータの" & strAry(i - 2) & "をチェックして下さい。" & vbLf & _
                                                                "最初の" & strAry(i - 2) & "は入力して下さい。"
                                                Exit Function
                                            End If
                                        End If
                                End Select

                                ' pid is copied from the previous row of any type. The other
                                ' fields are copied from the row held in the static index for that
                                ' kind of field.
                                Select Case i
                                    Case 2
                                        ' Example: with a LIPH row in slot 4 and an empty pid in
                                        ' the next row, .pid becomes Gm(4).pid, whatever the types
                                        ' of the two rows. An empty pid is never checked, so while
                                        ' ilpid is still 0 the value is read from Gm(0).
                                        .pid = Gm(ilpid).pid
                                    Case 3
                                        Select Case .iType
                                            Case 0, 1, 2, 4
                                                ' In these layouts index 3 is ポイント1. In the others
                                                ' it is カーブ1, copied from the row illine points at.
                                                .p1 = Gm(ilid).p1
                                            Case 3, 5 To 9
                                                .t1 = Gm(illine).t1
                                        End Select
                                    Case 4
                                        Select Case .iType
                                            Case 0
                                                ' Example: with a LIP row in slot 3, a LIPH row in
                                                ' slot 4, and then a LIP row with an empty ポイント2,
                                                ' the new row takes Gm(3).p2, because LIPH rows
                                                ' leave ilnd unchanged.
                                                .p2 = Gm(ilnd).p2
                                            Case 1, 2, 4
                                                .Leng = Gm(iedtc).Leng
                                            Case 3, 5, 6, 7
                                                .p1 = Gm(ilid).p1
                                            Case 8, 9
                                                ' LICC and LICM take an empty カーブ2 from the latest
                                                ' LICC, LICM or LICN row.
                                                .t2 = Gm(iemib).t2
                                        End Select
                                    Case 5
                                        Select Case .iType
                                            Case 3, 5
                                                ' An empty オフセット距離 in LIPP, or 長さ in LIPC, is filled
                                                ' from .Leng of the latest row that set iedtc. That
                                                ' row may be of a coordinate type such as LINA.
                                                .Leng = Gm(iedtc).Leng
                                            Case 4
                                                .Ang = Gm(iedtd).Ang
                                            Case 6, 7
                                                .p2 = Gm(ilnd).p2
                                            Case 8
                                                .p1 = Gm(ilid).p1
                                        End Select
                                    Case 6
                                        Select Case .iType
                                            Case 5
                                                .Ang = Gm(iedtd).Ang
                                        End Select
                                End Select

                            ' For the coordinate types the required-field checks run as separate
                            ' Select blocks, one per kind of field, and all the copies follow
                            ' them.
                            Case 10 To 18
                                Select Case .iType
                                    Case 10 To 12, 14
                                        ' The start coordinate begins at index 3 when only pid
                                        ' precedes it. It begins at 4 after カーブ1, and at 5 after
                                        ' カーブ1 and カーブ2.
                                        If i >= 3 AndAlso i <= 5 AndAlso iemic = 0 Then
                                            GetFileLine = numRow.ToString & "行目のラインデータの" & strAry(i - 2) & "をチェックして下さい。" & vbLf & _
                                                            "最初の" & strAry(i - 2) & "は入力して下さい。"
                                            Exit Function
                                        End If
                                    Case 13, 15 To 17
                                        ' For LINP, LINC, LINT and LINO, index 3 is カーブ1 and the
                                        ' triple is at 4 to 6. Example: a first LINP row with an
                                        ' empty Y座標1 is refused when no coordinate row has been
                                        ' read yet.
                                        If (i = 3 AndAlso illine = 0) Or (i >= 4 AndAlso i <= 6 AndAlso iemic = 0) Then
                                            GetFileLine = numRow.ToString & "行目のラインデータの" & strAry(i - 2) & "をチェックして下さい。" & vbLf & _
                                                            "最初の" & strAry(i - 2) & "は入力して下さい。"
                                            Exit Function
                                        End If
                                    Case 18
                                        ' LICN needs illine for カーブ1, iemib for カーブ2, and iemic
                                        ' for its triple at 5 to 7.
                                        If (i = 3 AndAlso illine = 0) Or (i = 4 AndAlso iemib = 0) Or (i >= 5 AndAlso i <= 7 AndAlso iemic = 0) Then
                                            GetFileLine = numRow.ToString & "行目のラインデータの" & strAry(i - 2) & "をチェックして下さい。" & vbLf & _
                                                            "最初の" & strAry(i - 2) & "は入力して下さい。"
                                            Exit Function
                                        End If
                                End Select

                                Select Case .iType
                                    Case 10
                                        ' The end coordinate exists only in LIN (indexes 6 to 8)
                                        ' and LINT/LINO (7 to 9).
                                        If i >= 6 AndAlso i <= 8 AndAlso iedtb = 0 Then
                                            GetFileLine = numRow.ToString & "行目のラインデータの" & strAry(i - 2) & "をチェックして下さい。" & vbLf & _
                                                            "最初の" & strAry(i - 2) & "は入力して下さい。"
                                            Exit Function
                                        End If
                                    Case 16, 17
                                        If i >= 7 AndAlso i <= 9 AndAlso iedtb = 0 Then
                                            GetFileLine = numRow.ToString & "行目のラインデータの" & strAry(i - 2) & "をチェックして下さい。" & vbLf & _
                                                            "最初の" & strAry(i - 2) & "は入力して下さい。"
                                            Exit Function
                                        End If
                                End Select

                                Select Case .iType
                                    Case 11, 12, 14
                                        ' 長さ is at index 6 for LINH, LINV and LINA, and at index 7
                                        ' for LINP and LINC, behind カーブ1.
                                        If i = 6 AndAlso iedtc = 0 Then
                                            GetFileLine = numRow.ToString & "行目のラインデータの" & strAry(i - 2) & "をチェックして下さい。" & vbLf & _
                                                            "最初の" & strAry(i - 2) & "は入力して下さい。"
                                            Exit Function
                                        End If
                                    Case 13, 15
                                        If i = 7 AndAlso iedtc = 0 Then
                                            GetFileLine = numRow.ToString & "行目のラインデータの" & strAry(i - 2) & "をチェックして下さい。" & vbLf & _
                                                            "最初の" & strAry(i - 2) & "は入力して下さい。"
                                            Exit Function
                                        End If
                                End Select

                                Select Case .iType
                                    Case 14
                                        ' 角度 is at index 7 for LINA and at index 8 for LINC, one
                                        ' place later because of カーブ1.
                                        If i = 7 AndAlso iedtd = 0 Then
                                            GetFileLine = numRow.ToString & "行目のラインデータの" & strAry(i - 2) & "をチェックして下さい。" & vbLf & _
                                                            "最初の" & strAry(i - 2) & "は入力して下さい。"
                                            Exit Function
                                        End If
                                    Case 15
                                        If i = 8 AndAlso iedtd = 0 Then
                                            GetFileLine = numRow.ToString & "行目のラインデータの" & strAry(i - 2) & "をチェックして下さい。" & vbLf & _
                                                            "最初の" & strAry(i - 2) & "は入力して下さい。"
                                            Exit Function
                                        End If
                                End Select

                                ' pid, the division count and x, y, z are copied from the previous
                                ' row with no check that such a row exists.
                                If i = 2 Then
                                    .pid = Gm(ilpid).pid
                                End If

                                Select Case .iType
                                    Case 10 To 12, 14
                                        Select Case i
                                            Case 3
                                                ' iemic only ever points at rows of types 10 to 18,
                                                ' which always store .c1. So once iemic is nonzero,
                                                ' Gm(iemic).c1 holds three values.
                                                c1(0) = Gm(iemic).c1(0)
                                            ' Each component is copied on its own. A row that
                                            ' gives X座標1 = 5 but leaves Y and Z empty, after a
                                            ' coordinate row with (0, 2, 3), ends up with c1 = (5,
                                            ' 2, 3).
                                            Case 4
                                                c1(1) = Gm(iemic).c1(1)
                                            Case 5
                                                c1(2) = Gm(iemic).c1(2)
                                        End Select
                                        Select Case .iType
                                            Case 10
                                                Select Case i
                                                    Case 6
                                                        ' iedtb only points at rows of types 10, 16 and 17,
                                                        ' the ones that store .c2.
                                                        c2(0) = Gm(iedtb).c2(0)
                                                    Case 7
                                                        c2(1) = Gm(iedtb).c2(1)
                                                    Case 8
                                                        c2(2) = Gm(iedtb).c2(2)
                                                End Select
                                            Case 11, 12, 14
                                                If i = 6 Then
                                                    ' An empty 長さ in LINH, LINV or LINA is copied
                                                    ' through iedtc, which may point at a point-layout
                                                    ' row such as LIPH or LIPP.
                                                    .Leng = Gm(iedtc).Leng
                                                End If
                                                Select Case .iType
                                                    Case 14
                                                        If i = 7 Then
                                                            .Ang = Gm(iedtd).Ang
                                                        End If
                                                End Select
                                        End Select
                                    Case 13, 15 To 17
                                        Select Case i
                                            Case 3
                                                ' illine is shared by both families, so a LIPP row's
                                                ' カーブ1 can fill an empty カーブ1 in a following LINP
                                                ' row.
                                                .t1 = Gm(illine).t1
                                            Case 4
                                                c1(0) = Gm(iemic).c1(0)
                                            Case 5
                                                c1(1) = Gm(iemic).c1(1)
                                            Case 6
                                                c1(2) = Gm(iemic).c1(2)
                                        End Select
                                        Select Case .iType
                                            Case 16, 17
                                                Select Case i
                                                    Case 7
                                                        c2(0) = Gm(iedtb).c2(0)
                                                    Case 8
                                                        c2(1) = Gm(iedtb).c2(1)
                                                    Case 9
                                                        c2(2) = Gm(iedtb).c2(2)
                                                End Select
                                        End Select
                                        Select Case .iType
                                            Case 13, 15
                                                If i = 7 Then
                                                    ' LINP's offset and LINC's 長さ are both copied into
                                                    ' .Leng at index 7.
                                                    .Leng = Gm(iedtc).Leng
                                                End If
                                                Select Case .iType
                                                    Case 15
                                                        If i = 8 Then
                                                            .Ang = Gm(iedtd).Ang
                                                        End If
                                                End Select
                                        End Select
                                    Case 18
                                        Select Case i
                                            Case 3
                                                .t1 = Gm(illine).t1
                                            Case 4
                                                ' LICN takes an empty カーブ2 from iemib, which a
                                                ' preceding LICC or LICM row can supply.
                                                .t2 = Gm(iemib).t2
                                            Case 5
                                                c1(0) = Gm(iemic).c1(0)
                                            Case 6
                                                c1(1) = Gm(iemic).c1(1)
                                            Case 7
                                                c1(2) = Gm(iemic).c1(2)
                                        End Select
                                End Select
                        End Select

                        ' These copies run for every type, including the coordinate types handled
                        ' above.
                        Select Case i - numtmp
                            Case 0
                                ' An empty division count or x, y, z is never refused for any
                                ' type. The values come from the previous row even when it had a
                                ' different layout, e.g. a LIP row after a LINT row, and from
                                ' Gm(0) while ilpid is still 0.
                                .dv = Gm(ilpid).dv
                            Case 1
                                .x = Gm(ilpid).x
                            Case 2
                                .y = Gm(ilpid).y
                            Case 3
                                .z = Gm(ilpid).z
                        End Select
                    End If

                Next i

                '<関連データ検索のための配列に追加>
                Select Case .iType
                    ' c1 and c2 are allocated anew on every call, so each row keeps its own
                    ' arrays. Only types 10 to 18 get .c1, and only 10, 16 and 17 get .c2.
                    Case 10 To 18
                        .c1 = c1
                        Select Case .iType
                            Case 10, 16, 17
                                .c2 = c2
                        End Select
                End Select

                ' The static indexes are advanced only after every field of this row is resolved.
                ' An empty field therefore always copies from an earlier row and never from the
                ' row being built. Each index then points at the latest row whose layout carries
                ' that field.
                ilpid = num.Geometry
                Select Case .iType
                    Case 3, 5 To 9, 13, 15 To 18
                        ' illine collects every type that has カーブ1, from both families, so curve
                        ' numbers flow between point and coordinate layouts.
                        illine = num.Geometry
                End Select
                Select Case .iType
                    Case 8, 9, 18
                        ' iemib collects the three types with カーブ2: LICC, LICM and LICN.
                        iemib = num.Geometry
                End Select
                Select Case .iType
                    ' This covers types 0 through 8, the layouts that have ポイント1.
                    Case 0 To 7, 8
                        ilid = num.Geometry
                End Select
                Select Case .iType
                    Case 0, 6, 7
                        ' ilnd collects the types with ポイント2: LIP, LIPT and LIPO.
                        ilnd = num.Geometry
                End Select
                Select Case .iType
                    Case 10 To 18
                        ' iemic collects every coordinate type, and all of them stored .c1 just
                        ' above, so copies through iemic always find an array.
                        iemic = num.Geometry
                End Select
                '<Set関連のリファレンスの保持>
                Select Case .iType
                    Case 10, 16, 17
                        ' iedtb collects the three types that stored .c2: LIN, LINT and LINO.
                        iedtb = num.Geometry
                End Select
                Select Case .iType
                    ' These are the types with a 長さ field. Types 4, 5, 14 and 15 below also carry
                    ' 角度.
                    Case 1 To 5, 11 To 15
                        ' This set also includes LIPP and LINP, whose オフセット距離 is held in .Leng.
                        iedtc = num.Geometry
                End Select
                Select Case .iType
                    Case 4, 5, 14, 15
                        ' iedtd collects the four types with 角度: LIPA, LIPC, LINA and LINC.
                        iedtd = num.Geometry
                End Select
            End With
            '<終了処理>
            Msg = ""
            ' By this point the slot, its InIdx entry and every static index that applies have
            ' been updated for this row.
            Return Msg

        Catch ex As Exception
            ' Any exception is turned into a message for this row instead of propagating, so the
            ' caller always receives a string.
            Return "｢ライン｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & _
                    ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
