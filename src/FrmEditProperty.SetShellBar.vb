' Fills two sheets of a spread control from the properties of the running Femap model: one sheet
' for plate and axisymmetric properties, one for bar properties. Each function selects a fixed
' sheet index and clears its data. It then attaches to Femap, walks the properties with
' First/Next, and writes one row per matching property. Both return an empty string on success, or
' an error text holding the exception message and stack trace. Option Strict Off is what allows
' the untyped spread and Femap objects to be called late-bound.
Option Strict Off
Option Explicit On

Imports FemapConst = femap
Imports BELVOZA.MdMain
Imports BELVOZA.MdFemap

Partial Public Class FrmEditProperty
    Inherits Form

    'シート名定数
    Private Const EDITSHEET_NAME_PAXIS As String = "軸対称プロパティ"

#Region "板プロパティシート出力"

    '******************************************************************************
    '　機能:｢板プロパティシート｣シートをアクティブシートにする
    '
    '　引数:sprObj：スプレッド名
    '
    '　戻値:エラー時 Excep.Message
    '******************************************************************************
    Public Function SprSetPropatyShell(SprObj As Object) As String

        Dim PbarRow As Integer
        ' Ax starts False and is only ever set, never cleared, so one axisymmetric property
        ' anywhere in the model renames the whole sheet.
        Dim Ax As Boolean
        Dim FeObject As Object
        Dim sheet As Object
        Dim Data As FarPoint.Win.Spread.Model.DefaultSheetDataModel


        Try

            With SprObj
                'シートを｢板プロパティシート｣シートに変更
                .ActiveSheetIndex = 1
                sheet = .ActiveSheet
                'シート内容の初期化
                Data = sheet.Models.Data
                ' Clears the sheet's full row and column range, so rows left by an earlier call
                ' with more properties do not remain.
                Data.ClearData(0, 0, sheet.RowCount, sheet.ColumnCount)

                'Femapオブジェクト取得
                femap = GetObject(, "femap.model")

                'プロパティオブジェクトのポインタを取得
                FeObject = femap.feProp

                ' Starts at -1 so that the increment before each write puts the first matching
                ' property on row 0.
                PbarRow = -1
                'プロパティから要素タイプID、名称、マテリアルIDを抽出
                FeObject.First()
                Do
                    ' Only the linear and parabolic plate and axisymmetric types get a row; any
                    ' other property is skipped without advancing PbarRow, so rows stay
                    ' contiguous.
                    If FeObject.type = FemapConst.zElementType.FET_L_PLATE Or FeObject.type = FemapConst.zElementType.FET_P_PLATE Or FeObject.type = FemapConst.zElementType.FET_L_AXISYM Or FeObject.type = FemapConst.zElementType.FET_P_AXISYM Then
                        PbarRow += 1
                        Data.SetValue(PbarRow, 0, FeObject.id)
                        Data.SetValue(PbarRow, 1, FeObject.title)
                        Data.SetValue(PbarRow, 2, FeObject.matlid)
                        If FeObject.type = FemapConst.zElementType.FET_L_PLATE Or FeObject.type = FemapConst.zElementType.FET_P_PLATE Then
                            ' Column 3 takes pval(0) only on plate rows; axisymmetric rows leave
                            ' it blank.
                            Data.SetValue(PbarRow, 3, FeObject.pval(0))
                            ' A plate row shows thickness; an axisymmetric row keeps it shown when
                            ' an earlier row on this sheet has shown it.
                            sheet.Columns(3).Visible = True
                        Else
                            ' Example: if row 0 is axisymmetric, the column is hidden; a later
                            ' plate row shows it again; an axisymmetric row after that keeps it
                            ' shown, because PbarRow > 0 and it is already visible.
                            sheet.Columns(3).Visible = PbarRow > 0 AndAlso sheet.Columns(3).Visible
                        End If

                        '材料方向
                        If FeObject.type = FemapConst.zElementType.FET_L_PLATE Or FeObject.type = FemapConst.zElementType.FET_L_AXISYM Then
                            ' Linear types (L_PLATE, L_AXISYM) get -1 in column 4, and the
                            ' parabolic ones get -2.
                            Data.SetValue(PbarRow, 4, -1)
                        Else
                            Data.SetValue(PbarRow, 4, -2)
                        End If

                        '軸対称部材の表示/非表示
                        If FeObject.type = FemapConst.zElementType.FET_L_AXISYM Or FeObject.type = FemapConst.zElementType.FET_P_AXISYM Then
                            Ax = True
                        End If

                    End If
                Loop While FeObject.Next

                ' The sheet takes the axisymmetric name only when at least one axisymmetric row
                ' was written; otherwise it takes EDITSHEET_NAME_PSHELL.
                If Ax = True Then
                    sheet.SheetName = EDITSHEET_NAME_PAXIS
                Else
                    sheet.SheetName = EDITSHEET_NAME_PSHELL
                End If
                sheet = Nothing
            End With

            Return ""

        Catch ex As Exception
            Return "｢板プロパティ｣シートの表示設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

#End Region

#Region "梁プロパティシート出力"

    ''' <summary>
    ''' Follows the same flow as SprSetPropatyShell, but on sheet index 2. It keeps only FET_L_BAR
    ''' properties and picks the columns by the section code in flagi(1).
    ''' </summary>
    Public Function SprSetPropatyBar(SprObj As Object) As String
        'sprObj：スプレッド名

        Dim PbarRow As Integer
        Dim FeObject As Object

        Try

            With SprObj
                'シートを｢梁プロパティシート｣シートに変更
                .ActiveSheetIndex = 2

                Dim sheet As Object = .ActiveSheet

                'シート内容の初期化
                Dim Data As FarPoint.Win.Spread.Model.DefaultSheetDataModel = sheet.Models.Data
                Data.ClearData(0, 0, sheet.RowCount, sheet.ColumnCount)

                'Femapオブジェクト取得
                femap = GetObject(, "femap.model")

                'プロパティオブジェクトのポインタを取得
                FeObject = femap.feProp

                PbarRow = -1

                'プロパティから要素タイプID、名称、マテリアルIDを抽出
                FeObject.First()
                Do
                    If FeObject.type = FemapConst.zElementType.FET_L_BAR Then
                        PbarRow += 1
                        Data.SetValue(PbarRow, 0, FeObject.id)
                        Data.SetValue(PbarRow, 1, FeObject.title)
                        Data.SetValue(PbarRow, 2, FeObject.matlid)

                        ' Logs each bar id and its flagi(1) value to the console; the sheet is not
                        ' affected.
                        Console.WriteLine("id:" & FeObject.id & " " & FeObject.flagi(1) & " " & FeObject.flagi(1))

                        ' A code of 0 or 1 writes type PbarType(0) and fills columns 4 to 19 from
                        ' pval, not in index order. For example, column 7 gets pval(4), pval(5)
                        ' and pval(6) go to columns 17 and 18, and pval(3) goes last to column 19.
                        If FeObject.flagi(1) = 0 Or FeObject.flagi(1) = 1 Then
                            Data.SetValue(PbarRow, 3, PbarType(0))
                            Data.SetValue(PbarRow, 4, FeObject.pval(0).ToString)
                            Data.SetValue(PbarRow, 5, FeObject.pval(1).ToString)
                            Data.SetValue(PbarRow, 6, FeObject.pval(2).ToString)
                            Data.SetValue(PbarRow, 7, FeObject.pval(4).ToString)
                            Data.SetValue(PbarRow, 8, FeObject.pval(7).ToString)
                            Data.SetValue(PbarRow, 9, FeObject.pval(8).ToString)
                            Data.SetValue(PbarRow, 10, FeObject.pval(9).ToString)
                            Data.SetValue(PbarRow, 11, FeObject.pval(10).ToString)
                            Data.SetValue(PbarRow, 12, FeObject.pval(11).ToString)
                            Data.SetValue(PbarRow, 13, FeObject.pval(12).ToString)
                            Data.SetValue(PbarRow, 14, FeObject.pval(13).ToString)
                            Data.SetValue(PbarRow, 15, FeObject.pval(14).ToString)
                            Data.SetValue(PbarRow, 16, FeObject.pval(15).ToString)
                            Data.SetValue(PbarRow, 17, FeObject.pval(5).ToString)
                            Data.SetValue(PbarRow, 18, FeObject.pval(6).ToString)
                            Data.SetValue(PbarRow, 19, FeObject.pval(3).ToString)
                        Else
                            ' Code 11 writes the literal type L and four dimensions, pval(40),
                            ' pval(41), pval(44) and pval(45), into columns 4 to 7.
                            If FeObject.flagi(1) = 11 Then '一般断面
                                Data.SetValue(PbarRow, 3, "L")
                                Data.SetValue(PbarRow, 4, FeObject.pval(40).ToString)
                                Data.SetValue(PbarRow, 5, FeObject.pval(41).ToString)
                                Data.SetValue(PbarRow, 6, FeObject.pval(44).ToString)
                                Data.SetValue(PbarRow, 7, FeObject.pval(45).ToString)
                            Else
                                ' Every other code indexes PbarType after subtracting 5, so
                                ' flagi(1) = 6 reads PbarType(1).
                                Data.SetValue(PbarRow, 3, PbarType(FeObject.flagi(1) - 5))

                                Select Case PbarType(FeObject.flagi(1) - 5)
                                    Case "ROD", "TUBE", "BAR", "HEXA", "CHAN", "T", "BOX", "CROSS", "H", "T1", "I1", "CHAN1", "Z", "CHAN2", "T2", "HAT"
                                        Data.SetValue(PbarRow, 4, FeObject.pval(40).ToString)
                                    Case "HAT1"
                                        Data.SetValue(PbarRow, 7, FeObject.pval(43).ToString)
                                    Case "I", "BOX1"
                                        Data.SetValue(PbarRow, 8, FeObject.pval(44).ToString)
                                End Select
                            End If

                        End If

                    End If

                Loop While FeObject.Next

                sheet = Nothing
            End With

            Return ""

        Catch ex As Exception
            ' Any failure, including not finding a running Femap, ends here, and the partly filled
            ' sheet is left as it is.
            Return "｢梁プロパティ｣シートの表示設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try


    End Function

#End Region

End Class
