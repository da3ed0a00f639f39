Option Strict Off
Option Explicit On

Partial Module MdInput

    ' ****************************************************************
    '	機能      : スプラインインプットファイルの読込み (SPPF～SPNB)
    '	返り値    : エラーメッセージ
    '	機能説明  : str(0) 種類、str(1) id、str(2) pid、以降は種類ごとの項目、
    '	            最後に分割数と Y軸 x,y,z。
    '	備考      : PF/PC は ポイントID の並び、NF/NC は x,y,z の並びを END で閉じる。
    '	            空欄の pid、分割数、Y軸は直前のスプラインの値とする。
    ' ****************************************************************
    Public Function GetFileSpline(ByVal numRow As Object, ByVal str As Object, ByRef FlagCrear As Object) As String

        '項目名称 (str(3)～分割数の前)
        Dim sName() As String = {}
        ' Each label array lists, in column order from str(3), the type-specific fields of one
        ' spline type; it names the field in error messages, and its length fixes where the
        ' division count sits (iColDv = length + 3).
        Dim sName62() As String = {"楕円半径1", "楕円半径2", "作図位置", "ポイント1", "ベクトルX1", "ベクトルY1", "ベクトルZ1"}
        Dim sName63() As String = {"ポイント1", "ポイント2", "ポイント3"}
        Dim sName64() As String = {"双曲線角度", "双曲線高さ", "ポイント1", "ポイント2", "ベクトルX1", "ベクトルY1", "ベクトルZ1"}
        Dim sName65() As String = {"ポイント1", "ポイント2", "ベクトルX1", "ベクトルY1", "ベクトルZ1", "ベクトルX2", "ベクトルY2", "ベクトルZ2"}
        Dim sName66() As String = {"カーブ1", "カーブ2", "ファクタ", "ポイント1", "ポイント2"}
        Dim sName72() As String = {"楕円半径1", "楕円半径2", "作図位置", "X座標1", "Y座標1", "Z座標1", "ベクトルX1", "ベクトルY1", "ベクトルZ1"}
        Dim sName73() As String = {"X座標1", "Y座標1", "Z座標1", "X座標2", "Y座標2", "Z座標2", "X座標3", "Y座標3", "Z座標3"}
        Dim sName74() As String = {"双曲線角度", "双曲線高さ", "X座標1", "Y座標1", "Z座標1", "ベクトルX1", "ベクトルY1", "ベクトルZ1", "X座標2", "Y座標2", "Z座標2"}
        Dim sName75() As String = {"X座標1", "Y座標1", "Z座標1", "ベクトルX1", "ベクトルY1", "ベクトルZ1", "X座標2", "Y座標2", "Z座標2", "ベクトルX2", "ベクトルY2", "ベクトルZ2"}
        Dim sName76() As String = {"カーブ1", "カーブ2", "ファクタ", "X座標1", "Y座標1", "Z座標1", "X座標2", "Y座標2", "Z座標2"}
        ' Static, so it keeps its value between calls: it holds the Gm index of the last spline
        ' row that passed every check, or 0 when there is none since the last reset, and supplies
        ' the values for blank pid, division-count and Y-axis fields.
        Static iPre As Integer = 0                                      '直前のスプライン
        Dim iSpline As Integer
        Dim iCol As Integer
        Dim iColDv As Integer                                           '分割数の列
        Dim iVal As Integer
        Dim dVal As Double
        Dim flagI As Boolean                                            '整数の項目
        Dim nList As Integer                                            '並びの数
        ' iList collects point IDs for the PF/PC list types and dList collects raw coordinates for
        ' NF/NC, both grown one item at a time while the list is read.
        Dim iList() As Integer = {}
        Dim dList() As Double = {}
        ' Three-element x,y,z buffers filled column by column and attached to the record at the
        ' end; being locals, each call gets new arrays, so records do not share them.
        Dim dParam1(2) As Double
        Dim dParam2(2) As Double
        Dim dParam3(2) As Double
        Dim dVec1(2) As Double
        Dim dVec2(2) As Double

        ' Any exception raised here, such as Substring on a type code shorter than four
        ' characters, is turned into the generic error message in the Catch block rather than
        ' passed on.
        Try
            '初期処理
            If FlagCrear Then
                ' Resetting here makes the first spline after a clear unable to inherit blank
                ' fields from an earlier read; FlagCrear is set back through ByRef so later rows
                ' keep the chain.
                iPre = 0
                FlagCrear = False
            End If

            '配列の拡張、初期化
            For i As Integer = str.Length To 20
                ' Pads the late-bound field array so every index up to 20 exists as an empty
                ' string, letting the fixed-position reads below test for blanks without bounds
                ' checks; for example, a 6-field row gets indices 6 to 20 added.
                ReDim Preserve str(i)
                str(i) = ""
            Next

            'id
            If Integer.TryParse(str(1), iSpline) = False Then
                ' Checks run in this order: id is an integer, the geometry table is not full, id
                ' is at most 99999, id is at least 1, then id is not already mapped in InIdx.
                Return numRow.ToString & "行目のスプラインデータのIDをチェックして下さい。" & vbLf & "idには整数を入力して下さい。"
            ElseIf num.Geometry = 99999 Then
                'データ数最大のチェック
                Return numRow.ToString & "行目のスプラインデータをチェックして下さい。" & vbLf & "スプラインデータ数が制限" & CStr(99999) & "を超えています。"
            ElseIf iSpline > 99999 Then
                'idの上限チェック
                Return numRow.ToString & "行目のスプラインデータのIDをチェックして下さい。" & vbLf & "idが制限" & CStr(99999) & "を超えています。"
            ElseIf iSpline <= 0 Then
                'idの下限チェック
                Return numRow.ToString & "行目のスプラインデータのIDをチェックして下さい。" & vbLf & "idには1以上を入力して下さい。"
            ElseIf InIdx(iSpline).Gm <> 0 Then
                'idの重複チェック
                Return numRow.ToString & "行目のスプラインデータのIDをチェックして下さい。" & vbLf & "idが重複しています。"
            End If

            ' The record is registered and the id mapped before the remaining fields are checked;
            ' InIdx(id).Gm stores the new Gm index, and a nonzero entry there is what marks an id
            ' as taken.
            num.Geometry += 1
            InIdx(iSpline).Gm = num.Geometry
            With Gm(num.Geometry)
                ' Stored upper-cased and trimmed, so type codes are matched without regard to case
                ' or surrounding spaces.
                .Type = str(0).ToUpper.Trim
                ' The fourth character of the type code picks the curve kind: for example "SPPE"
                ' gives E and iType 62, and "SPNE" gives 62 then 72 after the N check below.
                Select Case .Type.Substring(3, 1)
                    Case "F"                                            '投影ポイント
                        .iType = 60
                    Case "C"                                            '投影コントロールポイント
                        .iType = 61
                    Case "E"                                            '楕円
                        .iType = 62
                    Case "P"                                            '放物線
                        .iType = 63
                    Case "H"                                            '双曲線
                        .iType = 64
                    Case "T"                                            '接線
                        .iType = 65
                    Case "B"                                            'ブレンド
                        .iType = 66
                End Select
                ' 3文字目が N は節点座標で入力
                If .Type.Substring(2, 1) = "N" Then
                    ' The third character N adds 10, turning each point-ID form into its
                    ' coordinate form: 60 and 61 become 70 and 71, 62 to 66 become 72 to 76.
                    .iType += 10
                End If
                .id = iSpline

                ' Only types 62 to 66 and 72 to 76 get a label set; the list types 60, 61, 70 and
                ' 71 leave sName empty and never index it.
                Select Case .iType
                    Case 62 : sName = sName62
                    Case 63 : sName = sName63
                    Case 64 : sName = sName64
                    Case 65 : sName = sName65
                    Case 66 : sName = sName66
                    Case 72 : sName = sName72
                    Case 73 : sName = sName73
                    Case 74 : sName = sName74
                    Case 75 : sName = sName75
                    Case 76 : sName = sName76
                End Select

                Select Case .iType
                    Case 60, 61, 70, 71
                        'END までの並び
                        iCol = 3
                        nList = 0
                        ' Reads values from column 3 until a cell equal to END in any case; since
                        ' str was padded to index 20, a row without END stops at the array end and
                        ' is caught below.
                        Do While iCol < str.Length AndAlso str(iCol).Trim.ToUpper <> "END"
                            If str(iCol).Trim.Length = 0 Then
                                ' (iCol - 2) is the 1-based position within the list, so column 3
                                ' is reported as the 1st value.
                                Return numRow.ToString & "行目のスプラインデータの" & (iCol - 2).ToString & "番目の値をチェックして下さい。" & vbLf & "並びの途中は空欄にできません。"
                            End If
                            ' Types below 70 read point IDs as integers; 70 and 71 read raw
                            ' coordinates as reals.
                            If .iType < 70 Then
                                'ポイントID
                                If Integer.TryParse(str(iCol), iVal) = False OrElse iVal = 0 Then
                                    Return numRow.ToString & "行目のスプラインデータのポイントIDをチェックして下さい。" & vbLf & "ポイントIDには0以外の整数を入力して下さい。"
                                End If
                                ' Grows the list by one slot per value while keeping earlier
                                ' entries, so after the loop nList equals the number of values
                                ' read.
                                ReDim Preserve iList(nList)
                                iList(nList) = iVal
                            Else
                                '座標値
                                If Double.TryParse(str(iCol), dVal) = False Then
                                    Return numRow.ToString & "行目のスプラインデータの座標値をチェックして下さい。" & vbLf & "座標値には実数を入力して下さい。"
                                End If
                                ReDim Preserve dList(nList)
                                dList(nList) = dVal
                            End If
                            nList += 1
                            iCol += 1
                        Loop
                        ' Reaching the array end means no END cell was found anywhere in the row.
                        If iCol >= str.Length Then
                            Return numRow.ToString & "行目のスプラインデータをチェックして下さい。" & vbLf & "並びの最後にENDを入力して下さい。"
                        End If
                        ' ポイントは2つ以上、座標は x,y,z の組で2点以上
                        If (.iType < 70 AndAlso nList < 2) OrElse (.iType >= 70 AndAlso (nList < 6 OrElse nList Mod 3 <> 0)) Then
                            Return numRow.ToString & "行目のスプラインデータをチェックして下さい。" & vbLf & "２点以上を入力して下さい。"
                        End If
                        ' For lists the division count follows the END cell: for
                        ' "SPPF,1,5,10,11,12,END,...", END sits at column 6 and the division count
                        ' is read from column 7.
                        iColDv = iCol + 1

                    Case Else
                        '種類ごとの項目 (空欄は不可)
                        iColDv = sName.Length + 3
                        For iCol = 3 To iColDv - 1
                            If str(iCol).Trim.Length = 0 Then
                                ' sName(iCol - 3) maps the column back to its label, column 3
                                ' being the first label.
                                Return numRow.ToString & "行目のスプラインデータの" & sName(iCol - 3) & "をチェックして下さい。" & vbLf & sName(iCol - 3) & "は必ず入力して下さい。"
                            End If
                            ' ポイント、カーブ、作図位置は整数、他は実数
                            Select Case .iType
                                Case 62, 64
                                    ' Integer columns by type: 62 and 64 columns 5 and 6; 63 all;
                                    ' 65 and 76 columns 3 and 4; 66 all but column 5; 72 column 5;
                                    ' every other column is real, matching the labels.
                                    flagI = (iCol = 5 OrElse iCol = 6)
                                Case 63
                                    flagI = True
                                Case 65, 76
                                    flagI = (iCol <= 4)
                                Case 66
                                    flagI = (iCol <> 5)
                                Case 72
                                    flagI = (iCol = 5)
                                Case Else
                                    flagI = False
                            End Select
                            If flagI Then
                                ' Only the parse matching flagI runs, so iVal is current for
                                ' integer columns and dVal for real columns; the assignments below
                                ' read the one that was just set.
                                If Integer.TryParse(str(iCol), iVal) = False Then
                                    Return numRow.ToString & "行目のスプラインデータの" & sName(iCol - 3) & "をチェックして下さい。" & vbLf & sName(iCol - 3) & "には整数を入力して下さい。"
                                End If
                            Else
                                If Double.TryParse(str(iCol), dVal) = False Then
                                    Return numRow.ToString & "行目のスプラインデータの" & sName(iCol - 3) & "をチェックして下さい。" & vbLf & sName(iCol - 3) & "には実数を入力して下さい。"
                                End If
                            End If

                            Select Case .iType
                                Case 62                                 '楕円
                                    Select Case iCol
                                        ' Column 3 of an ellipse sets both .Rad and .Ang to the
                                        ' same value.
                                        Case 3 : .Rad = dVal : .Ang = dVal
                                        Case 4 : .RadE = dVal
                                        Case 5 : .DradL = iVal
                                        Case 6 : .p1 = iVal
                                        ' The vector occupies three consecutive columns, so iCol -
                                        ' 7 maps columns 7, 8, 9 to indices 0, 1, 2; the other xyz
                                        ' cases below use the same offset pattern.
                                        Case 7 To 9 : dVec1(iCol - 7) = dVal
                                    End Select
                                Case 63                                 '放物線
                                    Select Case iCol
                                        Case 3 : .p1 = iVal
                                        Case 4 : .p2 = iVal
                                        Case 5 : .p3 = iVal
                                    End Select
                                Case 64                                 '双曲線
                                    Select Case iCol
                                        Case 3 : .Ang = dVal
                                        Case 4 : .Hei = dVal
                                        Case 5 : .p1 = iVal
                                        Case 6 : .p2 = iVal
                                        Case 7 To 9 : dVec1(iCol - 7) = dVal
                                    End Select
                                Case 65                                 '接線
                                    Select Case iCol
                                        Case 3 : .p1 = iVal
                                        Case 4 : .p2 = iVal
                                        ' Tangent type 65 holds two vectors back to back: columns
                                        ' 5 to 7 fill dVec1 and columns 8 to 10 fill dVec2.
                                        Case 5 To 7 : dVec1(iCol - 5) = dVal
                                        Case 8 To 10 : dVec2(iCol - 8) = dVal
                                    End Select
                                Case 66                                 'ブレンド
                                    Select Case iCol
                                        ' .t1 and .t2 take the two curve fields of the blend as
                                        ' integers, and .Fact the real factor from column 5.
                                        Case 3 : .t1 = iVal
                                        Case 4 : .t2 = iVal
                                        Case 5 : .Fact = dVal
                                        Case 6 : .p1 = iVal
                                        Case 7 : .p2 = iVal
                                    End Select
                                Case 72
                                    Select Case iCol
                                        ' Type 72 mirrors 62 except that the point ID in column 6
                                        ' is replaced by three coordinates in columns 6 to 8,
                                        ' pushing the vector to columns 9 to 11.
                                        Case 3 : .Rad = dVal : .Ang = dVal
                                        Case 4 : .RadE = dVal
                                        Case 5 : .DradL = iVal
                                        Case 6 To 8 : dParam1(iCol - 6) = dVal
                                        Case 9 To 11 : dVec1(iCol - 9) = dVal
                                    End Select
                                Case 73
                                    Select Case iCol
                                        ' Type 73 is three coordinate triples in a row, going to
                                        ' dParam1, dParam2 and dParam3.
                                        Case 3 To 5 : dParam1(iCol - 3) = dVal
                                        Case 6 To 8 : dParam2(iCol - 6) = dVal
                                        Case 9 To 11 : dParam3(iCol - 9) = dVal
                                    End Select
                                Case 74
                                    Select Case iCol
                                        Case 3 : .Ang = dVal
                                        Case 4 : .Hei = dVal
                                        ' For type 74 the order is first point, vector, second
                                        ' point, so columns 5 to 13 go to dParam1, dVec1 and
                                        ' dParam2.
                                        Case 5 To 7 : dParam1(iCol - 5) = dVal
                                        Case 8 To 10 : dVec1(iCol - 8) = dVal
                                        Case 11 To 13 : dParam2(iCol - 11) = dVal
                                    End Select
                                Case 75
                                    Select Case iCol
                                        ' Type 75 alternates point and vector twice over columns 3
                                        ' to 14, the widest fixed layout, so its division count
                                        ' sits at column 15.
                                        Case 3 To 5 : dParam1(iCol - 3) = dVal
                                        Case 6 To 8 : dVec1(iCol - 6) = dVal
                                        Case 9 To 11 : dParam2(iCol - 9) = dVal
                                        Case 12 To 14 : dVec2(iCol - 12) = dVal
                                    End Select
                                Case 76
                                    Select Case iCol
                                        Case 3 : .t1 = iVal
                                        Case 4 : .t2 = iVal
                                        Case 5 : .Fact = dVal
                                        ' Type 76 keeps 66's curve and factor fields and replaces
                                        ' the two point IDs with coordinate triples in columns 6
                                        ' to 11.
                                        Case 6 To 8 : dParam1(iCol - 6) = dVal
                                        Case 9 To 11 : dParam2(iCol - 9) = dVal
                                    End Select
                            End Select
                        Next
                End Select

                '並び、座標、ベクトルの格納
                Select Case .iType
                    Case 60, 61
                        ' Point-ID lists are stored as one integer array of IDs in input order.
                        .sPoi = iList
                    Case 70, 71
                        ' Coordinate lists are split into parallel x, y, z arrays of nList \ 3
                        ' points, e.g. nList 6 gives indices 0 and 1, with dList(0..2) as the
                        ' first point.
                        ReDim .sPox(nList \ 3 - 1), .sPoy(nList \ 3 - 1), .sPoz(nList \ 3 - 1)
                        For i As Integer = 0 To nList \ 3 - 1
                            .sPox(i) = dList(i * 3)
                            .sPoy(i) = dList(i * 3 + 1)
                            .sPoz(i) = dList(i * 3 + 2)
                        Next
                    Case 62, 64
                        ' Only the arrays each type filled are attached; types 63 and 66 carry
                        ' everything in scalar fields set during the column loop.
                        .sVe1 = dVec1
                    Case 65
                        .sVe1 = dVec1
                        .sVe2 = dVec2
                    Case 72
                        .c1 = dParam1
                        .sVe1 = dVec1
                    Case 73
                        .c1 = dParam1
                        .c2 = dParam2
                        .c3 = dParam3
                    Case 74
                        .c1 = dParam1
                        .sVe1 = dVec1
                        .c2 = dParam2
                    Case 75
                        .c1 = dParam1
                        .sVe1 = dVec1
                        .c2 = dParam2
                        .sVe2 = dVec2
                    Case 76
                        .c1 = dParam1
                        .c2 = dParam2
                End Select

                '分割数とY軸の列の確保
                For i As Integer = str.Length To iColDv + 3
                    ReDim Preserve str(i)
                    str(i) = ""
                Next

                'pid 未入力は直前データを使用
                If str(2).Trim.Length = 0 Then
                    ' A blank pid inherits from the last accepted spline, which is only possible
                    ' once one has been accepted since the reset.
                    If iPre = 0 Then
                        Return numRow.ToString & "行目のスプラインデータのpidをチェックして下さい。" & vbLf & "最初のpidは入力して下さい。"
                    End If
                    .pid = Gm(iPre).pid
                ElseIf Integer.TryParse(str(2), iVal) = False Then
                    Return numRow.ToString & "行目のスプラインデータのpidをチェックして下さい。" & vbLf & "pidには整数を入力して下さい。"
                ElseIf iVal < 0 Then
                    ' Zero is accepted as a pid; only negatives are refused.
                    Return numRow.ToString & "行目のスプラインデータのpidをチェックして下さい。" & vbLf & "pidには0以上を入力して下さい。"
                Else
                    .pid = iVal
                End If

                'ライン分割数 未入力は直前データを使用
                If str(iColDv).Trim.Length = 0 Then
                    If iPre = 0 Then
                        Return numRow.ToString & "行目のスプラインデータのライン分割数をチェックして下さい。" & vbLf & "最初のライン分割数は入力して下さい。"
                    End If
                    ' Blank division count copies the previous spline's .dv; an explicit 0 is
                    ' allowed.
                    .dv = Gm(iPre).dv
                ElseIf Integer.TryParse(str(iColDv), iVal) = False Then
                    Return numRow.ToString & "行目のスプラインデータのライン分割数をチェックして下さい。" & vbLf & "ライン分割数には整数を入力して下さい。"
                ElseIf iVal < 0 Then
                    Return numRow.ToString & "行目のスプラインデータのライン分割数をチェックして下さい。" & vbLf & "ライン分割数には0以上を入力して下さい。"
                Else
                    .dv = iVal
                End If

                'Y軸 x 未入力は直前データを使用
                If str(iColDv + 1).Trim.Length = 0 Then
                    ' x, y and z fall back independently, so a row may give y and z while x is
                    ' inherited from the previous spline.
                    If iPre = 0 Then
                        Return numRow.ToString & "行目のスプラインデータのxをチェックして下さい。" & vbLf & "最初のxは入力して下さい。"
                    End If
                    .x = Gm(iPre).x
                ElseIf Double.TryParse(str(iColDv + 1), dVal) = False Then
                    Return numRow.ToString & "行目のスプラインデータのxをチェックして下さい。" & vbLf & "xには実数を入力して下さい。"
                Else
                    .x = dVal
                End If

                'Y軸 y
                If str(iColDv + 2).Trim.Length = 0 Then
                    If iPre = 0 Then
                        Return numRow.ToString & "行目のスプラインデータのyをチェックして下さい。" & vbLf & "最初のyは入力して下さい。"
                    End If
                    .y = Gm(iPre).y
                ElseIf Double.TryParse(str(iColDv + 2), dVal) = False Then
                    Return numRow.ToString & "行目のスプラインデータのyをチェックして下さい。" & vbLf & "yには実数を入力して下さい。"
                Else
                    .y = dVal
                End If

                'Y軸 z
                If str(iColDv + 3).Trim.Length = 0 Then
                    If iPre = 0 Then
                        Return numRow.ToString & "行目のスプラインデータのzをチェックして下さい。" & vbLf & "最初のzは入力して下さい。"
                    End If
                    .z = Gm(iPre).z
                ElseIf Double.TryParse(str(iColDv + 3), dVal) = False Then
                    Return numRow.ToString & "行目のスプラインデータのzをチェックして下さい。" & vbLf & "zには実数を入力して下さい。"
                Else
                    .z = dVal
                End If
            End With

            ' 直前データの退避
            iPre = num.Geometry
            ' An empty string tells the caller the row was accepted; any other return value is the
            ' message to show.
            Return ""

        Catch ex As Exception
            ' The message carries the row number plus the exception message and stack trace,
            ' separated by line feeds.
            Return "｢スプライン｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' オプションデータの読込み (PutFileModelOption の書く OPEX、OPND、OPBA、OPOU)
    ''' 空欄の項目は現在の値のままとする。
    ''' </summary>
    Public Function GetFileOption(ByVal numRow As Object, ByVal str As Object) As String
        ' The same i serves as padding counter and field index, each loop setting it from its own
        ' start value.
        Dim i As Integer, iRes As Integer, dRes As Double

        ' Padding to index 9 covers OPBA, the widest keyword, which reads str(1) to str(9).
        Const ColLast As Integer = 9
        Dim sItem() As String

        Try
            ' Runs only when the row is shorter than 10 fields; longer rows are left as they are.
            For i = str.Length To ColLast
                ReDim Preserve str(i)
                str(i) = ""
            Next

            ' A keyword other than the four below matches no case and falls through to return an
            ' empty string, so the row is accepted without change.
            Select Case str(0).Trim.ToUpper
                Case "OPEX"
                    'ソルバーのコマンドとパラメータ
                    Opt.CommandName = str(1).Trim
                    ' Both strings are stored trimmed, and a blank field stores an empty string
                    ' instead of keeping the current value.
                    Opt.CommandPara = str(2).Trim

                Case "OPND"
                    '節点の同一最大距離
                    sItem = {"二重節点", "二重節点(角度)", "剛体要素節点", "多点拘束節点"}
                    ' Field i maps to sItem(i - 1) for messages and to the Opt member chosen
                    ' below; blank fields are skipped, leaving that setting unchanged.
                    For i = 1 To sItem.Length
                        If str(i).Trim.Length = 0 Then
                            Continue For
                        End If
                        If Double.TryParse(str(i), dRes) Then
                            ' Negative distances are refused; zero is accepted.
                            If dRes < 0 Then
                                Return numRow.ToString & "行目のオプションデータの" & sItem(i - 1) & "をチェックして下さい。" & vbLf &
                                    sItem(i - 1) & "には0以上を入力して下さい。"
                            End If
                            Select Case i
                                Case 1
                                    Opt.ErDou = dRes
                                Case 2
                                    Opt.ErDoa = dRes
                                Case 3
                                    Opt.ErRbe = dRes
                                Case 4
                                    Opt.ErMpc = dRes
                            End Select
                        Else
                            Return numRow.ToString & "行目のオプションデータの" & sItem(i - 1) & "をチェックして下さい。" & vbLf &
                                sItem(i - 1) & "には実数を入力して下さい。"
                        End If
                    Next

                Case "OPBA"
                    'JIS梁断面特性 (0:データベース値、0以外:計算値) と数値丸め
                    sItem = {"JIS梁断面特性", "断面積の丸め", "断面積の桁", "断面二次の丸め", "断面二次の桁",
                             "出力位置の丸め", "出力位置の桁", "せん断面積係数の丸め", "せん断面積係数の桁"}
                    For i = 1 To sItem.Length
                        If str(i).Trim.Length = 0 Then
                            Continue For
                        End If
                        ' OPBA fields are integers with no range check; only the first is treated
                        ' as a flag.
                        If Integer.TryParse(str(i), iRes) Then
                            Select Case i
                                Case 1
                                    ' Any nonzero value selects the calculated section properties
                                    ' and 0 selects the database values, so 2 or -1 both set the
                                    ' flag true.
                                    Opt.flagBarCalc = (iRes <> 0)
                                Case 2
                                    Opt.iRoundA = iRes
                                Case 3
                                    Opt.iDecA = iRes
                                Case 4
                                    Opt.iRoundI = iRes
                                Case 5
                                    Opt.iDecI = iRes
                                Case 6
                                    Opt.iRoundO = iRes
                                Case 7
                                    Opt.iDecO = iRes
                                Case 8
                                    Opt.iRoundK = iRes
                                Case 9
                                    Opt.iDecK = iRes
                            End Select
                        Else
                            Return numRow.ToString & "行目のオプションデータの" & sItem(i - 1) & "をチェックして下さい。" & vbLf &
                                sItem(i - 1) & "には整数を入力して下さい。"
                        End If
                    Next

                Case "OPOU"
                    'テキスト出力の書式
                    sItem = {"整数値の出力桁数", "実数値の出力桁数", "実数値小数部の出力桁数", "指数付実数値の出力桁数", "指数付実数値小数部の出力桁数"}
                    For i = 1 To sItem.Length
                        If str(i).Trim.Length = 0 Then
                            Continue For
                        End If
                        If Integer.TryParse(str(i), iRes) Then
                            ' Output widths and decimal counts must be at least 1, so 0 is refused
                            ' here although OPND accepts 0.
                            If iRes <= 0 Then
                                Return numRow.ToString & "行目のオプションデータの" & sItem(i - 1) & "をチェックして下さい。" & vbLf &
                                    sItem(i - 1) & "には1以上を入力して下さい。"
                            End If
                            Select Case i
                                Case 1
                                    FmtL.IntW = iRes
                                Case 2
                                    FmtL.DouW = iRes
                                Case 3
                                    FmtL.DouD = iRes
                                Case 4
                                    FmtL.ExpW = iRes
                                Case 5
                                    FmtL.ExpD = iRes
                            End Select
                        Else
                            Return numRow.ToString & "行目のオプションデータの" & sItem(i - 1) & "をチェックして下さい。" & vbLf &
                                sItem(i - 1) & "には整数を入力して下さい。"
                        End If
                    Next
            End Select

            ' Reached after all fields of a known keyword were applied or skipped, or when the
            ' keyword matched nothing.
            Return ""

        Catch ex As Exception
            ' Unexpected failures return the row number with the exception text instead of raising
            ' to the caller.
            Return "｢オプション｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
