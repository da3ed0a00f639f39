' Validates one row of ID-setting input and appends it as a new entry in Gm, registering its ID in
' InIdx so that later rows can detect duplicates. The row's type code selects a numeric iType and
' a list of column labels, and a column-by-column loop runs over that list. Filled cells are
' parsed as integers or reals and stored into pid, p1 to p3, iRev, dv, x/y/z or the two coordinate
' buffers. Blank cells are filled from earlier accepted entries, whose Gm indexes are kept in the
' module-level fields, so rows must be passed in sequence with the clear flag set on the first
' one. Each problem is returned as a message naming the row, and success returns an empty string.
Partial Module MdInput
    ''' <summary>
    ''' Each field holds the Gm index of the most recent accepted entry of one kind, and a blank
    ''' cell in a later row copies from that entry. A value of 0 means no such entry since the last
    ''' reset. The fields keep their values between calls and are zeroed only when the caller passes
    ''' the clear flag. N_FlagCUN and N_FlagCUN2 point at the sources for first and second
    ''' coordinates, N_FlagCURVEmax at the source for the division count and x/y/z, and N_FlagLastID
    ''' at the latest entry of type 610 or above.
    ''' </summary>
    Private N_FlagCurveNo, N_FlagLastID, N_FlagSub, N_FlagPOCUNE, N_FlagPOSU, N_FlagPOSO, N_FlagCUN, N_FlagCUN2, N_FlagSOCUce, N_FlagCURVEmax As Integer

#Region "ID設定インプットデータ読込み"

    ''' <summary>
    ''' ID設定インプットデータの中身をチェックする
    ''' </summary>
    ''' <param name="str">str</param>
    ''' <param name="numRow">行インデックス</param>
    ''' <param name="FlagCrear">構造体クリアフラグ</param>
    ''' <returns>0:正常 異常時メッセージ</returns>
    Public Function GetFileIdSet(ByVal numRow As Object, ByVal str As Object, ByRef FlagCrear As Object) As String

        ' Exceptions are turned into a returned message by the Catch at the end rather than thrown
        ' to the caller. Examples are a late-bound access to str that fails, a type code shorter
        ' than two characters, or an out-of-range index.
        Try

            '-----------------------------------
            '変数設定
            '-----------------------------------
            Dim iId As Integer                  'データ番号(ID)

            ' Set to the label array of the row's type. Its length fixes how many columns the loop
            ' reads (columns 2 to length + 1). Its entries name the field in error messages, and a
            ' label that contains a coordinate word decides whether a blank cell inherits a
            ' coordinate.
            Dim N_softs() As String             'データ読込み用配列

            'WORD生成用
            Dim c() As String = {"カーブID", "X座標", "Y座標", "Z座標"}                                                                         '生成用
            ' Each label array lists, in column order, the fields a type expects, starting at
            ' column 2, so label k describes str(k + 2).
            Dim s() As String = {"サーフェイスID", "X座標", "Y座標", "Z座標"}                                                                 '生成用
            Dim h() As String = {"ソリッドID", "X座標", "Y座標", "Z座標"}                                                                         '生成用
            ' pocu has 11 labels, so a 610 row reads columns 2 to 12: pid at 2, the first point at
            ' 3 to 5, the second point at 6 to 8, the division count at 9 and x, y, z at 10 to 12.
            Dim pocu() As String = {"pid", "X座標1", "Y座標1", "Z座標1", "X座標2", "Y座標2", "Z座標2", "ライン分割数", "x", "y", "z"}             '生成用
            Dim pocune() As String = {"pid", "ポイント1ID", "ポイント2ID", "ライン分割数", "x", "y", "z"}                                     '生成用
            Dim pocuce() As String = {"pid", "X座標", "Y座標", "Z座標", "ライン分割数", "x", "y", "z"}                                         '生成用
            Dim posc() As String = {"pid", "ポイントID", "ライン分割数", "x", "y", "z"}                                                       '生成用
            Dim poce() As String = {"pid", "X座標", "Y座標", "Z座標", "ライン分割数", "x", "y", "z"}                                           '生成用

            Dim susu() As String = {"pid", "サーフェイスID", "X座標1", "Y座標1", "Z座標1", "X座標2", "Y座標2", "Z座標2", "ライン分割数", "x", "y", "z"} '生成用
            Dim susune() As String = {"pid", "サーフェイスID", "ポイント1ID", "ポイント2ID", "ライン分割数", "x", "y", "z"}                     '生成用
            Dim son() As String = {"pid", "ソリッドID", "X座標1", "Y座標1", "Z座標1", "X座標2", "Y座標2", "Z座標2", "ライン分割数", "x", "y", "z"}     '生成用
            Dim sonu() As String = {"pid", "ソリッドID", "ポイント1ID", "ポイント2ID", "ライン分割数", "x", "y", "z"}                         '生成用

            Dim liXn() As String = {"pid", "X座標1", "Y座標1", "Z座標1", "X座標2", "Y座標2", "Z座標2"}                                       '生成用
            Dim liPn() As String = {"pid", "ポイント1ID", "ポイント2ID"}                                                                      '生成用
            Dim liX() As String = {"pid", "X座標", "Y座標", "Z座標"}                                                                          '生成用
            Dim liC() As String = {"pid", "カーブ1ID", "カーブ2ID"}                                                                           '生成用

            Dim sfXn() As String = {"pid", "サーフェイスID", "X座標1", "Y座標1", "Z座標1", "X座標2", "Y座標2", "Z座標2"}                       '生成用
            Dim sfPn() As String = {"pid", "サーフェイスID", "ポイント1ID", "ポイント2ID"}                                                    '生成用
            Dim sfCn() As String = {"pid", "サーフェイスID", "カーブ1ID", "カーブ2ID"}                                                        '生成用

            Dim soXn() As String = {"pid", "ソリッドID", "X座標1", "Y座標1", "Z座標1", "X座標2", "Y座標2", "Z座標2"}                           '生成用
            Dim soPn() As String = {"pid", "ソリッドID", "ポイント1ID", "ポイント2ID"}                                                        '生成用
            Dim soCn() As String = {"pid", "ソリッドID", "カーブ1ID", "カーブ2ID"}                                                            '生成用

            Dim coXn() As String = {"pid", "X座標1", "Y座標1", "Z座標1", "X座標2", "Y座標2", "Z座標2"}                                       '生成用
            Dim coPn() As String = {"pid", "ポイント1ID", "ポイント2ID"}                                                                      '生成用
            Dim coX() As String = {"pid", "X座標", "Y座標", "Z座標"}                                                                          '生成用
            Dim coC() As String = {"pid", "カーブ1ID", "カーブ2ID"}                                                                           '生成用

            Dim suS() As String = {"pid", "サーフェイス1ID", "サーフェイス2ID"}                                                               '生成用

            ' soL describes a 640 row. Column 2 is stored as p1, and column 3 is parsed and
            ' range-checked but not stored.
            Dim soL() As String = {"", "ポイントID"}                                                                                          '生成用
            ' For 641 rows the code stores column 2 as pid, column 3 as p1, column 4 as iRev
            ' (checked as 0 or 1), column 5 as dv and columns 6 to 8 as x, y, z.
            Dim soEn() As String = {"pid", "カーブ1D", "ライン分割数", "リバース", "x", "y", "z"}                                            '生成物
            Dim soSn() As String = {"pid", "サーフェイスID", "リバース"}                                                                      '生成物
            Dim soVn() As String = {"pid", "ソリッドID"}                                                                                      '生成物

            ' Holds the integer ID parsed from column 1, used for the range and duplicate checks
            ' and as the index into InIdx.
            Dim idVal As Integer                        'データ番号(数値)
            ' Coordinate buffers are filled from the row or from inherited values and assigned to
            ' the entry at the end. They start at zero on every call, so any coordinate a type
            ' never reads stays 0.
            Dim dC1(2) As Double                        '座標1
            Dim dC2(2) As Double                        '座標2

            '-----------------------------------
            '前回データの消去をする場合
            '-----------------------------------
            If FlagCrear Then
                ' Zeroes every inheritance source, so that the first row of a new load cannot copy
                ' values from an earlier load.
                N_FlagCurveNo = 0
                N_FlagLastID = 0
                N_FlagSub = 0
                N_FlagPOCUNE = 0

                N_FlagPOSU = 0
                N_FlagPOSO = 0
                N_FlagCUN = 0
                N_FlagCUN2 = 0

                N_FlagSOCUce = 0
                N_FlagCURVEmax = 0

                ' FlagCrear is passed ByRef, so setting it False here also clears the caller's
                ' flag. Later rows of the same load then keep the sources built so far.
                FlagCrear = False
            End If

            'データをCSV/TXTから読込んだ時、足りない列を空白で追加
            For i As Integer = str.Length To 13
                ' Pads str to at least 14 cells (indices 0 to 13), because the longest label lists
                ' have 12 entries and the loop reaches index 13. For example, a row read as 5
                ' fields gets indices 5 to 13 set to empty strings, which the loop then handles as
                ' blank cells to inherit. Longer rows are left unchanged.
                ReDim Preserve str(i)
                str(i) = ""
            Next

            'データ数確認
            If (Integer.TryParse(str(1), idVal) = True) Then
                ' num.Geometry counts the entries already stored, so once it reaches 99999 no
                ' further row is accepted.
                If 99999 = num.Geometry Then
                    Return numRow.ToString + "行目のID設定データをチェックして下さい。" + vbLf + "ID設定データ数が制限" & 99999 & "を超えています。"
                End If
                ' IDs must lie between 1 and 99999 inclusive, because the ID is used directly as
                ' the index into InIdx.
                If 99999 < idVal Then
                    Return numRow.ToString + "行目のID設定データのIDをチェックして下さい。" + vbLf + "idが制限" & 99999 & "を超えています。"
                ElseIf 0 >= idVal Then
                    Return numRow.ToString + "行目のID設定データのIDをチェックして下さい。" + vbLf + "idには1以上を入力して下さい。"
                End If
                'IDが重複する場合
                If InIdx(idVal).Gm <> 0 Then
                    ' InIdx(id).Gm holds the Gm index already registered for that ID, where 0
                    ' means the ID is unused. A nonzero value therefore means an earlier row took
                    ' this ID.
                    Return numRow.ToString + "行目のID設定データのIDをチェックして下さい。" + vbLf + "idが重複しています。"
                End If
                ' Takes the next Gm slot, and every following field write goes to
                ' Gm(num.Geometry).
                num.Geometry += 1
                With Gm(num.Geometry)
                    ' The type code is upper-cased and trimmed, and the Select below ignores its
                    ' first two characters. For example, " abcun " becomes "ABCUN" and matches
                    ' "CUN", giving 610. A code shorter than two characters makes Substring throw,
                    ' which ends in the Catch.
                    .Type = str(0).toUpper.Trim                'ID設定パラメーター
                    'ID設定パラメーターの種類
                    Select Case .Type.Substring(2, .Type.Length - 2)

                        ' All 600 rows use the curve label set, and iSub tells them apart. iSub 0
                        ' and 1 keep their coordinates and become coordinate sources. iSub 2 and
                        ' the axis variants 11 to 32 stop reading at the first filled column.
                        Case "POCU"                     '緑    '標準：座標一定でカーブ上のポイントIDを取得
                            .iType = 600
                            N_softs = c
                            .iSub = 0
                        Case "POCUNE"                   '緑    '標準：ポイント座標(今決める稜線上のID)
                            .iType = 600
                            N_softs = c
                            .iSub = 1
                        Case "POCUCE"                   '緑    '標準：任意座標
                            .iType = 600
                            N_softs = c
                            .iSub = 2

                        Case "POCUX1"  '緑 IDに座標がある場合
                            .iType = 600
                            N_softs = c
                            .iSub = 11
                        Case "POCUX2"  '緑 IDに座標がある場合
                            .iType = 600
                            N_softs = c
                            .iSub = 12
                        Case "POCUY1"  '緑 IDに座標がある場合
                            .iType = 600
                            N_softs = c
                            .iSub = 21
                        Case "POCUY2"  '緑 IDに座標がある場合
                            .iType = 600
                            N_softs = c
                            .iSub = 22
                        Case "POCUZ1"  '緑 IDに座標がある場合
                            .iType = 600
                            N_softs = c
                            .iSub = 31
                        Case "POCUZ2"  '緑 IDに座標がある場合
                            .iType = 600
                            N_softs = c
                            .iSub = 32


                        ' 601 and 602 read a surface or solid ID plus one coordinate. Their p1
                        ' becomes the value that later blank ID columns of surface-based (615,
                        ' 616, 624 to 626) or solid-based (617, 618, 627 to 629) rows copy.
                        Case "POSU"  '緑
                            .iType = 601
                            N_softs = s
                        Case "POSO"  '緑
                            .iType = 602
                            N_softs = h

                            'ペンド
                        Case "CUN"  'ソリッド    ''緑 pid -> ID -> x,y,z ラインの座標による切り分け
                            ' Types 610 to 618 carry a division count and then an x, y, z triple
                            ' after their point or coordinate columns. The iId chosen below
                            ' records the column where that count sits.
                            .iType = 610
                            N_softs = pocu
                        Case "CUP"  '緑◯
                            .iType = 611
                            N_softs = pocune
                        Case "CUCN"  '緑 pid　-> 座標     細分化座標
                            .iType = 612
                            N_softs = pocuce
                        Case "CUCP"  '緑◯
                            .iType = 613
                            N_softs = posc
                        Case "CUNE"  'きみどり 乗り移るためのサーフェイスの座標
                            .iType = 614
                            N_softs = poce

                        Case "CUSUN"  '緑
                            .iType = 615
                            N_softs = susu
                        Case "CUSUP"  '緑◯
                            .iType = 616
                            N_softs = susune
                        Case "CUSON"  '緑
                            .iType = 617
                            N_softs = son
                        Case "CUSOP"  '緑
                            .iType = 618
                            N_softs = sonu

                            'ソリッド
                        Case "SUN"  'サーフェイス    '枠
                            ' Types 620 to 634 carry no division count, so iId keeps its initial 0
                            ' and the dv/x/y/z handling never applies to them.
                            .iType = 620
                            N_softs = liXn
                        Case "SUP"  '枠
                            .iType = 621
                            N_softs = liPn
                        Case "SUNE"  '枠
                            .iType = 622
                            N_softs = liX
                        Case "SUCU"  '枠
                            .iType = 623
                            N_softs = liC

                        Case "SUSUN"  '緑
                            .iType = 624
                            N_softs = sfXn
                        Case "SUSUP"  '枠
                            .iType = 625
                            N_softs = sfPn
                        Case "SUSUC"  '緑
                            .iType = 626
                            N_softs = sfCn
                        Case "SUSON"  '緑
                            .iType = 627
                            N_softs = soXn
                        Case "SUSOP"  '緑
                            .iType = 628
                            N_softs = soPn
                        Case "SUSOC"  '緑
                            .iType = 629
                            N_softs = soCn
                        Case "SON"  'サーフェイス    '枠
                            .iType = 630
                            N_softs = coXn
                        Case "SOP"  '枠
                            .iType = 631
                            N_softs = coPn
                        Case "SONE"  '枠
                            .iType = 632
                            N_softs = coX
                        Case "SOCU"  '枠
                            .iType = 633
                            N_softs = coC
                        Case "SOSU"  '枠
                            .iType = 634
                            N_softs = suS

                            'ソリッド
                        Case "SAPO"  '赤    '右下A部品面　→　740へ
                            ' Types 640 to 643 store pid and p1, and 641 and 642 also store a 0/1
                            ' value in iRev.
                            .iType = 640
                            N_softs = soL
                        Case "SACU"  '赤    ソリッド   - > ID
                            .iType = 641
                            N_softs = soEn
                        Case "SASU"  '赤  サーフェイス
                            .iType = 642
                            N_softs = soSn
                        Case "SASO"  '赤  ソリッド
                            .iType = 643
                            N_softs = soVn


                        ' An unknown code ends the row with a message that quotes the raw cell
                        ' text.
                        Case Else
                            'ID設定パラメーターをチェックして下さい。
                            Return numRow.ToString + "行目のID設定データをチェックして下さい。" + vbLf + "最初の文字の" & str(0) & "は使用出ません。"
                    End Select
                    'id
                    .id = idVal
                    'データ数、最大ライン分割数
                    Select Case .iType

                        ' iId is the column of the division count: the position of the count label
                        ' plus 2. For 610 the count is label 7 of pocu, so iId = 9, and for 615 it
                        ' is label 8 of susu, so iId = 10. 641 uses 5, where column 4 holds the
                        ' iRev flag and column 5 the count. Types not listed leave iId at 0, which
                        ' no loop column equals.
                        Case 610        '線
                            iId = 9

                        Case 615, 617   'サーフェイス
                            iId = 10

                        Case 611        'カーブ
                            iId = 5

                        Case 612, 614, 616, 618  'サーフェイス
                            iId = 6

                        Case 613        'ポイント
                            iId = 4

                        Case 641        'ソリッド
                            iId = 5

                    End Select
                End With
                ' The ID is registered only after the type code was accepted, so a row rejected
                ' for its type does not mark the ID as used.
                InIdx(idVal).Gm = num.Geometry
            Else
                ' A non-integer ID in column 1 rejects the row before any Gm slot is taken.
                Return numRow.ToString + "行目のID設定データのIDをチェックして下さい。" + vbLf + "idには整数を入力して下さい。"
            End If

            '-----------------------------------
            '構造体に設定
            '-----------------------------------
            With Gm(num.Geometry)
                '連続データ部分全てを取得、str(i)が稜線のID
                Dim iVal As Integer     'データ(数値)
                ' iVal and dVal live outside the loop, and each column updates only the one chosen
                ' by bInt. The storing steps read iVal for integer columns and dVal for real
                ' columns.
                Dim dVal As Double      'データ(小数)
                'データ
                For i As Integer = 2 To (N_softs.Length + 1)
                    If str(i).Trim.Length <> 0 Then
                        Dim bInt As Boolean      '数値チェック
                        ' bInt picks the parse: True means an integer such as an ID, count or
                        ' flag, and False means a real coordinate or x/y/z value.
                        bInt = False
                        'データ項目で数値と小数点とに分ける
                        Select Case .iType
                            Case 600 To 602
                                ' For 600 to 602 only column 2, the curve, surface or solid ID, is
                                ' an integer, and columns 3 to 5 are coordinates.
                                If i = 2 Then           'タイトル行ankはID必須
                                    bInt = True
                                Else
                                    bInt = False
                                End If
                            ' For 610, 612 and 614 the pid and the count are integers and the rest
                            ' are reals. For example, a 612 row with iId = 6 has column 2 as an
                            ' integer, 3 to 5 as reals, 6 as an integer and 7 to 9 as reals.
                            Case 610, 612, 614
                                If i = 2 Then
                                    bInt = True
                                ElseIf i = iId Then     '分割数は数値
                                    bInt = True
                                Else
                                    bInt = False
                                End If
                            Case 611, 613, 616, 618
                                ' For 611, 613, 616 and 618 every column up to the count is an
                                ' integer ID (for example 611: pid, two point IDs, then the count
                                ' at 5), and the x, y, z after it are reals.
                                If i <= iId Then        '分割数は数値
                                    bInt = True
                                Else
                                    bInt = False
                                End If
                            Case 615, 617   'サーフェイス
                                ' For 615 and 617 the pid and the surface or solid ID (columns 2
                                ' and 3) are integers, then six real coordinates follow, then the
                                ' integer count at iId = 10 and the real x, y, z.
                                If i <= 3 Then     'id 以降の3つは座標値　種類
                                    bInt = True
                                ElseIf i = iId Then     '分割数は数値
                                    bInt = True
                                Else
                                    bInt = False
                                End If
                            Case 620, 622
                                If i = 2 Then           'タイトル行
                                    bInt = True
                                Else
                                    bInt = False
                                End If
                            Case 621, 623, 625, 626, 628, 629
                                ' These types hold only IDs, so every column they read is an
                                ' integer.
                                bInt = True
                            Case 624, 627
                                ' For 624 and 627 the pid and the surface or solid ID are
                                ' integers, and the six coordinates after them are reals.
                                If i <= 3 Then     'id 以降の3つは座標値　種類
                                    bInt = True
                                Else
                                    bInt = False
                                End If
                            Case 630, 632
                                If i = 2 Then           'タイトル行
                                    bInt = True
                                Else
                                    bInt = False
                                End If
                            Case 631, 633, 634
                                ' For 631, 633 and 634 the three columns 2 to 4 are all the
                                ' columns they have, so each is an integer.
                                If i <= 4 Then     'id 以降の3つは座標値　種類
                                    bInt = True
                                Else
                                    bInt = False
                                End If
                            Case 640    'ポイント
                                ' For 640, 642 and 643 the label lists end inside the integer
                                ' range given here, so each column they read is an integer.
                                If i <= 3 Then
                                    bInt = True
                                End If
                            Case 641    'ソリッド
                                ' For 641 columns 2 to 5 (pid, curve ID, iRev flag, count) are
                                ' integers, and columns 6 to 8 are the real x, y, z.
                                If i <= iId Then
                                    bInt = True
                                ElseIf i = iId Then
                                    bInt = True
                                Else
                                    bInt = False
                                End If
                            Case 642    'サーフェイス
                                If i <= 5 Then
                                    bInt = True
                                End If
                            Case 643    'ソリッド
                                If i <= 4 Then
                                    bInt = True
                                End If

                        End Select

                        If bInt = True Then
                            '数値
                            If (Integer.TryParse(str(i), iVal) = True) Then
                                If i = 2 Then
                                    '0が使える
                                    If 0 > iVal Then
                                        Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + N_softs(i - 2) + "には0以上を入力して下さい。"
                                    End If
                                ElseIf i = iId Then
                                    '0が使える
                                    If 0 > iVal Then
                                        Return numRow.ToString + "行目のID設定データの分割数をチェックして下さい。" + vbLf + "分割数には0以上を入力して下さい。"
                                    End If
                                ElseIf i = 3 Then
                                    Select Case .iType
                                        Case 615 To 618, 624 To 629
                                            If iVal = 0 Then
                                                Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + N_softs(i - 2) + "には0以外を入力して下さい。"
                                            End If
                                        Case Else
                                            If 1 > iVal Then
                                                Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + N_softs(i - 2) + "には1以上を入力して下さい。"
                                            End If
                                    End Select
                                ElseIf i <= 5 Then
                                    Select Case .iType
                                        Case 641 To 642
                                            If iVal <> 0 And iVal <> 1 Then
                                                Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + N_softs(i - 2) + "には0または1入力して下さい。"
                                            End If
                                        Case Else
                                            If 1 > iVal Then
                                                Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + N_softs(i - 2) + "には1以上を入力して下さい。"
                                            End If
                                    End Select
                                End If
                                '整数で値渡し
                            Else
                                Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + N_softs(i - 2) + "には整数を入力して下さい。"
                            End If
                        Else
                            '数値変換がFALSEの場合
                            If (Double.TryParse(str(i), dVal) = False) Then
                                Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + N_softs(i - 2) + "には実数を入力して下さい。"
                            End If
                        End If
                        '構造体に設定
                        Select Case .iType
                            ' Stores the parsed value by column, removing the column offset for
                            ' coordinates. For example, columns 3 to 5 of a 610 row go to dC1(0 to
                            ' 2), and column 4 of a 615 row goes to dC1(0) while column 7 goes to
                            ' dC2(0).
                            Case 600 To 602     '頭
                                Select Case i
                                    Case 2
                                        .p1 = iVal
                                    Case 3 To 5
                                        dC1(i - 3) = dVal
                                End Select
                                ' 600 rows with iSub above 1 stop at the first filled column, so
                                ' the columns after it are neither parsed nor inherited.
                                If .iType = 600 Then
                                    If .iSub > 1 Then
                                        Exit For
                                    End If
                                End If
                            Case 610
                                Select Case i
                                    Case 2
                                        .pid = iVal
                                    Case 3 To 5
                                        dC1(i - 3) = dVal
                                    Case 6 To 8
                                        dC2(i - 6) = dVal
                                End Select
                            Case 611
                                Select Case i
                                    Case 2
                                        .pid = iVal
                                    Case 3
                                        .p1 = iVal
                                    Case 4
                                        .p2 = iVal
                                End Select
                            Case 612, 614
                                Select Case i
                                    Case 2
                                        .pid = iVal
                                    Case 3 To 5
                                        dC1(i - 3) = dVal
                                End Select
                            Case 613
                                Select Case i
                                    Case 2
                                        .pid = iVal
                                    Case 3
                                        .p1 = iVal
                                End Select
                            Case 615, 617   'サーフェイス
                                Select Case i
                                    Case 2
                                        .pid = iVal
                                    Case 3
                                        .p1 = iVal
                                    Case 4 To 6
                                        dC1(i - 4) = dVal
                                    Case 7 To 9
                                        dC2(i - 7) = dVal
                                End Select
                            Case 616, 618
                                Select Case i
                                    Case 2
                                        .pid = iVal
                                    Case 3
                                        .p1 = iVal
                                    Case 4
                                        .p2 = iVal
                                    Case 5
                                        .p3 = iVal
                                End Select
                            Case 620
                                Select Case i
                                    Case 2
                                        ' For types 620 and above, pid is checked again for being
                                        ' non-negative before it is stored.
                                        If iVal < 0 Then
                                            Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + N_softs(i - 2) + "には0以上を入力して下さい。"
                                        End If
                                        .pid = iVal
                                    Case 3 To 5
                                        dC1(i - 3) = dVal
                                    Case 6 To 8
                                        dC2(i - 6) = dVal
                                End Select
                            Case 621, 623
                                Select Case i
                                    Case 2
                                        If iVal < 0 Then
                                            Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + N_softs(i - 2) + "には0以上を入力して下さい。"
                                        End If
                                        .pid = iVal
                                    Case 3
                                        .p1 = iVal
                                    Case 4
                                        .p2 = iVal
                                End Select
                            Case 622
                                Select Case i
                                    Case 2
                                        If iVal < 0 Then
                                            Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + N_softs(i - 2) + "には0以上を入力して下さい。"
                                        End If
                                        .pid = iVal
                                    Case 3 To 5
                                        dC1(i - 3) = dVal
                                End Select
                            Case 624, 627
                                Select Case i
                                    Case 2
                                        If iVal < 0 Then
                                            Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + N_softs(i - 2) + "には0以上を入力して下さい。"
                                        End If
                                        .pid = iVal
                                    Case 3
                                        .p1 = iVal
                                    Case 4 To 6
                                        dC1(i - 4) = dVal
                                    Case 7 To 9
                                        dC2(i - 7) = dVal
                                End Select
                            Case 625, 626, 628, 629
                                Select Case i
                                    Case 2
                                        If iVal < 0 Then
                                            Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + N_softs(i - 2) + "には0以上を入力して下さい。"
                                        End If
                                        .pid = iVal
                                    Case 3
                                        .p1 = iVal
                                    Case 4
                                        .p2 = iVal
                                    Case 5
                                        .p3 = iVal
                                End Select
                            Case 630
                                Select Case i
                                    Case 2
                                        If iVal < 0 Then
                                            Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + N_softs(i - 2) + "には0以上を入力して下さい。"
                                        End If
                                        .pid = iVal
                                    Case 3 To 5
                                        dC1(i - 3) = dVal
                                    Case 6 To 8
                                        dC2(i - 6) = dVal
                                End Select
                            Case 631, 633, 634
                                Select Case i
                                    Case 2
                                        If iVal < 0 Then
                                            Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + N_softs(i - 2) + "には0以上を入力して下さい。"
                                        End If
                                        .pid = iVal
                                    Case 3
                                        .p1 = iVal
                                    Case 4
                                        .p2 = iVal
                                End Select
                            Case 632
                                Select Case i
                                    Case 2
                                        If iVal < 0 Then
                                            Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + N_softs(i - 2) + "には0以上を入力して下さい。"
                                        End If
                                        .pid = iVal
                                    Case 3 To 5
                                        dC1(i - 3) = dVal
                                End Select
                            Case 640
                                Select Case i
                                    Case 2
                                        .p1 = iVal
                                End Select
                            Case 641, 642, 643
                                Select Case i
                                    Case 2
                                        If iVal < 0 Then
                                            Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + N_softs(i - 2) + "には0以上を入力して下さい。"
                                        End If
                                        .pid = iVal
                                    Case 3
                                        .p1 = iVal
                                    Case 4
                                        Select Case .iType
                                            ' Only 641 and 642 keep column 4, the 0/1 value
                                            ' checked above, in iRev. 643 reads no column 4.
                                            Case 641 To 642   '稜線か
                                                .iRev = iVal
                                        End Select
                                End Select
                        End Select

                        'サーフェイスの場合
                        Select Case .iType
                            ' For 610 to 618 and 641 the columns from iId on hold the count and
                            ' then x, y, z, and i - iId picks which one. For example, a 610 row
                            ' stores column 9 in dv and column 11 in y. Columns before iId give
                            ' negative offsets and match nothing.
                            Case 610 To 618, 641 'サーフェイス
                                Select Case i - iId
                                    Case 0
                                        .dv = iVal
                                    Case 1
                                        .x = dVal
                                    Case 2
                                        .y = dVal
                                    Case 3
                                        .z = dVal
                                End Select
                        End Select
                    Else

                        'pidの設定
                        If i = 2 Then
                            ' A blank pid on types 610 to 634 and 641 to 643 is copied from the
                            ' latest entry of type 610 or above (N_FlagLastID).
                            Select Case .iType
                                Case 610 To 634, 641 To 643   '稜線か
                                    .pid = Gm(N_FlagLastID).pid
                            End Select
                        End If

                        'SUBが一致する番号を控えておく
                        Select Case .iType
                            ' Blank ID columns of point, surface-based and solid-based rows copy
                            ' p1 from the latest entry of the matching group. The first row of a
                            ' group has nothing to copy, so a blank there is rejected. For
                            ' example, a 616 row that is blank in column 3 and comes after a 601
                            ' row takes that 601 row's surface ID.
                            Case 600
                                If i = 2 Then
                                    If N_FlagPOCUNE <> 0 Then
                                        .p1 = Gm(N_FlagPOCUNE).p1
                                    Else
                                        Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + "最初の" + N_softs(i - 2) + "は入力して下さい。1"
                                    End If
                                End If
                            Case 601
                                If i = 2 Then
                                    If N_FlagPOSU <> 0 Then
                                        .p1 = Gm(N_FlagPOSU).p1 'ポイントカウント
                                    Else
                                        Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + "最初の" + N_softs(i - 2) + "は入力して下さい。"
                                    End If
                                End If
                            Case 602
                                If i = 2 Then
                                    If N_FlagPOSO <> 0 Then
                                        .p1 = Gm(N_FlagPOSO).p1 'サーフェイスカウント
                                    Else
                                        Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + "最初の" + N_softs(i - 2) + "は入力して下さい。"
                                    End If
                                End If
                            Case 615, 616, 624 To 626
                                If i = 3 Then
                                    If N_FlagPOSU <> 0 Then
                                        .p1 = Gm(N_FlagPOSU).p1
                                    Else
                                        Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + "最初の" + N_softs(i - 2) + "は入力して下さい。"
                                    End If
                                End If
                            Case 617, 618, 627 To 629
                                If i = 3 Then
                                    If N_FlagPOSO <> 0 Then
                                        .p1 = Gm(N_FlagPOSO).p1
                                    Else
                                        Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + "最初の" + N_softs(i - 2) + "は入力して下さい。"
                                    End If
                                End If
                            ' These columns have no source to inherit from: column 2 of a 640 row
                            ' and column 3 of a 641, 642 or 643 row must always be filled.
                            Case 640
                                If i = 2 Then
                                    Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + N_softs(i - 2) + "は必ず入力して下さい。"
                                End If
                            Case 641, 642
                                Select Case i
                                    Case 3
                                        Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + N_softs(i - 2) + "は必ず入力して下さい。"
                                    Case 4
                                        ' A blank iRev flag copies iRev from the latest 641 or 642
                                        ' entry, or becomes 0 when no such entry exists yet.
                                        If N_FlagSOCUce = 0 Then
                                            .iRev = 0
                                        Else
                                            .iRev = Gm(N_FlagSOCUce).iRev
                                        End If
                                End Select
                            Case 643
                                If i = 3 Then
                                    Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + N_softs(i - 2) + "は必ず入力して下さい。"
                                End If
                        End Select

                        ' A blank coordinate cell needs an earlier coordinate source. Any label
                        ' with a coordinate word requires N_FlagCUN, and second-point labels also
                        ' require N_FlagCUN2. Otherwise the row is rejected as the first of its
                        ' kind.
                        If N_softs(i - 2).IndexOf("座標1") <> -1 Then
                            If N_FlagCUN = 0 Then
                                Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + "最初の" + N_softs(i - 2) + "は入力して下さい。"
                            End If
                        End If
                        If N_softs(i - 2).IndexOf("座標") <> -1 Then
                            If N_FlagCUN = 0 Then
                                Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + "最初の" + N_softs(i - 2) + "は入力して下さい。"
                            End If
                        End If
                        If N_softs(i - 2).IndexOf("座標2") <> -1 Then
                            If N_FlagCUN2 = 0 Then
                                Return numRow.ToString + "行目のID設定データの" + N_softs(i - 2) + "をチェックして下さい。" + vbLf + "最初の" + N_softs(i - 2) + "は入力して下さい。"
                            End If
                        End If
                        ' The blank coordinate is then taken from the source. First-point and
                        ' single coordinates come from c1 of the N_FlagCUN entry, and second-point
                        ' ones from c2 of the N_FlagCUN2 entry. For example, a blank Y座標2 on a 610
                        ' row copies c2(1) of the latest 610, 615, 617, 620, 624, 627 or 630
                        ' entry.
                        If N_softs(i - 2).IndexOf("座標") <> -1 Then  '座標がある場合の優先処理
                            Select Case N_softs(i - 2)
                                Case "X座標", "X座標1"
                                    dC1(0) = Gm(N_FlagCUN).c1(0)
                                Case "Y座標", "Y座標1"
                                    dC1(1) = Gm(N_FlagCUN).c1(1)
                                Case "Z座標", "Z座標1"
                                    dC1(2) = Gm(N_FlagCUN).c1(2)
                                Case "X座標2"
                                    dC2(0) = Gm(N_FlagCUN2).c2(0)
                                Case "Y座標2"
                                    dC2(1) = Gm(N_FlagCUN2).c2(1)
                                Case "Z座標2"
                                    dC2(2) = Gm(N_FlagCUN2).c2(2)
                            End Select
                        End If

                        '単純踏襲
                        Select Case .iType
                            ' Blank count or x/y/z columns of 610 to 618 and 641 copy dv, x, y or
                            ' z from the latest entry of those types (N_FlagCURVEmax), using the
                            ' same i - iId offset as the storing step above.
                            Case 610 To 618, 641     '頭
                                If i >= iId Then
                                    Select Case i - iId
                                        Case 0
                                            .dv = Gm(N_FlagCURVEmax).dv
                                        Case 1
                                            .x = Gm(N_FlagCURVEmax).x
                                        Case 2
                                            .y = Gm(N_FlagCURVEmax).y
                                        Case 3
                                            .z = Gm(N_FlagCURVEmax).z
                                    End Select
                                End If
                        End Select
                    End If
                Next i

                ' The source indexes are updated only here, after the loop, so a row never
                ' inherits from itself. A row that returned an error earlier does not reach this
                ' point and never becomes a source.
                N_FlagCurveNo = num.Geometry

                '最後のID取得
                If .iType >= 610 Then
                    ' Later blank pid cells copy from this entry when its type is 610 or above.
                    N_FlagLastID = N_FlagCurveNo
                End If
                ' Starts a new group source. A 600 entry feeds blank curve IDs of later 600 rows,
                ' surface-based entries feed later surface IDs, and solid-based entries feed later
                ' solid IDs.
                Select Case .iType  '開始ID取得
                    Case 600
                        N_FlagPOCUNE = N_FlagCurveNo
                    Case 601, 615, 616, 624 To 626
                        N_FlagPOSU = N_FlagCurveNo
                    Case 602, 617, 618, 627 To 629
                        N_FlagPOSO = N_FlagCurveNo
                End Select
                Select Case .iType
                    Case 641, 642   '開始ID取得
                        ' 641 and 642 entries become the source for blank iRev flags.
                        N_FlagSOCUce = N_FlagCurveNo
                End Select
                Select Case .iType
                    Case 610 To 618, 641     '頭
                        ' 610 to 618 and 641 entries become the source for a blank count and blank
                        ' x/y/z.
                        N_FlagCURVEmax = N_FlagCurveNo
                End Select

            End With

            '-----------------------------------
            '座標の控えと設定
            '-----------------------------------
            With Gm(num.Geometry)

                '座標を持つデータの番号を控えておく
                Select Case .iType
                    Case 600
                        Select Case .iSub
                            Case 0, 1
                                ' 600 rows with iSub 0 or 1 and the listed coordinate-bearing
                                ' types become the source for blank first coordinates. Types with
                                ' a second point also become the source for second coordinates.
                                ' This runs after the loop, so the current row only inherited from
                                ' earlier rows.
                                N_FlagCUN = N_FlagCurveNo
                        End Select
                    Case 601, 602, 610, 612, 614, 615, 617, 620, 622, 624, 627, 630, 632
                        N_FlagCUN = N_FlagCurveNo
                        Select Case .iType
                            Case 610, 615, 617, 620, 624, 627, 630
                                N_FlagCUN2 = N_FlagCurveNo
                        End Select
                End Select

                '座標の設定
                Select Case .iType
                    Case 600 To 602, 612, 614, 615, 616, 622, 632
                        ' Writes the buffers to the entry: single- or first-point types get c1,
                        ' and two-point types get both c1 and c2.
                        .c1 = dC1
                End Select
                Select Case .iType
                    Case 610, 615, 617, 620, 624, 627, 630
                        .c1 = dC1
                        .c2 = dC2
                End Select

            End With

            ' An empty string tells the caller that the row was accepted.
            Return ""

            '-----------------------------------
            'エラー情報を返す
            '-----------------------------------
        Catch d As Exception


            ' Returns the row number, the exception message and the stack trace as text instead of
            ' rethrowing.
            Return "｢ID設定｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & d.Message & vbLf & d.StackTrace

        End Try
    End Function

#End Region

End Module
