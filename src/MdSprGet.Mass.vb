' Reads the node-mass sheet of a FarPoint Spread control into the Ms array, row by row, checking
' each cell and recording each mass ID in InIdx. Reading starts at the top row and stops at the
' first row whose cells are all blank or whitespace. Columns are matched by their header text, not
' by position. The first data row must fill its first three columns, and on later rows a blank
' cell takes the previous row's value. When a check fails, the faulty cell is made active through
' SprTopLeftActive and a message is returned; an empty string means every row passed.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType

Partial Module MdSprGet
    ' 機能      :全ての節点質量を取得する
    ' 返り値    :エラーメッセージ(異常時)
    '            ""(正常時)
    ' 機能説明  :SprObj  I   SpreadSheetオブジェクト
    Public Function SprGetMass(ByVal SprObj As Object) As String
        ' 変数定義 
        Dim R As Integer
        Dim C As Integer
        Dim iTmp As Integer
        Dim dTmp As Double
        Dim msg As String

        Dim shtSS As Object
        Dim Found As Boolean

        ' エラー処理   
        Try
            ' 変数初期化
            msg = ""

            ' shtSS is typed Object, so the ActiveSheetIndex and ActiveSheet calls are late bound;
            ' Option Strict Off is what allows this.
            shtSS = SprObj
            ' シートインデックスの取得
            shtSS.ActiveSheetIndex = GetSheetIndex(SprObj, "節点質量")

            ' アクティブシートの取得
            With shtSS.ActiveSheet

                ' 行ループ ---------------------------------------------------------------------- 
                For R = 0 To .RowCount - 1

                    ' Found becomes True only if some cell in the row has non-whitespace text, so
                    ' a row of spaces counts as blank.
                    Found = False
                    ' 列ループ ------------------------------------------------------------------ 
                    For C = 0 To .ColumnCount - 1

                        If .Cells(R, C).Text.Trim().Length <> 0 Then
                            Found = True
                            Exit For
                        End If
                    Next C
                    ' A blank row ends the read, so any rows below the first blank one are never
                    ' read.
                    If Found = False Then
                        Exit For
                    End If


                    ' num.Mass is still zero only while the first row is handled, assuming the
                    ' caller reset it. This check covers only columns 0 to 2 and does not trim, so
                    ' a cell holding only spaces passes here. For example, if column 1 of the
                    ' first row is empty, the message is "最初の行の" followed by that column's header.
                    If num.Mass = 0 Then
                        For C = 0 To .ColumnCount - 1
                            If C < 3 Then
                                If .Cells(R, C).Text.Length = 0 Then

                                    ' アクティブ位置を設定
                                    SprTopLeftActive(SprObj, R, C)

                                    ' メッセージ設定
                                    SprGetMass = "最初の行の" & .ColumnHeader.Cells(0, C).Text & "は必ず入力して下さい。"
                                    ' Jumping to FuncEnd skips the final assignment of "", so the
                                    ' message set just above is what the function returns.
                                    GoTo FuncEnd
                                End If
                            End If
                        Next C
                    End If

                    ' The counter is raised before any field is stored, so the first row fills
                    ' Ms(1) and index 0 is not written here.
                    num.Mass += 1

                    ' 列ループ ------------------------------------------------------------------ 
                    For C = 0 To .ColumnCount - 1

                        ' An empty ID is rejected on every row, unlike the other columns, which
                        ' are copied from the previous row when blank.
                        If .ColumnHeader.Cells(0, C).Text = "ID" Then

                            If .Cells(R, C).Text.Length = 0 Then

                                ' アクティブ位置を設定
                                SprTopLeftActive(SprObj, R, C)

                                ' メッセージ設定
                                SprGetMass = .ColumnHeader.Cells(0, C).Text & "は必ず入力して下さい。"
                                GoTo FuncEnd
                            End If

                        End If

                        If .Cells(R, C).Text.Length <> 0 Then

                            ' 必須項目チェック -------------------------------------------------- 
                            Select Case .ColumnHeader.Cells(0, C).Text

                                ' 節点質量
                                Case "TYPE"
                                    ' The cell Value is assigned without a check and converted
                                    ' implicitly under Option Strict Off; a value that cannot
                                    ' convert throws and is caught by the Catch block below.
                                    Ms(num.Mass).iType = .Cells(R, C).Value

                                ' 節点質量ID
                                Case "ID"

                                    ' The ID goes through three checks in turn: it must parse as
                                    ' an integer, be at least 1, and not already be registered in
                                    ' InIdx.
                                    If Integer.TryParse(.Cells(R, C).Text, iTmp) = False Then
                                        ' アクティブ位置を設定
                                        SprTopLeftActive(SprObj, R, C)

                                        ' メッセージ設定
                                        SprGetMass = .ColumnHeader.Cells(0, C).Text & "には整数を入力して下さい。"
                                        GoTo FuncEnd
                                    End If

                                    If iTmp <= 0 Then
                                        ' アクティブ位置を設定
                                        SprTopLeftActive(SprObj, R, C)

                                        ' メッセージ設定
                                        SprGetMass = .ColumnHeader.Cells(0, C).Text & "には1以上を入力して下さい。"
                                        GoTo FuncEnd
                                    End If

                                    ' InIdx maps an ID to its row number in Ms, and a non-zero
                                    ' entry means the ID is taken. For example, if rows 1 and 2
                                    ' both use ID 5, row 2 finds InIdx(5).Ms = 1 and is rejected.
                                    If InIdx(iTmp).Ms <> 0 Then
                                        ' アクティブ位置を設定
                                        SprTopLeftActive(SprObj, R, C)

                                        ' メッセージ設定
                                        SprGetMass = "節点質量IDが重複しています。同じIDは使用しないで下さい。"
                                        GoTo FuncEnd
                                    Else
                                        Ms(num.Mass).id = iTmp
                                        InIdx(iTmp).Ms = num.Mass
                                    End If

                                ' 節点質量
                                Case "質量"
                                    If Double.TryParse(.Cells(R, C).Text, dTmp) = False Then
                                        ' アクティブ位置を設定
                                        SprTopLeftActive(SprObj, R, C)

                                        ' メッセージ設定
                                        SprGetMass = .ColumnHeader.Cells(0, C).Text & "には実数を入力して下さい。"
                                        GoTo FuncEnd
                                    End If

                                    ' Only negative masses are rejected, so a mass of zero is
                                    ' accepted.
                                    If dTmp < 0 Then
                                        ' アクティブ位置を設定
                                        SprTopLeftActive(SprObj, R, C)

                                        ' メッセージ設定
                                        SprGetMass = .ColumnHeader.Cells(0, C).Text & "には0以上を入力して下さい。"
                                        GoTo FuncEnd
                                    Else
                                        Ms(num.Mass).Mass = dTmp
                                    End If

                                ' 節点質量配置座標系X
                                Case "オフセットX", "オフセットY", "オフセットZ", "X座標", "Y座標", "Z座標"
                                    ' All six offset and coordinate headers share this parse
                                    ' check, and the inner Select then stores the parsed value in
                                    ' the matching field.
                                    If Double.TryParse(.Cells(R, C).Text, dTmp) = False Then
                                        ' アクティブ位置を設定
                                        SprTopLeftActive(SprObj, R, C)

                                        ' メッセージ設定
                                        SprGetMass = .ColumnHeader.Cells(0, C).Text & "には実数を入力して下さい。"
                                        GoTo FuncEnd
                                    End If

                                    ' 項目名称チェック ------------------------------------ 
                                    Select Case .ColumnHeader.Cells(0, C).Text
                                        Case "オフセットX"
                                            Ms(num.Mass).Offx = dTmp
                                        Case "オフセットY"
                                            Ms(num.Mass).Offy = dTmp
                                        Case "オフセットZ"
                                            Ms(num.Mass).Offz = dTmp
                                        Case "X座標"
                                            ' The X, Y and Z coordinates are kept only for type 1
                                            ' rows; for other types the value is parsed and then
                                            ' dropped. Offsets are kept for every type. The check
                                            ' uses the type already stored for this row, so the
                                            ' TYPE column must come before these columns.
                                            If Ms(num.Mass).iType = 1 Then Ms(num.Mass).x = dTmp
                                        Case "Y座標"
                                            If Ms(num.Mass).iType = 1 Then Ms(num.Mass).y = dTmp
                                        Case "Z座標"
                                            If Ms(num.Mass).iType = 1 Then Ms(num.Mass).z = dTmp
                                    End Select

                                ' ポイントID
                                Case "ポイントID"
                                    ' The point ID is read only for type 2 rows; for other types
                                    ' the cell is skipped without any check.
                                    If Ms(num.Mass).iType = 2 Then

                                        'エラーチェック
                                        If Integer.TryParse(.Cells(R, C).Text, iTmp) = False Then
                                            ' アクティブ位置を設定
                                            SprTopLeftActive(SprObj, R, C)

                                            ' メッセージ設定
                                            SprGetMass = .ColumnHeader.Cells(0, C).Text & "には整数を入力して下さい。"
                                            GoTo FuncEnd
                                        End If

                                        ' Unlike the mass ID, a point ID of zero is allowed.
                                        If iTmp < 0 Then
                                            ' アクティブ位置を設定
                                            SprTopLeftActive(SprObj, R, C)

                                            ' メッセージ設定
                                            SprGetMass = .ColumnHeader.Cells(0, C).Text & "には0以上を入力して下さい。"
                                            GoTo FuncEnd
                                        End If

                                        ' CellCheckPoint returns a non-empty message when the
                                        ' point fails its check, and that message is passed back
                                        ' to the caller as it is.
                                        msg = CellCheckPoint(SprObj, R, C, iTmp)
                                        If msg.Length() <> 0 Then
                                            SprGetMass = msg
                                            GoTo FuncEnd
                                        Else
                                            Ms(num.Mass).p = iTmp
                                        End If
                                    End If
                            End Select

                        ElseIf num.Mass <> 1 Then

                            ' This branch handles a blank cell on any row after the first, which
                            ' copies the previous row's value. For example, if row 3 has a blank
                            ' 質量 cell, it takes row 2's mass. On the first row, blank cells past
                            ' column 2 leave their fields unchanged.
                            Select Case .ColumnHeader.Cells(0, C).Text

                                ' 節点質量
                                Case "TYPE"
                                    ' The inherited type then decides whether the point ID and
                                    ' coordinate copies below are made.
                                    Ms(num.Mass).iType = Ms(num.Mass - 1).iType

                                ' 節点質量
                                Case "質量"
                                    Ms(num.Mass).Mass = Ms(num.Mass - 1).Mass

                                ' 節点質量配置座標系X
                                Case "オフセットX"
                                    Ms(num.Mass).Offx = Ms(num.Mass - 1).Offx
                                Case "オフセットY"
                                    Ms(num.Mass).Offy = Ms(num.Mass - 1).Offy
                                Case "オフセットZ"
                                    Ms(num.Mass).Offz = Ms(num.Mass - 1).Offz

                                ' ポイントID
                                Case "ポイントID"
                                    ' The previous point ID is copied only when the row's type is
                                    ' 2.
                                    If Ms(num.Mass).iType = 2 Then Ms(num.Mass).p = Ms(num.Mass - 1).p

                                ' 節点
                                Case "X座標"
                                    ' As with parsed values, coordinates are copied only when the
                                    ' row is type 1.
                                    If Ms(num.Mass).iType = 1 Then Ms(num.Mass).x = Ms(num.Mass - 1).x
                                Case "Y座標"
                                    If Ms(num.Mass).iType = 1 Then Ms(num.Mass).y = Ms(num.Mass - 1).y
                                Case "Z座標"
                                    If Ms(num.Mass).iType = 1 Then Ms(num.Mass).z = Ms(num.Mass - 1).z
                            End Select
                        End If
                    Next C

                Next R

            End With

            ' 終了処理 
            shtSS = Nothing
            ' This line is reached only after every row has passed, and it marks success.
            SprGetMass = ""

        Catch ex As Exception
            ' エラー発生時の処理 
            SprGetMass = "｢節点質量｣シートの読込み中に予期しないエラーが発生しました。" & vbLf &
                            ex.Message & vbLf &
                            ex.StackTrace
        End Try

' Every validation failure jumps here past the success assignment; the Catch block also ends here,
' returning its message with the stack trace.
FuncEnd:
    End Function
    
End Module
