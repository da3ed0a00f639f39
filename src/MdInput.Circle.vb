' Parses one circle row of an input table into a new entry of Gm and returns a Japanese error
' message, or an empty string on success. The row's id is checked first, and a numeric type code
' is taken from the type text in column 0. Columns 2 onward are then walked: filled cells are
' parsed and range-checked, and empty cells are copied from earlier circle rows. The module-level
' circleLast* fields keep, between calls, the Gm index of the latest row that supplied each kind
' of value. Rows must arrive in file order, and FlagCrear must be True on the first row of a new
' read so this state is cleared.
Option Strict Off
Option Explicit On
Imports System.Math
Partial Module MdInput
    ''' <summary>
    ''' Gm index of the most recent circle row of any type. Empty pid, .dv, .x, .y and .z cells copy
    ''' from this entry without any check, so on the first row after a reset they come from Gm(0).
    ''' </summary>
    Private circleLastRow As Integer
    ''' <summary>
    ''' Latest row of iType 40 to 46, the source for an empty .p1 cell.
    ''' </summary>
    Private circleLastP1 As Integer
    ''' <summary>
    ''' Latest row of iType 40, 41, 42 or 45, the source for an empty .p2 cell; those types also set
    ''' circleLastP1, so a nonzero value here implies circleLastP1 is nonzero.
    ''' </summary>
    Private circleLastP2 As Integer
    ''' <summary>
    ''' Set only by iType 40, which also sets circleLastP1 and circleLastP2, so one check on this
    ''' field covers all three point columns.
    ''' </summary>
    Private circleLastP3 As Integer
    ''' <summary>
    ''' Latest row of iType 47 or 48, the source for an empty .t1 cell.
    ''' </summary>
    Private circleLastT1 As Integer
    ''' <summary>
    ''' Latest row of iType 46, 47 or 56, the source for an empty .t2 cell.
    ''' </summary>
    Private circleLastT2 As Integer
    ''' <summary>
    ''' Latest row of iType 50 to 56, whose stored c1 array fills empty cells in columns 3 to 5 of a
    ''' coordinate row.
    ''' </summary>
    Private circleLastC1 As Integer
    ''' <summary>
    ''' Latest row of iType 50, 51, 52 or 55, whose stored c2 array fills empty second-coordinate
    ''' cells.
    ''' </summary>
    Private circleLastC2 As Integer
    ''' <summary>
    ''' Set only by iType 50, which also sets circleLastC1 and circleLastC2.
    ''' </summary>
    Private circleLastC3 As Integer
    ''' <summary>
    ''' Latest row of iType 44, 45, 47, 48, 54 or 55, the source for an empty .Rad cell.
    ''' </summary>
    Private circleLastRad As Integer
    ''' <summary>
    ''' Latest row of iType 43 or 53, the source for an empty .Dia cell.
    ''' </summary>
    Private circleLastDia As Integer

    ''' <summary>
    ''' numRow is used only to build messages, str holds the row's cells with the type text at index
    ''' 0 and the id at index 1, and FlagCrear requests a reset of the circleLast* state. Rows must
    ''' be passed in file order, because empty cells inherit from rows read earlier.
    ''' </summary>
    Public Function GetFileCircle(
        ByVal numRow As Object, ByVal str As Object, ByRef FlagCrear As Object) As String
        Dim i, j, k, l, dType, fType, sType As Integer
        Dim lp, Err As String
        ' d1 holds the latest integer parse and d2 the latest real parse, and the store steps
        ' after each check read them. c1, c2 and c3 collect coordinate triples during the column
        ' loop and are written to the entry only after it.
        Dim c1(2) As Double, c2(2) As Double, c3(2) As Double, d1 As Integer, d2 As Double
        ' The label list chosen for the row's type; the label at index i - 2 names column i in
        ' messages. Its length minus 3 is the last parameter column before .dv.
        Dim s1() As String
        ' s2 to sA serve iType 40 to 48. A "-" label marks a column that type leaves unused, and
        ' the empty-cell checks skip such columns.
        Dim s2 As String() = {"pid", "ポイント1", "ポイント2",
                              "ポイント3", "ライン分割数", "x", "y", "z"}
        Dim s3 As String() = {"pid", "ポイント1", "ポイント2",
                              "-", "ライン分割数", "x", "y", "z"}
        Dim s4 As String() = {"pid", "ポイント1", "ポイント2",
                              "-", "ライン分割数", "x", "y", "z"}
        Dim s5 As String() = {"pid", "ポイント1", "-",
                              "直径", "ライン分割数", "x", "y", "z"}
        Dim s6 As String() = {"pid", "ポイント1", "-",
                              "半径", "ライン分割数", "x", "y", "z"}
        Dim s7 As String() = {"pid", "ポイント1", "ポイント2",
                              "半径", "ライン分割数", "x", "y", "z"}
        Dim s8 As String() = {"pid", "ポイント1", "カーブ2",
                              "-", "ライン分割数", "x", "y", "z"}
        Dim s9 As String() = {"pid", "カーブ1", "カーブ2",
                              "半径", "ライン分割数", "x", "y", "z"}
        Dim sA As String() = {"pid", "カーブ1", "-",
                              "半径", "ライン分割数", "x", "y", "z"}
        ' The N variants take explicit coordinates instead of references, so their lists are
        ' longer; sB has 14 labels, putting .dv at column 12 and .z at column 15.
        Dim sB As String() = {"pid", "X座標1", "Y座標1", "Z座標1",
                              "X座標2", "Y座標2", "Z座標2", "X座標3", "Y座標3", "Z座標3",
                              "ライン分割数", "x", "y", "z"}
        Dim sC As String() = {"pid", "X座標1", "Y座標1", "Z座標1",
                              "X座標2", "Y座標2", "Z座標2", "ライン分割数", "x", "y", "z"}
        Dim sD As String() = {"pid", "X座標1", "Y座標1", "Z座標1",
                              "X座標2", "Y座標2", "Z座標2",
                              "ライン分割数", "x", "y", "z"}
        Dim sE As String() = {"pid", "X座標1", "Y座標1", "Z座標1",
                              "直径", "ライン分割数", "x", "y", "z"}
        Dim sF As String() = {"pid", "X座標1", "Y座標1", "Z座標1",
                              "半径", "ライン分割数", "x", "y", "z"}
        Dim s10 As String() = {"pid", "X座標1", "Y座標1", "Z座標1",
                               "X座標2", "Y座標2", "Z座標2", "半径", "ライン分割数", "x", "y", "z"}
        Dim s11 As String() = {"pid", "X座標1", "Y座標1", "Z座標1",
                              "カーブ2", "ライン分割数", "x", "y", "z"}
        ' Any unexpected exception in parsing or indexing is turned into the row-specific message
        ' built in Catch.
        Try
            '静的変数の初期化
            If CBool(FlagCrear) = True Then
                ' Zero means no earlier row supplies that value, so an empty cell that needs it
                ' becomes an error until a row fills it.
                circleLastRow = 0 : circleLastP1 = 0 : circleLastP2 = 0 : circleLastP3 = 0 : circleLastT1 = 0 : circleLastT2 = 0
                circleLastC1 = 0 : circleLastC2 = 0 : circleLastC3 = 0 : circleLastRad = 0 : circleLastDia = 0
                ' Cleared through ByRef so the caller passes False for the remaining rows, and
                ' inheritance from earlier rows keeps working.
                FlagCrear = False
            End If
            ' Pads str so indexes 0 to 15 exist. With 10 cells, i runs from 10 to 15 and each
            ' ReDim Preserve adds one empty cell, giving 16. With 16 or more cells the loop does
            ' not run. Index 15 is the .z column of the widest layout, iType 50.
            For i = str.Length To 15
                ReDim Preserve str(i)
                str(i) = ""
            Next
            If Integer.TryParse(str(1), d1) Then
                ' The entry count is checked before the id, because the new entry goes at
                ' num.Geometry + 1.
                If num.Geometry = 99999 Then
                    Err = numRow.ToString + "行目のサークルデータをチェックして下さい。" & vbLf _
                        + "サークルデータ数が制限" + CStr(99999) + "を超えています。"
                    Return Err
                ElseIf d1 > 99999 Then
                    Err = numRow.ToString + "行目のサークルデータのIDをチェックして下さい。" & vbLf _
                        + "idが制限" + CStr(99999) + "を超えています。"
                    Return Err
                ElseIf d1 <= 0 Then
                    Err = numRow.ToString + "行目のサークルデータのIDをチェックして下さい。" & vbLf _
                        + "idには1以上を入力して下さい。"
                    Return Err
                ElseIf InIdx(d1).Gm <> 0 Then
                    Err = numRow.ToString + "行目のサークルデータのIDをチェックして下さい。" & vbLf _
                        + "idが重複しています。"
                    Return Err
                Else
                    ' The new entry's index; everything below writes to Gm(num.Geometry).
                    num.Geometry += 1
                    With Gm(num.Geometry)
                        .Type = str(0).toUpper.Trim
                        ' The suffix after the first three characters selects the base code. For
                        ' example, a suffix of "CPR" gives iType 44 with label list s6.
                        lp = .Type.Substring(3, .Type.Length - 3)
                        Select Case lp
                            Case "3P"
                                .iType = 40
                                s1 = s2
                            Case "2P"
                                .iType = 41
                                s1 = s3
                            Case "2PD"
                                .iType = 42
                                s1 = s4
                            Case "CPD"
                                .iType = 43
                                s1 = s5
                            Case "CPR"
                                .iType = 44
                                s1 = s6
                            Case "2PR"
                                .iType = 45
                                s1 = s7
                            Case "C"
                                .iType = 46
                                s1 = s8
                            Case "CR"
                                .iType = 47
                                s1 = s9
                            Case "R"
                                .iType = 48
                                s1 = sA
                            Case Else
                                Err = numRow.ToString + "行目のサークルデータをチェックして下さい。" & vbLf _
                                    & "最初の文字の" & str(0) & "は使用出ません。"
                                Return Err
                        End Select
                        ' A third character of "N" shifts the code by 10 to a coordinate variant.
                        ' Only 50 to 56 have a layout, so the suffixes "CR" and "R" (57 and 58)
                        ' are rejected. For example, "2PR" with "N" gives 55 and s10.
                        If .Type.Substring(2, 1) = "N" Then
                            .iType += 10
                            Select Case .iType
                                Case 50
                                    s1 = sB
                                Case 51
                                    s1 = sC
                                Case 52
                                    s1 = sD
                                Case 53
                                    s1 = sE
                                Case 54
                                    s1 = sF
                                Case 55
                                    s1 = s10
                                Case 56
                                    s1 = s11
                                Case Else
                                    Err = numRow.ToString + "行目のサークルデータをチェックして下さい。" & vbLf _
                                        & "最初の文字の" & str(0) & "は使用出ません。"
                                    Return Err
                            End Select
                        End If
                        .id = d1
                        ' fType is the column holding .dv, and .x, .y and .z follow it. For 55
                        ' (s10): pid at 2, coordinates at 3 to 8, .Rad at 9, .dv at 10, and .x to
                        ' .z at 11 to 13.
                        Select Case .iType
                            Case 40 To 48
                                fType = 6
                            Case 50
                                fType = 12
                            Case 51, 52
                                fType = 9
                            Case 53, 54, 56
                                fType = 7
                            Case 55
                                fType = 10
                        End Select
                        ' Registers the id so a later row reusing it fails the duplicate check
                        ' above.
                        InIdx(d1).Gm = num.Geometry
                    End With
                End If
            Else
                Err = numRow.ToString + "行目のサークルデータのIDをチェックして下さい。" & vbLf _
                    + "idには整数を入力して下さい。"
                Return Err
            End If
            With Gm(num.Geometry)
                ' Columns 0 and 1 are already consumed. The upper bound is at least 15 because of
                ' the padding; non-empty cells past .z are still parsed but stored nowhere.
                For i = 2 To str.Length - 1
                    ' A filled cell is parsed and stored. An empty cell falls to the Else branch,
                    ' which copies the value from an earlier row.
                    If str(i).Trim.Length <> 0 Then
                        Select Case .iType
                            Case 40 To 48
                                ' AndAlso binds tighter than OrElse, so the integer columns are 2
                                ' to 4, column 5 only for iType 40, and column 6 (.dv). Column 5
                                ' for the other types and columns 7 to 9 are parsed as reals.
                                If i <= 4 OrElse (.iType = 40 AndAlso i = 5 OrElse i = 6) Then
                                    If Not Integer.TryParse(str(i), d1) Then
                                        Err = numRow.ToString + "行目のサークルデータの" & str(i) & "をチェックして下さい。"
                                        Return Err
                                    End If
                                    ' pid and .dv may be 0, but every other integer column must be
                                    ' at least 1.
                                    Select Case i
                                        Case 2
                                            If d1 < 0 Then
                                                Err = numRow.ToString + "行目のサークルデータの" + s1(i - 2) + "をチェックして下さい。" & vbLf _
                                                + s1(i - 2) + "には0以上を入力して下さい。"
                                                Return Err
                                            End If
                                        ' Case fType compares against a variable; for iType 40 to
                                        ' 48 it is column 6.
                                        Case fType
                                            If d1 < 0 Then
                                                Err = numRow.ToString + "行目のサークルデータの" + s1(i - 2) + "をチェックして下さい。" & vbLf _
                                                + s1(i - 2) + "には0以上を入力して下さい。"
                                                Return Err
                                            End If
                                        Case Else
                                            If d1 <= 0 Then
                                                Err = numRow.ToString + "行目のサークルデータの" + s1(i - 2) + "をチェックして下さい。" & vbLf _
                                                + s1(i - 2) + "には0より大きい値を入力して下さい。"
                                                Return Err
                                            End If
                                    End Select
                                Else
                                    If Not Double.TryParse(str(i), d2) Then
                                        Err = numRow.ToString + "行目のサークルデータの" + s1(i - 2) + "をチェックして下さい。" & vbLf _
                                            + s1(i - 2) + "には実数を入力して下さい。"
                                        Return Err
                                    End If
                                End If
                                ' Column 3 goes to .p1 (40 to 46) or .t1 (47, 48). Column 4 goes
                                ' to .p2 or .t2. Column 5 goes to .p3, .Dia or .Rad. Columns
                                ' labelled "-" are stored nowhere.
                                Select Case i
                                    Case 2
                                        .pid = d1
                                    Case 3
                                        Select Case .iType
                                            Case 40 To 46
                                                .p1 = d1
                                            Case 47, 48
                                                .t1 = d1
                                        End Select
                                    Case 4
                                        Select Case .iType
                                            Case 40 To 42, 45
                                                .p2 = d1
                                            Case 46, 47
                                                .t2 = d1
                                        End Select
                                    Case 5
                                        Select Case .iType
                                            Case 40
                                                .p3 = d1
                                            Case 43
                                                .Dia = d2
                                            Case 44, 45, 47, 48
                                                .Rad = d2
                                        End Select
                                    Case Else
                                End Select
                        End Select

                        ' For coordinate variants, the integer columns are pid, .dv at fType, and
                        ' column 6 of iType 56, which holds .t2. All other columns are reals.
                        If .iType >= 50 AndAlso .iType <= 56 Then
                            If i <= 2 OrElse (i = 6 AndAlso .iType = 56) _
                            OrElse (i = 7 AndAlso (.iType = 53 OrElse .iType = 54 OrElse .iType = 56)) _
                            OrElse (i = 9 AndAlso (.iType = 51 OrElse .iType = 52)) _
                            OrElse (i = 10 AndAlso .iType = 55) _
                            OrElse (i = 12 AndAlso .iType = 50) Then
                                If Not Integer.TryParse(str(i), d1) Then
                                    Err = numRow.ToString + "行目のサークルデータの" & str(i) & "をチェックして下さい。" & vbLf _
                                            & s1(i - 2) & "には整数を入力して下さい。"
                                    Return Err
                                End If
                                Select Case i
                                    Case 2
                                        If d1 < 0 Then
                                            Err = numRow.ToString + "行目のサークルデータの" + s1(i - 2) + "をチェックして下さい。" & vbLf _
                                            + s1(i - 2) + "には0以上を入力して下さい。"
                                            Return Err
                                        End If
                                    Case fType
                                        If d1 < 0 Then
                                            Err = numRow.ToString + "行目のサークルデータの" + s1(i - 2) + "をチェックして下さい。" & vbLf _
                                            + s1(i - 2) + "には0以上を入力して下さい。"
                                            Return Err
                                        End If
                                    ' Only column 6 of iType 56 reaches here, so its .t2 must be
                                    ' at least 1.
                                    Case Else
                                        If d1 <= 0 Then
                                            Err = numRow.ToString + "行目のサークルデータの" + s1(i - 2) + "をチェックして下さい。" & vbLf _
                                            + s1(i - 2) + "には0より大きい値を入力して下さい。"
                                            Return Err
                                        End If
                                End Select
                            Else
                                If Not Double.TryParse(str(i), d2) Then
                                    Err = numRow.ToString + "行目のサークルデータの" + s1(i - 2) + "をチェックして下さい。" & vbLf _
                                            + s1(i - 2) + "には実数を入力して下さい。"
                                    Return Err
                                End If
                            End If
                            ' Columns 3 to 5 are always the first coordinate triple in every
                            ' variant layout.
                            Select Case i
                                Case 2
                                    .pid = d1
                                Case 3
                                    c1(0) = d2
                                Case 4
                                    c1(1) = d2
                                Case 5
                                    c1(2) = d2
                            End Select
                            ' For 53, 54 and 56, column 6 holds .Dia, .Rad or .t2, and column 7
                            ' onward belongs to .dv and .x to .z, so c2 is left alone. For the
                            ' other variants, columns 6 to 8 form c2.
                            If .iType >= 50 AndAlso .iType <= 56 Then
                                Select Case i
                                    Case 6
                                        Select Case .iType
                                            Case 53
                                                .Dia = d2
                                            Case 54
                                                .Rad = d2
                                            Case 56
                                                .t2 = d1
                                            Case Else
                                                c2(0) = d2
                                        End Select
                                    Case 7
                                        If .iType <> 53 AndAlso _
                                        .iType <> 54 AndAlso _
                                        .iType <> 56 Then
                                            c2(1) = d2
                                        End If
                                    Case 8
                                        If .iType <> 53 AndAlso _
                                            .iType <> 54 AndAlso _
                                            .iType <> 56 Then
                                            c2(2) = d2
                                        End If
                                End Select
                            End If
                            ' For 50, columns 9 to 11 form c3. For 55, column 9 is .Rad; the later
                            ' writes to c3 are not kept, since c3 is stored only for 50.
                            If .iType = 50 OrElse .iType = 55 Then
                                Select Case i
                                    Case 9
                                        If .iType = 55 Then
                                            .Rad = d2
                                        Else
                                            c3(0) = d2
                                        End If
                                    Case 10
                                        c3(1) = d2
                                    Case 11
                                        c3(2) = d2
                                End Select
                            End If
                        End If

                        ' The offset from fType selects the tail fields. For iType 40, column 7
                        ' gives 7 - 6 = 1, so .x is taken from d2.
                        Select Case i - fType
                            Case 0 : .dv = d1
                            Case 1 : .x = d2
                            Case 2 : .y = d2
                            Case 3 : .z = d2
                        End Select
                    Else
                        ' An empty parameter cell is accepted only when an earlier row has
                        ' supplied that value. The check covers columns 3 to s1.Length - 3, which
                        ' is 3 to 5 for these types.
                        If .iType >= 40 AndAlso .iType <= 48 Then
                            Select Case .iType
                                Case 40
                                    If i > 2 AndAlso i <= s1.Length - 3 AndAlso circleLastP3 = 0 Then
                                        Err = numRow.ToString + "行目のサークルデータの" + s1(i - 2) + "をチェックして下さい。" & vbLf _
                                                   + "最初の" + s1(i - 2) + "は入力して下さい。"
                                        Return Err
                                    End If
                                Case 41, 42, 45
                                    ' 41, 42 and 45 set circleLastP2 and circleLastP1 together, so
                                    ' circleLastP2 guards both columns 3 and 4. Column 5 ("-") may
                                    ' stay empty for 41 and 42, but not for 45.
                                    If i > 2 AndAlso i <= s1.Length - 3 Then
                                        If i <= 4 AndAlso circleLastP2 = 0 Then
                                            Err = numRow.ToString + "行目のサークルデータの" + s1(i - 2) + "をチェックして下さい。" & vbLf _
                                                       + "最初の" + s1(i - 2) + "は入力して下さい。"
                                            Return Err
                                        End If
                                        If .iType = 45 AndAlso i = 5 AndAlso circleLastRad = 0 Then
                                            Err = numRow.ToString + "行目のサークルデータの" + s1(i - 2) + "をチェックして下さい。" & vbLf _
                                                       + "最初の" + s1(i - 2) + "は入力して下さい。"
                                            Return Err
                                        End If
                                    End If
                                Case 43, 44
                                    ' Or evaluates every part, but the result is the same as
                                    ' OrElse here.
                                    If i > 2 AndAlso i <= s1.Length - 3 AndAlso s1(i - 2) <> "-" AndAlso _
                                    ((i = 3 AndAlso circleLastP1 = 0) Or (.iType = 43 AndAlso i = 5 AndAlso circleLastDia = 0) _
                                    Or (.iType = 44 AndAlso i = 5 AndAlso circleLastRad = 0)) Then
                                        Err = numRow.ToString + "行目のサークルデータの" + s1(i - 2) + "をチェックして下さい。" & vbLf _
                                             + "最初の" + s1(i - 2) + "は入力して下さい。"
                                        Return Err
                                    End If
                                Case 46
                                    If i > 2 AndAlso i <= s1.Length - 3 AndAlso s1(i - 2) <> "-" AndAlso _
                                    ((i = 3 AndAlso circleLastP1 = 0) Or (i = 4 AndAlso circleLastT2 = 0)) Then
                                        Err = numRow.ToString + "行目のサークルデータの" + s1(i - 2) + "をチェックして下さい。" & vbLf _
                                             + "最初の" + s1(i - 2) + "は入力して下さい。"
                                        Return Err
                                    End If
                                Case 47
                                    If i > 2 AndAlso i <= s1.Length - 3 AndAlso s1(i - 2) <> "-" AndAlso _
                                    ((i = 3 AndAlso circleLastT1 = 0) Or (i = 4 AndAlso circleLastT2 = 0) Or (i = 5 AndAlso circleLastRad = 0)) Then
                                        Err = numRow.ToString + "行目のサークルデータの" + s1(i - 2) + "をチェックして下さい。" & vbLf _
                                             + "最初の" + s1(i - 2) + "は入力して下さい。"
                                        Return Err
                                    End If
                                Case 48
                                    If i > 2 AndAlso i <= s1.Length - 3 AndAlso s1(i - 2) <> "-" AndAlso _
                                    ((i = 3 AndAlso circleLastT1 = 0) Or (i = 5 AndAlso circleLastRad = 0)) Then
                                        Err = numRow.ToString + "行目のサークルデータの" + s1(i - 2) + "をチェックして下さい。" & vbLf _
                                             + "最初の" + s1(i - 2) + "は入力して下さい。"
                                        Return Err
                                    End If
                            End Select

                            ' pid is copied from the previous circle row without any check.
                            Select Case i
                                Case 2 : .pid = Gm(circleLastRow).pid
                                Case 3
                                    Select Case .iType
                                        Case 40 To 46
                                            ' Each value comes from the latest row of its own
                                            ' kind, and these rows can differ. Say entry 3 is
                                            ' iType 41 and entry 4 is iType 43. A later iType 41
                                            ' row with columns 3 and 4 empty then takes .p1 from
                                            ' entry 4 and .p2 from entry 3.
                                            .p1 = Gm(circleLastP1).p1
                                        Case 47, 48
                                            .t1 = Gm(circleLastT1).t1
                                    End Select
                                Case 4
                                    Select Case .iType
                                        Case 40 To 42, 45
                                            .p2 = Gm(circleLastP2).p2
                                        Case 46, 47
                                            .t2 = Gm(circleLastT2).t2
                                    End Select
                                Case 5
                                    Select Case .iType
                                        Case 40 : .p3 = Gm(circleLastP3).p3
                                        Case 43 : .Dia = Gm(circleLastDia).Dia
                                        Case 44, 45, 47, 48 : .Rad = Gm(circleLastRad).Rad
                                    End Select
                                Case Else
                            End Select
                        End If
                        ' The required source depends on the widest triple the variant uses. Type
                        ' 50 needs circleLastC3 for columns 3 to 11; 51, 52 and 55 need
                        ' circleLastC2 (up to 9 for 55); 53, 54 and 56 need circleLastC1 for
                        ' columns 3 to 6.
                        If .iType >= 50 AndAlso .iType <= 56 Then
                            Select Case .iType
                                Case 50
                                    If i > 2 AndAlso i <= s1.Length - 3 AndAlso circleLastC3 = 0 Then
                                        Err = numRow.ToString + "行目のサークルデータの" + s1(i - 2) + "をチェックして下さい。" & vbLf _
                                           + "最初の" + s1(i - 2) + "は入力して下さい。"
                                        Return Err
                                    End If
                                Case 51, 52, 55
                                    If i > 2 AndAlso i <= s1.Length - 3 AndAlso circleLastC2 = 0 Then
                                        Err = numRow.ToString + "行目のサークルデータの" + s1(i - 2) + "をチェックして下さい。" & vbLf _
                                           + "最初の" + s1(i - 2) + "は入力して下さい。"
                                        Return Err
                                    End If
                                Case 53, 54, 56
                                    If i > 2 AndAlso i <= s1.Length - 3 AndAlso circleLastC1 = 0 Then
                                        Err = numRow.ToString + "行目のサークルデータの" + s1(i - 2) + "をチェックして下さい。" & vbLf _
                                           + "最初の" + s1(i - 2) + "は入力して下さい。"
                                        Return Err
                                    End If
                            End Select

                            ' These read the arrays stored on earlier entries at the end of their
                            ' calls; the current entry's arrays are not written until after the
                            ' loop.
                            Select Case i
                                Case 2 : .pid = Gm(circleLastRow).pid
                                Case 3 : c1(0) = Gm(circleLastC1).c1(0)
                                Case 4 : c1(1) = Gm(circleLastC1).c1(1)
                                Case 5 : c1(2) = Gm(circleLastC1).c1(2)
                            End Select
                            If .iType >= 50 AndAlso .iType <= 56 Then
                                Select Case i
                                    Case 6
                                        Select Case .iType
                                            Case 53
                                                .Dia = Gm(circleLastDia).Dia
                                            Case 54
                                                .Rad = Gm(circleLastRad).Rad
                                            Case 56
                                                ' circleLastT2 can also point to an iType 46 or 47
                                                ' row, whose .t2 is copied here.
                                                .t2 = Gm(circleLastT2).t2
                                            Case Else
                                                c2(0) = Gm(circleLastC2).c2(0)
                                        End Select
                                    Case 7
                                        If .iType <> 53 AndAlso _
                                            .iType <> 54 AndAlso _
                                            .iType <> 56 Then
                                            c2(1) = Gm(circleLastC2).c2(1)
                                        End If
                                    Case 8
                                        If .iType <> 53 AndAlso _
                                           .iType <> 54 AndAlso _
                                           .iType <> 56 Then
                                            c2(2) = Gm(circleLastC2).c2(2)
                                        End If
                                End Select
                            End If
                            ' A 50 row's third triple comes from the latest 50 row. A 55 row's
                            ' empty column 9 takes .Rad from the latest radius source, not from
                            ' circleLastC2.
                            Select Case .iType
                                Case 50
                                    Select Case i
                                        Case 9 : c3(0) = Gm(circleLastC3).c3(0)
                                        Case 10 : c3(1) = Gm(circleLastC3).c3(1)
                                        Case 11 : c3(2) = Gm(circleLastC3).c3(2)
                                    End Select
                                Case 55
                                    If i = 9 Then
                                        .Rad = Gm(circleLastRad).Rad
                                    End If
                            End Select
                        End If

                        ' Empty .dv, .x, .y and .z cells copy from the previous circle row of any
                        ' type. For example, after an iType 40 row, an empty .x on an iType 53 row
                        ' takes that row's .x.
                        Select Case i - fType
                            Case 0 : .dv = Gm(circleLastRow).dv
                            Case 1 : .x = Gm(circleLastRow).x
                            Case 2 : .y = Gm(circleLastRow).y
                            Case 3 : .z = Gm(circleLastRow).z
                        End Select
                    End If
                Next
            End With

            ' The sources are updated only after the loop, so the copies during the loop always
            ' referred to earlier rows and never to the half-filled current entry.
            circleLastRow = num.Geometry
            ' Each type registers itself as the source for every value it carries. For example,
            ' iType 40 sets P3, P2 and P1, so a later row may inherit any of them from it.
            Select Case Gm(num.Geometry).iType
                Case 40
                    circleLastP3 = num.Geometry
                    circleLastP2 = num.Geometry
                    circleLastP1 = num.Geometry
                Case 41, 42, 45
                    circleLastP2 = num.Geometry
                    circleLastP1 = num.Geometry
                Case 43, 44
                    circleLastP1 = num.Geometry
                Case 46
                    circleLastP1 = num.Geometry
                    circleLastT2 = num.Geometry
                Case 47
                    circleLastT2 = num.Geometry
                    circleLastT1 = num.Geometry
                Case 48
                    circleLastT1 = num.Geometry
            End Select
            ' The local triples are stored only for variants, and only those the layout fills.
            ' Type 56 also becomes the .t2 source, so later 46 or 47 rows can inherit its .t2.
            Select Case Gm(num.Geometry).iType
                Case 50
                    circleLastC3 = num.Geometry
                    circleLastC2 = num.Geometry
                    circleLastC1 = num.Geometry
                    Gm(num.Geometry).c1 = c1
                    Gm(num.Geometry).c2 = c2
                    Gm(num.Geometry).c3 = c3
                Case 51, 52, 55
                    circleLastC2 = num.Geometry
                    circleLastC1 = num.Geometry
                    Gm(num.Geometry).c1 = c1
                    Gm(num.Geometry).c2 = c2
                Case 53, 54
                    circleLastC1 = num.Geometry
                    Gm(num.Geometry).c1 = c1
                Case 56
                    circleLastC1 = num.Geometry
                    circleLastT2 = num.Geometry
                    Gm(num.Geometry).c1 = c1
            End Select

            ' .Dia and .Rad sources are shared across base types and variants, so a 54 row can
            ' supply the radius for a later empty 44 cell.
            Select Case Gm(num.Geometry).iType
                Case 43, 53
                    circleLastDia = num.Geometry
                Case 44, 45, 47, 48, 54, 55
                    circleLastRad = num.Geometry
            End Select

            ' An empty string tells the caller the row was accepted.
            Return ""
        Catch ex As System.Exception
            ' The message includes the row number, the exception text and the stack trace.
            Err = "｢サークル｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString +
                "行目をチェックして下さい。" & vbLf &
                ex.Message + vbLf & ex.StackTrace
            Return Err
        End Try
    End Function

End Module
