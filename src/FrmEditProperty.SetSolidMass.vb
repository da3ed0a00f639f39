' Fills sheets of a Spread control with property data read from a running FEMAP model through
' late-bound COM calls. Each sheet filler selects its sheet by index, clears it and then walks the
' model's property set from First while Next returns true, writing one row per matching property.
' SprSetPropatyValue runs the fillers in a fixed order and stops at the first one that returns a
' message; an empty string means success. FemapUpdateModel only attaches to FEMAP and makes its
' window visible.
Imports FarPoint.Win.Spread

Partial Public Class FrmEditProperty
    Inherits System.Windows.Forms.Form

    Public Function SprSetPropatySolid(ByVal SprObj As Object) As String
        Try

            '/*** プロパティ(ソリッド)取得 ***/
            Dim VarSheet As Object
            Dim VarModel As FarPoint.Win.Spread.Model.DefaultSheetDataModel
            With SprObj
                ' Sheet index 3 is the solid sheet; the mass filler uses index 4, so the two must
                ' match the control's sheet order.
                .ActiveSheetIndex = 3
                VarSheet = .ActiveSheet
                VarModel = VarSheet.Models.Data

                '/*** 初期化 ***/
                VarModel.ClearData(0, 0, VarSheet.RowCount, VarSheet.ColumnCount)

                ' GetObject with no path attaches to an already running FEMAP instance; if none is
                ' running it throws, and the Catch returns the error text.
                femap = GetObject(, "femap.model")

                Dim feProp As Object
                feProp = femap.feProp

                ' Starting at -1 lets the first match become row 0; with properties of types
                ' solid, shell, solid, the solids land in rows 0 and 1 with no gap.
                Dim CntRow As Integer = -1
                feProp.First()
                Do
                    If feProp.type = Global.femap.zElementType.FET_L_SOLID Or feProp.type = Global.femap.zElementType.FET_P_SOLID Then
                        CntRow += 1
                        VarModel.SetValue(CntRow, 0, feProp.id)
                        VarModel.SetValue(CntRow, 1, feProp.title)
                        VarModel.SetValue(CntRow, 2, feProp.matlid)
                    End If
                    Console.WriteLine(feProp.type)
                    ' This second check writes into the row just filled above: -1 for FET_L_SOLID
                    ' and -2 for FET_P_SOLID in column 3.
                    If feProp.type = Global.femap.zElementType.FET_L_SOLID Then
                        VarModel.SetValue(CntRow, 3, -1)
                    ElseIf feProp.type = Global.femap.zElementType.FET_P_SOLID Then
                        VarModel.SetValue(CntRow, 3, -2)
                    End If
                Loop While feProp.Next()

                '/*** 終了処理 ***/
                VarSheet = Nothing
            End With

            Return ""
        Catch ex As Exception
            Return "｢ソリッドプロパティ｣シートの表示設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    Public Function SprSetPropatyMass(ByVal SprObj As Object) As String
        Try

            '/*** プロパティ(質量)取得 ***/
            Dim VarSheet As Object
            Dim VarModel As FarPoint.Win.Spread.Model.DefaultSheetDataModel
            With SprObj
                .ActiveSheetIndex = 4
                VarSheet = .ActiveSheet
                VarModel = VarSheet.Models.Data

                '/*** 初期化 ***/
                VarModel.ClearData(0, 0, VarSheet.RowCount, VarSheet.ColumnCount)

                femap = GetObject(, "femap.model")

                Dim feProp As Object
                feProp = femap.feProp

                Dim CntRow As Integer = -1
                feProp.First()
                Do
                    ' Only FET_L_MASS properties get a row here; every other type is skipped
                    ' without advancing CntRow.
                    If feProp.type = Global.femap.zElementType.FET_L_MASS Then
                        CntRow += 1
                        VarModel.SetValue(CntRow, 0, feProp.id)
                        ' The pval entries 7 to 10 are copied into columns 1 to 4 in that order.
                        VarModel.SetValue(CntRow, 1, feProp.pval(7))
                        VarModel.SetValue(CntRow, 2, feProp.pval(8))
                        VarModel.SetValue(CntRow, 3, feProp.pval(9))
                        VarModel.SetValue(CntRow, 4, feProp.pval(10))
                    End If
                Loop While feProp.Next()

                '/*** 終了処理 ***/
                VarSheet = Nothing
            End With

            Return ""
        Catch ex As Exception
            Return "｢質量プロパティ｣シートの表示設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    Public Function SprSetPropatyValue() As String
        Try
            Dim Msg As String = ""

            '/*** 表示を締め切る ***/
            With SprPropaty
                ' Layout is resumed without forcing it here; the final call with True performs a
                ' single layout after every sheet is filled.
                .ResumeLayout(False)

                '/*** プロパティ(Brick)取得 ***/
                Msg = SprSetPropatyMaterial(SprPropaty)
                ' A non-empty message ends the run, so later sheets stay as they were and the
                ' first sheet is not reselected.
                If Msg.Length <> 0 Then Return Msg

                '/*** プロパティ(シェル)取得 ***/
                Msg = SprSetPropatyShell(SprPropaty)
                If Msg.Length <> 0 Then Return Msg

                '/*** プロパティ(梁)取得 ***/
                Msg = SprSetPropatyBar(SprPropaty)
                If Msg.Length <> 0 Then Return Msg

                '/*** プロパティ(ソリッド)取得 ***/
                Msg = SprSetPropatySolid(SprPropaty)
                If Msg.Length <> 0 Then Return Msg

                '/*** プロパティ(質量)取得 ***/
                Msg = SprSetPropatyMass(SprPropaty)
                If Msg.Length <> 0 Then Return Msg


                '/*** 先頭シートを表示 ***/
                .ActiveSheetIndex = 0

                '/*** 表示を最後に更新 ***/
                .ResumeLayout(True)

            End With


            Return ""


        Catch ex As Exception
            Return "予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    Public Function FemapUpdateModel() As String
        Try

            femap = GetObject(, "femap.model")
            ' The return code from feAppVisible goes into rc and is not checked in this method.
            rc = femap.feAppVisible(True)

            Return ""
        Catch ex As Exception
            Return "予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Class
