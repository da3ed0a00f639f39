' Reads one static-load copy record from a split input line, and expands stored copy records for
' coordinate systems and work planes into new numbered entries. GetFileCopyLoad checks the
' keyword, the first and last source IDs and the repeating groups, then fills the next
' MdMain.CopyLo slot, counted by num.CopyLo. ModelCopy later runs the copy stages in a fixed
' order, each gated by its num.Copy* count. ModelCopyLocalId and ModelCopyWorkSys share one
' scheme: matching sources in an ID range are duplicated with shifted IDs, appended and registered
' in MdMain.InIdx. Every function returns a message string, and an empty string means success.
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports FarPoint.Win.Spread

Partial Module MdInput
    ''' <summary>
    ''' コピー対象となる静荷重条件データの読込み
    ''' </summary>
    ''' <param name="numRow">行番号(エラーメッセージ出力用)</param>
    ''' <param name="str">読込データ</param>
    ''' <returns>エラーメッセージ</returns>
    Public Function GetFileCopyLoad(ByVal numRow, ByVal str) As String
        ' Any exception from parsing or array access is caught below and returned as a message
        ' with the row number and stack trace, so the caller gets a string either way; an empty
        ' string means the row was accepted.
        Try
            Dim k, i As Integer

            '字数を確実にする為後ろから空文字列でない要素Noを取得
            Dim kLen As Integer
            ' kLen becomes one past the last non-blank field, so trailing empty cells are not
            ' counted; e.g. fields {CPLOB,1,3,2,10,0,0,5,"",""} give kLen = 8. If every field is
            ' blank, kLen stays 0 and the empty keyword falls to the Case Else message.
            For i = str.Length - 1 To 0 Step -1
                If str(i).trim.length <> 0 Then
                    kLen = i + 1
                    Exit For
                End If
            Next


            ' The keyword picks the layout: CPLOB and CPLON carry five values per repeating group
            ' (two integers then three reals), while CPLOP, CPLOC and CPLOS carry three integers
            ' per group; the comparison ignores case and surrounding spaces.
            Select Case str(0).trim.toupper
                Case "CPLOB", "CPLON"
                    Dim n(), i2(), i3() As Integer '(重複確認用)
                    Dim j As Double
                    Dim x(), y(), z() As Double '(重複確認用)
                    Dim ansChar As String()
                    Dim intCnt As Integer

                    ' Three header fields (keyword, first ID, last ID) plus at least one
                    ' five-value group give the minimum of 8; the modulo check then requires whole
                    ' groups, so 8, 13, 18 and so on are accepted, while 10 fails because (10 - 3)
                    ' Mod 5 = 2.
                    If kLen < 8 Then
                        Return numRow.ToString + "行目の静荷重条件のコピーデータをチェックして下さい。" + vbLf & _
                               "データ数は最低８つ入力して下さい。"
                    End If
                    If (kLen - 3) Mod 5 <> 0 Then
                        Return numRow.ToString + "行目の静荷重条件のコピーデータをチェックして下さい。" + vbLf & _
                               "データ数は３＋５×ｎ入力して下さい。"
                    End If

                    ' intCnt counts completed groups and is the index at which each group's values
                    ' are stored in the parallel arrays.
                    intCnt = 0
                    ' The count is advanced first so that the With block below fills the next free
                    ' CopyLo slot.
                    num.CopyLo += 1
                    With MdMain.CopyLo(num.CopyLo)
                        ' Fields 1 and 2 are the first and last source IDs; both must parse as
                        ' integers of at least 1, and the last must not be smaller than the first,
                        ' e.g. 5 then 3 is rejected while 3 then 3 selects a single ID.
                        For i = 1 To 2
                            If i >= 1 AndAlso i <= 2 Then
                                ansChar = {"最初の静荷重条件ID", "最後の静荷重条件ID"}
                                Dim res As Boolean
                                res = Integer.TryParse(str(i), k)
                                If res = False Then 'int型に変換できない時のエラー
                                    Return numRow.ToString + "行目の静荷重条件のコピーデータをチェックして下さい。" + vbLf & _
                                           ansChar(i - 1) + "には整数を入力して下さい。"
                                ElseIf k <= 0 Then
                                    Return numRow.ToString + "行目の静荷重条件のコピーデータをチェックして下さい。" + vbLf & _
                                           ansChar(i - 1) + "には1以上を入力して下さい。"
                                End If
                            End If
                            Select Case i
                                Case 1
                                    .idf = k
                                Case 2
                                    ' idf was stored on the first pass of this loop, so the
                                    ' comparison sees the value just parsed from field 1.
                                    If k >= .idf Then
                                        .idl = k
                                    Else
                                        Return numRow.ToString + "行目の静荷重条件のコピーデータをチェックして下さい。" + vbLf & _
                                               "最後の静荷重条件IDが最初の静荷重条件IDより小さい値が入力されています。"
                                    End If
                            End Select
                        Next
                        '表生成用配列の定義
                        Select Case str(0).trim.toupper
                            Case "CPLON", "CPLOB"
                                Dim ansChar2 As String() = {"繰り返し数", "静荷重条件IDの増分", "X座標値", "Y座標値", _
                                                            "Z座標値"}
                                ' (i - 3) Mod 5 gives the position inside the group, so field 3 is
                                ' the repeat count, field 4 the load ID increment and fields 5 to
                                ' 7 the X, Y and Z offsets; field 8 then starts the next group.
                                For i = 3 To kLen - 1
                                    'Baseデータ部
                                    Select Case (i - 3) Mod 5
                                        ' The repeat count must be at least 1 and the increment at
                                        ' least 0; the parsed value stays in k for the storing
                                        ' step below.
                                        Case 0, 1
                                            Dim res As Boolean
                                            res = Integer.TryParse(str(i), k)
                                            If res = False Then 'int型に変換できない時のエラー
                                                Return numRow.ToString + "行目の静荷重条件のコピーデータをチェックして下さい。" + vbLf & _
                                                       ansChar2((i - 3) Mod 5) + "には整数を入力して下さい。"
                                            ElseIf (i - 3) Mod 5 = 0 AndAlso k <= 0 Then
                                                Return numRow.ToString + "行目の静荷重条件のコピーデータをチェックして下さい。" + vbLf & _
                                                       ansChar2((i - 3) Mod 5) + "には1以上を入力して下さい。"
                                            ElseIf (i - 3) Mod 5 = 1 AndAlso k < 0 Then
                                                Return numRow.ToString + "行目の静荷重条件のコピーデータをチェックして下さい。" + vbLf & _
                                                       ansChar2((i - 3) Mod 5) + "には0以上を入力して下さい。"
                                            End If
                                        ' Coordinate offsets accept any real value and are left in
                                        ' j, while k keeps the last integer parsed.
                                        Case Else
                                            Dim res As Boolean
                                            res = Double.TryParse(str(i), j)
                                            If res = False Then 'double型に変換できない時のエラー
                                                Return numRow.ToString + "行目の静荷重条件のコピーデータをチェックして下さい。" + vbLf & _
                                                       ansChar2((i - 3) Mod 5) + "には実数を入力して下さい。"
                                            End If
                                    End Select
                                    '表生成用配列作成
                                    Select Case (i - 3) Mod 5
                                        ' Each array grows by one slot when its value arrives, so
                                        ' after the loop every array holds one entry per group;
                                        ' e.g. 13 fields give two groups and arrays of length 2.
                                        Case 0
                                            '繰り返し数


                                            '繰り返し数用配列に格納
                                            ReDim Preserve n(intCnt)
                                            n(intCnt) = k


                                        Case 1
                                            '静荷重条件IDの増分

                                            '増分用配列に格納
                                            ReDim Preserve i2(intCnt)
                                            i2(intCnt) = k

                                        Case 2
                                            'X座標値

                                            '座標X用配列に格納
                                            ReDim Preserve x(intCnt)
                                            x(intCnt) = j

                                        Case 3
                                            'Y座標値

                                            '座標Y用配列に格納
                                            ReDim Preserve y(intCnt)
                                            y(intCnt) = j

                                        Case 4
                                            'Z座標値

                                            '座標Z用配列に格納
                                            ReDim Preserve z(intCnt)
                                            z(intCnt) = j
                                            ' The group index moves on only after the Z offset,
                                            ' the last field of a five-value group.
                                            intCnt += 1

                                    End Select
                                Next
                                ' The keyword is kept on the record as a numeric type code; the
                                ' two five-value keywords map to 26 and 31.
                                Select Case str(0).trim.toupper
                                    Case "CPLOB"
                                        .iType = 26
                                    Case "CPLON"
                                        .iType = 31
                                End Select
                                ' The parallel arrays are attached to the record, and index g of
                                ' n, incL, x, y and z describes group g.
                                .n = n
                                .incL = i2
                                .incP = i3
                                .x = x
                                .y = y
                                .z = z
                        End Select

                    End With
                ' These three keywords use groups made of a repeat count, a load ID increment and
                ' one further ID increment.
                Case "CPLOP", "CPLOC", "CPLOS"
                    Dim n(), i2(), i3() As Integer '(重複確認用)
                    Dim ansChar As String()
                    Dim intCnt As Integer
                    ' The minimum of 6 is the three header fields plus one three-value group; the
                    ' modulo check accepts 6, 9, 12 and so on, while 8 fails because (8 - 3) Mod 3
                    ' = 2.
                    If kLen < 6 Then
                        Return numRow.ToString + "行目の静荷重条件のコピーデータをチェックして下さい。" + vbLf & _
                               "データ数は最低６つ入力して下さい。"
                    End If
                    If (kLen - 3) Mod 3 <> 0 Then
                        Return numRow.ToString + "行目の静荷重条件のコピーデータをチェックして下さい。" + vbLf & _
                               "データ数は３＋３×ｎ入力して下さい。"
                    End If

                    ' As in the five-value branch, the CopyLo slot is taken before the group
                    ' fields are parsed and is filled through the With block.
                    intCnt = 0
                    num.CopyLo += 1
                    With MdMain.CopyLo(num.CopyLo)
                        ' Same first and last ID rules as the other branch: integers of at least
                        ' 1, with the last not below the first.
                        For i = 1 To 2
                            If i >= 1 AndAlso i <= 2 Then
                                ansChar = {"最初の静荷重条件ID", "最後の静荷重条件ID"}
                                Dim res As Boolean
                                res = Integer.TryParse(str(i), k)
                                If res = False Then 'int型に変換できない時のエラー
                                    Return numRow.ToString + "行目の静荷重条件のコピーデータをチェックして下さい。" + vbLf & _
                                           ansChar(i - 1) + "には整数を入力して下さい。"
                                ElseIf k <= 0 Then
                                    Return numRow.ToString + "行目の静荷重条件のコピーデータをチェックして下さい。" + vbLf & _
                                           ansChar(i - 1) + "には1以上を入力して下さい。"
                                End If
                                Select Case i
                                    Case 1
                                        .idf = k
                                    Case 2
                                        If k >= .idf Then
                                            .idl = k
                                        Else
                                            Return numRow.ToString + "行目の静荷重条件のコピーデータをチェックして下さい。" + vbLf & _
                                                   "最後の静荷重条件IDが最初の静荷重条件IDより小さい値が入力されています。"
                                        End If
                                End Select
                            End If
                        Next
                        '表生成用配列の定義
                        Select Case str(0).trim.toupper
                            Case "CPLOP", "CPLOC", "CPLOS"
                                Dim ansChar2 As String() = {"繰り返し数", "静荷重条件IDの増分", "ポイント、ライン及びカーブ又はサーフェイスIDの増分"}
                                ' Every group field here is an integer; (i - 3) Mod 3 selects the
                                ' repeat count, which must be at least 1, or one of the two
                                ' increments, which must be at least 0.
                                For i = 3 To kLen - 1
                                    Dim res As Boolean
                                    res = Integer.TryParse(str(i), k)
                                    If res = False Then 'int型に変換できない時のエラー
                                        Return numRow.ToString + "行目の静荷重条件のコピーデータをチェックして下さい。" + vbLf & _
                                               ansChar2((i - 3) Mod 3) + "には整数を入力して下さい。"
                                    ElseIf (i - 3) Mod 3 = 0 Then
                                        If (i - 3) Mod 3 = 0 AndAlso k <= 0 Then
                                            Return numRow.ToString + "行目の静荷重条件のコピーデータをチェックして下さい。" + vbLf & _
                                                   ansChar2((i - 3) Mod 3) + "には1以上を入力して下さい。"
                                        End If
                                    Else
                                        If k < 0 Then
                                            Return numRow.ToString + "行目の静荷重条件のコピーデータをチェックして下さい。" + vbLf & _
                                                   ansChar2((i - 3) Mod 3) + "には0以上を入力して下さい。"
                                        End If
                                    End If
                                    '表生成用配列作成
                                    Select Case (i - 3) Mod 3
                                        ' Values go into n, i2 and i3 at index intCnt, which
                                        ' advances after the third value of each group.
                                        Case 0
                                            '繰り返し数


                                            '繰り返し数用配列に格納
                                            ReDim Preserve n(intCnt)
                                            n(intCnt) = k


                                        Case 1
                                            '静荷重条件IDの増分

                                            '増分用配列に格納
                                            ReDim Preserve i2(intCnt)
                                            i2(intCnt) = k

                                        Case 2
                                            'ポイントIDの増分

                                            '増分用配列に格納
                                            ReDim Preserve i3(intCnt)
                                            i3(intCnt) = k
                                            intCnt += 1

                                    End Select
                                Next
                                ' The three keywords map to type codes 32, 33 and 24, stored on
                                ' the record for the copy stage.
                                Select Case str(0).trim.toupper
                                    Case "CPLOP"
                                        .iType = 32
                                    Case "CPLOC"
                                        .iType = 33
                                    Case "CPLOS"
                                        .iType = 24
                                End Select
                                ' All three group arrays are attached: incL receives the load ID
                                ' increments and incP the second increments.
                                .n = n
                                .incL = i2
                                .incP = i3
                        End Select
                    End With
                ' Any other keyword, including an empty one from an all-blank line, is rejected
                ' before CopyLo is touched.
                Case Else
                    Return numRow.ToString + "行目の静荷重条件のコピーデータをチェックして下さい。" + vbLf & _
                            str(0) & "は使用できません。"
            End Select
            ' Reaching here means the record was stored.
            Return ""
        Catch ex As Exception
            Return "｢静解析｣静荷重条件コピーデータの読込み中に予期しないエラーが発生しました。" + numRow.ToString +
                   "行目をチェックして下さい。" + vbLf + ex.Message + vbLf + ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' モデルデータコピー
    ''' </summary>
    ''' <returns>エラーメッセージ</returns>
    Public Function ModelCopy() As String
        Dim ans As String

        ' Each stage runs only when its copy-record counter is positive, and the first non-empty
        ' message is returned at once, so every later stage is skipped after an error; the stages
        ' therefore run in this fixed order, with loads last.
        If num.CopyLn > 0 Then
            ans = ModelCopyLocalId() '座標系定義データ用ローカル変数Id作成
            If ans.Length > 0 Then Return ans
        End If
        If num.CopyWs > 0 Then
            ans = ModelCopyWorkSys() 'ワークプレーン用ローカル変数Id作成
            If ans.Length > 0 Then Return ans
        End If
        ' This stage and the previous one are both gated by num.CopyWs, so either both run or
        ' neither does.
        If num.CopyWs > 0 Then
            ans = ModelCopyWorkId() 'ワークプレーンデータコピー
            If ans.Length > 0 Then Return ans
        End If
        If num.CopyLy > 0 Then
            ans = ModelCopyLayerId() 'レイヤーデータコピー
            If ans.Length > 0 Then Return ans
        End If
        If num.CopyPo > 0 Then
            ans = ModelCopyPoint() 'ポイントデータコピー
            If ans.Length > 0 Then Return ans
        End If
        If num.CopyLi > 0 Then
            ans = ModelCopyCurve() 'カーブデータコピー
            If ans.Length > 0 Then Return ans
        End If
        If num.CopySu > 0 Then
            ans = ModelCopySurface() 'サーフェイス作成
            If ans.Length > 0 Then Return ans
        End If
        If num.CopyEsu > 0 Then
            ans = ModelCopyEditSurface() 'サーフェイス編集(カット)
            If ans.Length > 0 Then Return ans
        End If
        If num.CopySo > 0 Then
            ans = ModelCopySolid() 'ソリッド作成
            If ans.Length > 0 Then Return ans
        End If
        If num.CopyEso > 0 Then
            ans = ModelCopyEditSolid() 'ソリッド編集(カット)
            If ans.Length > 0 Then Return ans
        End If
        If num.CopySso > 0 Then
            ans = ModelCopySliceSolid() 'ソリッドスライス
            If ans.Length > 0 Then Return ans
        End If
        If num.CopyId > 0 Then
            ans = ModelCopyIdSet() 'ID設定データコピー
            If ans.Length > 0 Then Return ans
        End If
        If num.CopyCum > 0 Then
            ans = ModelCopyCurveMesh() 'カーブメッシュ
            If ans.Length > 0 Then Return ans
        End If
        If num.CopySua > 0 Then
            ans = ModelCopySurfaceMeshApproach() 'サーフェイスメッシュ中間点による作成
            If ans.Length > 0 Then Return ans
        End If
        If num.CopySum > 0 Then
            ans = ModelCopySurfaceMeshSize() 'サーフェイスメッシュ要素長による作成
            If ans.Length > 0 Then Return ans
        End If
        If num.CopySup > 0 Then
            ans = ModelCopySurfaceAutoMesh() 'サーフェイスメッシュ自動メッシュ
            If ans.Length > 0 Then Return ans
        End If
        If num.CopySom > 0 Then
            ans = ModelCopySolidMeshSize() 'ソリッドメッシュ要素長による作成
            If ans.Length > 0 Then Return ans
        End If
        If num.CopySop > 0 Then
            ans = ModelCopySolidAutoMesh() 'ソリッドメッシュ自動メッシュ
            If ans.Length > 0 Then Return ans
        End If
        If num.CopyMs > 0 Then
            ans = ModelCopyMass() 'マスデータコピー
            If ans.Length > 0 Then Return ans
        End If
        If num.CopyRe > 0 Then
            ans = ModelCopyRigid() 'リジッドデータコピー
            If ans.Length > 0 Then Return ans
        End If
        If num.CopyMp > 0 Then
            ans = ModelCopyCoupling() 'マスターポイントによるカップリングデータコピー
            If ans.Length > 0 Then Return ans
        End If
        If num.CopyBc > 0 Then
            ans = ModelCopyBoundary() '境界条件データコピー
            If ans.Length > 0 Then Return ans
        End If
        If num.CopyLo > 0 Then
            ans = ModelCopyLoad() '荷重条件データコピー
            If ans.Length > 0 Then Return ans
        End If

        ' An empty string tells the caller that every stage that ran succeeded.
        Return ""
    End Function

    ''' <summary>
    ''' ローカルID設定コピー
    ''' </summary>
    ''' <returns>エラーメッセージ</returns>
    Public Function ModelCopyLocalId() As String
        ' Failures inside the expansion are caught and returned as a message, which matches how
        ' ModelCopy checks results by string length.
        Try
#Region "データコピー"
            ' One pass per coordinate-system copy record; the record's idf and idl bound which
            ' existing entries act as sources.
            For i = 1 To num.CopyLn
                Dim incL() As Integer
                Dim incP() As Integer
                Dim x() As Double
                Dim y() As Double
                Dim z() As Double
                Dim c() As Double
                Dim iStart, iEnd As Integer '繰り返しコピー時のNo.Start,End
                Dim iIdx As Integer '繰り返しコピー時のインデックス
                Dim lnIdx As Integer
                With MdMain.CopyLn(i)
                    iStart = .idf
                    iEnd = .idl
                    ' The local incL holds the record's incP array, which supplies the point ID
                    ' offsets for types 2 to 4 below; the ID increment itself is read from
                    ' .incL(j).
                    incL = .incP
                    x = .x
                    y = .y
                    z = .z
                    c = .c

                    ' Each j is one group of the record, repeated .n(j) times.
                    For j = 0 To .n.Length - 1
                        ' From the second group on, the source range ends at the ID produced last,
                        ' so it spans the originals and the copies made so far; e.g. idf 1, idl 3,
                        ' increment 10 and two repeats make 11-13 and 21-23, then the next group
                        ' draws from IDs 1 to 23.
                        If j <> 0 Then
                            iEnd = iIdx
                        End If
                        ' ii is the repeat number, so the ii-th copy of a source is offset by
                        ' increment times ii, not by a running total.
                        For ii = 1 To .n(j)
#Region "繰り返し数回データコピー"

                            ' The bound num.LocalId is evaluated once when this loop starts, so
                            ' entries appended inside it are not scanned again in the same repeat;
                            ' they are seen in the next ii or j.
                            For k = 1 To num.LocalId
                                ' Sources are picked by ID range and then resolved through InIdx
                                ' to their array position.
                                If MdMain.Ln(k).id >= iStart And MdMain.Ln(k).id <= iEnd Then
                                    lnIdx = MdMain.InIdx(MdMain.Ln(k).id).Ln
                                    ' Only entries of the record's type are copied, and for the
                                    ' negative (cylindrical) types the axis must match as well.
                                    If (.iType = MdMain.Ln(lnIdx).iType And .iType > 0) Or _
                                        (.iType = MdMain.Ln(lnIdx).iType And .iType < 0 And .axis = MdMain.Ln(lnIdx).axis) Then

#Region "対象データ存在チェック"
                                        ' New ID = source ID + increment × repeat number; e.g.
                                        ' source 4, increment 10 and ii 3 give 34.
                                        iIdx = MdMain.Ln(k).id + (.incL(j) * ii)
                                        ' IDs are capped at 999, and this check comes before
                                        ' InIdx(iIdx) is read.
                                        If iIdx > 999 Then
                                            Return "節点入出力座標系データのIDは" + 999.ToString + "までになるように入力してください。" + vbLf + _
                                            "ID:" + MdMain.Ln(k).id.ToString + "、繰り返し回数n:" + .n(j).ToString + _
                                                   "と増分値incb:" + .incL(j).ToString + "をチェックして下さい。"
                                        End If
                                        ' A non-zero InIdx entry means the ID already belongs to
                                        ' an entry, so the whole copy stops instead of overwriting
                                        ' it.
                                        If MdMain.InIdx(iIdx).Ln <> 0 Then
                                            Return "節点入出力座標系データを繰り返しデータを使用して作成中にコピーID:" + MdMain.Ln(k).id.ToString + _
                                                                 "が既存ID:" + iIdx.ToString + "データと重複しました。" + vbLf + _
                                                                 "最初のID:" + .idf.ToString + "と最後のID:" + .idl.ToString + "の形状の繰り返しデータの増分値をチェックして下さい。"
                                        End If
#End Region

#Region "コピー実行"
                                        ' The copy is appended at the new count and registered in
                                        ' InIdx, so later duplicate checks see it.
                                        num.LocalId += 1
                                        With MdMain.Ln(num.LocalId)
                                            .id = iIdx
                                            MdMain.InIdx(iIdx).Ln = num.LocalId
                                            .defCsys = MdMain.Ln(lnIdx).defCsys
                                            .outCsys = MdMain.Ln(lnIdx).outCsys
                                            .iType = MdMain.Ln(lnIdx).iType


                                            ' Which geometry is shifted depends on the source
                                            ' type; the coordinate-system references above are
                                            ' copied unchanged.
                                            Select Case MdMain.Ln(lnIdx).iType
                                                Case -3, -2, -1
                                                    'シリンドリカル（円柱、円すい、円すい台）
                                                    .axis = MdMain.Ln(lnIdx).axis
                                                    ' The single coordinate value moves by c(j) per
                                                    ' repeat, e.g. 2.0 + 0.5 × 3 = 3.5.
                                                    .coord = MdMain.Ln(lnIdx).coord + (c(j) * ii)
                                                Case 1
                                                    'ローカル
                                                    Dim x1(MdMain.Ln(lnIdx).x.Length - 1) As Double
                                                    Dim y1(MdMain.Ln(lnIdx).x.Length - 1) As Double
                                                    Dim z1(MdMain.Ln(lnIdx).x.Length - 1) As Double
                                                    For ij = 0 To MdMain.Ln(lnIdx).x.Length - 1
                                                        x1(ij) = MdMain.Ln(lnIdx).x(ij) + (x(j) * ii)
                                                        y1(ij) = MdMain.Ln(lnIdx).y(ij) + (y(j) * ii)
                                                        z1(ij) = MdMain.Ln(lnIdx).z(ij) + (z(j) * ii)
                                                    Next
                                                    .x = x1
                                                    .y = y1
                                                    .z = z1
                                                Case 2, 3, 4
                                                    'ワークプレーン
                                                    '２Ｄローテート、ワークプレーンに沿った回転移動、
                                                    '３点回転移動によるワークプレーン
                                                    'その他(円弧で作成)
                                                    Dim p1(MdMain.Ln(lnIdx).p.Length - 1) As Integer
                                                    For ij = 0 To MdMain.Ln(lnIdx).p.Length - 1
                                                        ' Each referenced point ID keeps its sign while its
                                                        ' magnitude grows by the offset times ii; e.g. -5
                                                        ' with offset 10 and ii 2 gives -1 × (5 + 20) = -25.
                                                        p1(ij) = MdMain.Ln(lnIdx).p(ij) / Math.Abs(MdMain.Ln(lnIdx).p(ij)) * (Math.Abs(MdMain.Ln(lnIdx).p(ij)) + (incL(j) * ii))
                                                    Next
                                                    .p = p1
                                            End Select
                                        End With
#End Region

                                    End If
                                End If
                            Next
#End Region
                        Next
                    Next
                End With
            Next
#End Region

            ' Empty string: every record was expanded.
            Return ""
        Catch ex As Exception
            Return "｢座標系設定｣データのコピー中に予期しないエラーが発生しました。" + vbLf + ex.Message + vbLf + ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' ワークプレーンデータコピー
    ''' </summary>
    ''' <returns>エラーメッセージ</returns>
    Public Function ModelCopyWorkSys() As String
        ' As in the coordinate-system copy, any exception is turned into a returned message.
        Try
#Region "データコピー"
            ' Work planes use the same range, repeat and duplicate-ID scheme as the coordinate
            ' systems above, but the ID step comes from the record's incW.
            For i = 1 To num.CopyWs
                Dim incL() As Integer
                Dim incP() As Integer
                Dim x() As Double
                Dim y() As Double
                Dim z() As Double
                Dim c() As Double
                Dim iStart, iEnd As Integer '繰り返しコピー時のNo.Start,End
                Dim iIdx As Integer '繰り返しコピー時のインデックス
                Dim wsIdx As Integer
                With MdMain.CopyWs(i)
                    iStart = .idf
                    iEnd = .idl
                    incL = .incP
                    x = .x
                    y = .y
                    z = .z
                    c = .c

                    For j = 0 To .n.Length - 1
                        ' From the second group on, the range end moves to the ID produced last,
                        ' so copies made so far become sources too.
                        If j <> 0 Then
                            iEnd = iIdx
                        End If
                        For ii = 1 To .n(j)
#Region "繰り返し数回データコピー"

                            ' The bound num.WorkSys is evaluated once per loop, so planes appended
                            ' during this repeat are not re-scanned until the next ii or j.
                            For k = 1 To num.WorkSys
                                If MdMain.Ws(k).id >= iStart And MdMain.Ws(k).id <= iEnd Then
                                    wsIdx = MdMain.InIdx(MdMain.Ws(k).id).Ws
                                    ' Here types of zero or below require the axis to match as
                                    ' well as the type.
                                    If (.iType = MdMain.Ws(wsIdx).iType And .iType > 0) Or _
                                        (.iType = MdMain.Ws(wsIdx).iType And .iType <= 0 And .axis = MdMain.Ws(wsIdx).axis) Then

#Region "対象データ存在チェック"
                                        ' New ID = source ID + incW(j) × ii, and it is capped at
                                        ' 999 before InIdx is indexed.
                                        iIdx = MdMain.Ws(k).id + (.incW(j) * ii)
                                        If iIdx > 999 Then
                                            Return "ワークプレーンデータのIDは" + 999.ToString + "までになるように入力してください。" + vbLf + _
                                            "ID:" + MdMain.Ws(k).id.ToString + "、繰り返し回数n:" + .n(j).ToString + _
                                                   "と増分値incb:" + .incW(j).ToString + "をチェックして下さい。"
                                        End If
                                        ' An ID already registered in InIdx stops the copy with a
                                        ' message naming the source and the clashing ID.
                                        If MdMain.InIdx(iIdx).Ws <> 0 Then
                                            Return "ワークプレーンデータを繰り返しデータを使用して作成中にコピーID:" + MdMain.Ws(k).id.ToString + _
                                                                 "が既存ID:" + iIdx.ToString + "データと重複しました。" + vbLf + _
                                                                 "最初のID:" + .idf.ToString + "と最後のID:" + .idl.ToString + "の形状の繰り返しデータの増分値をチェックして下さい。"
                                        End If
#End Region

#Region "コピー実行"
                                        ' The copy is appended at the new count and registered in
                                        ' InIdx for later duplicate checks.
                                        num.WorkSys += 1
                                        With MdMain.Ws(num.WorkSys)
                                            Dim wsX(2) As Double
                                            Dim wsY(2) As Double
                                            Dim wsZ(2) As Double
                                            .id = iIdx
                                            MdMain.InIdx(iIdx).Ws = num.WorkSys
                                            .iType = MdMain.Ws(wsIdx).iType

                                            ' For every type except 2, the three source points are
                                            ' copied first, so the cases below only overwrite what
                                            ' moves; for type 2 the point arrays stay at zero and
                                            ' are not assigned to the copy.
                                            If .iType <> 2 Then
                                                For m As Integer = 0 To 2
                                                    wsX(m) = MdMain.Ws(wsIdx).x(m)
                                                    wsY(m) = MdMain.Ws(wsIdx).y(m)
                                                    wsZ(m) = MdMain.Ws(wsIdx).z(m)
                                                Next
                                            End If

                                            Select Case MdMain.Ws(wsIdx).iType
                                                Case -3, -2, -1
                                                    '指定軸
                                                    .axis = MdMain.Ws(wsIdx).axis
                                                    ' For the axis types only point 0 moves, along X, Y
                                                    ' or Z for -1, -2 or -3, by c(j) × ii; e.g. type -2
                                                    ' with y 5.0, c 2.5 and ii 3 gives 12.5, while
                                                    ' points 1 and 2 keep their copied values.
                                                    Select Case MdMain.Ws(wsIdx).iType
                                                        Case -1
                                                            'x軸
                                                            wsX(0) = MdMain.Ws(wsIdx).x(0) + (c(j) * ii)
                                                            wsY(0) = MdMain.Ws(wsIdx).y(0)
                                                            wsZ(0) = MdMain.Ws(wsIdx).z(0)
                                                        Case -2
                                                            'y軸
                                                            wsX(0) = MdMain.Ws(wsIdx).x(0)
                                                            wsY(0) = MdMain.Ws(wsIdx).y(0) + (c(j) * ii)
                                                            wsZ(0) = MdMain.Ws(wsIdx).z(0)
                                                        Case -3
                                                            'z軸
                                                            wsX(0) = MdMain.Ws(wsIdx).x(0)
                                                            wsY(0) = MdMain.Ws(wsIdx).y(0)
                                                            wsZ(0) = MdMain.Ws(wsIdx).z(0) + (c(j) * ii)
                                                    End Select
                                                    .x = wsX
                                                    .y = wsY
                                                    .z = wsZ
                                                Case 1
                                                    '原点と座標軸方向
                                                    For ij = 0 To 2
                                                        ' All three points shift by the same (x, y, z)
                                                        ' offset times ii, so the plane is translated
                                                        ' without changing its shape.
                                                        wsX(ij) = MdMain.Ws(wsIdx).x(ij) + (x(j) * ii)
                                                        wsY(ij) = MdMain.Ws(wsIdx).y(ij) + (y(j) * ii)
                                                        wsZ(ij) = MdMain.Ws(wsIdx).z(ij) + (z(j) * ii)
                                                    Next
                                                    .x = wsX
                                                    .y = wsY
                                                    .z = wsZ
                                                Case 2
                                                    'プリファランス平面
                                                    Dim p1(2) As Integer
                                                    For ij = 0 To MdMain.Ws(wsIdx).p.Length - 1
                                                        p1(ij) = MdMain.Ws(wsIdx).p(ij) + (incL(j) * ii)
                                                    Next
                                                    .p = p1
                                            End Select
                                        End With
#End Region

                                    End If
                                End If
                            Next
#End Region
                        Next
                    Next
                End With
            Next
#End Region

            ' Empty string: every work-plane record was expanded.
            Return ""
        Catch ex As Exception
            Return "｢ワークプレーン｣データのコピー中に予期しないエラーが発生しました。" + vbLf + ex.Message + vbLf + ex.StackTrace
        End Try
    End Function
End Module
