' Checks one "copy ID setting" input line that has already been split into fields. If every field
' passes, the line is stored as a new entry in the shared CopyId table; the function returns an
' empty string on success, or otherwise a Japanese error message naming the input row. The keyword
' in the first field picks a numeric type code and a group size, the second and third fields are
' the first and last IDs, and the remaining fields must form whole groups. Fields are parsed left
' to right into local arrays that hold one element per group, and these arrays are attached to the
' entry only after the loop ends. The counter num.CopyId is advanced before any field is parsed,
' and any exception is returned as an error message instead of being rethrown.
Partial Module MdInput
    '---------------------------------------------------------------------------------------
    ' Module	 : MdInput
    '
    ' Description : ｢ID設定｣の１行をチェックした後、データする。
    '
    ' Argument :  NumRow : インプットファイルの行番号
    '             str : 行のデータ
    '
    ' Return : エラーメッセージ（正常終了時は空文字）
    '---------------------------------------------------------------------------------------
    Public Function GetFileCopyIdSet(ByVal numRow, ByVal str) As String

        ' Holds the integer parsed from the current field; the ID checks and the group stores read
        ' it right after the parse.
        Dim data As Integer
        ' Real value parsed for the coordinate increment positions, used only by type codes 0, 10,
        ' 11 and 12.
        Dim dataD As Double
        ' Count of fields up to and including the last non-blank one; it stays 0 when every field
        ' is blank.
        Dim dataCnt As Integer
        ' Type code chosen from the keyword (0, 1 to 3, 10 to 12, 21, 22, 31, 32 or 41); it is
        ' copied into the entry and then picks the per-field branch.
        Dim iType As Integer
        ' Per-group arrays that grow one element at a time with ReDim Preserve. An array the
        ' chosen type never touches stays Nothing and is stored in the entry as Nothing. n
        ' receives repeat counts and inc receives ID increments for every type.
        Dim n() As Integer, inc() As Integer, incPo() As Integer
        ' Second-level ID increment arrays; each type code fills a fixed subset of incPo, incCu,
        ' incSu and incSo, as set in the branches below.
        Dim incCu() As Integer, incSu() As Integer, incSo() As Integer
        ' Coordinate increments, filled only for type codes 0, 10, 11 and 12.
        Dim x() As Double, y() As Double, z() As Double

        ' numRow and str are declared without types, so they are Object and calls such as trim and
        ' length on the fields are resolved at run time. Each validation failure sets the return
        ' value and leaves through Exit Try, so that message is what the function returns; the
        ' success value is set only at the end of the Try.
        Try
            ' Scans from the end so that trailing empty or whitespace-only fields are ignored. For
            ' example, CPIDP,1,5,2,10,1,"","" has length 8 and its last non-blank index is 5, so
            ' dataCnt is 6. Blank fields between non-blank ones are still counted and later fail
            ' to parse.
            For iCnt As Integer = str.Length - 1 To 0 Step -1
                If (str(iCnt).trim.length <> 0) Then
                    dataCnt = iCnt + 1
                    Exit For
                End If
            Next

            ' The keyword match ignores case and surrounding spaces. Each branch checks that,
            ' after the three leading fields (keyword, first ID, last ID), the rest is a positive
            ' multiple of that keyword's group size.
            Select Case str(0).trim.toupper
                ' CPIDN uses five values per group: repeat count, ID increment, and X, Y and Z
                ' increments.
                Case "CPIDN"
                    iType = 0
                    ' Valid counts are 8, 13, 18 and so on; 7 fields would leave no complete
                    ' group.
                    If dataCnt < 8 Then
                        GetFileCopyIdSet = numRow.ToString & "行目のID設定のコピーデータをチェックして下さい。" + vbLf +
                            "データ数は最低８つ入力して下さい。"
                        Exit Try
                    ElseIf (dataCnt - 3) Mod 5 <> 0 Then
                        GetFileCopyIdSet = numRow.ToString & "行目のID設定のコピーデータをチェックして下さい。" + vbLf +
                            "データ数は８＋５×ｎ入力して下さい。"
                        Exit Try
                    End If
                ' Point, curve and surface copies share a three-value group: repeat count, ID
                ' increment and one geometry ID increment.
                Case "CPIDP", "CPIDCU", "CPIDSU"
                    ' This inner Select on the same keyword only assigns the type code, because
                    ' the three keywords share the count rules below.
                    Select Case str(0).trim.toupper
                        Case "CPIDP"
                            iType = 1
                        Case "CPIDCU"
                            iType = 2
                        Case "CPIDSU"
                            iType = 3
                    End Select
                    ' Valid counts are 6, 9, 12 and so on.
                    If dataCnt < 6 Then
                        GetFileCopyIdSet = numRow.ToString & "行目のID設定のコピーデータをチェックして下さい。" + vbLf +
                            "データ数は最低６つ入力して下さい。"
                        Exit Try
                    ElseIf (dataCnt - 3) Mod 3 <> 0 Then
                        GetFileCopyIdSet = numRow.ToString & "行目のID設定のコピーデータをチェックして下さい。" + vbLf +
                            "データ数は６＋３×ｎ入力して下さい。"
                        Exit Try
                    End If
                ' These three keywords add X, Y and Z increments to the three-value group, which
                ' gives six values per group.
                Case "CPIDCUN", "CPIDSUN", "CPIDSON"
                    Select Case str(0).trim.toupper
                        Case "CPIDCUN"
                            iType = 10
                        Case "CPIDSUN"
                            iType = 11
                        Case "CPIDSON"
                            iType = 12
                    End Select
                    ' Valid counts are 9, 15, 21 and so on.
                    If dataCnt < 9 Then
                        GetFileCopyIdSet = numRow.ToString & "行目のID設定のコピーデータをチェックして下さい。" + vbLf +
                            "データ数は最低９つ入力して下さい。"
                        Exit Try
                    ElseIf (dataCnt - 3) Mod 6 <> 0 Then
                        GetFileCopyIdSet = numRow.ToString & "行目のID設定のコピーデータをチェックして下さい。" + vbLf +
                            "データ数は９＋６×ｎ入力して下さい。"
                        Exit Try
                    End If
                ' Four integers per group: repeat count, ID increment and two geometry ID
                ' increments. Codes 21 and 22 pair with points, and codes 31 and 32 pair with
                ' curves.
                Case "CPIDSUP", "CPIDSOP", "CPIDSUC", "CPIDSOC"
                        Select Case str(0).trim.toupper
                            Case "CPIDSUP"
                                iType = 21
                            Case "CPIDSOP"
                                iType = 22
                            Case "CPIDSUC"
                                iType = 31
                            Case "CPIDSOC"
                                iType = 32
                        End Select
                        ' Valid counts are 7, 11, 15 and so on.
                        If dataCnt < 7 Then
                            GetFileCopyIdSet = numRow.ToString & "行目のID設定のコピーデータをチェックして下さい。" + vbLf +
                                "データ数は最低７つ入力して下さい。"
                            Exit Try
                        ElseIf (dataCnt - 3) Mod 4 <> 0 Then
                            GetFileCopyIdSet = numRow.ToString & "行目のID設定のコピーデータをチェックして下さい。" + vbLf +
                                "データ数は７＋４×ｎ入力して下さい。"
                            Exit Try
                        End If
                Case "CPIDSA"
                        ' CPIDSA has its own branch below, in which every group value is read as
                        ' an integer.
                        iType = 41
                        ' For CPIDSA the minimum count and the group size are checked in one test.
                        ' At least one full group must follow the first and last IDs.
                        ' With 3, 4 or 5 fields it fails.
                        If dataCnt < 6 OrElse (dataCnt - 3) Mod 3 <> 0 Then
                            GetFileCopyIdSet = numRow.ToString & "行目のID設定のコピーデータをチェックして下さい。" + vbLf +
                                "データ数は６＋３×ｎ入力して下さい。"
                            Exit Try
                        End If
                ' Any other keyword, including a blank first field, is reported together with the
                ' untrimmed first field.
                Case Else
                    GetFileCopyIdSet = numRow.ToString & "行目のID設定のコピーデータ" & str(0) & "をチェックして下さい。"
                    Exit Try
            End Select

            ' Group index: the element written in every per-group array for the current group. It
            ' advances only after the last value of a group is stored, so each array ends with one
            ' element per group.
            Dim idN As Integer = 0
            ' The counter is incremented before the fields are parsed, and the entry at the new
            ' index is filled in place. Nothing in this function enlarges CopyId, so an index
            ' beyond its bounds ends in the Catch.
            num.CopyId += 1
            ' Every member write inside this With block goes to the entry selected by the
            ' incremented counter.
            With CopyId(num.CopyId)
                .iType = iType
                ' Walks fields 1 to dataCnt - 1; field 0 is the keyword and was handled above.
                For iCnt As Integer = 1 To dataCnt - 1
                    ' The first and last IDs (fields 1 and 2) are checked the same way for every
                    ' type code, before the type branch runs.
                    If iCnt >= 1 AndAlso iCnt <= 2 Then
                        Dim DataName = New String() {"最初のID", "最後のID"}
                        ' Integer.TryParse rejects blanks and decimals such as 2.5, and either one
                        ' gives the "integer required" message. A parsed value of 0 or less gives
                        ' the "1 or more" message.
                        If Integer.TryParse(str(iCnt), data) Then
                            If data <= 0 Then
                                GetFileCopyIdSet = numRow.ToString &
                                "行目のID設定のコピーデータをチェックして下さい。" & vbLf &
                                DataName(iCnt - 1) + "には1以上を入力して下さい。"
                                Exit Try
                            End If
                        Else
                            GetFileCopyIdSet = numRow.ToString &
                                "行目のID設定のコピーデータをチェックして下さい。" & vbLf &
                                DataName(iCnt - 1) & "には整数を入力して下さい。"
                            Exit Try
                        End If
                    End If
                    ' Fields 1 and 2 are stored here and skip the type branch through Continue
                    ' For, so the branch below only sees fields 3 onward.
                    Select Case iCnt
                        Case 1
                            ' idf is stored at once so that the check on field 2 can compare
                            ' against it.
                            .idf = data
                            Continue For
                        Case 2
                            ' The last ID must not be below the first. Equal values pass; for
                            ' example, 5 and 5 gives a one-ID range.
                            If (data < .idf) Then
                                GetFileCopyIdSet = numRow.ToString &
                            "行目のコピーデータをチェックして下さい。" & vbLf &
                            "最後のIDが最初IDより小さい値が入力されています。"
                                Exit Try
                            End If
                            .idl = data
                            Continue For
                    End Select
                    ' Each branch maps a field index to its position in the group as (iCnt - 3)
                    ' Mod groupSize. It then validates the field by that position and stores it in
                    ' that position's array at index idN.
                    Select Case .iType
                        ' Type 0 (CPIDN).
                        Case 0
                            ' DataName is indexed by group position to name the bad field in error
                            ' messages.
                            Dim DataName = New String() {"繰り返し数", "ID設定の増分",
                                                         "X座標の増分", "Y座標の増分", "Z座標の増分"}
                            ' Positions 0 and 1 are integers and positions 2 to 4 are reals.
                            Select Case (iCnt - 3) Mod 5
                                Case 0, 1
                                    If Integer.TryParse(str(iCnt), data) Then
                                        ' Only position 0, the repeat count, must be 1 or more.
                                        ' The ID increment may be zero or negative.
                                        If (iCnt - 3) Mod 5 = 0 Then
                                            If data <= 0 Then
                                                GetFileCopyIdSet = numRow.ToString &
                                                "行目の座標値のコピーデータをチェックして下さい。" & vbLf &
                                                DataName((iCnt - 3) Mod 5) + "には1以上を入力して下さい。"
                                                Exit Try
                                            End If
                                        End If
                                    Else
                                        GetFileCopyIdSet = numRow.ToString &
                                            "行目の座標値のコピーデータをチェックして下さい。" & vbLf &
                                            DataName((iCnt - 3) Mod 5) & "には整数を入力して下さい。"
                                        Exit Try
                                    End If
                                ' The coordinate increments may be any real value, including zero
                                ' or negative.
                                Case 2, 3, 4
                                    ' Double.TryParse without a culture argument uses the current
                                    ' culture's number format.
                                    If Double.TryParse(str(iCnt), dataD) = False Then
                                        GetFileCopyIdSet = numRow.ToString &
                                        "行目の座標値のコピーデータをチェックして下さい。" & vbLf &
                                        DataName((iCnt - 3) Mod 5) & "には実数を入力して下さい。"
                                        Exit Try
                                    End If
                            End Select
                            ' Storing is a second pass on the same position, reached only after
                            ' the field passed validation. For example, CPIDN,10,20,3,100,1.5,0,0
                            ' gives idf=10, idl=20, n(0)=3, inc(0)=100, x(0)=1.5, y(0)=0, z(0)=0,
                            ' and idN becomes 1.
                            Select Case (iCnt - 3) Mod 5
                                Case 0
                                    ' ReDim Preserve grows the array to idN + 1 elements and keeps
                                    ' the values of earlier groups.
                                    ReDim Preserve n(idN)
                                    n(idN) = data
                                Case 1
                                    ReDim Preserve inc(idN)
                                    inc(idN) = data
                                Case 2
                                    ReDim Preserve x(idN)
                                    x(idN) = dataD
                                Case 3
                                    ReDim Preserve y(idN)
                                    y(idN) = dataD
                                Case 4
                                    ReDim Preserve z(idN)
                                    z(idN) = dataD
                                    ' The Z value closes the group, so idN advances here and
                                    ' nowhere else in this branch.
                                    idN += 1
                            End Select
                        ' Point copy: each group holds a repeat count, an ID increment and a point
                        ' ID increment, all integers.
                        Case 1
                            Dim DataName = New String() {"繰り返し数", "ID設定の増分",
                                                         "ポイントIDの増分"}
                            ' Same rule as type 0: position 0 must be 1 or more, and position 1
                            ' may be any integer.
                            Select Case (iCnt - 3) Mod 3
                                Case 0, 1
                                    If Integer.TryParse(str(iCnt), data) Then
                                        If (iCnt - 3) Mod 3 = 0 Then
                                            If data <= 0 Then
                                                GetFileCopyIdSet = numRow.ToString &
                                                "行目のポイントのコピーデータをチェックして下さい。" & vbLf &
                                                DataName((iCnt - 3) Mod 3) + "には1以上を入力して下さい。"
                                                Exit Try
                                            End If
                                        End If
                                    Else
                                        GetFileCopyIdSet = numRow.ToString &
                                            "行目のポイントのコピーデータをチェックして下さい。" & vbLf &
                                            DataName((iCnt - 3) Mod 3) & "には整数を入力して下さい。"
                                        Exit Try
                                    End If
                                ' The point ID increment must be an integer but may be zero or
                                ' negative.
                                Case 2
                                    If Integer.TryParse(str(iCnt), data) = False Then
                                        GetFileCopyIdSet = numRow.ToString &
                                        "行目のポイントのコピーデータをチェックして下さい。" & vbLf &
                                        DataName((iCnt - 3) Mod 3) & "には整数を入力して下さい。"
                                        Exit Try
                                    End If
                            End Select
                            ' For example, CPIDP,1,5,2,10,1,3,20,2 yields n = {2, 3}, inc = {10,
                            ' 20} and incPo = {1, 2}.
                            Select Case (iCnt - 3) Mod 3
                                Case 0
                                    ReDim Preserve n(idN)
                                    n(idN) = data
                                Case 1
                                    ReDim Preserve inc(idN)
                                    inc(idN) = data
                                Case 2
                                    ReDim Preserve incPo(idN)
                                    incPo(idN) = data
                                    idN += 1
                            End Select
                        ' Curve copy: same layout and checks as type 1, but the third value goes
                        ' to incCu.
                        Case 2
                            Dim DataName = New String() {"繰り返し数", "ID設定の増分", "カーブIDの増分"}
                            Select Case (iCnt - 3) Mod 3
                                Case 0, 1
                                    If Integer.TryParse(str(iCnt), data) Then
                                        If (iCnt - 3) Mod 3 = 0 Then
                                            If data <= 0 Then
                                                GetFileCopyIdSet = numRow.ToString &
                                                "行目のカーブのコピーデータをチェックして下さい。" & vbLf &
                                                DataName((iCnt - 3) Mod 3) + "には1以上を入力して下さい。"
                                                Exit Try
                                            End If
                                        End If
                                    Else
                                        GetFileCopyIdSet = numRow.ToString &
                                            "行目のカーブのコピーデータをチェックして下さい。" & vbLf &
                                            DataName((iCnt - 3) Mod 3) & "には整数を入力して下さい。"
                                        Exit Try
                                    End If
                                Case 2
                                    If Integer.TryParse(str(iCnt), data) = False Then
                                        GetFileCopyIdSet = numRow.ToString &
                                        "行目のカーブのコピーデータをチェックして下さい。" & vbLf &
                                        DataName((iCnt - 3) Mod 3) & "には整数を入力して下さい。"
                                        Exit Try
                                    End If
                            End Select
                            Select Case (iCnt - 3) Mod 3
                                Case 0
                                    ReDim Preserve n(idN)
                                    n(idN) = data
                                Case 1
                                    ReDim Preserve inc(idN)
                                    inc(idN) = data
                                Case 2
                                    ReDim Preserve incCu(idN)
                                    incCu(idN) = data
                                    idN += 1
                            End Select
                        ' Surface copy: same layout and checks as type 1, with the third value
                        ' stored in incSu.
                        Case 3
                            Dim DataName = New String() {"繰り返し数", "ID設定の増分", "サーフェイスIDの増分"}
                            Select Case (iCnt - 3) Mod 3
                                Case 0, 1
                                    If Integer.TryParse(str(iCnt), data) Then
                                        If (iCnt - 3) Mod 3 = 0 Then
                                            If data <= 0 Then
                                                GetFileCopyIdSet = numRow.ToString &
                                                "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                                DataName((iCnt - 3) Mod 3) + "には1以上を入力して下さい。"
                                                Exit Try
                                            End If
                                        End If
                                    Else
                                        GetFileCopyIdSet = numRow.ToString &
                                            "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                            DataName((iCnt - 3) Mod 3) & "には整数を入力して下さい。"
                                        Exit Try
                                    End If
                                Case 2
                                    If Integer.TryParse(str(iCnt), data) = False Then
                                        GetFileCopyIdSet = numRow.ToString &
                                        "行目のサーフェイスのコピーデータをチェックして下さい。" & vbLf &
                                        DataName((iCnt - 3) Mod 3) & "には整数を入力して下さい。"
                                        Exit Try
                                    End If
                            End Select
                            Select Case (iCnt - 3) Mod 3
                                Case 0
                                    ReDim Preserve n(idN)
                                    n(idN) = data
                                Case 1
                                    ReDim Preserve inc(idN)
                                    inc(idN) = data
                                Case 2
                                    ReDim Preserve incSu(idN)
                                    incSu(idN) = data
                                    idN += 1
                            End Select
                        ' Curve with coordinates: six values per group. Positions 0 to 2 are
                        ' integers and positions 3 to 5 are reals.
                        Case 10
                            Dim DataName = New String() {"繰り返し数", "ID設定の増分",
                                                         "カーブIDの増分", "X座標の増分", "Y座標の増分", "Z座標の増分"}
                            ' Only position 0, the repeat count, has a lower bound; the curve ID
                            ' increment may be any integer.
                            Select Case (iCnt - 3) Mod 6
                                Case 0, 1, 2
                                    If Integer.TryParse(str(iCnt), data) Then
                                        If (iCnt - 3) Mod 6 = 0 Then
                                            If data <= 0 Then
                                                GetFileCopyIdSet = numRow.ToString &
                                        "行目のカーブと座標値のコピーデータをチェックして下さい。" & vbLf &
                                                DataName((iCnt - 3) Mod 6) + "には1以上を入力して下さい。"
                                                Exit Try
                                            End If
                                        End If
                                    Else
                                        GetFileCopyIdSet = numRow.ToString &
                                            "行目のカーブと座標値のコピーデータをチェックして下さい。" & vbLf &
                                            DataName((iCnt - 3) Mod 6) & "には整数を入力して下さい。"
                                        Exit Try
                                    End If
                                ' The X, Y and Z increments accept any real value.
                                Case 3, 4, 5
                                    If Double.TryParse(str(iCnt), dataD) = False Then
                                        GetFileCopyIdSet = numRow.ToString &
                                        "行目のカーブと座標値のコピーデータをチェックして下さい。" & vbLf &
                                        DataName((iCnt - 3) Mod 6) & "には実数を入力して下さい。"
                                        Exit Try
                                    End If
                            End Select
                            ' incCu, x, y and z each get one element per group, so all of them end
                            ' with the same length as n.
                            Select Case (iCnt - 3) Mod 6
                                Case 0
                                    ReDim Preserve n(idN)
                                    n(idN) = data
                                Case 1
                                    ReDim Preserve inc(idN)
                                    inc(idN) = data
                                Case 2
                                    ReDim Preserve incCu(idN)
                                    incCu(idN) = data
                                Case 3
                                    ReDim Preserve x(idN)
                                    x(idN) = dataD
                                Case 4
                                    ReDim Preserve y(idN)
                                    y(idN) = dataD
                                Case 5
                                    ReDim Preserve z(idN)
                                    z(idN) = dataD
                                    idN += 1
                            End Select
                        ' Surface with coordinates: same as type 10, with the third value stored
                        ' in incSu.
                        Case 11
                            Dim DataName = New String() {"繰り返し数", "ID設定の増分",
                                                         "サーフェイスIDの増分", "X座標の増分", "Y座標の増分", "Z座標の増分"}
                            Select Case (iCnt - 3) Mod 6
                                Case 0, 1, 2
                                    If Integer.TryParse(str(iCnt), data) Then
                                        If (iCnt - 3) Mod 6 = 0 Then
                                            If data <= 0 Then
                                                GetFileCopyIdSet = numRow.ToString &
                                        "行目のサーフェイスIDと座標値のコピーデータをチェックして下さい。" & vbLf &
                                        DataName((iCnt - 3) Mod 6) + "には1以上を入力して下さい。"
                                                Exit Try
                                            End If
                                        End If
                                    Else
                                        GetFileCopyIdSet = numRow.ToString &
                                            "行目のサーフェイスIDと座標値のコピーデータをチェックして下さい。" & vbLf &
                                            DataName((iCnt - 3) Mod 6) & "には整数を入力して下さい。"
                                        Exit Try
                                    End If
                                Case 3, 4, 5
                                    If Double.TryParse(str(iCnt), dataD) = False Then
                                        GetFileCopyIdSet = numRow.ToString &
                                        "行目のサーフェイスIDと座標値のコピーデータをチェックして下さい。" & vbLf &
                                        DataName((iCnt - 3) Mod 6) & "には実数を入力して下さい。"
                                        Exit Try
                                    End If
                            End Select
                            Select Case (iCnt - 3) Mod 6
                                Case 0
                                    ReDim Preserve n(idN)
                                    n(idN) = data
                                Case 1
                                    ReDim Preserve inc(idN)
                                    inc(idN) = data
                                Case 2
                                    ReDim Preserve incSu(idN)
                                    incSu(idN) = data
                                Case 3
                                    ReDim Preserve x(idN)
                                    x(idN) = dataD
                                Case 4
                                    ReDim Preserve y(idN)
                                    y(idN) = dataD
                                Case 5
                                    ReDim Preserve z(idN)
                                    z(idN) = dataD
                                    idN += 1
                            End Select
                        ' Solid with coordinates: same as type 10, with the third value stored in
                        ' incSo.
                        Case 12
                            Dim DataName = New String() {"繰り返し数", "ID設定の増分",
                                                         "ソリッドIDの増分", "X座標の増分", "Y座標の増分", "Z座標の増分"}
                            Select Case (iCnt - 3) Mod 6
                                Case 0, 1, 2
                                    If Integer.TryParse(str(iCnt), data) Then
                                        If (iCnt - 3) Mod 6 = 0 Then
                                            If data <= 0 Then
                                                GetFileCopyIdSet = numRow.ToString &
                                        "行目のソリッドIDと座標値のコピーデータをチェックして下さい。" & vbLf &
                                        DataName((iCnt - 3) Mod 6) + "には1以上を入力して下さい。"
                                                Exit Try
                                            End If
                                        End If
                                    Else
                                        GetFileCopyIdSet = numRow.ToString &
                                            "行目のソリッドIDと座標値のコピーデータをチェックして下さい。" & vbLf &
                                            DataName((iCnt - 3) Mod 6) & "には整数を入力して下さい。"
                                        Exit Try
                                    End If
                                Case 3, 4, 5
                                    If Double.TryParse(str(iCnt), dataD) = False Then
                                        GetFileCopyIdSet = numRow.ToString &
                                        "行目のソリッドIDと座標値のコピーデータをチェックして下さい。" & vbLf &
                                        DataName((iCnt - 3) Mod 6) & "には実数を入力して下さい。"
                                        Exit Try
                                    End If
                            End Select
                            Select Case (iCnt - 3) Mod 6
                                Case 0
                                    ReDim Preserve n(idN)
                                    n(idN) = data
                                Case 1
                                    ReDim Preserve inc(idN)
                                    inc(idN) = data
                                Case 2
                                    ReDim Preserve incSo(idN)
                                    incSo(idN) = data
                                Case 3
                                    ReDim Preserve x(idN)
                                    x(idN) = dataD
                                Case 4
                                    ReDim Preserve y(idN)
                                    y(idN) = dataD
                                Case 5
                                    ReDim Preserve z(idN)
                                    z(idN) = dataD
                                    idN += 1
                            End Select
                        ' Surface and point pair: every group value is an integer, so one TryParse
                        ' serves all four positions.
                        Case 21
                            Dim DataName = New String() {"繰り返し数", "ID設定の増分",
                                                 "サーフェイスIDの増分", "ポイントIDの増分"}
                            If Integer.TryParse(str(iCnt), data) Then
                                ' Only position 0, the repeat count, is held to 1 or more; the
                                ' other three values may be zero or negative.
                                If (iCnt - 3) Mod 4 = 0 Then
                                    If data <= 0 Then
                                        GetFileCopyIdSet = numRow.ToString &
                                "行目のサーフェイスIDとポイントIDのコピーデータをチェックして下さい。" & vbLf &
                                DataName((iCnt - 3) Mod 4) + "には1以上を入力して下さい。"
                                        Exit Try
                                    End If
                                End If
                            Else
                                GetFileCopyIdSet = numRow.ToString &
                                "行目のサーフェイスIDとポイントIDのコピーデータをチェックして下さい。" & vbLf &
                                DataName((iCnt - 3) Mod 4) & "には整数を入力して下さい。"
                                Exit Try
                            End If
                            ' The fourth value closes the group. For example, CPIDSUP,1,4,2,5,1,1
                            ' gives n(0)=2, inc(0)=5, incSu(0)=1 and incPo(0)=1.
                            Select Case (iCnt - 3) Mod 4
                                Case 0
                                    ReDim Preserve n(idN)
                                    n(idN) = data
                                Case 1
                                    ReDim Preserve inc(idN)
                                    inc(idN) = data
                                Case 2
                                    ReDim Preserve incSu(idN)
                                    incSu(idN) = data
                                Case 3
                                    ReDim Preserve incPo(idN)
                                    incPo(idN) = data
                                    idN += 1
                            End Select
                        ' Solid and point pair: like type 21, with the third value stored in
                        ' incSo.
                        Case 22
                            Dim DataName = New String() {"繰り返し数", "ID設定の増分",
                                                "ソリッドIDの増分", "ポイントIDの増分"}
                            If Integer.TryParse(str(iCnt), data) Then
                                If (iCnt - 3) Mod 4 = 0 Then
                                    If data <= 0 Then
                                        GetFileCopyIdSet = numRow.ToString &
                                "行目のソリッドIDとポイントIDのコピーデータをチェックして下さい。" & vbLf &
                                DataName((iCnt - 3) Mod 4) + "には1以上を入力して下さい。"
                                        Exit Try
                                    End If
                                End If
                            Else
                                GetFileCopyIdSet = numRow.ToString &
                                "行目のソリッドIDとポイントIDのコピーデータをチェックして下さい。" & vbLf &
                                DataName((iCnt - 3) Mod 4) & "には整数を入力して下さい。"
                                Exit Try
                            End If
                            Select Case (iCnt - 3) Mod 4
                                Case 0
                                    ReDim Preserve n(idN)
                                    n(idN) = data
                                Case 1
                                    ReDim Preserve inc(idN)
                                    inc(idN) = data
                                Case 2
                                    ReDim Preserve incSo(idN)
                                    incSo(idN) = data
                                Case 3
                                    ReDim Preserve incPo(idN)
                                    incPo(idN) = data
                                    idN += 1
                            End Select
                        ' Surface and curve pair: the third value goes to incSu and the fourth to
                        ' incCu.
                        Case 31
                            Dim DataName = New String() {"繰り返し数", "ID設定の増分",
                                                "サーフェイスIDの増分", "カーブIDの増分"}
                            If Integer.TryParse(str(iCnt), data) Then
                                If (iCnt - 3) Mod 4 = 0 Then
                                    If data <= 0 Then
                                        GetFileCopyIdSet = numRow.ToString &
                                "行目のサーフェイスIDとカーブIDのコピーデータをチェックして下さい。" & vbLf &
                                DataName((iCnt - 3) Mod 4) + "には1以上を入力して下さい。"
                                        Exit Try
                                    End If
                                End If
                            Else
                                GetFileCopyIdSet = numRow.ToString &
                                "行目のサーフェイスIDとカーブIDのコピーデータをチェックして下さい。" & vbLf &
                                DataName((iCnt - 3) Mod 4) & "には整数を入力して下さい。"
                                Exit Try
                            End If
                            Select Case (iCnt - 3) Mod 4
                                Case 0
                                    ReDim Preserve n(idN)
                                    n(idN) = data
                                Case 1
                                    ReDim Preserve inc(idN)
                                    inc(idN) = data
                                Case 2
                                    ReDim Preserve incSu(idN)
                                    incSu(idN) = data
                                Case 3
                                    ReDim Preserve incCu(idN)
                                    incCu(idN) = data
                                    idN += 1
                            End Select
                        ' Solid and curve pair: the third value goes to incSo and the fourth to
                        ' incCu.
                        Case 32
                            Dim DataName = New String() {"繰り返し数", "ID設定の増分",
                                                "ソリッドIDの増分", "カーブIDの増分"}
                            If Integer.TryParse(str(iCnt), data) Then
                                If (iCnt - 3) Mod 4 = 0 Then
                                    If data <= 0 Then
                                        GetFileCopyIdSet = numRow.ToString &
                                "行目のソリッドIDとカーブIDのコピーデータをチェックして下さい。" & vbLf &
                                DataName((iCnt - 3) Mod 4) + "には1以上を入力して下さい。"
                                        Exit Try
                                    End If
                                End If
                            Else
                                GetFileCopyIdSet = numRow.ToString &
                                "行目のソリッドIDとカーブIDのコピーデータをチェックして下さい。" & vbLf &
                                DataName((iCnt - 3) Mod 4) & "には整数を入力して下さい。"
                                Exit Try
                            End If
                            Select Case (iCnt - 3) Mod 4
                                Case 0
                                    ReDim Preserve n(idN)
                                    n(idN) = data
                                Case 1
                                    ReDim Preserve inc(idN)
                                    inc(idN) = data
                                Case 2
                                    ReDim Preserve incSo(idN)
                                    incSo(idN) = data
                                Case 3
                                    ReDim Preserve incCu(idN)
                                    incCu(idN) = data
                                    idN += 1
                            End Select
                        ' CPIDSA groups have three integers, and position 0 must be 1 or more.
                        Case 41
                            ' Only the first three names can be reached, because the position is
                            ' taken Mod 3.
                            Dim DataName = New String() {"繰り返し数", "ID設定の増分",
                                                "ジオメトリIDの増分", "ジオメトリIDの増分"}
                            If Integer.TryParse(str(iCnt), data) Then
                                If (iCnt - 3) Mod 3 = 0 Then
                                    If data <= 0 Then
                                        GetFileCopyIdSet = numRow.ToString &
                                "行目のジオメトリIDのコピーデータをチェックして下さい。" & vbLf &
                                DataName((iCnt - 3) Mod 3) + "には1以上を入力して下さい。"
                                        Exit Try
                                    End If
                                End If
                            Else
                                GetFileCopyIdSet = numRow.ToString &
                                "行目のジオメトリIDのコピーデータをチェックして下さい。" & vbLf &
                                DataName((iCnt - 3) Mod 3) & "には整数を入力して下さい。"
                                Exit Try
                            End If
                            ' The third value is stored in incPo, the same array type 1 fills; for
                            ' this keyword the entry's iType is 41.
                            Select Case (iCnt - 3) Mod 3
                                Case 0
                                    ReDim Preserve n(idN)
                                    n(idN) = data
                                Case 1
                                    ReDim Preserve inc(idN)
                                    inc(idN) = data
                                Case 2
                                    ' As in the other three-value branches, idN advances when the
                                    ' third value is stored.
                                    ReDim Preserve incPo(idN)
                                    incPo(idN) = data
                                    idN += 1
                            End Select
                    End Select
                Next
                ' Any error exits before this block, so on failure only iType, plus whichever of
                ' idf and idl were reached, has been written to the entry. Arrays the type did not
                ' use are assigned as Nothing.
                .n = n
                .inc = inc
                .incPo = incPo
                .incCu = incCu
                .incSu = incSu
                .incSo = incSo
                .x = x
                .y = y
                .z = z
            End With

            ' An empty string tells the caller that the line was accepted.
            GetFileCopyIdSet = ""

        Catch ex As Exception
            ' Any runtime error ends here, such as an empty or non-indexable field array or an
            ' out-of-range CopyId index. The message holds the row number, the exception text and
            ' the stack trace.
            GetFileCopyIdSet = "｢ID設定｣のコピーインプットデータ" &
                "の読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" + vbLf +
                ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
