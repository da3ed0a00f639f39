' Checks one row of surface-mesh input and stores it: GetFileSurfaceMeshApproach fills the next
' Sua slot and GetFileSurfaceMeshSize fills the next Sum slot, each also counting the record in
' num and recording the slot for its id in InIdx. Each function returns an empty string on
' success, or a Japanese message naming the row and the problem. Both keep a Static idp holding
' the slot of the last row that loaded fully, so a blank cell can copy the value from that row.
' Passing FlagCrear as True clears idp, and the function writes False back to the caller's
' variable.
Option Explicit On
Imports sys = System
Imports ior = System.IO
Imports fem = femap
Imports con = System.Console
Imports col = System.Collections
Imports genr = System.Collections.Generic
Imports CAE = CAEParts
Imports FSpd = FarPoint.Win.Spread
Imports SprJ = FarPoint.Win.SpreadJ
Partial Module MdInput
    ''' <summary>
    ''' Both members have the value 0, so iType holds the same number for either kind; approach and
    ''' size records differ only by being stored in Sua or Sum.
    ''' </summary>
    Enum CapType
        AP = 0
        SI = 0
    End Enum
#Region "サーフェイスメッシュアプローチ"
    ''' <summary>
    ''' Columns are str(0) the type text, str(1) the id, then str(2) to str(9) for the fields in
    ''' sName. Column i matches sName(i - LengY).
    ''' </summary>
    Public Function GetFileSurfaceMeshApproach(numRow As Object,
                                               str As Object,
                                               ByRef FlagCrear As Object) As String
        ' LengY is the offset from a column index to its sName index, and LengZ is the last column
        ' read.
        Const LengY As Integer = 2
        Const LengZ As Integer = 9
        Try
            Dim sName() As String = {"最初のID", "最後のID", "IDの増分", "メッシュ育成タイプ",
                                     "P1", "P2", "P3", "P4"}

            Dim id As Integer
            Dim p(3) As Integer
            ' Static, so it keeps its value between calls. It holds the Sua slot of the previous
            ' accepted row, and blank cells inherit from that slot.
            Static idp As Integer
            '******************************* 1.11-a 行末まで
            If CBool(FlagCrear) Then idp = 0 : FlagCrear = False
            '******************************* 1.11-e 行末まで
            For i As Integer = str.Length To sName.Length + 1
                ' Each pass adds one empty cell, so indices up to 9 exist. For example, a 5-cell
                ' row (0-4) gets empty cells 5-9. A row of 10 or more cells is left unchanged.
                ReDim Preserve str(i)
                str(i) = ""
            Next
            '****id 
            If Integer.TryParse(str(1), id) Then
                ' The count limit is tested before the id itself, so once 99999 records are
                ' stored, every later row fails here whatever its id.
                If 99999 = num.SurfMeshAppr Then
                    Return numRow.ToString & "行目のサーフェイスメッシュアプローチデータをチェックして下さい。" & vbLf &
                        "メッシュアプローチ数が制限" & CStr(99999) & "を超えています。"

                ElseIf 99999 < id Then
                    Return numRow.ToString & "行目のサーフェイスメッシュアプローチデータのIDをチェックして下さい。" & vbLf &
                        "idが制限" & CStr(99999) & "を超えています。"
                ElseIf id <= 0 Then
                    Return numRow.ToString & "行目のサーフェイスメッシュアプローチデータのIDをチェックして下さい。" & vbLf &
                        "idには1以上を入力して下さい。"
                ElseIf InIdx(id).Sua Then
                    Return numRow.ToString & "行目のサーフェイスメッシュアプローチデータのIDをチェックして下さい。" & vbLf &
                        "idが重複しています。"
                Else
                    ' The counter moves to the new slot before the type text is checked, so the
                    ' checks below write into that slot.
                    num.SurfMeshAppr += 1
                    With Sua(num.SurfMeshAppr)
                        .Type = str(0).toUpper.Trim
                        ' Takes everything after the first three characters of the type text, so
                        ' only a five-character type ending in "AP" is accepted. Text shorter than
                        ' three characters makes Substring throw, and the Catch block reports it.
                        Dim t = .Type.Substring(3, .Type.Length - 3)
                        Select Case t
                            Case "AP" : .iType = CapType.AP
                            Case Else
                                Return numRow.ToString & "行目のサーフェイスメッシュアプローチデータをチェックして下さい。" & vbLf &
                                    "最初の文字の" & str(0) & "は使用出ません。"
                        End Select
                        .id = id
                        ' Reverse index from the id back to the Sua slot. The duplicate check
                        ' above relies on it.
                        InIdx(id).Sua = num.SurfMeshAppr
                    End With
                End If
            Else
                Return numRow.ToString & "行目のサーフェイスメッシュアプローチデータのIDをチェックして下さい。" & vbLf &
                        vbLf &
                    "idには整数を入力して下さい。"
            End If

            ' Reads columns 2 to 9 in order. Approach (column 5) is set before P1 to P4 (columns
            ' 6-9) are examined, and the blank-cell rules below depend on that order.
            With Sua(num.SurfMeshAppr)
                For i As Integer = 2 To LengZ
                    ' CInt(False) is 0, so this branch handles cells with any non-space text.
                    If str(i).Trim.Length <> CInt(False) Then
                        If Integer.TryParse(str(i), id) Then
                            Select Case i
                                Case 2
                                    If id < 0 Then Return numRow.ToString & "行目のサーフェイスメッシュアプローチデータの" & _
                                            sName(i - LengY) & "をチェックして下さい。" & sName(i - LengY) &
                                            "には0以上を入力して下さい。"
                                Case 3, 4
                                    If id < 1 Then Return numRow.ToString & "行目のサーフェイスメッシュアプローチデータの" & _
                                            sName(i - LengY) & "をチェックして下さい。" & sName(i - LengY) &
                                            "には1以上を入力して下さい。"
                                ' The approach type must be within 0 to 6. Values 3 to 6 decide
                                ' below how many of P1 to P4 are required.
                                Case 5
                                    If id < 0 Or id > 6 Then Return numRow.ToString & "行目のサーフェイスメッシュアプローチデータの" & _
                                            sName(i - LengY) & "をチェックして下さい。" & sName(i - LengY) &
                                            "には0～6を入力して下さい。"
                                Case Else
                                    If id <= 0 Then Return numRow.ToString & "行目のサーフェイスメッシュアプローチデータの" & _
                                            sName(i - LengY) & "をチェックして下さい。" & sName(i - LengY) &
                                            "には1以上を入力して下さい。"
                            End Select
                            ' P1 to P4 go into the local array p. It is stored in the record only
                            ' after every check passes.
                            Select Case i
                                Case 2 : .idf = id
                                Case 3 : .idl = id
                                Case 4 : .inc = id
                                Case 5 : .Approach = id
                                Case 6 : p(0) = id
                                Case 7 : p(1) = id
                                Case 8 : p(2) = id
                                Case 9 : p(3) = id
                            End Select
                        Else
                            Return numRow.ToString & "行目のサーフェイスメッシュアプローチデータの" & _
                                sName(i - LengY) & "をチェックして下さい。" & sName(i - LengY) &
                                "には整数を入力して下さい。"
                        End If
                    Else
                        ' For a blank cell, the first ID is always required. Last ID, increment
                        ' and approach are copied from the previous accepted row.
                        Select Case i
                            Case 2
                                Return numRow.ToString & "行目のサーフェイスメッシュアプローチデータの最初のIDをチェックして下さい。" &
                                    "最初のIDは必ず入力して下さい。"
                            Case 3
                                ' When idp is 0 (just after a reset), the copy comes from Sua(0).
                                .idl = Sua(idp).idl
                            Case 4
                                .inc = Sua(idp).inc
                            Case 5
                                .Approach = Sua(idp).Approach
                            Case Else
                                ' Required points depend on the approach already read: 3 needs P1
                                ' to P4, 4 and 5 need P1 to P3, and 6 needs P1. For other
                                ' approaches, blank points stay 0.
                                Select Case .Approach
                                    Case 3
                                        If i >= 6 And i <= 9 Then
                                            Return numRow.ToString & "行目のサーフェイスメッシュアプローチデータの" & sName(i - LengY) & "をチェックして下さい。" & sName(i - LengY) & "には必ず入力して下さい。"
                                        End If
                                    Case 4, 5
                                        If i >= 6 And i <= 8 Then
                                            Return numRow.ToString & "行目のサーフェイスメッシュアプローチデータの" & sName(i - LengY) & "をチェックして下さい。" & sName(i - LengY) & "には必ず入力して下さい。"
                                        End If
                                    Case 6
                                        If i = 6 Then
                                            Return numRow.ToString & "行目のサーフェイスメッシュアプローチデータの" & sName(i - LengY) & "をチェックして下さい。" & sName(i - LengY) & "には必ず入力して下さい。"
                                        End If
                                End Select
                        End Select
                    End If
                Next

                ' For example, first ID 20 with last ID 10 is rejected here. This check runs after
                ' blank values have been copied, so it also covers inherited last IDs.
                If .idf > .idl Then
                    Return numRow.ToString & "行目のサーフェイスメッシュアプローチデータの最初のIDおよび最後のIDをチェックして下さい。" &
                            "最後のIDは最初のID以上を入力して下さい。"
                End If
                ' p starts as zeros on each call, and a filled point must be at least 1. So a 0
                ' here means a required point was left blank.
                Select Case .Approach
                    Case 3
                        If p(0) = 0 Or p(1) = 0 Or p(2) = 0 Or p(3) = 0 Then
                            Return numRow.ToString & "行目のサーフェイスメッシュアプローチデータのP1,P2,P3,P4をチェックして下さい。" & _
                                   "P1,P2,P3,P4には必ず入力して下さい。"
                        End If
                    Case 4, 5
                        If p(0) = 0 Or p(1) = 0 Or p(2) = 0 Then
                            Return numRow.ToString & "行目のサーフェイスメッシュアプローチデータのP1,P2,P3をチェックして下さい。" & _
                                    "P1,P2,P3には必ず入力して下さい。"
                        End If
                    Case 6 : If p(0) = 0 Then
                            Return numRow.ToString & "行目のサーフェイスメッシュアプローチデータのP1をチェックして下さい。" & _
                                    "P1には必ず入力して下さい。"
                        End If
                End Select
                ' idp is moved only when the whole row succeeds, so a rejected row never becomes
                ' the source for later blank cells.
                .p = p
                idp = num.SurfMeshAppr
            End With
            Return ""
            '-エラー捕捉------↓
        Catch ex As sys.Exception
            ' Any runtime failure is turned into a returned message with the row number, exception
            ' message and stack trace, instead of being thrown to the caller.
            Return "｢サーフェイスメッシュアプローチ｣インプットデータの読込み中に予期しないエラーが発生しました。" &
                        numRow.ToString & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
        '-エラー捕捉------↑
    End Function

#End Region
#Region "サーフェイスメッシュサイズ"
    ''' <summary>
    ''' Columns are str(0) the type text, str(1) the id, then str(2) to str(13) for the fields in
    ''' sName. Column i matches sName(i - LengY).
    ''' </summary>
    Public Function GetFileSurfaceMeshSize(numRow As Object,
                                           str As Object,
                                           ByRef FlagCrear As Object) As String
        Const LengY As Integer = 2
        Try
            Dim sName() As String = {"最初のID", "最後のID", "IDの増分", "エレメントサイズ",
                                     "最小エレメント", "最大角度", "フィーチャの最大エレメント",
                                     "フィーチャの基準大きさ", "頂点アスペクト比", "マップドメッシュ",
                                     "成長ファクタ", "曲率改善比"}

            Dim id As Integer
            Dim lg As Double
            ' Static, holding the Sum slot of the previous accepted row. Blank cells copy from it
            ' once it is nonzero.
            Static idp As Integer
            ' On reset, defaults are written into Sum(1). While idp is 0, blank cells are not
            ' copied, so a first record stored in slot 1 keeps these values.
            If CBool(FlagCrear) Then
                idp = 0 : FlagCrear = False
                With Sum(1)
                    .MeshSize = 0
                    .MinEdge = 3
                    .MaxAngle = 25
                    .MaxOnSmall = 6
                    .SmallSize = 0
                    .VertexAspect = 3
                    .MappedRefinement = CInt(False)
                    .GrowthFactor = 1
                    .RefineRatio = 0.1
                End With
            End If
            For i As Integer = str.Length To sName.Length + 1
                ' Pads the row with empty cells so indices 0 to 13 all exist.
                ReDim Preserve str(i)
                str(i) = ""
            Next
            '****id 
            If Integer.TryParse(str(1), id) Then
                If 99999 = num.SurfMeshSize Then
                    Return numRow.ToString & "行目のサーフェイスメッシュサイズデータをチェックして下さい。" & vbLf &
                            "メッシュサイズ数が制限" & CStr(99999) & "を超えています。"
                ElseIf 99999 < id Then
                    Return numRow.ToString & "行目のサーフェイスメッシュサイズデータのIDをチェックして下さい。" & vbLf &
                            "idが制限" & CStr(99999) & "を超えています。"
                ElseIf id <= 0 Then
                    Return numRow.ToString & "行目のサーフェイスメッシュサイズデータのIDをチェックして下さい。" & vbLf &
                            "idには1以上を入力して下さい。"
                ElseIf InIdx(id).Sum Then
                    Return numRow.ToString & "行目のサーフェイスメッシュサイズデータのIDをチェックして下さい。" & vbLf &
                            "idが重複しています。"
                Else
                    num.SurfMeshSize += 1
                    With Sum(num.SurfMeshSize)
                        .Type = str(0).toUpper.Trim
                        Dim t = .Type.Substring(3, .Type.Length - 3)
                        Select Case t
                            Case "SI" : .iType = CapType.SI
                            Case Else
                                Return numRow.ToString & "行目のサーフェイスメッシュサイズデータをチェックして下さい。" & vbLf &
                                    "最初の文字の" & str(0) & "は使用出ません。"
                        End Select
                        .id = id
                        InIdx(id).Sum = num.SurfMeshSize
                    End With
                End If
            Else
                Return numRow.ToString & "行目のサーフェイスメッシュサイズデータのIDをチェックして下さい。" & vbLf &
                        vbLf &
                        "idには整数を入力して下さい。"
            End If

            With Sum(num.SurfMeshSize)
                ' With 12 names and LengY 2, this covers columns 2 to 13.
                For i As Integer = 2 To sName.Length + LengY - 1
                    If str(i).Trim.Length <> CInt(False) Then
                        Select Case i
                            ' Element size, maximum angle, feature reference size, vertex aspect
                            ' ratio, growth factor and curvature refinement ratio are read as
                            ' reals into lg. The other columns are read as integers into id.
                            Case 5, 7, 9, 10, 12, 13
                                If Double.TryParse(str(i), lg) Then
                                    Select Case i
                                        Case 5, 7, 9, 10, 12
                                            If lg < 0 Then Return numRow.ToString & "行目のサーフェイスメッシュサイズデータの" &
                                                                                sName(i - LengY) & "をチェックして下さい。" &
                                                                                sName(i - LengY) & "には0以上の数値を入力して下さい。"
                                        Case 13
                                            ' Negative values are rejected except exactly -1. For
                                            ' example, -1 passes, while -0.5 and -2 fail.
                                            If lg < -1 Or (lg < 0 AndAlso lg <> -1) Then Return numRow.ToString & "行目のサーフェイスメッシュサイズデータの" &
                                                                            sName(i - LengY) & "をチェックして下さい。" &
                                                                            sName(i - LengY) & "には0以上の数値また-1.0を入力して下さい。"
                                    End Select
                                Else
                                    Return numRow.ToString & "行目のサーフェイスメッシュサイズデータの" & sName(i - LengY) &
                                                                            "をチェックして下さい。" &
                                                                sName(i - LengY) & "には実数を入力して下さい。"
                                End If
                            Case Else
                                If Integer.TryParse(str(i), id) Then
                                    Select Case i
                                        Case 2
                                            If id < 0 Then Return numRow.ToString & "行目のサーフェイスメッシュサイズデータの" & _
                                                sName(i - LengY) & "をチェックして下さい。" & sName(i - LengY) &
                                                "には0以上を入力して下さい。"
                                        Case 3, 4
                                            ' Last ID and increment must be at least 1 only when
                                            ' the first ID is positive. With first ID 0, any
                                            ' integer passes here.
                                            If .idf > 0 Then If id < 1 Then Return numRow.ToString & "行目のサーフェイスメッシュサイズデータの" & _
                                                sName(i - LengY) & "をチェックして下さい。" & sName(i - LengY) &
                                                "には1以上を入力して下さい。"
                                        Case 6, 8
                                            If id < 0 Then Return numRow.ToString & "行目のサーフェイスメッシュサイズデータの" & _
                                                sName(i - LengY) & "をチェックして下さい。" & sName(i - LengY) &
                                                "には0以上を入力して下さい。"
                                        Case 11
                                            If id < 0 Or id > 1 Then Return numRow.ToString & "行目のサーフェイスメッシュサイズデータの" & _
                                             sName(i - LengY) & "をチェックして下さい。" & sName(i - LengY) &
                                             "には0または1を入力して下さい。"
                                    End Select
                                Else
                                    Return numRow.ToString & "行目のサーフェイスメッシュサイズデータの" & sName(i - LengY) &
                                                                                    "をチェックして下さい。" &
                                                                sName(i - LengY) & "には整数を入力して下さい。"
                                End If
                        End Select
                        ' .idf is used as a Boolean, so last ID and increment are stored only when
                        ' the first ID is nonzero.
                        Select Case i
                            Case 2 : .idf = id
                            Case 3 : If .idf Then .idl = id
                            Case 4 : If .idf Then .inc = id
                            Case 5 : .MeshSize = lg
                            Case 6 : .MinEdge = id
                            Case 7 : .MaxAngle = lg
                            Case 8 : .MaxOnSmall = id
                            Case 9 : .SmallSize = lg
                            Case 10 : .VertexAspect = lg
                            Case 11 : .MappedRefinement = id
                            Case 12 : .GrowthFactor = lg
                            Case 13 : .RefineRatio = lg
                        End Select
                    Else
                        ' For the first row after a reset, only the first ID is required. Last ID
                        ' and increment are also required when the first ID is nonzero. Other
                        ' blank fields keep what the slot already holds.
                        If idp = 0 Then
                            If i = 2 Then
                                Return numRow.ToString & "行目のサーフェイスメッシュサイズデータの" & _
                                            sName(i - LengY) & "をチェックして下さい。" & sName(i - LengY) &
                                            "は必ず入力して下さい。"
                            ElseIf i = 3 OrElse i = 4 Then
                                If .idf <> 0 Then Return numRow.ToString & "行目のサーフェイスメッシュサイズデータの" & _
                                            sName(i - LengY) & "をチェックして下さい。" & sName(i - LengY) &
                                            "は必ず入力して下さい。"
                            End If
                        End If
                        ' For later rows, blank fields copy from Sum(idp). When the first ID is 0,
                        ' last ID and increment are skipped instead.
                        If idp <> 0 Then
                            Select Case i
                                Case 2
                                    Return numRow.ToString & "行目のサーフェイスメッシュサイズデータの" & "最初のIDをチェックして下さい。" & "最初のIDは必ず入力して下さい。"
                                Case 3
                                    ' Jumps to the end of this loop pass, leaving idl or inc
                                    ' unchanged.
                                    If .idf = 0 Then GoTo Quit
                                    .idl = Sum(idp).idl
                                Case 4
                                    If .idf = 0 Then GoTo Quit
                                    .inc = Sum(idp).inc
                                Case 5
                                    .MeshSize = Sum(idp).MeshSize
                                Case 6
                                    .MinEdge = Sum(idp).MinEdge
                                Case 7
                                    .MaxAngle = Sum(idp).MaxAngle
                                Case 8
                                    .MaxOnSmall = Sum(idp).MaxOnSmall
                                Case 9
                                    .SmallSize = Sum(idp).SmallSize
                                Case 10
                                    .VertexAspect = Sum(idp).VertexAspect
                                Case 11
                                    .MappedRefinement = Sum(idp).MappedRefinement
                                Case 12
                                    .GrowthFactor = Sum(idp).GrowthFactor
                                Case 13
                                    .RefineRatio = Sum(idp).RefineRatio
                            End Select
                        End If
                    End If
Quit:
                Next
                ' Updated only after all columns pass, so the next row inherits from this one.
                idp = num.SurfMeshSize
            End With
            Return ""
            '-エラー捕捉------↓
        Catch ex As sys.Exception
            ' Any runtime failure, such as a type text shorter than three characters, is reported
            ' as a message with the row number and exception details.
            Return "｢サーフェイスメッシュサイズ｣インプットデータの読込み中に予期しないエラーが発生しました。" &
                        numRow.ToString & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
        '-エラー捕捉------↑
    End Function
#End Region

End Module
