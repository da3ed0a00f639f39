' Reads the rows of the surface sheet into the shared geometry records Gm, advancing the shared
' counter num.Geometry once per row and registering each row's ID in InIdx, which is also how
' duplicate IDs are caught. SprGetSurface walks rows top to bottom and, within a row, focusable
' columns left to right. It validates each cell by the exact text of its column header and by the
' row's TYPE code. Blank cells in later rows inherit values from earlier records, tracked in local
' variables that hold the index of the last accepted record of each type, so row order matters.
' The first failing cell ends the read with a message; success returns an empty string.
Partial Module MdSprGet
    ''' <summary>
    ''' Returns an empty string when every row is accepted. Otherwise it returns the message for the
    ''' first failing check, usually after calling SprTopLeftActive with that cell's row and column.
    ''' Records written to Gm and InIdx before the failure stay in place, and num.Geometry stays
    ''' advanced, because nothing here rolls them back. Any exception thrown while reading is caught
    ''' and returned as a message carrying the exception text and stack trace, so callers only ever
    ''' see a string.
    ''' </summary>
    Public Function SprGetSurface(SprObj As Object) As String
        Dim ErrStr As String
        Dim ErrMsg As String
        ' id, pid and dbl are shared TryParse targets for every column case, so each holds only
        ' the value of the most recently parsed cell, not anything tied to its name.
        Dim id As Integer
        Dim pid As Integer
        Dim dbl As Double
        ' Max is reused as the column index of every column loop below; it is not a maximum.
        Dim Max As Integer

        ' Column index of the first header containing 分割数1. Division-count cells are stored in Dv
        ' at their offset from this column. It stays 0 when no header matches.
        Dim MCol_End As Integer

        ' ID1 to ID5 hold Gm indices of the most recent accepted record of certain types: ID1 for
        ' 103, 104 or 107; ID2 for 104; ID3 for 106 or 126; ID4 for 107; ID5 for 108. They persist
        ' across rows, and 0 means no such record has been read in this call, which turns a blank
        ' inherited cell into an error.
        Dim ID1 As Integer
        Dim ID2 As Integer
        Dim ID3 As Integer
        Dim ID4 As Integer
        Dim ID5 As Integer

        ' col_ID3 to col_ID6 hold the index of the last record of type 103, 104, 107 and 108
        ' respectively. A blank coordinate cell of that type copies from this record.
        Dim col_ID3 As Integer
        Dim col_ID4 As Integer
        Dim col_ID5 As Integer
        Dim col_ID6 As Integer

        ' Lid1 and Lid2 are declared once for the whole sheet, not per row. Each append goes
        ' through ReDim Preserve, which allocates a new array, so an array already handed to an
        ' earlier record's lid or lid2 is not written by later rows.
        Dim Lid1() As Integer
        Dim Lid2() As Integer

        Try
            ' ErrMsg receives the text returned by the CellCheck helpers; an empty result means
            ' the referenced ID passed.
            ErrMsg = ""

            With SprObj
                ' Selects the sheet through GetSheetIndex by its tab name; every cell and header
                ' read below goes through the active sheet chosen here.
                .ActiveSheetIndex = GetSheetIndex(SprObj, "サーフェイス")
                With .ActiveSheet

                    ' Header row 0 is scanned for the first column whose text contains 分割数1. That
                    ' column anchors the division-count offsets computed for each row.
                    For Max = 0 To .ColumnCount - 1
                        If InStr(.ColumnHeader.Cells(0, Max).Text, "分割数1") > 0 Then
                            MCol_End = Max
                            Exit For
                        End If
                    Next

                    ' Rows are read from the top, and reading stops at the first row whose cells
                    ' are all blank, so rows below such a gap are never read.
                    For i As Integer = 0 To .RowCount - 1
                        ' Per-row state starts here. nId1 and nId2 count the entries of the two ID
                        ' lists, and nDv counts the division counts. iDv becomes nonzero at the
                        ' blank ID column that splits a type-105 row into its two lists. c1 to c4
                        ' collect X, Y and Z of up to four points.
                        Dim Flg As Boolean = False
                        Dim nId1 As Integer = 0
                        Dim nId2 As Integer = 0
                        Dim nDv As Integer = 0
                        Dim Dv(0) As Integer
                        Dim iDv As Integer = 0

                        Dim c1(2) As Double
                        Dim c2(2) As Double
                        Dim c3(2) As Double
                        Dim c4(2) As Double

                        ' Flg records whether any cell in the row has non-blank trimmed text,
                        ' whether or not that cell can take focus.
                        For Max = 0 To .ColumnCount - 1
                            With .Cells(i, Max)
                                If .Text.Trim.Length <> 0 Then
                                    Flg = True
                                    Exit For
                                End If
                            End With
                        Next

                        ' This Exit For leaves the row loop itself, so the first blank row ends
                        ' the whole sheet.
                        If Flg = False Then Exit For

                        ' Column 0 must be filled on every non-blank row, even though the message
                        ' speaks of the first row.
                        If .Cells(i, 0).Text.Trim.Length = 0 Then
                            SprTopLeftActive(SprObj, i, 0)
                            ErrStr = "最初の行の" & .ColumnHeader.Cells(0, 0).Text & "は必ず入力して下さい。"
                            Return ErrStr
                        End If

                        ' Only the sheet's first row must fill columns 1 and 2, when they can take
                        ' focus. Later rows may leave them blank and inherit through the
                        ' blank-cell branch below.
                        If i = 0 Then
                            For Max = 1 To 2
                                If .cells(i, Max).CanFocus Then
                                    If .Cells(i, Max).Text.Length = 0 Then
                                        SprTopLeftActive(SprObj, i, Max)
                                        ErrStr = "最初の行の" & .ColumnHeader.Cells(0, Max).Text & "は必ず入力して下さい。"
                                        Return ErrStr
                                    End If
                                End If
                            Next
                        End If

                        ' The record index is advanced before any cell of the row is validated.
                        ' Because the counter is not reset here, this sheet's records follow any
                        ' already counted in num.Geometry.
                        num.Geometry += 1

                        ' Each cell is handled according to its header text. Cells whose CanFocus
                        ' is false are skipped entirely: they are neither read, nor inherited, nor
                        ' required.
                        For Max = 0 To .ColumnCount - 1
                            If .cells(i, Max).CanFocus Then
                                ' A blank ID cell is rejected here, before the blank-cell branch,
                                ' so every accepted record carries its own ID.
                                If .ColumnHeader.Cells(0, Max).Text = "ID" Then
                                    If .Cells(i, Max).Text.Length = 0 Then
                                        SprTopLeftActive(SprObj, i, Max)
                                        ErrStr = .ColumnHeader.Cells(0, Max).Text & "は必ず入力して下さい。"
                                        Return ErrStr
                                    End If
                                End If

                                If .Cells(i, Max).Text.Length <> 0 Then
                                    ' Dispatch uses the exact header text, so the multi-line
                                    ' headers must match, including their vbLf separators. Any
                                    ' header not listed falls to the pattern checks in Case Else.
                                    Select Case .ColumnHeader.Cells(0, Max).Text
                                        Case "TYPE"
                                            ' TYPE sets both the display text and the numeric code
                                            ' iType from the cell's Value. Later columns branch on
                                            ' Gm(num.Geometry).iType, so they see the type only if
                                            ' the TYPE column lies to their left.
                                            Gm(num.Geometry).Type = .Cells(i, Max).Text
                                            Gm(num.Geometry).iType = .Cells(i, Max).Value

                                        Case "ID"
                                            ' An ID must parse as an integer in 1 to MAX_INDEX and
                                            ' be unused in InIdx. Any nonzero InIdx(id).Gm, from
                                            ' this sheet or from records already present, counts
                                            ' as a duplicate.
                                            If Integer.TryParse(.Cells(i, Max).Text, id) = False Then
                                                'err
                                                SprTopLeftActive(SprObj, i, Max)
                                                ErrStr = .ColumnHeader.Cells(0, Max).Text & "には整数を入力して下さい。"
                                                Return ErrStr
                                            End If
                                            If id <= 0 Then
                                                SprTopLeftActive(SprObj, i, Max)
                                                ErrStr = .ColumnHeader.Cells(0, Max).Text & "には1以上を入力して下さい。"
                                                Return ErrStr
                                            End If
                                            If id > MAX_INDEX Then
                                                SprTopLeftActive(SprObj, i, Max)
                                                ErrStr = "サーフェイスIDが最大値を超えています。IDの最大値は" & MAX_INDEX & "です。"
                                                Return ErrStr
                                            End If
                                            If InIdx(id).Gm <> 0 Then
                                                '重複
                                                SprTopLeftActive(SprObj, i, Max)
                                                ErrStr = "サーフェイスIDが他のジオメトリIDと重複しています。同じIDは使用しないで下さい。1"
                                                Return ErrStr
                                            End If

                                            ' Stores the ID in the record and registers the
                                            ' reverse mapping, so the same ID on a later row fails
                                            ' the duplicate check.
                                            Gm(num.Geometry).id = id
                                            InIdx(id).Gm = num.Geometry

                                        Case "PID"
                                            ' PID 0 is accepted without a lookup. A nonzero PID
                                            ' must already be registered as a plate property,
                                            ' shown by a nonzero InIdx(pid).Sh.
                                            If Integer.TryParse(.Cells(i, Max).Text, pid) = False Then
                                                'err
                                                SprTopLeftActive(SprObj, i, Max)
                                                ErrStr = .ColumnHeader.Cells(0, Max).Text & "には整数を入力して下さい。"
                                                Return ErrStr
                                            End If
                                            If pid < 0 Then
                                                'err
                                                SprTopLeftActive(SprObj, i, Max)
                                                ErrStr = .ColumnHeader.Cells(0, Max).Text & "には0以上を入力して下さい。"
                                                Return ErrStr
                                            End If
                                            If pid <> 0 AndAlso InIdx(pid).Sh = 0 Then
                                                'err
                                                SprTopLeftActive(SprObj, i, Max)
                                                ErrStr = "板プロパティIDに" & pid.ToString & "が入力されていません。"
                                                Return ErrStr
                                            End If
                                            Gm(num.Geometry).pid = pid

                                        Case "角度" & vbLf & "幅" & vbLf & "半径"
                                            ' The shared angle/width/radius column must be a
                                            ' positive real number. The value is always stored in
                                            ' Ang and, depending on iType, also in Width (106,
                                            ' 126) or Rad (107, 108).
                                            If Double.TryParse(.Cells(i, Max).Text, dbl) = False Then
                                                'err
                                                SprTopLeftActive(SprObj, i, Max)
                                                ErrStr = .ColumnHeader.Cells(0, Max).Text & "には実数を入力して下さい。"
                                                Return ErrStr
                                            End If
                                            If dbl <= 0 Then
                                                'err
                                                SprTopLeftActive(SprObj, i, Max)
                                                ErrStr = .ColumnHeader.Cells(0, Max).Text & "には0以外を入力して下さい。"
                                                Return ErrStr
                                            End If
                                            Gm(num.Geometry).Ang = dbl
                                            ' The empty Case 105 keeps type 105 out of the other
                                            ' branches, so it keeps only Ang. Example: a type-107
                                            ' row with 2.5 here ends with Ang = 2.5 and Rad = 2.5.
                                            Select Case Gm(num.Geometry).iType
                                                Case 105
                                                Case 104
                                                    Gm(num.Geometry).Ang = dbl
                                                Case 106, 126
                                                    Gm(num.Geometry).Width = dbl
                                                Case 107, 108
                                                    Gm(num.Geometry).Rad = dbl
                                            End Select

                                        Case "－" & vbLf & "高さ" & vbLf & "上面半径"
                                            ' Type 107 accepts zero in this column, while every
                                            ' other type requires a positive value. Only 106 and
                                            ' 126 (Hei) and 107 (RadT) keep the value, so other
                                            ' types validate it and then discard it.
                                            If Double.TryParse(.Cells(i, Max).Text, dbl) = False Then
                                                'err
                                                SprTopLeftActive(SprObj, i, Max)
                                                ErrStr = .ColumnHeader.Cells(0, Max).Text & "には実数を入力して下さい。"
                                                Return ErrStr
                                            End If

                                            Select Case Gm(num.Geometry).iType
                                                Case 107
                                                    If dbl < 0 Then
                                                        'err
                                                        SprTopLeftActive(SprObj, i, Max)
                                                        ErrStr = .ColumnHeader.Cells(0, Max).Text & "には0以上を入力して下さい。"
                                                        Return ErrStr
                                                    End If
                                                Case Else
                                                    If dbl <= 0 Then
                                                        'err
                                                        SprTopLeftActive(SprObj, i, Max)
                                                        ErrStr = .ColumnHeader.Cells(0, Max).Text & "には0以外を入力して下さい。"
                                                        Return ErrStr
                                                    End If
                                            End Select

                                            Select Case Gm(num.Geometry).iType
                                                Case 106, 126
                                                    Gm(num.Geometry).Hei = dbl
                                                Case 107
                                                    Gm(num.Geometry).RadT = dbl
                                            End Select

                                        Case "座標系"
                                            ' The coordinate system stores the cell's Value, not
                                            ' its text.
                                            Gm(num.Geometry).iRota = .Cells(i, Max).Value

                                        Case Else
                                            ' Coordinate headers are recognised by characters 1
                                            ' and 2 being 座標. The first character names the axis
                                            ' and the last the point number; for example, Y座標3
                                            ' stores into c3(1).
                                            If .ColumnHeader.Cells(0, Max).Text.substring(1, 2) = "座標" Then
                                                Select Case Gm(num.Geometry).iType
                                                    ' Only these types parse coordinates; filled
                                                    ' coordinate cells of any other type are ignored
                                                    ' without error.
                                                    Case 91, 103, 104, 106, 107, 108, 126
                                                        If Double.TryParse(.Cells(i, Max).Text, dbl) = False Then
                                                            SprTopLeftActive(SprObj, i, Max)
                                                            ErrStr = .ColumnHeader.Cells(0, Max).Text & "には実数を入力して下さい。"
                                                            Return ErrStr
                                                        End If

                                                        Dim Col As Integer
                                                        ' Right returns a String that is assigned to an
                                                        ' Integer by implicit conversion. A point number
                                                        ' outside 1 to 4 matches no case below and stores
                                                        ' nothing.
                                                        Col = Right(.ColumnHeader.Cells(0, Max).Text, 1)

                                                        Dim KeyTemp As String
                                                        Dim KeyNumber As Integer

                                                        KeyTemp = Left(.ColumnHeader.Cells(0, Max).Text, 1)

                                                        Select Case KeyTemp
                                                            Case "X"
                                                                KeyNumber = 0
                                                            Case "Y"
                                                                KeyNumber = 1
                                                            Case "Z"
                                                                KeyNumber = 2
                                                        End Select

                                                        Select Case Col
                                                            Case 1
                                                                c1(KeyNumber) = dbl
                                                            Case 2
                                                                c2(KeyNumber) = dbl
                                                            Case 3
                                                                c3(KeyNumber) = dbl
                                                            Case 4
                                                                c4(KeyNumber) = dbl
                                                        End Select
                                                        ' nId1 ends as the point number of the last filled
                                                        ' coordinate column; for example, filling X座標1 to
                                                        ' Z座標4 gives 4. For 91, 107, 108 and 126 it is saved
                                                        ' as nId. It is reset when ID1 is reached.
                                                        nId1 = Col
                                                End Select
                                            End If

                                            ' ID columns are recognised by the prefix ID, and
                                            ' reaching ID1 restarts the list count. A coordinate
                                            ' column placed right of ID1 would overwrite that
                                            ' count with its point number.
                                            If Left(.ColumnHeader.Cells(0, Max).Text, 2) = "ID" Then
                                                If .ColumnHeader.Cells(0, Max).Text = "ID1" Then
                                                    nId1 = 0
                                                End If

                                                Select Case Gm(num.Geometry).iType
                                                    Case 80 To 83, 100 To 106
                                                        If Integer.TryParse(.Cells(i, Max).Text, id) = False Then
                                                            'err
                                                            SprTopLeftActive(SprObj, i, Max)
                                                            ErrStr = .ColumnHeader.Cells(0, Max).Text & "には整数を入力して下さい。"
                                                            Return ErrStr
                                                        End If

                                                        ' Types 80 to 83 and 103 to 105 accept negative IDs
                                                        ' but not 0. Their reference checks use Math.Abs, so
                                                        ' only the magnitude must exist while the sign is
                                                        ' stored as entered. Types 100 to 102 and 106 need 1
                                                        ' or more.
                                                        Select Case Gm(num.Geometry).iType
                                                            Case 80 To 83, 103 To 105
                                                                If id = 0 Then
                                                                    SprTopLeftActive(SprObj, i, Max)
                                                                    ErrStr = .ColumnHeader.Cells(0, Max).Text & "には0以外を入力して下さい。"
                                                                    Return ErrStr
                                                                End If
                                                            Case Else
                                                                If id <= 0 Then
                                                                    'err
                                                                    SprTopLeftActive(SprObj, i, Max)
                                                                    ErrStr = .ColumnHeader.Cells(0, Max).Text & "には1以上を入力して下さい。"
                                                                    Return ErrStr
                                                                End If
                                                        End Select

                                                        ' Each reference is checked by the helper for its
                                                        ' kind: curves for 80 and 100 to 105, solid surfaces
                                                        ' for 82 and 83, and points for 81 and 106. A
                                                        ' nonempty helper message is prefixed with the kind
                                                        ' and returned.
                                                        Select Case Gm(num.Geometry).iType
                                                            Case 80, 100 To 105
                                                                ErrMsg = CellCheckCurve(SprObj, i, Max, Math.Abs(id))
                                                                If ErrMsg.Length <> 0 Then
                                                                    SprTopLeftActive(SprObj, i, Max)
                                                                    ErrMsg = "カーブIDをチェックして下さい。 " & vbLf & ErrMsg
                                                                    ErrStr = ErrMsg
                                                                    Return ErrStr
                                                                End If
                                                            Case 82, 83
                                                                ErrMsg = CellCheckSolidSurface(SprObj, i, Max, Math.Abs(id))
                                                                If ErrMsg.Length <> 0 Then
                                                                    SprTopLeftActive(SprObj, i, Max)
                                                                    ErrMsg = "サーフェイスIDをチェックして下さい。 " & vbLf & ErrMsg
                                                                    ErrStr = ErrMsg
                                                                    Return ErrStr
                                                                End If
                                                            Case 81, 106
                                                                ErrMsg = CellCheckPoint(SprObj, i, Max, id)
                                                                If ErrMsg.Length <> 0 Then
                                                                    SprTopLeftActive(SprObj, i, Max)
                                                                    ErrMsg = "ポイントIDをチェックして下さい。 " & vbLf & ErrMsg
                                                                    ErrStr = ErrMsg
                                                                    Return ErrStr
                                                                End If
                                                        End Select

                                                        ' Until a type-105 row has set iDv, every ID goes to
                                                        ' Lid1; after that, IDs go to Lid2. Each ID grows
                                                        ' its list by one slot, so IDs 5 and -7 give Lid1 =
                                                        ' {5, -7} and nId1 = 2.
                                                        If iDv = 0 Then
                                                            ReDim Preserve Lid1(nId1)
                                                            Lid1(nId1) = id
                                                            nId1 += 1
                                                        Else
                                                            ReDim Preserve Lid2(nId2)
                                                            Lid2(nId2) = id
                                                            nId2 += 1
                                                        End If
                                                End Select
                                            End If

                                            ' Division-count columns, whose headers start with
                                            ' 分割数, are kept only for types 80, 81, 91 and 100 to
                                            ' 127, and each value must be -1 or more. For other
                                            ' types they are ignored.
                                            If .ColumnHeader.Cells(0, Max).Text.substring(0, 3) = "分割数" Then
                                                Select Case Gm(num.Geometry).iType
                                                    Case 80, 81, 91, 100 To 127
                                                        If Integer.TryParse(.Cells(i, Max).Text, id) = False Then
                                                            'err
                                                            SprTopLeftActive(SprObj, i, Max)
                                                            ErrStr = .ColumnHeader.Cells(0, Max).Text & "には整数を入力して下さい。"
                                                            Return ErrStr
                                                        End If
                                                        If id < -1 Then
                                                            SprTopLeftActive(SprObj, i, Max)
                                                            ErrStr = .ColumnHeader.Cells(0, Max).Text & "には-1以上を入力して下さい。"
                                                            Return ErrStr
                                                        End If

                                                        ' Dv is indexed by column offset from the 分割数1
                                                        ' column, so a blank column leaves a 0 gap and nDv
                                                        ' ends one past the last filled offset. Example:
                                                        ' with 分割数1 at column 20 and only column 22 filled,
                                                        ' Dv = {0, 0, v} and nDv = 3.
                                                        nDv = Max - MCol_End
                                                        ReDim Preserve Dv(nDv)
                                                        Dv(nDv) = id
                                                        nDv += 1
                                                End Select
                                            End If
                                    End Select
                                Else
                                    ' Blank focusable cells are handled here. For every record
                                    ' except the one at index 1, selected columns either inherit a
                                    ' value from an earlier record or are reported as required.
                                    If num.Geometry <> 1 Then
                                        Select Case .ColumnHeader.Cells(0, Max).Text
                                            Case "PID"
                                                ' PID copies from the record at the preceding index,
                                                ' whatever its type. The copied value is verified
                                                ' after the column loop.
                                                Gm(num.Geometry).pid = Gm(num.Geometry - 1).pid

                                            Case "座標系"
                                                ' The coordinate system is copied from the last
                                                ' record of type 103, 104 or 107, whatever type the
                                                ' current row is; if no such record exists yet, it
                                                ' is an error.
                                                If ID1 = 0 Then
                                                    SprTopLeftActive(SprObj, i, Max)
                                                    ErrStr = "最初の" & .ColumnHeader.Cells(0, Max).Text & "は必ず入力して下さい。"
                                                    Return ErrStr
                                                Else
                                                    Gm(num.Geometry).iRota = Gm(ID1).iRota
                                                End If

                                            Case "角度" & vbLf & "幅" & vbLf & "半径"
                                                ' Each type inherits from the last record of its own
                                                ' group: 104 takes Ang from ID2, 106 and 126 take
                                                ' Width from ID3, 107 takes Rad from ID4, and 108
                                                ' takes Rad from ID5. Type 105 leaves its fields as
                                                ' they are.
                                                Select Case Gm(num.Geometry).iType
                                                    Case 105
                                                    Case 104
                                                        If ID2 = 0 Then
                                                            SprTopLeftActive(SprObj, i, Max)
                                                            ErrStr = "最初の" & .ColumnHeader.Cells(0, Max).Text & "は必ず入力して下さい。"
                                                            Return ErrStr
                                                        Else
                                                            Gm(num.Geometry).Ang = Gm(ID2).Ang
                                                        End If
                                                    Case 106, 126
                                                        If ID3 = 0 Then
                                                            SprTopLeftActive(SprObj, i, Max)
                                                            ErrStr = "最初の" & .ColumnHeader.Cells(0, Max).Text & "は必ず入力して下さい。"
                                                            Return ErrStr
                                                        Else
                                                            Gm(num.Geometry).Width = Gm(ID3).Width
                                                        End If
                                                    Case 107
                                                        If ID4 = 0 Then
                                                            SprTopLeftActive(SprObj, i, Max)
                                                            ErrStr = "最初の" & .ColumnHeader.Cells(0, Max).Text & "は必ず入力して下さい。"
                                                            Return ErrStr
                                                        Else
                                                            Gm(num.Geometry).Rad = Gm(ID4).Rad
                                                        End If
                                                    Case 108
                                                        If ID5 = 0 Then
                                                            SprTopLeftActive(SprObj, i, Max)
                                                            ErrStr = "最初の" & .ColumnHeader.Cells(0, Max).Text & "は必ず入力して下さい。"
                                                            Return ErrStr
                                                        Else
                                                            Gm(num.Geometry).Rad = Gm(ID5).Rad
                                                        End If
                                                End Select

                                            Case "－" & vbLf & "高さ" & vbLf & "上面半径"
                                                ' For the height column, 106 and 126 inherit Hei
                                                ' from ID3 and 107 inherits RadT from ID4. Type 105
                                                ' needs nothing, and 108 is not handled here.
                                                Select Case Gm(num.Geometry).iType
                                                    Case 105
                                                    ' For type 104, a blank in this column copies Ang
                                                    ' from the last type-104 record when this row has
                                                    ' no angle of its own yet.
                                                    Case 104
                                                        If ID2 = 0 Then
                                                            SprTopLeftActive(SprObj, i, Max)
                                                            ErrStr = "最初の" & .ColumnHeader.Cells(0, Max).Text & "は必ず入力して下さい。"
                                                            Return ErrStr
                                                        ElseIf Gm(num.Geometry).Ang = 0 Then
                                                            Gm(num.Geometry).Ang = Gm(ID2).Ang
                                                        End If
                                                    Case 106, 126
                                                        If ID3 = 0 Then
                                                            SprTopLeftActive(SprObj, i, Max)
                                                            ErrStr = "最初の" & .ColumnHeader.Cells(0, Max).Text & "は必ず入力して下さい。"
                                                            Return ErrStr
                                                        Else
                                                            Gm(num.Geometry).Hei = Gm(ID3).Hei
                                                        End If
                                                    Case 107
                                                        If ID4 = 0 Then
                                                            SprTopLeftActive(SprObj, i, Max)
                                                            ErrStr = "最初の" & .ColumnHeader.Cells(0, Max).Text & "は必ず入力して下さい。"
                                                            Return ErrStr
                                                        Else
                                                            Gm(num.Geometry).RadT = Gm(ID4).RadT
                                                        End If
                                                End Select

                                            Case Else
                                                If .ColumnHeader.Cells(0, Max).Text.substring(1, 2) = "座標" Then
                                                    ' A blank coordinate for 103, 104, 107 or 108 copies
                                                    ' the same axis of the same point from the last
                                                    ' record of the same type, found through col_ID3 to
                                                    ' col_ID6. nId1 still advances to that point number.
                                                    Select Case Gm(num.Geometry).iType
                                                        Case 103, 104, 107, 108
                                                            Dim Col As Integer
                                                            Col = Right(.ColumnHeader.Cells(0, Max).Text, 1)

                                                            Dim KeyTemp As String
                                                            Dim KeyNumber As Integer
                                                            Dim Pr As Integer

                                                            KeyTemp = Left(.ColumnHeader.Cells(0, Max).Text, 1)

                                                            Select Case KeyTemp
                                                                Case "X"
                                                                    KeyNumber = 0
                                                                Case "Y"
                                                                    KeyNumber = 1
                                                                Case "Z"
                                                                    KeyNumber = 2
                                                            End Select

                                                            Select Case Gm(num.Geometry).iType
                                                                Case 103
                                                                    Pr = col_ID3
                                                                Case 104
                                                                    Pr = col_ID4
                                                                Case 107
                                                                    Pr = col_ID5
                                                                Case 108
                                                                    Pr = col_ID6
                                                            End Select

                                                            Select Case Col
                                                                Case 1
                                                                    c1(KeyNumber) = Gm(Pr).c1(KeyNumber)
                                                                Case 2
                                                                    c2(KeyNumber) = Gm(Pr).c2(KeyNumber)
                                                                Case 3
                                                                    c3(KeyNumber) = Gm(Pr).c3(KeyNumber)
                                                                Case 4
                                                                    c4(KeyNumber) = Gm(Pr).c4(KeyNumber)
                                                            End Select
                                                            nId1 = Col
                                                    End Select
                                                End If

                                                ' Required ID columns are judged by the number after
                                                ' ID: 80 and 82 need ID1; 83, 101 and 102 need ID1
                                                ' and ID2; 100 needs ID1 to ID3. A blank beyond
                                                ' these is accepted, and later filled IDs still
                                                ' append.
                                                Select Case Gm(num.Geometry).iType
                                                    Case 80
                                                        If Left(.ColumnHeader.Cells(0, Max).Text, 2) = "ID" Then
                                                            If CInt(.ColumnHeader.Cells(0, Max).Text.replace("ID", "")) <= 1 Then
                                                                SprTopLeftActive(SprObj, i, Max)
                                                                ErrStr = .ColumnHeader.Cells(0, Max).Text & "は必ず入力して下さい。"
                                                                Return ErrStr
                                                            End If
                                                        End If

                                                    Case 82
                                                        If Left(.ColumnHeader.Cells(0, Max).Text, 2) = "ID" Then
                                                            If CInt(.ColumnHeader.Cells(0, Max).Text.replace("ID", "")) <= 1 Then
                                                                SprTopLeftActive(SprObj, i, Max)
                                                                ErrStr = "ソリッド上のサーフェイスIDは最低1つは入力して下さい。"
                                                                Return ErrStr
                                                            End If
                                                        End If

                                                    Case 83
                                                        If Left(.ColumnHeader.Cells(0, Max).Text, 2) = "ID" Then
                                                            If CInt(.ColumnHeader.Cells(0, Max).Text.replace("ID", "")) <= 2 Then
                                                                SprTopLeftActive(SprObj, i, Max)
                                                                ErrStr = "バウンダリサーフェスIDと最低1つのサーフェイスIDは必ず入力して下さい。"
                                                                Return ErrStr
                                                            End If
                                                        End If

                                                    Case 100
                                                        If Left(.ColumnHeader.Cells(0, Max).Text, 2) = "ID" Then
                                                            If CInt(.ColumnHeader.Cells(0, Max).Text.replace("ID", "")) <= 3 Then
                                                                SprTopLeftActive(SprObj, i, Max)
                                                                ErrStr = .ColumnHeader.Cells(0, Max).Text & "は必ず入力して下さい。"
                                                                Return ErrStr
                                                            End If
                                                        End If

                                                    Case 101, 102
                                                        If Left(.ColumnHeader.Cells(0, Max).Text, 2) = "ID" Then
                                                            If CInt(.ColumnHeader.Cells(0, Max).Text.replace("ID", "")) <= 2 Then
                                                                SprTopLeftActive(SprObj, i, Max)
                                                                ErrStr = .ColumnHeader.Cells(0, Max).Text & "は必ず入力して下さい。"
                                                                Return ErrStr
                                                            End If
                                                        End If

                                                    ' For type 105, before the separator is set only ID1
                                                    ' is required. Once iDv is nonzero, a blank ID
                                                    ' column is an error while fewer than two path curve
                                                    ' IDs have been read into Lid2.
                                                    Case 105
                                                        If Left(.ColumnHeader.Cells(0, Max).Text, 2) = "ID" Then
                                                            If iDv = 0 Then
                                                                If CInt(.ColumnHeader.Cells(0, Max).Text.replace("ID", "")) <= 1 Then
                                                                    SprTopLeftActive(SprObj, i, Max)
                                                                    ErrStr = .ColumnHeader.Cells(0, Max).Text & "は必ず入力して下さい。"
                                                                    Return ErrStr
                                                                End If
                                                            Else
                                                                If nId2 <= 1 Then
                                                                    SprTopLeftActive(SprObj, i, Max)
                                                                    ErrStr = "パスカーブidの" & .ColumnHeader.Cells(0, Max).Text & "は必ず入力して下さい。"
                                                                    Return ErrStr
                                                                End If
                                                            End If
                                                        End If

                                                    ' Type 91 needs all coordinate cells of points 1 to
                                                    ' 3, and type 126 those of points 1 and 2, on every
                                                    ' axis.
                                                    Case 91
                                                        If .ColumnHeader.Cells(0, Max).Text.substring(1, 2) = "座標" Then
                                                            If CInt(Right(.ColumnHeader.Cells(0, Max).Text, 1)) <= 3 Then
                                                                SprTopLeftActive(SprObj, i, Max)
                                                                ErrStr = .ColumnHeader.Cells(0, Max).Text & "は必ず入力して下さい。"
                                                                Return ErrStr
                                                            End If
                                                        End If

                                                    Case 126
                                                        If .ColumnHeader.Cells(0, Max).Text.substring(1, 2) = "座標" Then
                                                            If CInt(Right(.ColumnHeader.Cells(0, Max).Text, 1)) <= 2 Then
                                                                SprTopLeftActive(SprObj, i, Max)
                                                                ErrStr = .ColumnHeader.Cells(0, Max).Text & "は必ず入力して下さい。"
                                                                Return ErrStr
                                                            End If
                                                        End If
                                                End Select
                                        End Select
                                    End If

                                    ' The first blank ID column of a type-105 row becomes the
                                    ' separator. iDv takes its column index, which cannot be 0
                                    ' because column 0 is always filled, and later ID cells of the
                                    ' row go to Lid2. Unlike the checks above, this also runs for
                                    ' the record at index 1.
                                    If Gm(num.Geometry).iType = 105 Then
                                        If Left(.ColumnHeader.Cells(0, Max).Text, 2) = "ID" AndAlso iDv = 0 Then
                                            iDv = Max
                                        End If
                                    End If
                                End If
                            End If
                        Next

                        ' PID is checked again after the column loop, so a value inherited from
                        ' the previous record is also verified against the plate properties.
                        pid = Gm(num.Geometry).pid
                        If pid <> 0 AndAlso InIdx(pid).Sh = 0 Then
                            SprTopLeftActive(SprObj, i, 2)
                            ErrStr = "PIDを確認して下さい。板プロパティのPIDに" & pid.ToString & "は入力されていません。"
                            Return ErrStr
                        End If

                        ' Finalises the record: the counts, lists and points gathered for the row
                        ' are stored according to iType, after a last check on how many entries
                        ' each type needs.
                        With Gm(num.Geometry)
                            .nDv = nDv
                            ' Dvs receives this row's Dv array, which is created anew for each
                            ' row. With no division cells it holds a single 0, and nDv is 0.
                            .Dvs = Dv

                            Select Case .iType
                                Case 80 To 83, 100 To 102, 105, 106
                                    Select Case .iType
                                        Case 80
                                            If nId1 < 1 Then
                                                ' These count errors point at fixed columns (18 for
                                                ' the first ID list, 20 for the path list) rather
                                                ' than at a particular cell. The checks for 81, 100,
                                                ' 101 and 102 call no cell selection at all.
                                                SprTopLeftActive(SprObj, i, 18)
                                                ErrStr = "カーブは1つ以上入力して下さい。"
                                                Return ErrStr
                                            End If
                                        Case 81
                                            If nId1 <> 3 AndAlso nId1 <> 4 Then
                                                ErrStr = "ポイントは3又は4点入力して下さい。"
                                                Return ErrStr
                                            End If
                                        Case 82, 83
                                            If nId1 = 0 Then
                                                SprTopLeftActive(SprObj, i, 18)
                                                ErrStr = "カーブは1つ以上入力して下さい。"
                                                Return ErrStr
                                            End If
                                        ' Example: a type-100 row with ID1 to ID3 filled arrives
                                        ' with nId1 = 3 and passes; a row with ID4 also filled has
                                        ' 4 and passes too.
                                        Case 100
                                            If nId1 <> 3 AndAlso nId1 <> 4 Then
                                                ErrStr = "カーブは3又は4本入力して下さい。"
                                                Return ErrStr
                                            End If
                                        Case 101
                                            If nId1 < 2 Then
                                                ErrStr = "カーブは2つ以上入力して下さい。"
                                                Return ErrStr
                                            End If
                                        Case 102
                                            If nId1 <> 2 Then
                                                ErrStr = "カーブは2つ入力して下さい。"
                                                Return ErrStr
                                            End If
                                        Case 105
                                            If nId1 = 0 Then
                                                SprTopLeftActive(SprObj, i, 18)
                                                ErrStr = "カーブは1つ以上入力して下さい。"
                                                Return ErrStr
                                            End If
                                            ' Only an nId2 of exactly 1 is rejected here; a path
                                            ' list that stayed empty passes this check.
                                            If nId2 = 1 Then
                                                SprTopLeftActive(SprObj, i, 20)
                                                ErrStr = "パスカーブは1つ以上入力して下さい。"
                                                Return ErrStr
                                            End If
                                            .lid2 = Lid2
                                            .nId2 = nId2
                                    End Select
                                    ' For 80 to 83, 100 to 102, 105 and 106 the first ID list and
                                    ' its count are stored. Type 106 has no count check here.
                                    .lid = Lid1
                                    .nId = nId1

                                ' Types 103 and 104 keep two points and the ID list. Here nId1 is
                                ' the ID count, because ID1 reset it after the coordinate columns.
                                Case 103, 104
                                    If nId1 = 0 Then
                                        SprTopLeftActive(SprObj, i, 18)
                                        ErrStr = "カーブは1つ以上入力して下さい。"
                                        Return ErrStr
                                    End If
                                    .c1 = c1
                                    .c2 = c2
                                    .lid = Lid1
                                    .nId = nId1

                                ' Types 91, 107 and 108 keep four points, and 126 keeps three.
                                ' Their nId is the highest point number seen, and no ID list is
                                ' stored.
                                Case 91, 107, 108
                                    .c1 = c1
                                    .c2 = c2
                                    .c3 = c3
                                    .c4 = c4
                                    .nId = nId1

                                Case 126
                                    .c1 = c1
                                    .c2 = c2
                                    .c3 = c3
                                    .nId = nId1
                            End Select

                            ' The last-record trackers are updated only after the row passes every
                            ' check, so later blank cells inherit only from accepted records. Type
                            ' 105 updates none of them.
                            Select Case .iType
                                Case 105
                                Case 103
                                    ID1 = num.Geometry
                                    col_ID3 = num.Geometry
                                Case 104
                                    ID1 = num.Geometry
                                    ID2 = num.Geometry
                                    col_ID4 = num.Geometry
                                Case 106, 126
                                    ID3 = num.Geometry
                                Case 107
                                    ID1 = num.Geometry
                                    ID4 = num.Geometry
                                    col_ID5 = num.Geometry
                                Case 108
                                    ID5 = num.Geometry
                                    col_ID6 = num.Geometry
                            End Select
                        End With
                    Next
                End With
            End With
            ' This point is reached only when the row loop ends without an early return, and the
            ' empty string signals success to the caller.
            ErrStr = ""
        Catch ex As Exception
            '予期しないエラー
            ErrStr = "｢サーフェイス｣シートの読込み中に予期しないエラーが発生しました。" & vbLf _
                    & ex.Message & vbLf & ex.StackTrace
        End Try
        Return ErrStr
    End Function

End Module
