' Reads one input row of surface auto-mesh settings into the next slot of the shared Sup array. It
' returns an empty string on success, or a Japanese error message naming the row on failure.
' Column 1 holds the ID, which is registered in InIdx so repeated IDs are caught, and column 0
' holds the type code. Columns 2 to 28 hold the ID range and the meshing parameters, and each is
' checked against its own range. A blank parameter is taken from the previously accepted row; for
' the first row after a reset it keeps whatever the slot already holds. Callers pass FlagCrear as
' True before the first row of a new input so that defaults and inheritance start fresh.
Option Strict Off
Option Explicit On
Imports System.Xml.XPath
Imports System.Security.Cryptography
Imports BELVOZA.MdMain
Imports femap
Imports System.Math
Imports FarPoint.Win.Spread.Model
Imports GrapeCity.Spreadsheet.Data

Partial Module MdInput
    '-------------------------------------------------------------------------------
    'サーフェイスオートメッシュ
    '-------------------------------------------------------------------------------
    Public Function GetFileSurfaceAutoMesh(ByVal numRow As Object, ByVal str As Object, ByRef FlagCrear As Object) As String
        ' Holds the Sup index of the last accepted row and keeps its value between calls, so the
        ' next row can inherit blank fields from it. A value of zero means no row has been
        ' accepted since the last reset. It only moves forward after a row passes every check.
        Static dl As Integer


        Try
            Dim r As Integer
            ' These are the field labels used in error messages. Label S(k) belongs to input
            ' column k + 2, so S(0) names column 2 and S(26) names column 28.
            Dim S(26) As String
            S(0) = "最初のID"
            S(1) = "最後のID"
            S(2) = "IDの増分"
            S(3) = "要素タイプ"
            S(4) = "メッシャー"
            S(5) = "中間ノードのジオメトリ上に移動"
            S(6) = "中間ノードのねじれ角"
            S(7) = "中間ノードのエッジノード接続許容値"
            S(8) = "スムージング"
            S(9) = "スムージングの最大繰り返し数"
            S(10) = "スムージングの許容値誤差"
            S(11) = "オフセットの位置"
            S(12) = "オフセット距離"
            S(13) = "マップドメッシュオプションのオプション"
            S(14) = "マップドメッシュオプションの最大角度ズレ"
            S(15) = "マップドメッシュオプションの最小コーナー角"
            S(16) = "マップドメッシュオプションの対辺メッシュサイズ"
            S(17) = "マップドメッシュオプションのマップ再分割"
            S(18) = "マップドメッシュオプションの四角形マップスプリット"
            S(19) = "マップドメッシュオプションのメッシュパターン切替-交互"
            S(20) = "マップドメッシュオプションのメッシュパターン切替-直行"
            S(21) = "その他のメッシングオプションのメッシュクリーンアップ"
            S(22) = "その他のメッシングオプションのメッシュ層"
            S(23) = "その他のメッシングオプションの角度ズレ"
            S(24) = "その他のメッシングオプションの最小分割数"
            S(25) = "その他のメッシングオプションのアスペクト比"
            S(26) = "その他のメッシングオプションの最低ノード数"
            ' FlagCrear is passed ByRef and set back to False here, so the reset and defaults
            ' happen once per input and later rows go straight to parsing.
            If FlagCrear Then
                dl = 0
                FlagCrear = False

                ' Defaults are written into Sup(1), which is the slot claimed next when the record
                ' count is zero. Because dl is 0, nothing is copied over these values, so blank
                ' columns of that first row keep them.
                With Sup(1)
                    .ElemShape = 4
                    .Mesher = 0
                    .MidsideGeom = 0
                    .MidsideAngle = 10
                    .ConnectEdgeNodeTol = 0.00000001
                    .SmoothLaplacian = 0
                    .SmoothIter = 20
                    .SmoothTolerance = 0.001
                    .OffsetFrom = 0
                    .Offset = 0
                    .MapPedLevel = 1
                    .MapAngleDeviation = 30
                    .MapMinCornerAngle = 30
                    .MapEqualOnly = 0
                    .MapSubdivisions = 0
                    .MapSplitQuads = 0
                    .MapAltTri = 1
                    .MapRightBias = 0
                    .PostMeshCleanup = 0
                    .QuadMeshLayers = 0
                    .QuadCutAngle = 60
                    .MinBetween = 1
                    .MaxAspect = 2
                    .QuickCutNodes = 300
                End With
            End If

            ' Pads the string array with empty strings up to index 28 so that every column from 2
            ' to 28 can be read below. A row with 10 cells (indices 0 to 9) is grown one element
            ' at a time for r = 10 to 28. A row that already has 29 or more cells is left
            ' unchanged.
            For r = str.Length To 28
                ReDim Preserve str(r)
                str(r) = ""
            Next

            Dim iNum As Integer
            ' Column 1 must be an integer ID. A non-integer value goes to the Else branch, and no
            ' slot is claimed.
            If Integer.TryParse(str(1), iNum) Then
                ' The checks run in this order: record count already at 99999, ID above 99999, ID
                ' zero or negative, then an ID already mapped in InIdx. The first failure returns
                ' its message. Because the count check comes first, once 99999 records exist even
                ' a new valid ID is rejected.
                If num.SurfAutoMesh = 99999 Then
                    GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータをチェックして下さい。" + Chr(10) + "オートメッシュ数が制限" & 99999 & "を超えています。"
                    Exit Function
                ElseIf 99999 < iNum Then
                    GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータのIDをチェックして下さい。" + Chr(10) + "idが制限" & 99999 & "を超えています。"
                    Exit Function
                ElseIf iNum <= 0 Then
                    GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータのIDをチェックして下さい。" + Chr(10) + "idには1以上を入力して下さい。"
                    Exit Function
                ElseIf 0 <> InIdx(iNum).Sup Then
                    GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータのIDをチェックして下さい。" + Chr(10) + "idが重複しています。"
                    Exit Function
                End If
                ' Advancing the record count claims a new slot, and all later field writes for
                ' this row go to Sup at that count.
                num.SurfAutoMesh += 1
                With Sup(num.SurfAutoMesh)
                    .Type = str(0).toUpper.Trim
                    ' The type code is upper-cased and trimmed, and the text after its first three
                    ' characters must be exactly "AU"; only that case sets iType to 0. A code
                    ' shorter than three characters makes Substring throw, which lands in the
                    ' Catch block. A code of exactly three characters leaves an empty remainder
                    ' and is rejected here.
                    Dim CK As String = .Type.Substring(3, .Type.Length - 3)
                    If CK = "AU" Then
                        .iType = 0
                    Else
                        GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータをチェックして下さい。" + Chr(10) + "最初の文字の" & str(0) & "は使用出ません。"
                        Exit Function
                    End If

                    .id = iNum
                    ' This mapping from ID to slot is what the duplicate check above reads for
                    ' later rows. It is written only after the type code is accepted.
                    InIdx(iNum).Sup = num.SurfAutoMesh
                End With
            Else
                GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータのIDをチェックして下さい。" + Chr(10) + "" + Chr(10) + "idには整数を入力して下さい。"
                Exit Function
            End If

            With Sup(num.SurfAutoMesh)

                ' S.Length is 27, so r runs over columns 2 to 28, and S(r - 2) is the label for
                ' column r.
                For r = 2 To S.Length + 1

                    ' A non-blank cell is parsed and validated; a blank cell goes to the
                    ' inheritance branch under the Else below.
                    If str(r).Trim.Length <> 0 Then
                        ' These eight columns hold real numbers (angles, tolerances, offset
                        ' distance and aspect ratio). Every other column is parsed as an integer.
                        If r = 8 Or r = 9 Or r = 12 Or r = 14 Or
                           r = 16 Or r = 17 Or r = 25 Or r = 27 Then

                            Dim A As Double

                            If Double.TryParse(str(r), A) = False Then
                                GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータの" + S(r - 2) + "をチェックして下さい。" + S(r - 2) + "には実数を入力して下さい。"
                                Exit Function
                            Else
                                ' Inclusive range checks per real column: 8 in 0 to 90, 12 and 25
                                ' strictly positive, 9 and 14 non-negative, 16 in 0 to 360, 17 in
                                ' 0 to 180, and 27 in 1 to 100. For example, 90 passes for column
                                ' 8 while 90.5 fails.
                                If r = 8 Then
                                    If A < 0 Or 90 < A Then
                                        GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータの" + S(r - 2) + "をチェックして下さい。" + S(r - 2) + "には0～90を入力して下さい。"
                                        Exit Function
                                    End If
                                ElseIf r = 12 Or r = 25 Then
                                    If A <= 0 Then
                                        GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータの" + S(r - 2) + "をチェックして下さい。" + S(r - 2) + "には0より大きい数値を入力して下さい。"
                                        Exit Function
                                    End If
                                ElseIf r = 9 Or r = 14 Then
                                    If A < 0 Then
                                        GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータの" + S(r - 2) + "をチェックして下さい。" + S(r - 2) + "には0以上の数値を入力して下さい。"
                                        Exit Function
                                    End If
                                ElseIf r = 16 Then
                                    If A < 0 Or 360 < A Then
                                        GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータの" + S(r - 2) + "をチェックして下さい。" + S(r - 2) + "には0～360の数値を入力して下さい。"
                                        Exit Function
                                    End If
                                ElseIf r = 17 Then
                                    If A < 0 Or 180 < A Then
                                        GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータの" + S(r - 2) + "をチェックして下さい。" + S(r - 2) + "には0～180の数値を入力して下さい。"
                                        Exit Function
                                    End If
                                ElseIf r = 27 Then
                                    If A < 1 Or 100 < A Then
                                        GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータの" + S(r - 2) + "をチェックして下さい。" + S(r - 2) + "には1～100の数値を入力して下さい。"
                                        Exit Function
                                    End If
                                End If
                                Select r
                                    ' A value is stored only after its range check passes. Fields
                                    ' stored from earlier columns of the same row stay written if
                                    ' a later column fails.
                                    Case 8
                                        .MidsideAngle = A
                                    Case 9
                                        .ConnectEdgeNodeTol = A
                                    Case 12
                                        .SmoothTolerance = A
                                    Case 14
                                        .Offset = A
                                    Case 16
                                        .MapAngleDeviation = A
                                    Case 17
                                        .MapMinCornerAngle = A
                                    Case 25
                                        .QuadCutAngle = A
                                    Case 27
                                        .MaxAspect = A
                                End Select
                            End If

                        Else

                            ' Integer.TryParse rejects decimals such as "2.5" as well as text, so
                            ' an integer column given a fractional number reports the integer
                            ' message.
                            If Integer.TryParse(str(r), iNum) = False Then
                                GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータの" + S(r - 2) + "をチェックして下さい。" + S(r - 2) + "には整数を入力して下さい。"
                                Exit Function
                            Else
                                Select r
                                    ' Integer range checks per column: 2 at least 0; 3 and 4 at
                                    ' least 1; 5 in 3 to 6; 6 in 0 to 3; the flag columns 7, 10,
                                    ' 15 and 18 to 23 only 0 or 1; 11 in 0 to 1000; 13 in 0 to 2;
                                    ' 24 in 0 to 3; 26 at least 1; and 28 in 1 to 999999999.
                                    Case 2
                                        If iNum < 0 Then
                                            GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータの" + S(r - 2) + "をチェックして下さい。" + S(r - 2) + "には0以上を入力して下さい。"
                                            Exit Function
                                        End If
                                    Case 3, 4
                                        If iNum < 1 Then
                                            GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータの" + S(r - 2) + "をチェックして下さい。" + S(r - 2) + "には1以上を入力して下さい。"
                                            Exit Function
                                        End If
                                    Case 5
                                        If iNum < 3 Or 6 < iNum Then
                                            GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータの" + S(r - 2) + "をチェックして下さい。" + S(r - 2) + "には3～6を入力して下さい。"
                                            Exit Function
                                        End If
                                    Case 6
                                        If iNum < 0 Or 3 < iNum Then
                                            GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータの" + S(r - 2) + "をチェックして下さい。" + S(r - 2) + "には0～3を入力して下さい。"
                                            Exit Function
                                        End If
                                    Case 7, 15, 18 To 23
                                        If iNum < 0 Or 1 < iNum Then
                                            GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータの" + S(r - 2) + "をチェックして下さい。" + S(r - 2) + "には0または1を入力して下さい。"
                                            Exit Function
                                        End If
                                    Case 10
                                        If iNum < 0 Or 1 < iNum Then
                                            GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータの" + S(r - 2) + "をチェックして下さい。" + S(r - 2) + "には0または1を入力して下さい。"
                                            Exit Function
                                        End If
                                    Case 11
                                        If iNum < 0 Or 1000 < iNum Then
                                            GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータの" + S(r - 2) + "をチェックして下さい。" + S(r - 2) + "には0～1000を入力して下さい。"
                                            Exit Function
                                        End If
                                    Case 13
                                        If iNum < 0 Or 2 < iNum Then
                                            GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータの" + S(r - 2) + "をチェックして下さい。" + S(r - 2) + "には0～2を入力して下さい。"
                                            Exit Function
                                        End If
                                    Case 24
                                        If iNum < 0 Or 3 < iNum Then
                                            GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータの" + S(r - 2) + "をチェックして下さい。" + S(r - 2) + "には0～3を入力して下さい。"
                                            Exit Function
                                        End If
                                    Case 26
                                        If iNum < 1 Then
                                            GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータの" + S(r - 2) + "をチェックして下さい。" + S(r - 2) + "には1以上を入力して下さい。"
                                            Exit Function
                                        End If
                                    Case 28
                                        If iNum < 1 Or 999999999 < iNum Then
                                            GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータの" + S(r - 2) + "をチェックして下さい。" + S(r - 2) + "には1～999999999を入力して下さい。"
                                            Exit Function
                                        End If
                                End Select
                                Select r
                                    ' Columns 3 and 4 are written only when idf is non-zero.
                                    ' Because the loop visits column 2 first, idf already holds
                                    ' this row's first ID, so a first ID of 0 leaves the last ID
                                    ' and increment as they were in the slot. For example, columns
                                    ' 2 to 4 of "0, 50, 2" store idf = 0 and ignore 50 and 2.
                                    Case 2
                                        .idf = iNum
                                    Case 3
                                        If .idf <> 0 Then .idl = iNum
                                    Case 4
                                        If .idf <> 0 Then .inc = iNum
                                    Case 5
                                        .ElemShape = iNum
                                    Case 6
                                        .Mesher = iNum
                                    Case 7
                                        .MidsideGeom = iNum
                                    Case 10
                                        .SmoothLaplacian = iNum
                                    Case 11
                                        .SmoothIter = iNum
                                    Case 13
                                        .OffsetFrom = iNum
                                    Case 15
                                        .MapPedLevel = iNum
                                    Case 18
                                        .MapEqualOnly = iNum
                                    Case 19
                                        .MapSubdivisions = iNum
                                    Case 20
                                        .MapSplitQuads = iNum
                                    Case 21
                                        .MapAltTri = iNum
                                    Case 22
                                        .MapRightBias = iNum
                                    Case 23
                                        .PostMeshCleanup = iNum
                                    Case 24
                                        .QuadMeshLayers = iNum
                                    Case 26
                                        .MinBetween = iNum
                                    Case 28
                                        .QuickCutNodes = iNum
                                End Select
                            End If
                        End If
                    Else
                        ' With no previous row (dl = 0), the first ID is required. The last ID and
                        ' increment are required only when the first ID is non-zero. Other blank
                        ' columns keep what the slot already holds.
                        If dl = 0 Then
                            If r = 2 Then
                                GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータの" + S(r - 2) + "をチェックして下さい。" + S(r - 2) + "は必ず入力して下さい。"
                                Exit Function
                            ElseIf 3 <= r AndAlso r <= 4 Then
                                If .idf <> 0 Then
                                    GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュデータの" + S(r - 2) + "をチェックして下さい。" + S(r - 2) + "は必ず入力して下さい。"
                                    Exit Function
                                End If
                            End If
                        End If
                        ' Comparing an Integer with Nothing compares it with 0, so this branch is
                        ' the opposite of the one above and runs whenever a previous row exists.
                        ' Column 2 is still required here, so between the two branches a blank
                        ' first ID is always rejected.
                        If dl <> Nothing Then
                            Select Case r
                                Case 2
                                    GetFileSurfaceAutoMesh = numRow.ToString + "行目のサーフェイスオートメッシュサイズデータの最初のIDをチェックして下さい。最初のIDは必ず入力して下さい。"
                                    Exit Function
                                Case 3
                                    ' Each other blank column copies the matching field from the
                                    ' last accepted row, Sup(dl). The last ID and increment are
                                    ' copied only when this row's first ID is non-zero. For
                                    ' example, if the previous row set column 27 to 5 and this row
                                    ' leaves it blank, MaxAspect becomes 5.
                                    If .idf <> 0 Then .idl = Sup(dl).idl
                                Case 4
                                    If .idf <> 0 Then .inc = Sup(dl).inc
                                Case 5
                                    .ElemShape = Sup(dl).ElemShape
                                Case 6
                                    .Mesher = Sup(dl).Mesher
                                Case 7
                                    .MidsideGeom = Sup(dl).MidsideGeom
                                Case 8
                                    .MidsideAngle = Sup(dl).MidsideAngle
                                Case 9
                                    .ConnectEdgeNodeTol = Sup(dl).ConnectEdgeNodeTol
                                Case 10
                                    .SmoothLaplacian = Sup(dl).SmoothLaplacian
                                Case 11
                                    .SmoothIter = Sup(dl).SmoothIter
                                Case 12
                                    .SmoothTolerance = Sup(dl).SmoothTolerance
                                Case 13
                                    .OffsetFrom = Sup(dl).OffsetFrom
                                Case 14
                                    .Offset = Sup(dl).Offset
                                Case 15
                                    .MapPedLevel = Sup(dl).MapPedLevel
                                Case 16
                                    .MapAngleDeviation = Sup(dl).MapAngleDeviation
                                Case 17
                                    .MapMinCornerAngle = Sup(dl).MapMinCornerAngle
                                Case 18
                                    .MapEqualOnly = Sup(dl).MapEqualOnly
                                Case 19
                                    .MapSubdivisions = Sup(dl).MapSubdivisions
                                Case 20
                                    .MapSplitQuads = Sup(dl).MapSplitQuads
                                Case 21
                                    .MapAltTri = Sup(dl).MapAltTri
                                Case 22
                                    .MapRightBias = Sup(dl).MapRightBias
                                Case 23
                                    .PostMeshCleanup = Sup(dl).PostMeshCleanup
                                Case 24
                                    .QuadMeshLayers = Sup(dl).QuadMeshLayers
                                Case 25
                                    .QuadCutAngle = Sup(dl).QuadCutAngle
                                Case 26
                                    .MinBetween = Sup(dl).MinBetween
                                Case 27
                                    .MaxAspect = Sup(dl).MaxAspect
                                Case 28
                                    .QuickCutNodes = Sup(dl).QuickCutNodes
                            End Select
                        End If

                    End If


                Next
            End With
            ' This is reached only when every column passed, so the next call inherits from this
            ' row. Any early return leaves dl pointing at the older accepted row.
            dl = num.SurfAutoMesh
            Return ""

        Catch ex As Exception
            ' Any exception during parsing, such as a type code shorter than three characters, is
            ' returned as a message with the exception text and stack trace instead of propagating
            ' to the caller.
            Return "｢サーフェイスオートメッシュ｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & Chr(10) &
                   ex.Message & Chr(10) & ex.StackTrace
        End Try

    End Function


End Module
