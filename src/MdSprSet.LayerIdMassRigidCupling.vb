' Fills four spreadsheet sheets (layers, nodal masses, rigid elements and multi-point constraints)
' from the module arrays Ly, Ms, Rb and Mp. Each function activates its sheet by name, clears the
' whole data model, then walks InIdx from 1 to MAX_INDEX and writes one row for each nonzero
' index, so rows follow InIdx order rather than array order. Except on the layer sheet, a value
' equal to the one on a remembered earlier row is left blank unless the matching vFlag member is
' True. Any exception is caught and returned as a message string, and an empty string means
' success. Option Strict Off lets the Object-typed spread be used through late binding.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType

Partial Module MdSprSet
    '-------------------------------------------------------------------------------
    '　機能：レイヤー設定シートの値設定処理
    '　引数：SprObj     : スプレッドオブジェクト
    '　戻値：スプレッド設定エラーメッセージ（エラーなし:空白）
    '-------------------------------------------------------------------------------
    Public Function SprSetLayerId(ByVal SprObj As Object) As String
        Dim i As Integer
        Dim j As Integer
        Dim iRow As Integer
        Dim ModelDatMain As FarPoint.Win.Spread.Model.DefaultSheetDataModel

        Try
            '◇行位置初期化
            iRow = -1

            With SprObj
                ' Every later .ActiveSheet reference and the data model come from whichever sheet
                ' is active, so the sheet must be selected before anything is read or written.
                .ActiveSheetIndex = GetSheetIndex(SprObj, "レイヤ設定")
                ModelDatMain = CType(.ActiveSheet.Models.Data, FarPoint.Win.Spread.Model.DefaultSheetDataModel)
                ' Clearing the full row and column range first means rows from an earlier, longer
                ' fill do not survive below the new data.
                ModelDatMain.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)
                ' InIdx(i).Ly is an index into Ly, and 0 means no layer at this position; iRow
                ' counts only written rows, so the sheet has no gaps. For example, if only
                ' InIdx(2) and InIdx(5) are nonzero, they fill rows 0 and 1.
                For i = 1 To MAX_INDEX
                    If InIdx(i).Ly <> 0 Then
                        j = InIdx(i).Ly
                        With Ly(j)
                            iRow = iRow + 1
                            ModelDatMain.SetValue(iRow, 0, .iType)
                            ModelDatMain.SetValue(iRow, 1, .id)
                            ModelDatMain.SetValue(iRow, 2, .Layer)
                            ' The items of .c go across from column 3, one per column, so a layer
                            ' with four items fills columns 3 to 6. If .c is Nothing, .Length
                            ' throws and the Catch returns the error message.
                            For n As Integer = 0 To .c.Length - 1
                                ModelDatMain.SetValue(iRow, 3 + n, .c(n))
                            Next
                        End With
                    End If
                Next i
            End With

            Return ""

        Catch ex As Exception
            '◇エラー
            Return "｢レイヤ設定｣シートの表示中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    '-------------------------------------------------------------------------------
    '　機能：節点質量シートの値設定処理
    '　引数：SprObj     : スプレッドオブジェクト
    '　戻値：スプレッド設定エラーメッセージ（エラーなし:空白）
    '-------------------------------------------------------------------------------
    Public Function SprSetMass(ByVal SprObj As Object) As String
        ' Fills the nodal mass sheet. When vFlag.NodeMass is False, a value equal to the one on
        ' the previous written row is left blank.
        Dim i As Integer
        Dim j As Integer
        ' k holds the Ms index of the last written row. It starts at 0, so the first written row
        ' is compared with Ms(0).
        Dim k As Integer
        Dim iRow As Integer
        Dim ModelDatMain As FarPoint.Win.Spread.Model.DefaultSheetDataModel

        Try
            '◇行位置初期化
            iRow = -1

            With SprObj
                .ActiveSheetIndex = GetSheetIndex(SprObj, "節点質量")
                ModelDatMain = CType(.ActiveSheet.Models.Data, FarPoint.Win.Spread.Model.DefaultSheetDataModel)
                ModelDatMain.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)
                For i = 1 To MAX_INDEX
                    If InIdx(i).Ms <> 0 Then
                        j = InIdx(i).Ms
                        With Ms(j)
                            iRow = iRow + 1
                            ' The type is forced only when i is 1. Otherwise it is written when it
                            ' differs from the previous row's type, which for the first written
                            ' row is Ms(0).iType.
                            If vFlag.NodeMass = True OrElse i = 1 OrElse .iType <> Ms(k).iType Then
                                ModelDatMain.SetValue(iRow, 0, .iType)
                            End If
                            ModelDatMain.SetValue(iRow, 1, .id)
                            ' Mass is always written on sheet row 0, and later rows show it only
                            ' when it changes or NodeMass is True. For example, masses 5, 5, 7
                            ' show as 5, blank, 7.
                            If vFlag.NodeMass = True OrElse iRow = 0 OrElse .Mass <> Ms(k).Mass Then
                                ModelDatMain.SetValue(iRow, 2, .Mass)
                            End If
                            ' An offset that repeats the previous row is left blank; on the first
                            ' row, Ms(0) makes a zero offset blank.
                            If vFlag.NodeMass = True OrElse .Offx <> Ms(k).Offx Then
                                ModelDatMain.SetValue(iRow, 3, .Offx)
                            End If
                            If vFlag.NodeMass = True OrElse .Offy <> Ms(k).Offy Then
                                ModelDatMain.SetValue(iRow, 4, .Offy)
                            End If
                            If vFlag.NodeMass = True OrElse .Offz <> Ms(k).Offz Then
                                ModelDatMain.SetValue(iRow, 5, .Offz)
                            End If
                            ' Column 6 (p) is used only by type 2, and columns 7 to 9 only by type
                            ' 1, where x, y and z are written on every row without blanking. The p
                            ' comparison is with the previous row even when that row had a
                            ' different type.
                            If .iType = 2 Then
                                If vFlag.NodeMass = True OrElse iRow = 0 OrElse .p <> Ms(k).p Then
                                    ModelDatMain.SetValue(iRow, 6, .p)
                                End If
                            ElseIf .iType = 1 Then
                                ModelDatMain.SetValue(iRow, 7, .x)
                                ModelDatMain.SetValue(iRow, 8, .y)
                                ModelDatMain.SetValue(iRow, 9, .z)
                            End If
                            ' k is updated on every written row, so each comparison looks exactly
                            ' one row back.
                            k = j
                        End With
                    End If
                Next i
            End With

            Return ""

        Catch ex As Exception
            '◇エラー
            Return "｢節点質量｣シートの表示中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    '-------------------------------------------------------------------------------
    '　機能：剛体要素シートの値設定処理
    '　引数：SprObj     : スプレッドオブジェクト
    '　戻値：スプレッド設定エラーメッセージ（エラーなし:空白）
    '-------------------------------------------------------------------------------
    Public Function SprSetRigid(ByVal SprObj As Object) As String
        Dim iErrMsg As String = ""
        Dim nfmt As New NumberCellType
        Dim gfmt As New GeneralCellType
        nfmt.DecimalPlaces = 0
        gfmt.FormatString = "0.0#####"
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer
        Dim m As Integer
        Dim n As Integer
        Dim iRow As Integer
        Dim x As Double
        Dim y As Double
        Dim z As Double
        Dim ModelDatMain As FarPoint.Win.Spread.Model.DefaultSheetDataModel

        Try
            '◇行位置初期化
            iRow = -1

            With SprObj
                .ActiveSheetIndex = GetSheetIndex(SprObj, "剛体要素")
                ModelDatMain = CType(.ActiveSheet.Models.Data, FarPoint.Win.Spread.Model.DefaultSheetDataModel)
                ModelDatMain.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)
                For i = 1 To MAX_INDEX
                    If InIdx(i).Rb <> 0 Then
                        j = InIdx(i).Rb
                        With Rb(j)
                            iRow = iRow + 1
                            ' Column 0 holds a combined code: Type*10 + MainType when Type is
                            ' below 10, otherwise Type*10 + SubType. For example, Type 3 with
                            ' MainType 2 gives 32, and Type 12 with SubType 1 gives 121.
                            If .Type < 10 Then
                                ModelDatMain.SetValue(iRow, 0, .Type * 10 + .MainType)
                            Else
                                ModelDatMain.SetValue(iRow, 0, .Type * 10 + .SubType)
                            End If
                            ' SprFormatRigid runs once for each row, after the code is in column
                            ' 0. A non-empty result ends the fill at once and is returned to the
                            ' caller, and the rows already written stay on the sheet.
                            iErrMsg = SprFormatRigid(SprObj, iRow)
                            If iErrMsg.Length <> 0 Then Return iErrMsg
                            ModelDatMain.SetValue(iRow, 1, .id)
                            ' comp1 is blanked whenever it repeats the previous row, whatever
                            ' vFlag.Rigid says; only the first row forces it.
                            If iRow = 0 Or .comp1 <> Rb(k).comp1 Then
                                ModelDatMain.SetValue(iRow, 2, .comp1)
                            End If
                            ' Factor and comp2 apply only when the last digit of Type is 1 or 3,
                            ' e.g. Type 13 gives 3. Row k is the previous row whatever its type.
                            If .Type Mod 10 = 1 Or .Type Mod 10 = 3 Then
                                If vFlag.Rigid = True OrElse iRow = 0 OrElse .Factor <> Rb(k).Factor Then
                                    ModelDatMain.SetValue(iRow, 3, .Factor)
                                End If
                                If vFlag.Rigid = True OrElse iRow = 0 OrElse .comp2 <> Rb(k).comp2 Then
                                    ModelDatMain.SetValue(iRow, 4, .comp2)
                                End If
                            End If
                            If .MainType <> 1 Then
                                If vFlag.Rigid = True OrElse iRow = 0 Or .MainId <> Rb(l).MainId Then
                                    ModelDatMain.SetValue(iRow, 5, .MainId)
                                End If
                            ElseIf .MainType = 1 Then
                                ' x, y and z keep the main coordinates of the last MainType 1 row,
                                ' so a repeated coordinate is left blank. n is set only by SubType
                                ' 1 rows, so until one has been written every main coordinate is
                                ' shown.
                                If vFlag.Rigid = True OrElse n = 0 OrElse .MainX <> x Then
                                    ModelDatMain.SetValue(iRow, 6, .MainX)
                                End If
                                If vFlag.Rigid = True OrElse n = 0 OrElse .MainY <> y Then
                                    ModelDatMain.SetValue(iRow, 7, .MainY)
                                End If
                                If vFlag.Rigid = True OrElse n = 0 OrElse .MainZ <> z Then
                                    ModelDatMain.SetValue(iRow, 8, .MainZ)
                                End If
                                x = .MainX
                                y = .MainY
                                z = .MainZ
                            End If
                            If .SubType <> 1 Then
                                ' Subp numbers go to columns 9 onward, one per item, and are never
                                ' blanked.
                                Dim ip() As Integer = .Subp
                                For m = 0 To ip.Length - 1
                                    ModelDatMain.SetValue(iRow, 9 + m, ip(m))
                                Next m
                            ElseIf .SubType = 1 Then
                                Dim dx() As Double = .x
                                Dim dy() As Double = .y
                                Dim dz() As Double = .z
                                ' Item m of the coordinate arrays goes to columns 9+3m, 10+3m and
                                ' 11+3m, so m = 2 fills columns 15 to 17.
                                For m = 0 To .x.Length - 1
                                    ' n is the last SubType 1 row. When its SubType differs, as
                                    ' Rb(0)'s may, the whole triplet is written; otherwise each
                                    ' coordinate is compared with the same item of row n.
                                    If vFlag.Rigid = True OrElse iRow = 0 OrElse .SubType <> Rb(n).SubType Then
                                        ModelDatMain.SetValue(iRow, 9 + m * 3 + 0, dx(m))
                                        ModelDatMain.SetValue(iRow, 9 + m * 3 + 1, dy(m))
                                        ModelDatMain.SetValue(iRow, 9 + m * 3 + 2, dz(m))
                                    Else
                                        If vFlag.Rigid = True OrElse n = 0 OrElse dx(m) <> Rb(n).x(m) Then
                                            ModelDatMain.SetValue(iRow, 9 + m * 3 + 0, dx(m))
                                        End If
                                        If vFlag.Rigid = True OrElse n = 0 OrElse dy(m) <> Rb(n).y(m) Then
                                            ModelDatMain.SetValue(iRow, 9 + m * 3 + 1, dy(m))
                                        End If
                                        If vFlag.Rigid = True OrElse n = 0 OrElse dz(m) <> Rb(n).z(m) Then
                                            ModelDatMain.SetValue(iRow, 9 + m * 3 + 2, dz(m))
                                        End If
                                    End If
                                Next m
                                ' n moves only here, so coordinate blanking looks past rows of
                                ' other SubTypes to the previous SubType 1 row.
                                n = j
                            End If
                            ' k is set on every row, so comp1, Factor and comp2 are compared with
                            ' the row just above.
                            k = j
                        End With
                    End If
                Next i
            End With

            Return ""

        Catch ex As Exception
            '◇エラー
            Return "｢剛体要素｣シートの表示中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    '-------------------------------------------------------------------------------
    '　機能：多点拘束シートの値設定処理
    '　引数：SprObj     : スプレッドオブジェクト
    '　戻値：スプレッド設定エラーメッセージ（エラーなし:空白）
    '-------------------------------------------------------------------------------
    Public Function SprSetCupling(ByVal SprObj As Object) As String
        Dim iErrMsg As String = ""
        Dim nfmt As New NumberCellType
        Dim gfmt As New GeneralCellType
        nfmt.DecimalPlaces = 0
        gfmt.FormatString = "0.0#####"
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        ' For each column group l, m(l) and o(l) hold the Mp index of the last row where that
        ' group was focusable. A value of 0 means there is none yet, and the value is then
        ' written.
        Dim m(1) As Integer
        Dim o(1) As Integer
        Dim iRow As Integer
        Dim ModelDatMain As FarPoint.Win.Spread.Model.DefaultSheetDataModel

        Try
            '◇行位置初期化
            iRow = -1

            With SprObj
                .ActiveSheetIndex = GetSheetIndex(SprObj, "多点拘束")
                ModelDatMain = CType(.ActiveSheet.Models.Data, FarPoint.Win.Spread.Model.DefaultSheetDataModel)
                ModelDatMain.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)
                For i = 1 To MAX_INDEX
                    If InIdx(i).Mp <> 0 Then
                        j = InIdx(i).Mp
                        With Mp(j)
                            ' StartDataFlag gets True only for the record with Mp index 1 and
                            ' False for all others, together with the row's iType, before the row
                            ' is formatted.
                            If j = 1 Then
                                StartDataFlag(True, .iType)
                            Else
                                StartDataFlag(False, .iType)
                            End If
                            iRow = iRow + 1
                            ModelDatMain.SetValue(iRow, 0, .iType)
                            ' The CanFocus checks below read this row's cells after
                            ' SprFormatCupling has run on them. A non-empty message stops the fill
                            ' and is returned.
                            iErrMsg = SprFormatCupling(SprObj, iRow)
                            If iErrMsg.Length <> 0 Then Return iErrMsg
                            ModelDatMain.SetValue(iRow, 1, .id)
                            ' mid, sp and comp are compared with Mp(k), the previous written row,
                            ' and only the first row or vFlag.Cupling forces them.
                            If vFlag.Cupling = True OrElse iRow = 0 OrElse .mid <> Mp(k).mid Then
                                ModelDatMain.SetValue(iRow, 2, .mid)
                            End If
                            If vFlag.Cupling = True OrElse iRow = 0 OrElse .sp <> Mp(k).sp Then
                                ModelDatMain.SetValue(iRow, 3, .sp)
                            End If
                            If vFlag.Cupling = True OrElse iRow = 0 OrElse .comp <> Mp(k).comp Then
                                ModelDatMain.SetValue(iRow, 4, .comp)
                            End If
                            For l As Integer = 0 To 1
                                ' Only cells that can take focus on this row get a p value, in
                                ' column 5 for l = 0 and column 6 for l = 1.
                                If SprObj.ActiveSheet.cells(iRow, 5 + l).CanFocus Then
                                    ' The comparison is with the last row where this same column
                                    ' was focusable, not simply the previous row. For example,
                                    ' rows A, B and C with column 5 focusable only on A and C
                                    ' compare C's p(0) with A's.
                                    If vFlag.Cupling = True OrElse m(l) = 0 OrElse .p(l) <> Mp(m(l)).p(l) Then
                                        ModelDatMain.SetValue(iRow, 5 + l, .p(l))
                                    End If
                                    m(l) = j
                                End If
                            Next l
                            For l As Integer = 0 To 1
                                ' Each group l owns a coordinate triplet at 7 + l*3, 8 + l*3 and 9
                                ' + l*3, which gives columns 7 to 9 for l = 0 and columns 10 to 12
                                ' for l = 1.
                                If SprObj.ActiveSheet.cells(iRow, 7 + l * 3).CanFocus Then
                                    If vFlag.Cupling = True OrElse o(l) = 0 OrElse .x(l) <> Mp(o(l)).x(l) Then
                                        ModelDatMain.SetValue(iRow, 7 + l * 3, .x(l))
                                    End If
                                    If vFlag.Cupling = True OrElse o(l) = 0 OrElse .y(l) <> Mp(o(l)).y(l) Then
                                        ModelDatMain.SetValue(iRow, 8 + l * 3, .y(l))
                                    End If
                                    If vFlag.Cupling = True OrElse o(l) = 0 OrElse .z(l) <> Mp(o(l)).z(l) Then
                                        ModelDatMain.SetValue(iRow, 9 + l * 3, .z(l))
                                    End If
                                    ' o(l) moves only when the triplet was focusable, so rows that
                                    ' skip it do not reset the repeat check.
                                    o(l) = j
                                End If
                            Next l
                            ' k tracks every written row for the mid, sp and comp comparisons,
                            ' independently of m and o.
                            k = j
                        End With
                    End If
                Next i
            End With

            Return ""

        Catch ex As Exception
            '◇エラー
            Return "｢多点拘束｣シートの表示中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
