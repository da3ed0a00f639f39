' Reads one spreadsheet row describing a solid, checks every column, and stores the result in the
' next slot of the shared Gm array. It returns an empty string on success, or a Japanese message
' naming the row and the failing column. The row's type code picks one of five column layouts, and
' that layout decides how each column is parsed, which ranges apply and which blank columns are
' errors. Columns are read strictly left to right because the mode columns (depth mode, direction
' mode, shape) must be set before the columns whose rules depend on them. It also advances the
' shared counter num.Geometry and records the ID-to-slot mapping in InIdx.
Option Strict Off
Option Explicit On
Module MdInput
#Region "For input"
    '--------------------------------------------------------------
    '　機能：ソリッドデータの読込み(形状モデル)
    '　引数：numRow = 行番号
    '　　　　str(0) = 種別
    '　　　　str(1) = ID
    '　　　　str(2)以降 = 各項目の入力値
    '　戻値：エラーメッセージ as string
    '--------------------------------------------------------------
	Function GetFileSolid(ByVal numRow As Object, ByVal str As Object, _
                    ByRef FlagCrear As Object) As String

        ' Holds the result of the latest successful Double.TryParse. The 132 and 135/136 branches
        ' copy it into vectors, so it must come from the same column, parsed just before it is
        ' read.
        Dim o As Double
        Try
            ' Each name list maps column ic to the label at index ic - 2, so column 2 is pid. The
            ' lists are used only to build error messages. This one serves type 130.
            Dim STR_pexcel() As String = {"pid", "operation", "depthmode",
                  "dirmode", "p1", "p2", "p3", "idsurf", "idsolid"}

            ' Used for type 131. Its positions match 130, but the labels for columns 4 and 6
            ' differ.
            Dim STR_prexcel() As String = {"pid", "operation", "anglemode",
                "dirmode", "anglevec", "p2", "p3", "idsurf", "idsolid"}
            ' Used for type 132. Columns 6 to 8 are three sizes, 9 and 10 are two origin values,
            ' 11 is idsolid and 12 is a free-text title.
            Dim STR_premexcel() As String = {"pid", "operation", "dirmode",
                   "shape", "size1", "size2", "size3", "orix", "oriy",
                   "idsolid", "title"}

            ' Used for type 135. Column 6 is irota, columns 7 to 15 are three real triples, and 16
            ' and 17 are the surface and solid IDs.
            Dim STR_nexcel() As String = {"pid", "operation", "depthmode",
                "dirmode", "irota", "depthvec1", "depthvec2", "depthvec3",
                "dirvec11", "dirvec12", "dirvec13", "dirvec21", "dirvec22", "dirvec23",
                                          "idsurf", "idsolid"}

            ' Used for type 136. Columns 4 and 5 carry these labels, but the code stores column 4
            ' in iDepthMode and column 5 in iDirMode, exactly as for 135.
            Dim STR_nrexcel() As String = {"pid", "operation", "dirmode",
                "anglemode", "irota", "anglevec1", "anglevec2", "anglevec3",
                 "axisbase1", "axisbase2", "axisbase3", "axisvec1", "axisvec2", "axisvec3",
                                           "idsurf", "idsolid"}


            Dim STR_excel() As String

            ' Pads str with 99 empty strings so that every column the loop visits exists even for
            ' a short row, and blanks reach the missing-value checks instead of throwing. Example:
            ' a 10-element row (indices 0 to 9) becomes 109 elements, with indices 10 to 108
            ' holding "". The For bound is evaluated once, so growing the array inside the loop
            ' does not extend the loop.
            Dim SpltId As Integer = str.Length()
            '<20180510
            For id As Integer = SpltId To (str.Length() - 1) + 99
                ReDim Preserve str(id)
                str(id) = ""
            Next
            '>20180510

            Dim idGm As Integer
            ' idGm is reused below as the integer parse target for every integer column, so after
            ' this block the solid's ID survives only in .id.
            If Integer.TryParse(str(1), idGm) = True Then
                ' The capacity check comes first, so a full table rejects the row even when its ID
                ' is valid. 99999 is both the slot limit and the largest accepted ID.
                If 99999 = num.Geometry Then '20161118追加
                    Return numRow.ToString() & "行目のソリッドデータ" &
                                    "をチェックして下さい。" & vbLf &
                                    "ソリッドデータ数が制限" & 99999 &
                                    "を超えています。"
                End If
                ' IDs must lie in 1 to 99999 because they index InIdx directly.
                If idGm > 99999 Then
                    Return numRow.ToString() & "行目のソリッドデータ" &
                                     "のIDをチェックして下さい。" & vbLf &
                                     "idが制限" & 99999 &
                                     "を超えています。"
                End If
                If idGm <= 0 Then
                    Return numRow.ToString() & "行目のソリッドデータ" &
                                     "のIDをチェックして下さい。" & vbLf &
                                     "idには1以上を入力して下さい。"
                End If
                ' InIdx(id).Gm holds the Gm slot given to an ID, with zero meaning unused. Any
                ' nonzero value therefore means an earlier row already used this ID.
                If InIdx(idGm).Gm <> 0 Then
                    Return numRow.ToString() & "行目のソリッドデータ" &
                                     "のIDをチェックして下さい。" & vbLf &
                                     "idが重複しています。"
                End If
                ' The slot is taken before the type code is checked. Every later assignment in
                ' this function writes to Gm(num.Geometry).
                num.Geometry += 1
                With Gm(num.Geometry)
                    .id = idGm
                    .Type = str(0).toUpper.Trim
                    ' The first two characters of the upper-cased, trimmed code are skipped and
                    ' the rest must match exactly, so "xxPRE" selects 131 and "xxPR" selects 132.
                    ' A code shorter than two characters makes Substring throw, and the Catch
                    ' turns that into the generic message.
                    Select Case .Type.Substring(2, .Type.Length - 2)
                        Case "PEX"                  '押し出し形状
                            .iType = 130
                            STR_excel = STR_pexcel
                        Case "PRE"                  '回転体形状
                            .iType = 131
                            STR_excel = STR_prexcel
                        Case "PR"                  '記録済み管形状
                            .iType = 132
                            STR_excel = STR_premexcel
                        Case "NEX"                  '押し出し形状
                            .iType = 135
                            STR_excel = STR_nexcel

                        Case "NRE"                  '回転体形状
                            .iType = 136
                            STR_excel = STR_nrexcel
                        Case Else
                            Return numRow.ToString() & "行目のソリッドデータ" &
                                     "をチェックして下さい。" & vbLf &
                                     "最初の文字の" & str(0) & "は使用出ません。"

                    End Select
                    ' The ID is registered only after a recognised type, so an unknown type code
                    ' leaves InIdx(idGm) at zero.
                    InIdx(idGm).Gm = num.Geometry
                End With
            Else
                Return numRow.ToString() & "行目のソリッドデータ" &
                                     "のIDをチェックして下さい。" & vbLf &
                                     "idには整数を入力して下さい。"
            End If

            ' The working arrays collect vector components and the trailing ID list during the
            ' loop. They are attached to the slot only after every check passes, so an early
            ' return leaves c1, sVe1, sVe2 and Dvs unassigned by this call.
            With Gm(num.Geometry)
                ' wcnsvc receives p1 for 130/131 in depth mode 0, the three sizes for 132, or the
                ' three depth components for 135/136. wsVe1 and wsVe2 take the origin or direction
                ' components.
                Dim wcnsvc(2) As Double
                Dim wsVe1(2) As Double
                Dim wsVe2(2) As Double
                ' dvcnt counts the list entries read so far. wDvs starts as a single zero element
                ' and grows by one per non-blank list column, so a row with no entries ends with
                ' Dvs = {0}.
                Dim dvcnt As Integer = 0
                Dim wDvs(0) As Integer
                ' str.Length here includes the 99 padding entries. Branches for later columns read
                ' iDepthMode, iDirMode and iShape, which come from columns 4 and 5, so this
                ' left-to-right order is required.
                For ic As Integer = 2 To str.Length - 1
                    '<20200403
                    If str(ic).Trim.Length <> 0 Then
                        ' F3NFLG marks the column as an integer column; otherwise the column is
                        ' parsed as a real. b_ord2 skips numeric parsing entirely and is set only
                        ' for the title column of type 132. Column 2 (pid) is always an integer.
                        Dim F3NFLG As Boolean = False
                        Dim b_ord2 As Boolean = False
                        If ic = 2 Then F3NFLG = True
                        ' Integer columns are 3 to 109 for 130/131, columns 3 to 5, 11 and 13 to
                        ' 112 for 132, and columns 3 to 6 and 16 to 116 for 135/136. Every other
                        ' non-blank column is read as a real; for example, column 7 of a 135 row
                        ' is a depth component.
                        Select Case .iType
                            Case Is = 130, Is = 131
                                Select Case ic
                                    Case 3 To 8
                                        F3NFLG = True
                                    Case 9
                                        F3NFLG = True
                                    Case 10 To 109
                                        F3NFLG = True
                                End Select
                            Case Is = 132
                                Select Case ic
                                    Case 3 To 5
                                        F3NFLG = True
                                    Case Is = 12
                                        b_ord2 = True
                                    Case Is = 11
                                        F3NFLG = True
                                    Case 13 To 112
                                        F3NFLG = True
                                End Select
                            Case Is = 135, Is = 136
                                Select Case ic
                                    Case 3 To 6
                                        F3NFLG = True
                                    Case 16
                                        F3NFLG = True
                                    Case 17 To 116
                                        F3NFLG = True
                                End Select
                        End Select
                        If b_ord2 = False Then
                            If F3NFLG = True Then
                                ' A non-integer column 6 is tolerated only for 130/131, because
                                ' that column may hold a real depth that the depth-mode branch
                                ' re-parses. Any other failed integer parse returns an error.
                                If Integer.TryParse(str(ic), idGm) = False Then
                                    '20180510
                                    If (ic <> 6) Or
                                            ((.iType = 130 Or .iType = 131) = False) Then
                                        Return numRow.ToString() & "行目のソリッドデータ" &
                                             "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                             STR_excel(ic - 2) & "には整数を入力して下さい。"
                                    End If
                                End If
                            Else
                                ' On success o holds this column's value, and the assignment
                                ' branches below read o instead of parsing again.
                                If Double.TryParse(str(ic), o) = False Then
                                    Return numRow.ToString() & "行目のソリッドデータ" &
                                             "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                             STR_excel(ic - 2) & "には実数を入力して下さい。"
                                End If
                            End If
                        End If
                        ' Column 2 is the only column handled before the type dispatch. pid may be
                        ' zero but not negative.
                        If ic = 2 Then
                            If idGm < 0 Then
                                Return numRow.ToString() & "行目のソリッドデータ" &
                             "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                             STR_excel(ic - 2) & "には0以上を入力して下さい。"
                            End If
                            .pid = idGm
                        Else
                            Select Case .iType
                                Case Is = 130, Is = 131
                                    Select Case ic
                                        Case 3
                                            ' For 130/131 the operation must be 0, 1 or 2, and so
                                            ' must the depth mode in column 4.
                                            If idGm < 0 Or idGm > 2 Then
                                                Return numRow.ToString() & "行目のソリッドデータ" &
                                                "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                                STR_excel(ic - 2) & "には0～2を入力して下さい。"
                                            End If
                                            .iOperation = idGm
                                        Case 4
                                            If idGm < 0 Or idGm > 2 Then
                                                Return numRow.ToString() & "行目のソリッドデータ" &
                                                "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                                STR_excel(ic - 2) & "には0～2を入力して下さい。"
                                            End If
                                            .iDepthMode = idGm
                                        Case 5
                                            ' The direction-mode range depends on the type: 0 to 5
                                            ' for 130 and 0 to 2 for 131.
                                            If .iType = 130 Then
                                                If idGm < 0 Or idGm > 5 Then
                                                    Return numRow.ToString() & "行目のソリッドデータ" &
                                                    "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                                    STR_excel(ic - 2) & "には0～5を入力して下さい。"
                                                End If
                                            ElseIf .iType = 131 Then
                                                If idGm < 0 Or idGm > 2 Then
                                                    Return numRow.ToString() & "行目のソリッドデータ" &
                                                    "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                                    STR_excel(ic - 2) & "には0～2を入力して下さい。"
                                                End If
                                            End If
                                            .iDirMode = idGm
                                        Case 6
                                            ' Depth mode 0 stores column 6 as a real in wcnsvc(0).
                                            ' Modes 1 and 2 need a non-negative integer, stored in
                                            ' .p1. This relies on column 4 having set iDepthMode
                                            ' earlier in the same pass. Example: "12.5" with depth
                                            ' mode 0 stores 12.5, while "12.5" with depth mode 1
                                            ' returns the integer error.
                                            If .iDepthMode = 0 Then
                                                If Double.TryParse(str(ic), o) = False Then
                                                    Return numRow.ToString() & "行目のソリッドデータ" &
                                                         "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                                         STR_excel(ic - 2) & "には実数を入力して下さい。"
                                                End If
                                                wcnsvc(0) = o
                                            Else
                                                If Integer.TryParse(str(ic), idGm) = False Then
                                                    Return numRow.ToString() & "行目のソリッドデータ" &
                                                            "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                                            STR_excel(ic - 2) & "には整数を入力して下さい。"
                                                End If
                                                If idGm < 0 Then
                                                    Return numRow.ToString() & "行目のソリッドデータ" &
                                                            "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                                            STR_excel(ic - 2) & "には1以上を入力して下さい。"
                                                End If
                                                .p1 = idGm
                                            End If
                                        Case 7
                                            If idGm < 0 Then
                                                Return numRow.ToString() & "行目のソリッドデータ" &
                                                           "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                                           STR_excel(ic - 2) & "には1以上を入力して下さい。"
                                            End If
                                            .p2 = idGm
                                        Case 8
                                            If idGm < 0 Then
                                                Return numRow.ToString() & "行目のソリッドデータ" &
                                                           "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                                           STR_excel(ic - 2) & "には1以上を入力して下さい。"
                                            End If
                                            .p3 = idGm
                                        Case 9
                                            ' The surface ID in column 9 (t1) must be at least 1,
                                            ' while column 10 (t2) may be 0.
                                            If idGm <= 0 Then
                                                Return numRow.ToString() & "行目のソリッドデータ" &
                                                           "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                                           STR_excel(ic - 2) & "には1以上を入力して下さい。"
                                            End If
                                            .t1 = idGm
                                        Case 10
                                            If idGm < 0 Then
                                                Return numRow.ToString() & "行目のソリッドデータ" &
                                                           "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                                           STR_excel(ic - 2) & "には0以上を入力して下さい。"
                                            End If
                                            .t2 = idGm
                                        Case Else
                                            ' Columns after column 10 form the ID list. A blank
                                            ' column is skipped without ending the list, so the
                                            ' values "5", "", "7" yield {5, 7}.
                                            ReDim Preserve wDvs(dvcnt)
                                            wDvs(dvcnt) = idGm
                                            dvcnt += 1
                                    End Select
                                Case Is = 132
                                    Select Case ic
                                        Case 3
                                            ' Type 132 accepts operations 0 to 3, one more than
                                            ' the other types. Its message also appends the
                                            ' rejected value.
                                            If idGm < 0 Or idGm > 3 Then
                                                Return numRow.ToString() & "行目のソリッドデータ" &
                                                "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                                STR_excel(ic - 2) & "には0～3を入力して下さい。" & idGm
                                            End If
                                            .iOperation = idGm
                                        Case 4
                                            If idGm < 0 Or idGm > 2 Then
                                                Return numRow.ToString() & "行目のソリッドデータ" &
                                                "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                                STR_excel(ic - 2) & "には0～2を入力して下さい。"
                                            End If
                                            .iDirMode = idGm
                                        Case 5
                                            ' The shape, 0 to 5, decides which sizes are required,
                                            ' which final positivity checks apply and how long the
                                            ' ID list may grow.
                                            If idGm < 0 Or idGm > 5 Then
                                                Return numRow.ToString() & "行目のソリッドデータ" &
                                                "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                                STR_excel(ic - 2) & "には0～5を入力して下さい。"
                                            End If
                                            .iShape = idGm
                                        Case 6, 7, 8
                                            ' Columns 6 to 8 map to wcnsvc(0) to wcnsvc(2) by
                                            ' subtracting 6; for example, column 7 (size2) lands
                                            ' in wcnsvc(1). A blank size leaves its element at 0.
                                            wcnsvc(ic - 6) = o
                                        Case 9, 10
                                            ' orix and oriy go to wsVe1(0) and wsVe1(1), and
                                            ' wsVe1(2) stays 0 for this type.
                                            wsVe1(ic - 9) = o
                                        Case 11
                                            If idGm < 0 Then
                                                Return numRow.ToString() & "行目のソリッドデータ" &
                                                           "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                                           STR_excel(ic - 2) & "には1以上を入力して下さい。"
                                            End If
                                            .t2 = idGm
                                        Case 12
                                            ' The title is copied as given, with no numeric
                                            ' parsing and no range check.
                                            .Title = str(ic)
                                        Case Else
                                            ReDim Preserve wDvs(dvcnt)
                                            wDvs(dvcnt) = idGm
                                            dvcnt += 1
                                            ' For 132 the list is capped by shape: 12 entries for
                                            ' shapes 0, 1, 5 and 6, and 6 entries for shapes 2 and
                                            ' 3, while shape 4 has no cap. Reaching the cap leaves
                                            ' the column loop at once, so later columns, blank or
                                            ' not, are never examined and control goes straight to
                                            ' the final checks.
                                            Select Case .iShape
                                                Case 0, 1
                                                    If dvcnt = 12 Then
                                                        Exit For
                                                    End If
                                                Case 2, 3
                                                    If dvcnt = 6 Then
                                                        Exit For
                                                    End If
                                                Case 5
                                                    If dvcnt = 12 Then
                                                        Exit For
                                                    End If
                                                Case 6
                                                    If dvcnt = 12 Then
                                                        Exit For
                                                    End If
                                            End Select
                                    End Select
                                Case Is = 135, Is = 136
                                    Select Case ic
                                        Case 3
                                            ' For 135 and 136 the operation and the mode in column
                                            ' 4 both take 0 to 2, and column 4 always goes to
                                            ' iDepthMode.
                                            If idGm < 0 Or idGm > 2 Then
                                                Return numRow.ToString() & "行目のソリッドデータ" &
                                                "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                                STR_excel(ic - 2) & "には0～2を入力して下さい。"
                                            End If
                                            .iOperation = idGm
                                        Case 4
                                            If idGm < 0 Or idGm > 2 Then
                                                Return numRow.ToString() & "行目のソリッドデータ" &
                                                "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                                STR_excel(ic - 2) & "には0～2を入力して下さい。"
                                            End If
                                            .iDepthMode = idGm
                                        Case 5
                                            If .iType = 135 Then
                                                If idGm < 0 Or idGm > 5 Then
                                                    Return numRow.ToString() & "行目のソリッドデータ" &
                                                    "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                                    STR_excel(ic - 2) & "には0～5を入力して下さい。"
                                                End If
                                            ElseIf .iType = 136 Then
                                                If idGm < 0 Or idGm > 2 Then
                                                    Return numRow.ToString() & "行目のソリッドデータ" &
                                                    "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                                    STR_excel(ic - 2) & "には0～2を入力して下さい。"
                                                End If
                                            End If
                                            .iDirMode = idGm
                                        Case 6
                                            ' Column 6 is a 0 to 2 value stored in iRota, and it
                                            ' does not affect any other check in this function.
                                            If idGm < 0 Or idGm > 2 Then
                                                Return numRow.ToString() & "行目のソリッドデータ" &
                                                "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                                STR_excel(ic - 2) & "には0～2を入力して下さい。"
                                            End If
                                            .iRota = idGm
                                        Case 7, 8, 9
                                            ' Three real triples are stored: columns 7 to 9 in
                                            ' wcnsvc, 10 to 12 in wsVe1 and 13 to 15 in wsVe2.
                                            ' Each index is the column minus the triple's first
                                            ' column; for example, column 14 goes to wsVe2(1).
                                            wcnsvc(ic - 7) = o
                                        Case 10, 11, 12
                                            wsVe1(ic - 10) = o
                                        Case 13, 14, 15
                                            wsVe2(ic - 13) = o
                                        Case 16
                                            ' Column 16 (t1) must be at least 1, column 17 (t2)
                                            ' may be 0, and list entries start at column 18.
                                            If idGm <= 0 Then
                                                Return numRow.ToString() & "行目のソリッドデータ" &
                                                           "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                                           STR_excel(ic - 2) & "には1以上を入力して下さい。"
                                            End If
                                            .t1 = idGm
                                        Case 17
                                            If idGm < 0 Then
                                                Return numRow.ToString() & "行目のソリッドデータ" &
                                                           "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                                           STR_excel(ic - 2) & "には0以上を入力して下さい。"
                                            End If
                                            .t2 = idGm
                                        Case Else
                                            ' For 135/136 the list is not capped, so every
                                            ' non-blank column from 18 onward is appended.
                                            ReDim Preserve wDvs(dvcnt)
                                            wDvs(dvcnt) = idGm
                                            dvcnt += 1
                                    End Select
                            End Select
                        End If
                    Else
                        ' A blank pid inherits the pid of the previous slot, so consecutive rows
                        ' can share one pid by leaving the column empty. For the first solid this
                        ' reads whatever slot num.Geometry - 1 holds.
                        If ic = 2 Then
                            Gm(num.Geometry).pid = Gm(num.Geometry - 1).pid
                        Else
                            Select Case .iType
                                Case Is = 130, Is = 131
                                    Select Case ic
                                        Case 6
                                            ' A blank column 6 is an error in depth modes 1 and 2.
                                            ' In mode 0 it passes here, but wcnsvc(0) stays 0 and
                                            ' the final positivity check rejects it, so the value
                                            ' is needed in every mode.
                                            If .iDepthMode = 1 Then
                                                Return numRow.ToString() & "行目のソリッドデータ" &
                                        "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                          STR_excel(ic - 2) & "は必ず入力して下さい。"
                                            ElseIf .iDepthMode = 2 Then

                                                Return numRow.ToString() & "行目のソリッドデータ" &
                                        "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                          STR_excel(ic - 2) & "は必ず入力して下さい。"
                                            End If
                                        Case 7, 8
                                            ' Columns 7 and 8 (p2, p3) are required only when the
                                            ' direction mode is 3 to 5.
                                            Select Case .iDirMode
                                                Case 3 To 5
                                                    Return numRow.ToString() & "行目のソリッドデータ" &
                                                        "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                                        STR_excel(ic - 2) & "は必ず入力して下さい。"
                                            End Select
                                        ' Column 9, the surface ID, is required in every mode,
                                        ' while a blank column 10 is allowed.
                                        Case Is = 9
                                            Return numRow.ToString() & "行目のソリッドデータ" &
                                                 "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                                   STR_excel(ic - 2) & "は必ず入力して下さい。"
                                    End Select
                                Case Is = 132
                                    Select Case ic
                                        ' For 132, size1 and both origin columns are always
                                        ' required. size2 is required for shapes 0, 1 and 3, and
                                        ' size3 for shapes 0 to 3, which matches the range checks
                                        ' after the loop.
                                        Case 6
                                            Return numRow.ToString() & "行目のソリッドデータ" &
                                        "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                            STR_excel(ic - 2) & "は必ず入力して下さい。"
                                        Case 7
                                            If .iShape = 0 Or .iShape = 1 Or .iShape = 3 Then
                                                Return numRow.ToString() & "行目のソリッドデータ" &
                                    "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                         STR_excel(ic - 2) & "は必ず入力して下さい。"
                                            End If
                                        Case 8
                                            If .iShape >= 0 And .iShape <= 3 Then
                                                Return numRow.ToString() & "行目のソリッドデータ" &
                               "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                STR_excel(ic - 2) & "は必ず入力して下さい。"
                                            End If
                                        Case 9
                                            Return numRow.ToString() & "行目のソリッドデータ" &
                        "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                    STR_excel(ic - 2) & "は必ず入力して下さい。"
                                        Case 10
                                            Return numRow.ToString() & "行目のソリッドデータ" &
                                    "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                         STR_excel(ic - 2) & "は必ず入力して下さい。"

                                    End Select
                                Case Is = 135, Is = 136
                                    Select Case ic
                                        Case 7 To 9
                                            ' Depth mode 1 needs only column 7, and depth mode 2
                                            ' needs all of columns 7 to 9. Mode 0 leaves them
                                            ' optional here, but the final check still requires
                                            ' wcnsvc(0) > 0.
                                            If .iDepthMode = 1 And ic = 7 Then
                                                Return numRow.ToString() & "行目のソリッドデータ" &
                                         "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                        STR_excel(ic - 2) & "は必ず入力して下さい。"
                                            ElseIf .iDepthMode = 2 Then
                                                Return numRow.ToString() & "行目のソリッドデータ" &
                                         "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                        STR_excel(ic - 2) & "は必ず入力して下さい。"
                                            End If
                                        Case 10 To 15
                                            ' The six direction components in columns 10 to 15 are
                                            ' required only when the direction mode is 3 to 5.
                                            Select Case .iDirMode
                                                Case 3 To 5
                                                    Return numRow.ToString() & "行目のソリッドデータ" &
                                        "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                        STR_excel(ic - 2) & "は必ず入力して下さい。"
                                            End Select
                                        Case Is = 16
                                            ' Column 16 (t1) is required for both 135 and 136,
                                            ' while blank columns 17 onward are allowed.
                                            Return numRow.ToString() & "行目のソリッドデータ" &
                                 "の" & STR_excel(ic - 2) & "をチェックして下さい。" & vbLf &
                                  STR_excel(ic - 2) & "は必ず入力して下さい。"
                                    End Select


                            End Select
                        End If
                    End If
                Next
                ' These range checks run after the loop because a blank column leaves its element
                ' at 0 and must be judged together with the mode. Example: a 132 row with shape 3
                ' and size1 = 0 passes, since 0 or more is allowed, but the same size with shape 0
                ' returns the "greater than 0" message.
                Select Case .iType
                    Case Is = 130, Is = 131
                        If .iDepthMode = 0 Then
                            If wcnsvc(0) <= 0 Then
                                Return numRow.ToString() & "行目のソリッドデータ" &
                                        "の" & STR_excel(4) & "をチェックして下さい。" & vbLf &
                                        STR_excel(4) & "は0より大きい値を入力して下さい。"
                            End If
                        End If
                    Case Is = 132
                        Select Case .iShape
                            Case 0, 1, 2, 4, 5
                                If wcnsvc(0) <= 0 Then
                                    Return numRow.ToString() & "行目のソリッドデータ" &
                                        "の" & STR_excel(4) & "をチェックして下さい。" & vbLf &
                                    STR_excel(4) & "は0より大きい値を入力して下さい。"
                                End If
                            Case 3
                                If wcnsvc(0) < 0 Then
                                    Return numRow.ToString() & "行目のソリッドデータ" &
                                        "の" & STR_excel(4) & "をチェックして下さい。" & vbLf &
                                             STR_excel(4) & "は0以上を入力して下さい。"
                                End If
                        End Select
                        ' size2 is checked only for shapes 0 and 1, where it must exceed 0, and
                        ' shape 3, where it may be 0. Other shapes leave it unchecked.
                        Select Case .iShape
                            Case 0, 1
                                If wcnsvc(1) <= 0 Then
                                    Return numRow.ToString() & "行目のソリッドデータ" &
                               "の" & STR_excel(5) & "をチェックして下さい。" & vbLf &
                               STR_excel(5) & "は0より大きい値を入力して下さい。"
                                End If
                            Case 3
                                If wcnsvc(1) < 0 Then
                                    Return numRow.ToString() & "行目のソリッドデータ" &
                               "の" & STR_excel(5) & "をチェックして下さい。" & vbLf &
                               STR_excel(5) & "は0以上を入力して下さい。"
                                End If
                        End Select
                        ' size3 must exceed 0 for shapes 0 to 3. Shapes 4 and 5 do not check it
                        ' and do not require it.
                        Select Case .iShape
                            Case 0 To 3
                                If wcnsvc(2) <= 0 Then
                                    Return numRow.ToString() & "行目のソリッドデータ" &
                               "の" & STR_excel(6) & "をチェックして下さい。" & vbLf &
                               STR_excel(6) & "は0より大きい値を入力して下さい。"
                                End If
                        End Select
                    ' In depth mode 0 the first depth component must be positive. The message
                    ' names column 7 through index 5 of the label list.
                    Case Is = 135, Is = 136
                        If .iDepthMode = 0 Then
                            If wcnsvc(0) <= 0 Then
                                Return numRow.ToString() & "行目のソリッドデータ" &
                                        "の" & STR_excel(5) & "をチェックして下さい。" & vbLf &
                                        STR_excel(5) & "は0より大きい値を入力して下さい。"
                            End If
                        End If
                End Select
                ' The arrays are attached only at this point. The earlier arrays of this slot,
                ' whatever they held, are replaced by the ones built in this call.
                .c1 = wcnsvc
                .sVe1 = wsVe1
                .sVe2 = wsVe2
                .Dvs = wDvs
            End With

            ' An empty string is the success signal, and any non-empty return is an error message.
            Return ""
        Catch ex As System.Exception
            ' Any exception while reading the row becomes a message carrying the row number,
            ' exception text and stack trace, so the function returns a string instead of
            ' throwing.
            Return "｢ソリッド｣" &
              "インプットデータの読込み中に" &
               "予期しないエラーが発生しました。" &
                   numRow.ToString() & "行目をチェックして下さい。" & vbLf &
                     ex.Message & vbLf &
                   ex.StackTrace
        End Try
    End Function

#End Region

End Module
