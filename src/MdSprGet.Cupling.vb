' Reads the multi-point constraint sheet of a Spread control row by row into the Mp records,
' counting them in num.Mpc and registering each record ID in InIdx. Each non-blank row is checked
' column by column, with the rule chosen by the column's header text. Blank cells either fail,
' copy the previous record's value, or are filled from the latest earlier record whose type
' supplied that ID slot or coordinate group. The first error selects the offending cell through
' SprTopLeftActive and is returned as a message string, while an empty string means every record
' was read. Reading stops at the first fully blank row.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread

Partial Module MdSprGet
    '************************************************************************************************
    '* 機能      : '多点拘束'シートを読み込む
    '* 返り値    : ""       = 正常
    '*           : それ以外 = エラーメッセージ
    '* 機能説明  : 
    '* 備考      : 	
    '************************************************************************************************
    Public Function SprGetCupling(ByVal SprObj As Object) As String

        ' Holds the result of a helper check; a non-empty value is an error message and is
        ' returned unchanged.
        Dim Retc As String

        ' CpMpc(s) is the record number of the latest record whose type supplies ID slot s (column
        ' 5 for slot 0, column 6 for slot 1). 0 means no record has supplied it yet. A blank ID
        ' cell copies p(s) from that record.
        Dim CpMpc(1) As Integer '前ポイントがセットされている相対変位、回転を構成するポイント
        ' CpComp(g) works the same way for coordinate group g (columns 7 to 9 for g = 0, 10 to 12
        ' for g = 1). It names the record that blank coordinate cells copy x, y and z(g) from.
        Dim CpComp(1) As Integer '前自由度がセットされている相対変位、回転の次元

        Try

            With SprObj

                ' Every later .Cells and .ColumnHeader call works on the sheet selected here.
                .ActiveSheetIndex = GetSheetIndex(SprObj, "多点拘束")
                With .ActiveSheet
                    For i As Integer = 0 To .RowCount - 1

                        Dim FirstLineFlg As Boolean = False
                        ' These are declared inside the row loop, so each row starts with zeroed
                        ' arrays. Any slot that is neither read nor inherited stays 0 in the
                        ' stored record.
                        Dim CpPart(1) As Integer, CpX(1) As Double, CpY(1) As Double, CpZ(1) As Double

                        '1行目と5行目と7行目（以降3行ごと）の少なくとも1列目の値は入力されていなければならない
                        '1つでも入力されている場合、１レコードとみなす
                        For i2 As Integer = 0 To .ColumnCount - 1
                            If .Cells(i, i2).Text.Trim.Length <> 0 Then
                                FirstLineFlg = True
                                Exit For
                            End If
                        Next i2
                        ' The first row with every cell blank ends the read, and rows below it are
                        ' ignored even if they hold values.
                        If FirstLineFlg = False Then Exit For

                        ' num.Mpc is 0 only before the first record is counted, so only the first
                        ' record must fill columns 0 to 4. This holds only if num.Mpc is 0 when
                        ' the function starts.
                        If num.Mpc = 0 Then
                            For k As Integer = 0 To 4
                                If .Cells(i, k).Text.Length = 0 Then
                                    SprTopLeftActive(SprObj, i, k)
                                    Return "最初の行の" & .ColumnHeader.Cells(0, k).Text & "は必ず入力して下さい。"
                                End If
                            Next k
                        End If

                        ' When the type is 2 to 4, each of columns 5 and 6 whose ID slot no
                        ' earlier record has set must be filled.
                        If (CpMpc(0) = 0 OrElse CpMpc(1) = 0) Then
                            ' Column 0 holds the type. For example, if only type 1 rows came
                            ' before, CpMpc is all zero and a type 3 row must fill both columns 5
                            ' and 6. After a type 11 row, CpMpc(1) is set, so only column 5 must
                            ' be filled.
                            If (.Cells(i, 0).value >= 2) Then
                                If (.Cells(i, 0).value <= 4) Then
                                    For k As Integer = 5 To 6
                                        If CpMpc(k - 5) = 0 AndAlso .Cells(i, k).Text.Length = 0 Then
                                            SprTopLeftActive(SprObj, i, k)
                                            Return "最初の行の" & .ColumnHeader.Cells(1, k).Text & "は必ず入力して下さい。"
                                        End If
                                    Next
                                End If
                            End If
                        End If
                        ' The group index is (k - 7) \ 3, so columns 7 to 9 use group 0 and
                        ' columns 10 to 12 use group 1. A type 1 row must fill the columns of
                        ' each group that has no earlier source.
                        If (CpComp(0) = 0 OrElse CpComp(1) = 0) Then
                            If (.Cells(i, 0).value = 1) Then
                                For k As Integer = 7 To 12
                                    ' Example: after a type 12 row, CpComp(1) is set. A later type
                                    ' 1 row must then fill columns 7 to 9, while columns 10 to 12
                                    ' give (k - 7) \ 3 = 1 and may be blank.
                                    If CpComp((k - 7) \ 3) = 0 AndAlso .Cells(i, k).Text.Length = 0 Then
                                        SprTopLeftActive(SprObj, i, k)
                                        Return "最初の行の" & .ColumnHeader.Cells(1, k).Text & "は必ず入力して下さい。"
                                    End If
                                Next
                            End If
                        End If

                        ' The count is raised before any cell is read, so Mp is indexed from 1. On
                        ' an early error return, the raised count and any InIdx entry already made
                        ' for this row remain.
                        num.Mpc += 1
                        For j2 As Integer = 0 To .ColumnCount - 1
                            ' Cells that cannot take focus are skipped whether blank or filled.
                            ' Nothing is read or inherited for them, and their ID and coordinate
                            ' slots stay 0.
                            If .cells(i, j2).CanFocus Then
                                If .Cells(i, j2).Text.Length <> 0 Then
                                    ' Columns are matched by the top header row. A column whose
                                    ' top header is none of these falls through to the second
                                    ' header row.
                                    Select Case .ColumnHeader.Cells(0, j2).Text
                                        Case "TYPE"
                                            Mp(num.Mpc).iType = .Cells(i, j2).value

                                        Case "ID"

                                            Dim str As String = .Cells(i, j2).Text
                                            Dim nodeId As Integer
                                            If Integer.TryParse(str, nodeId) = False Then
                                                SprTopLeftActive(SprObj, i, j2)
                                                Return .ColumnHeader.Cells(0, j2).Text & "には整数を入力して下さい。"
                                            End If

                                            If nodeId <= 0 Then
                                                SprTopLeftActive(SprObj, i, j2)
                                                Return .ColumnHeader.Cells(0, j2).Text & "には1以上を入力して下さい。"
                                            End If

                                            '節点IDを管理する配列に既に同じIDが登録されている場合はエラー
                                            If InIdx(nodeId).Mp <> 0 Then
                                                SprTopLeftActive(SprObj, i, j2)
                                                Return "入力のIDが重複しています。IDを確認して下さい。"
                                            Else
                                                '節点番号Idが未登録である場合
                                                InIdx(nodeId).Mp = num.Mpc
                                                Mp(num.Mpc).id = nodeId
                                            End If

                                        ' Unlike ID, MID accepts 0.
                                        Case "MID"
                                            Dim str As String = .Cells(i, j2).Text
                                            Dim nodeId As Integer
                                            If Integer.TryParse(str, nodeId) = False Then
                                                SprTopLeftActive(SprObj, i, j2)
                                                Return .ColumnHeader.Cells(0, j2).Text & "には整数を入力して下さい。"
                                            End If

                                            If nodeId < 0 Then
                                                SprTopLeftActive(SprObj, i, j2)
                                                Return .ColumnHeader.Cells(0, j2).Text & "には0以上を入力して下さい。"
                                            End If

                                            Mp(num.Mpc).mid = nodeId

                                        Case "スカラーID"
                                            Dim str As String = .Cells(i, j2).Text
                                            Dim scalaId As Integer
                                            If Integer.TryParse(str, scalaId) = False Then
                                                SprTopLeftActive(SprObj, i, j2)
                                                Return .ColumnHeader.Cells(0, j2).Text & "には整数を入力して下さい。"
                                            End If

                                            If scalaId < 0 Then
                                                SprTopLeftActive(SprObj, i, j2)
                                                Return .ColumnHeader.Cells(0, j2).Text & "には0以上を入力して下さい。"
                                            End If

                                            If .ColumnHeader.Cells(0, j2).Text = "メインID" Or (Main.AnaType <> 2 AndAlso .ColumnHeader.Cells(0, j2).Text = "追従ID") Then
                                                Retc = CellCheckPoint(SprObj, i, j2, scalaId)
                                                If Retc.Length <> 0 Then Return Retc
                                            End If
                                            Mp(num.Mpc).sp = scalaId

                                        Case "自由度"
                                            Dim str As String = .Cells(i, j2).Text
                                            Dim val As Integer
                                            If Integer.TryParse(str, val) = False Then
                                                SprTopLeftActive(SprObj, i, j2)
                                                Return .ColumnHeader.Cells(0, j2).Text & "には整数を入力して下さい。"
                                            End If

                                            If val < 0 Then
                                                SprTopLeftActive(SprObj, i, j2)
                                                Return .ColumnHeader.Cells(0, j2).Text & "には0以上を入力して下さい。"
                                            End If

                                            ' CellCheckComp receives the row, column and parsed
                                            ' value, and any message it returns ends the read.
                                            Retc = CellCheckComp(SprObj, i, j2, val)
                                            If Retc.Length <> 0 Then Return Retc

                                            Mp(num.Mpc).comp = val

                                        Case Else
                                            Select Case .ColumnHeader.Cells(1, j2).Text
                                                Case "メインID", "追従ID"

                                                    Dim str As String = .Cells(i, j2).Text
                                                    Dim nodeId As Integer
                                                    If Integer.TryParse(str, nodeId) = False Then
                                                        SprTopLeftActive(SprObj, i, j2)
                                                        Return .ColumnHeader.Cells(0, j2).Text & "の" & .ColumnHeader.Cells(1, j2).Text & "には整数を入力して下さい。"
                                                    End If

                                                    If nodeId < 0 Then
                                                        SprTopLeftActive(SprObj, i, j2)
                                                        Return .ColumnHeader.Cells(0, j2).Text & "の" & .ColumnHeader.Cells(1, j2).Text & "には0以上を入力して下さい。"
                                                    End If

                                                    ' j2 - 5 serves as the slot index, so these
                                                    ' second-row headers must sit only in columns 5 and
                                                    ' 6.
                                                    CpPart(j2 - 5) = nodeId

                                                Case "X座標値", "Y座標値", "Z座標値"

                                                    Dim str As String = .Cells(i, j2).Text
                                                    Dim val As Double
                                                    If Double.TryParse(str, val) = False Then
                                                        SprTopLeftActive(SprObj, i, j2)
                                                        Return .ColumnHeader.Cells(0, j2).Text & "の" & .ColumnHeader.Cells(1, j2).Text & "には実数を入力して下さい。"
                                                    End If

                                                    ' The group is Int((j2 - 7) / 3) and the axis is (j2
                                                    ' - 7) Mod 3. For example, column 11 gives Int(4 /
                                                    ' 3) = 1 and 4 Mod 3 = 1, so the value goes to
                                                    ' CpY(1).
                                                    If j2 >= 7 Then
                                                        Select Case (j2 - 7) Mod 3
                                                            Case 0
                                                                CpX(Int((j2 - 7) / 3)) = val
                                                            Case 1
                                                                CpY(Int((j2 - 7) / 3)) = val
                                                            Case 2
                                                                CpZ(Int((j2 - 7) / 3)) = val
                                                        End Select
                                                    End If

                                            End Select
                                    End Select
                                Else
                                    ' From the second record on, a blank TYPE, MID, scalar ID or
                                    ' DOF copies the previous record's value. ID never inherits
                                    ' and must be typed on every record. On the first record,
                                    ' columns 0 to 4 were already required above.
                                    If num.Mpc <> 1 Then
                                        Select Case .ColumnHeader.Cells(0, j2).Text
                                            Case "TYPE"
                                                Mp(num.Mpc).iType = Mp(num.Mpc - 1).iType
                                            Case "ID"
                                                SprTopLeftActive(SprObj, i, j2)
                                                Return .ColumnHeader.Cells(0, j2).Text & "は必ず入力して下さい。"
                                            Case "MID"
                                                Mp(num.Mpc).mid = Mp(num.Mpc - 1).mid
                                            Case "スカラーID"
                                                Mp(num.Mpc).sp = Mp(num.Mpc - 1).sp
                                            Case "自由度"
                                                Mp(num.Mpc).comp = Mp(num.Mpc - 1).comp
                                        End Select
                                    End If

                                    ' This runs for blank cells on every record, the first
                                    ' included, and fills slots from the latest record that
                                    ' supplied them rather than from the previous record.
                                    Select Case .ColumnHeader.Cells(1, j2).Text
                                        Case "メインID", "追従ID"
                                            ' The blank slot takes the point stored at the same
                                            ' slot of the supplying record. If no record has
                                            ' supplied that slot yet, it stays 0.
                                            If CpMpc(j2 - 5) <> 0 Then
                                                If CpMpc(j2 - 5) <> 0 Then
                                                    CpPart(j2 - 5) = Mp(CpMpc(j2 - 5)).p(j2 - 5)
                                                End If
                                            End If
                                        Case "X座標値", "Y座標値", "Z座標値"
                                            ' Example: if column 12 is blank and CpComp(1) is 4,
                                            ' then (12 - 7) Mod 3 = 2 and group 1 give CpZ(1) =
                                            ' Mp(4).z(1).
                                            If CpComp(Int((j2 - 7) / 3)) <> 0 Then
                                                If j2 >= 7 Then
                                                    Select Case (j2 - 7) Mod 3
                                                        Case 0
                                                            CpX(Int((j2 - 7) / 3)) = Mp(CpComp(Int((j2 - 7) / 3))).x(Int((j2 - 7) / 3))
                                                        Case 1
                                                            CpY(Int((j2 - 7) / 3)) = Mp(CpComp(Int((j2 - 7) / 3))).y(Int((j2 - 7) / 3))
                                                        Case 2
                                                            CpZ(Int((j2 - 7) / 3)) = Mp(CpComp(Int((j2 - 7) / 3))).z(Int((j2 - 7) / 3))
                                                    End Select
                                                End If
                                            End If
                                    End Select
                                End If
                            End If
                        Next j2

                        ' The arrays are stored only after every column is handled, so typed and
                        ' inherited values land in the record together.
                        Mp(num.Mpc).x = CpX
                        Mp(num.Mpc).y = CpY
                        Mp(num.Mpc).z = CpZ
                        Mp(num.Mpc).p = CpPart

                        '前レコードの引継ぎデータ
                        With Mp(num.Mpc)
                            ' The type decides which ID slots and coordinate groups this record
                            ' supplies to later rows. Type 1 supplies both groups and types 2 to 4
                            ' supply both ID slots. Type 11 supplies group 0 and ID slot 1, and
                            ' type 12 supplies group 1 and ID slot 0. Any other type changes
                            ' nothing. The required-column checks above read these same markers.
                            Select Case .iType
                                Case 1
                                    CpComp(0) = num.Mpc
                                    CpComp(1) = num.Mpc
                                Case 2, 3, 4
                                    CpMpc(0) = num.Mpc
                                    CpMpc(1) = num.Mpc
                                Case 11
                                    CpComp(0) = num.Mpc
                                    CpMpc(1) = num.Mpc
                                Case 12
                                    CpComp(1) = num.Mpc
                                    CpMpc(0) = num.Mpc
                            End Select
                        End With

                        ' CheckSpoint runs only for a record with a positive scalar ID. It takes
                        ' no arguments, and on error the cell in column 3 of the current row is
                        ' selected.
                        If (Mp(num.Mpc).sp > 0) Then
                            Retc = CheckSpoint()
                            If (Retc.Length <> 0) Then
                                SprTopLeftActive(SprObj, i, 3)
                                Return Retc
                            End If
                        End If
                    Next i

                End With
            End With

            ' This is reached either at the first blank row or after the last sheet row.
            Return "" '正常
        Catch ex As Exception
            ' Any exception becomes a message with its text and stack trace, so the caller only
            ' ever receives strings. Records, InIdx entries and the count written before the
            ' failure are left in place.
            Return "｢多点拘束｣シートの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace

        End Try

    End Function

End Module
