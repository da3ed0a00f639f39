' Reads work-plane, work-plane assignment and layer rows from input files into the shared tables
' Ws, Wp and Ls, recording each ID's storage index in InIdx and the counts in num. Each Get
' function takes one row already split into tokens, plus its row number. It returns an empty
' string on success, or a Japanese message naming the row, and unexpected exceptions are reported
' the same way. Several blank fields take their value from rows read earlier, so rows must arrive
' in file order. SetWorkSys runs once all rows are read: it checks that every assignment's plane
' ID exists, then writes that ID into the matching geometry entries in Gm.
Option Strict Off
Option Explicit On
Imports System.Math
Partial Module MdInput

    '---------------------------------------------------------------------------------------
    ' Function     GetFileWorkSys
    ' Overview     ワークプレーンインプットファイルのワークプレーンデータを読み込み
    ' Note         
    '---------------------------------------------------------------------------------------
    Public Function GetFileWorkSys(numRow, str) As String
        ' Field 0 selects the plane kind, field 1 is its ID and field 2 its type 0 to 2. Fields 3
        ' to 11 hold up to three points as X, Y, Z triples, or three integer parameters. numRow
        ' and str are untyped, so under Option Strict Off their members are resolved at run time.
        Try

            GetFileWorkSys = ""

            Dim iCount As Integer
            Dim iId As Integer

            Dim dColm As Double

            ' Static locals keep their values across calls, so each row can refer back to earlier
            ' rows. iLast is the storage index of the last coordinate-type plane, and a blank
            ' field 2 copies its type.
            Static iLast As Integer = 0 '直前に処理されたワークプレーン
            Static iMatch As Integer = 0
            ' iWorkSysIdx tracks the last axis plane (X, Y or Z) and iGrid the last N plane; blank
            ' coordinates are copied from whichever one matches the current kind.
            Static iWorkSysIdx As Integer = 0 '直前に処理されたワークプレーンは照合順Indexが大きい
            Static iGrid As Integer = 0

            '最初のワークプレーンの場合は参照先をクリアする
            If num.WorkSys = 0 Then
                ' Both references are cleared while no plane is stored yet, so a fresh read never
                ' copies coordinates left over from an earlier one.
                iWorkSysIdx = 0
                iGrid = 0
            End If

            Dim strColm() As String
            Dim strParam() As String

            Dim dX(2) As Double
            Dim dY(2) As Double
            Dim dZ(2) As Double
            Dim iGm(2) As Integer

            '入力行のキーワード数を合わせる
            For i As Integer = str.Length To 11
                ' Padding str to index 11 lets every field index below be read without a bounds
                ' check; missing trailing fields become blank strings.
                ReDim Preserve str(i)
                str(i) = ""
            Next i

            ' The ID is validated and registered before any other field, so num.WorkSys already
            ' counts this row while its later fields are checked.
            If True Then
                'レイヤーの場合は外部IDはWS,WS1はいらない
                If Integer.TryParse(str(1), iId) Then
                    'ワークプレーンの登録数に達した場合はエラーメッセージを表示してメソッドを抜ける
                    If num.WorkSys = 999 Then
                        ' Once 999 planes are stored, a further row is refused before anything is
                        ' counted.
                        GetFileWorkSys = numRow.ToString & "行目のワークプレーンデータをチェックして下さい。" & vbLf &
                                    "ワークプレーンデータ数が制限" & 999 & "を超えています。"
                        Exit Function
                    End If

                    ' The ID indexes InIdx directly, so it must lie between 1 and 999.
                    If iId > 999 Then
                        GetFileWorkSys = numRow.ToString & "行目のワークプレーンデータのIDをチェックして下さい。" & vbLf &
                                    "idが制限" & 999 & "を超えています。"
                        Exit Function
                    End If

                    If iId <= 0 Then
                        GetFileWorkSys = numRow.ToString & "行目のワークプレーンデータのIDをチェックして下さい。" & vbLf &
                                    "idには1以上を入力して下さい。"
                        Exit Function
                    End If

                    ' A nonzero InIdx(iId).Ws means the ID is already taken. Zero means free,
                    ' which works because storage indices start at 1.
                    If InIdx(iId).Ws <> 0 Then
                        GetFileWorkSys = numRow.ToString & "行目のワークプレーンデータのIDをチェックして下さい。" & vbLf &
                                    "idが重複しています。"
                        Exit Function
                    Else
                        '登録数カウント
                        num.WorkSys += 1
                        Ws(num.WorkSys).id = iId
                        'ワークプレーンの入力格納番号を入力格納番号ポインタに保存
                        InIdx(iId).Ws = num.WorkSys
                    End If
                Else
                    GetFileWorkSys = numRow.ToString & "行目のワークプレーンデータのIDをチェックして下さい。" & vbLf &
                                    "idには整数を入力して下さい。"
                    Exit Function
                End If
            End If

            'ワークプレーンデータのカラムラベルをセット
            ReDim strColm(9)
            ' strColm(i - 2) gives the label for field i, so field 3 maps to coord11 and field 11
            ' to coord33. strParam maps fields 3 to 5 to p1 to p3.
            strColm(0) = "type"
            strColm(1) = "coord11"
            strColm(2) = "coord12"
            strColm(3) = "coord13"
            strColm(4) = "coord21"
            strColm(5) = "coord22"
            strColm(6) = "coord23"
            strColm(7) = "coord31"
            strColm(8) = "coord32"
            strColm(9) = "coord33"

            ReDim strParam(3)
            strParam(0) = "type"
            strParam(1) = "p1"
            strParam(2) = "p2"
            strParam(3) = "p3"

            ' All writes below go to the record just registered.
            With Ws(num.WorkSys)
                For i As Integer = 0 To str.Length - 1
                    If str(i).Trim.Length <> 0 Then
                        Select Case i
                            Case 0
                                ' The kind is the third character of the trimmed, uppercased
                                ' token, so a token such as WSZ gives Z. A token shorter than
                                ' three characters throws, and the Catch reports it.
                                .axis = str(i).Trim.ToUpper.substring(2, 1)
                                Select Case .axis
                                    ' Axis kinds get negative codes -1 to -3, N gets 1, and P gets
                                    ' 2, which is the parameter form.
                                    Case "X"
                                        .iType = -1
                                    Case "Y"
                                        .iType = -2
                                    Case "Z"
                                        .iType = -3
                                    Case "N"
                                        .iType = 1
                                    Case "P"
                                        .iType = 2
                                    Case Else
                                        GetFileWorkSys = numRow.ToString & "行目のワークプレーンデータの設定タイプをチェックして下さい。"
                                        Exit Function
                                End Select

                            ' Field 1 was already parsed, range-checked and registered above, so
                            ' this branch rewrites the same ID and the same InIdx entry.
                            Case 1
                                ''入力値のチェック
                                'ワークプレーンの名称行は必須
                                If Integer.TryParse(str(i), iId) Then

                                    'idの最小入力をチェック
                                    If iId < 1 Then
                                        GetFileWorkSys = numRow.ToString & "行目のワークプレーンデータのdをチェックして下さい。" & vbLf &
                                                    "idには1以上を入力して下さい。"
                                        Exit Function
                                    End If
                                Else
                                    GetFileWorkSys = numRow.ToString & "行目のワークプレーンデータのIDをチェックして下さい。" & vbLf &
                                                     "idには整数を入力して下さい。"
                                    Exit Function
                                End If

                                InIdx(iId).Ws = num.WorkSys
                                .id = iId

                            Case 2
                                'ワークプレーンデータがタイプA,B,Cのどれに属しているか
                                If Integer.TryParse(str(i), iId) Then
                                    If iId < 0 Or iId > 2 Then
                                        GetFileWorkSys = numRow.ToString & "行目のワークプレーンデータのtypeをチェックして下さい。" & vbLf &
                                                    "typeには0～2を入力して下さい。"
                                        Exit Function
                                    Else
                                        .type = iId
                                    End If
                                Else
                                    GetFileWorkSys = numRow.ToString & "行目のワークプレーンデータのtypeをチェックして下さい。" & vbLf &
                                                    "typeには整数を入力して下さい。"
                                    Exit Function
                                End If

                            ' Parameter planes need integers here and all other kinds need reals.
                            ' The parsed value stays in iId or dColm for the store step below.
                            Case 3 To 11
                                If .iType = 2 Then
                                    'パラメータの入力チェック
                                    If Integer.TryParse(str(i), iId) Then
                                    Else
                                        GetFileWorkSys = numRow.ToString & "行目のワークプレーンデータの" & strParam(i - 2) & "をチェックして下さい。" & vbLf &
                                                            strParam(i - 2) & "には整数を入力して下さい。"
                                        Exit Function
                                    End If
                                Else
                                    'ワークプレーンデータの入力チェック
                                    If Double.TryParse(str(i), dColm) Then
                                    Else
                                        GetFileWorkSys = numRow.ToString & "行目のワークプレーンデータの" & strColm(i - 2) & "をチェックして下さい。" & vbLf &
                                                            strColm(i - 2) & "には実数を入力して下さい。"
                                        Exit Function
                                    End If
                                End If

                                Select Case .iType
                                    Case -3 To 1
                                        ' Field i fills point Int((i - 3) / 3), and (i - 3) Mod 3
                                        ' picks the axis. For example, i = 7 gives Int(4 / 3) = 1
                                        ' and 4 Mod 3 = 1, so the value goes to dY(1), the second
                                        ' point's Y.
                                        iCount = Int((i - 3) / 3)
                                        Select Case (i - 3) Mod 3
                                            Case 0
                                                dX(iCount) = dColm
                                            Case 1
                                                dY(iCount) = dColm
                                            Case 2
                                                dZ(iCount) = dColm
                                                ' Axis planes use only the first point, so the loop
                                                ' ends once field 5 is read and any later fields are
                                                ' ignored.
                                                If .iType < 0 Then
                                                    Exit For
                                                End If
                                        End Select
                                    Case 2
                                        ' Fields 3 to 5 map to iGm(0) to iGm(2).
                                        iCount = i - 3
                                        iGm(iCount) = iId
                                End Select
                        End Select
                    Else
                        If i = 0 Then
                            ' A blank field 0 takes the kind of the previous stored record; for
                            ' the first record that is Ws(0).
                            .iType = Ws(num.WorkSys - 1).iType
                        ElseIf i = 2 Then
                            ' A blank type is taken from the last coordinate-type plane rather
                            ' than simply the previous row.
                            .type = Ws(iLast).type
                        Else
                            Select Case .iType
                                Case -3 To 1
                                    ' 座標指定された時に前のワークプレーンNOを参照する
                                    If .iType = 1 Then
                                        iMatch = iGrid
                                    Else
                                        iMatch = iWorkSysIdx
                                    End If
                                    ' 最初のワークプレーンは座標を入力する必要あり
                                    If iMatch = 0 AndAlso (i >= 3 Or i <= 11) Then
                                        GetFileWorkSys = numRow.ToString & "行目のワークプレーンデータの" & strColm(i - 2) & "をチェックして下さい。" & vbLf &
                                            "最初の" & strColm(i - 2) & "は入力して下さい。"
                                        Exit Function
                                    End If
                                    ' 名称行は0から始まるので1ずらす
                                    iCount = Int((i - 3) / 3)

                                    Select Case (i - 3) Mod 3

                                        Case 0
                                            ' Each blank coordinate copies the same point and axis
                                            ' slot from the reference plane.
                                            dX(iCount) = Ws(iMatch).x(iCount)
                                        Case 1
                                            dY(iCount) = Ws(iMatch).y(iCount)
                                        Case 2
                                            dZ(iCount) = Ws(iMatch).z(iCount)
                                    End Select

                                Case 2
                                    ' Parameters p1 to p3 are required. A blank field after field
                                    ' 5 simply ends the loop.
                                    If i >= 3 And i <= 5 Then
                                        GetFileWorkSys = numRow.ToString & "行目のワークプレーンデータの" & strParam(i - 2) & "をチェックして下さい。" & vbLf &
                                            strParam(i - 2) & "は入力して下さい。"
                                        Exit Function
                                    Else
                                        Exit For
                                    End If

                            End Select
                        End If
                    End If
                Next

                '基本ワークプレーンタイプ(A,B)と任意ワークプレーン（C) 
                ' 入力された名称行は退避する
                Select Case .iType
                    ' Points that were never read stay 0 in the new arrays; for axis planes, for
                    ' example, the second and third points stay 0.
                    Case -3 To 1
                        .x = dX
                        .y = dY
                        .z = dZ
                        ''座標指定されたワークプレーン名称行を退避する, a,c0以外は直前のワークプレーンを参照する
                        If .iType = 1 Then
                            ' This row becomes the reference for blank coordinates in the
                            ' following rows of the same family.
                            iGrid = num.WorkSys
                        Else
                            iWorkSysIdx = num.WorkSys
                        End If
                        iLast = num.WorkSys
                    Case 2
                        .p = iGm
                End Select

            End With

            ' Reaching here leaves the empty string set at the start, which signals success.
            Exit Function

        Catch ex As Exception
            ' Exceptions are not rethrown; they become a returned message carrying the row number,
            ' the exception message and the stack trace.
            Return "｢ワークプレーン｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace

        End Try

    End Function

    '---------------------------------------------------------------------------------------
    ' Function     GetFileWorkId
    ' Overview     ワークプレーンインプットファイルのワークプレーン設定データを読み込み
    ' Note         
    '---------------------------------------------------------------------------------------
    Public Function GetFileWorkId(numRow, str) As String

        ' Fills Wp(num.WorkId) from one row. Field 0 selects kind C or S, field 1 is the
        ' assignment ID and field 2 the plane ID (WID). Fields 3 onward are geometry IDs, where
        ' negative values mark range ends.
        Try

            GetFileWorkId = ""

            Dim iId As Integer
            Dim cGeom As Integer
            Dim strColm() As String

            Dim iWork() As Integer

            '入力行のキーワード数を合わせる
            For i As Integer = str.Length To 3
                ' Padding only to index 3 means a row with three fields sees a blank at index 3
                ' and fails the geometry-ID check below.
                ReDim Preserve str(i)
                str(i) = ""
            Next i

            'ワークプレーンの登録数に達した場合はエラーメッセージを表示してメソッドを抜ける
            If num.WorkId = 999 Then
                GetFileWorkId = numRow.ToString & "行目のワークプレーン設定データをチェックして下さい。" & vbLf &
                                    "ワークプレーン設定データ数が制限" & 999 & "を超えています。"
                Exit Function
            Else
                ' The counter is raised before any field is checked.
                num.WorkId += 1

                'ワークプレーン設定データのカラムラベルをセット
                ReDim strColm(2)
                ' strColm(i - 1) labels fields 1 and 2 as ID and WID. Fields from index 3 on are
                ' named in messages by their text and their position i - 2.
                strColm(0) = "ID"
                strColm(1) = "WID"
                strColm(2) = "ID1"

                With Wp(num.WorkId)
                    For i As Integer = 0 To str.Length - 1
                        If str(i).Trim.Length <> 0 Then
                            ' Every non-blank field except the kind must be an integer. Fields 1
                            ' and 2 must be at least 1, while later fields only need to be
                            ' nonzero, because negatives act as range ends in SetWorkSys.
                            If i <> 0 Then
                                'テキストをINTへ
                                If Integer.TryParse(str(i), iId) Then
                                    'キーワードの入力内容をチェック
                                    If i <= strColm.Length - 1 Then
                                        If iId <= 0 Then
                                            GetFileWorkId = numRow.ToString & "行目のワークプレーン設定データの" & strColm(i - 1) & "をチェックして下さい。" & vbLf &
                                                strColm(i - 1) & "には1以上を入力して下さい。"
                                            Exit Function
                                        End If
                                    Else
                                        If iId = 0 Then
                                            GetFileWorkId = numRow.ToString & "行目のワークプレーン設定データの" & str(i) & "をチェックして下さい。" & vbLf &
                                                "ID" & (i - 2).ToString & "には0以外を入力して下さい。"
                                            Exit Function
                                        End If
                                    End If
                                Else
                                    If i <= strColm.Length - 1 Then
                                        GetFileWorkId = numRow.ToString & "行目のワークプレーン設定データの" & strColm(i - 1) & "をチェックして下さい。" & vbLf &
                                            strColm(i - 1) & "には整数を入力して下さい。"
                                    Else
                                        GetFileWorkId = numRow.ToString & "行目のワークプレーン設定データの" & str(i) & "をチェックして下さい。" & vbLf &
                                            "ID" & (i - 2).ToString & "には整数を入力して下さい。"
                                    End If
                                    Exit Function

                                End If
                            End If

                            Select Case i
                                Case 0
                                    ' As with planes, the third character picks the kind: C gives
                                    ' 3 and S gives 4.
                                    Select Case str(i).Trim.ToUpper.substring(2, 1)
                                        Case "C"
                                            .iType = 3
                                        Case "S"
                                            .iType = 4
                                        Case Else
                                            GetFileWorkId = numRow.ToString & "行目のワークプレーン設定データの設定タイプをチェックして下さい。"
                                            Exit Function
                                    End Select

                                ' If an ID repeats, InIdx ends up pointing to the later row.
                                Case 1
                                    'ワークプレーン設定データのジオメトリIDをセット
                                    InIdx(iId).Wp = num.WorkId
                                    .id = iId

                                Case 2
                                    'ワークプレーン設定データのワークプレーンIDをセット
                                    .wid = iId

                                Case Else
                                    If iId = 0 Then
                                        GetFileWorkId = numRow.ToString & "行目のワークプレーン設定データのID" & (i - 2).ToString & "をチェックして下さい。" & vbLf &
                                            "IDには0以外を入力して下さい。"
                                        Exit Function
                                    End If

                                    ' iWork grows by one slot per geometry ID and keeps input
                                    ' order, which the range expansion in SetWorkSys relies on.
                                    ReDim Preserve iWork(cGeom)
                                    iWork(cGeom) = iId
                                    cGeom += 1
                            End Select
                        Else
                            If i = 0 Then
                                ' A blank kind is taken from the previous assignment row; for the
                                ' first row that is Wp(0).
                                .iType = Wp(num.WorkId - 1).iType
                            ElseIf i = 1 Then
                                GetFileWorkId = numRow.ToString & "行目のワークプレーン設定データの" & strColm(i - 1) & "をチェックして下さい。" & vbLf &
                                    strColm(i - 1) & "は必ず入力して下さい。"
                                Exit Function
                            ElseIf i = 2 Then
                                ' A blank WID is taken from the previous assignment row.
                                .wid = Wp(num.WorkId - 1).wid
                            Else
                                ' The first blank field from index 3 on ends the geometry list,
                                ' and any fields after it are ignored.
                                Exit For
                            End If

                        End If
                    Next i

                    ' A row must list at least one geometry ID.
                    If cGeom = 0 Then
                        GetFileWorkId = numRow.ToString & "行目のワークプレーン設定データをチェックして下さい。" & vbLf &
                                    "ジオメトリIDは必ず入力して下さい。"
                        Exit Function
                    Else
                        .c = iWork
                    End If

                End With
            End If


            Exit Function

        Catch ex As Exception
            Return "｢ワークプレーン設定｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace

        End Try


    End Function

    '---------------------------------------------------------------------------------------
    ' Function     SetWorkSys 
    ' Overview     インプットデータのワークプレーンデータの設定
    ' Note         
    '---------------------------------------------------------------------------------------
    Public Function SetWorkSys() As String

        ' Runs after all rows are read. The first pass checks every WID against the stored planes,
        ' and the second copies each WID into the geometry entries its ID list covers. No
        ' assignment rows means nothing to do and success.
        Try

            SetWorkSys = ""

            ''ワークプレーン設定データIDの入力値をチェックする
            If num.WorkId = 0 Then
                Exit Function
            End If

            Dim iCount As Integer

            ' Every WID is checked before any geometry is touched, so a single bad WID leaves all
            ' Gm entries unchanged.
            For iCount = 1 To num.WorkId
                ''座標設定がある設定条件の座標参照元IDの入力をチェック
                With Wp(iCount)
                    ' A WID of zero never matches. A WID with no matching plane returns an error
                    ' on the last pass. With no planes read every WID is rejected.
                    If num.WorkSys = 0 Then
                        SetWorkSys = "ワークプレーン設定ID:" & .id.ToString &
                            "の入力CID:" & .wid.ToString & "はワークプレーンデータにありません。"
                        Exit Function
                    End If
                    For i As Integer = 1 To num.WorkSys
                        If .wid <> 0 AndAlso .wid = Ws(i).id Then
                            Exit For
                        Else
                            If i = num.WorkSys Then
                                SetWorkSys = "ワークプレーン設定ID:" & .id.ToString &
                                    "の入力CID:" & .wid.ToString & "はワークプレーンデータにありません。"
                                Exit Function
                            End If
                        End If
                    Next i
                End With
            Next iCount
            Dim iGm As Integer

            Dim sCount As Integer
            Dim trgMax As Integer
            Dim trgMin As Integer
            Dim objCount As Integer

            ' iGm holds the geometry storage index looked up for each covered ID.
            iGm = 0
            For iCount = 1 To num.WorkId
                With Wp(iCount)
                    ''cは切り替わり部のcだけ探す・・・レイヤーのcがトリガーになる

                    For sCount = 0 To .c.Length - 1
                        ' A positive entry covers only itself. A negative entry covers from one
                        ' past the previous entry's absolute value up to its own. For example, c =
                        ' {5, -8, 12} covers 5, then 6 to 8, then 12; a leading negative such as
                        ' {-3} covers only 3.
                        If 0 < .c(sCount) Then
                            trgMin = Math.Abs(.c(sCount))
                            trgMax = trgMin
                        Else
                            If sCount <> 0 Then
                                trgMin = Math.Abs(.c(sCount - 1)) + 1
                            Else
                                trgMin = Math.Abs(.c(sCount))
                            End If
                            trgMax = Math.Abs(.c(sCount))
                        End If


                        ' ループの開始の値をｒｙの添え字に合わせ、終点を添え字の個数にする

                        Select Case .iType
                            ' Kinds 4 and 3 make the same update, Gm(iGm).wid = .wid.
                            Case 4
                                'ジオメトリのワークプレーン設定により
                                'ジオメトリに格納してあるワークプレーンNOを更新する
                                For objCount = trgMin To trgMax

                                    '対象要素が本体ならば処理実行
                                    iGm = InIdx(objCount).Gm
                                    ' An InIdx entry whose Gm is zero has no stored geometry, so
                                    ' it is skipped and a range may include unused IDs.
                                    If iGm = 0 Then
                                        Continue For
                                    End If
                                    ''インデックスを利用し格納場所へ読み込んだジオメトリのワークプレーン 
                                    Gm(iGm).wid = .wid
                                Next
                            Case 3
                                For objCount = trgMin To trgMax

                                    '対象要素が本体ならば処理実行
                                    iGm = InIdx(objCount).Gm
                                    If iGm = 0 Then
                                        Continue For
                                    End If
                                    ''インデックスを利用し格納場所へ読み込んだジオメトリのワークプレーン 
                                    Gm(iGm).wid = .wid
                                Next
                        End Select
                    Next
                End With
            Next iCount

            Exit Function

        Catch ex As Exception
            ' Exceptions become a returned message with the exception text and stack trace.
            Return "インプットデータのワークプレーンデータの設定中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try


    End Function
    '---------------------------------------------------------------------------------------
    ' Function     GetFileLayerSys
    ' Overview     レイヤーインプットファイルのレイヤーデータを読み込み
    ' Note         
    '---------------------------------------------------------------------------------------
    Public Function GetFileLayerSys(numRow, str) As String
        ' Reads one layer row with its ID in field 1 and a title in field 2. The ID checks mirror
        ' the plane reader but use InIdx(...).Ls and num.LayerSys.
        Try


            GetFileLayerSys = ""

            Dim iId As Integer

            '入力行のキーワード数を合わせる
            For i As Integer = str.Length To 2
                ' Padding to index 2 makes the title field always present, so a missing title
                ' reads as blank.
                ReDim Preserve str(i)
                str(i) = ""
            Next i

            If True Then
                'レイヤーの場合は外部IDはWS,WS1はいらない
                If Integer.TryParse(str(1), iId) Then
                    'レイヤーの登録数に達した場合はエラーメッセージを表示してメソッドを抜ける
                    If num.LayerSys = 999 Then
                        GetFileLayerSys = numRow.ToString & "行目のレイヤデータをチェックして下さい。" & vbLf &
                                    "レイヤデータ数が制限" & 999 & "を超えています。"
                        Exit Function
                    End If

                    If iId > 999 Then
                        GetFileLayerSys = numRow.ToString & "行目のレイヤデータのIDをチェックして下さい。" & vbLf &
                                    "idが制限" & 999 & "を超えています。"
                        Exit Function
                    End If

                    If iId <= 0 Then
                        GetFileLayerSys = numRow.ToString & "行目のレイヤデータのIDをチェックして下さい。" & vbLf &
                                    "idには1以上を入力して下さい。"
                        Exit Function
                    End If

                    ' A nonzero Ls pointer means the layer ID is already used.
                    If InIdx(iId).Ls <> 0 Then
                        GetFileLayerSys = numRow.ToString & "行目のレイヤデータのIDをチェックして下さい。" & vbLf &
                                    "idが重複しています。"
                        Exit Function
                    Else
                        '登録数カウント
                        num.LayerSys += 1
                        Ls(num.LayerSys).id = iId
                        'レイヤーの入力格納番号を入力格納番号ポインタに保存
                        InIdx(iId).Ls = num.LayerSys

                    End If
                Else
                    GetFileLayerSys = numRow.ToString & "行目のレイヤデータのIDをチェックして下さい。" & vbLf &
                                    "idには整数を入力して下さい。"
                    Exit Function
                End If
            End If
            ' The title is stored trimmed. A blank title repeats the previous layer's title,
            ' except for the first layer, whose title is left as it was.
            If str(2).trim.length <> 0 Then
                Ls(num.LayerSys).Title = str(2).trim

            Else
                If num.LayerSys <> 1 Then
                    Ls(num.LayerSys).Title = Ls(num.LayerSys - 1).Title  '相対名称対応
                End If

            End If
            Exit Function

        Catch ex As Exception
            Return "｢レイヤ｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
