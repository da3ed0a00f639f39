' Fills a display object's text for the current cell of a spreadsheet-style sheet. Contents looks
' up the sheet by its name and calls the matching Cont function, passing the row index, the column
' index or both. It assigns the returned string to ContObj.Text. Option Strict Off permits that
' late-bound use of ContObj and SprObj, which are typed only as Object. The module also holds
' fixed Japanese hint sentences.
Option Strict Off
Option Explicit On
Imports FarPoint.Win.Spread
Partial Module MdContents
    ''' <summary>
    ''' These fields have no access modifier, so they are private to MdContents. Each holds fixed
    ''' wording, such as the prompt to press F5 to open a dialog.
    ''' </summary>
    Dim MsgPa As String = "ダイアログを表示して入力する場合は｢F5｣キーを押して下さい。"
    Dim MsgDl As String = "ダイアログを表示して入力する場合は｢F5｣キーを押して下さい。" & _
                          "フォルダ名を入力している場合はファイルパス名はフォルダ名に置き換えられます。"
    Dim MsgId As String = "IDは重複不可です。"
    Dim MsgNb As String = "前の行の値はコピーされません。"
    Dim MsgYb As String = "ブランクの場合は前の行の値がコピーされます。"
    ''' <summary>
    ''' This hint describes range entry. A 1 followed by -10 stands for IDs 1 to 10, and a 10
    ''' followed by -1 stands for 10 down to 1.
    ''' </summary>
    Dim MsgSq As String = "連続するIDを入力する場合は最後のIDをマイナス符号としてください。" & _
                          "(例:1～10の場合は1の次のセルに-10、10～1の場合は10の次のセルに-1を入力)"
    ''' <summary>
    ''' This hint says that -1 means no division, and names the key combination that moves to the
    ''' first division and ID cells.
    ''' </summary>
    Dim MsgDv As String = "分割しない場合は-1を入力して下さい。" & _
                          "｢Ctrl｣+｢Shif｣+｢Tab｣キーで｢分割1｣、｢ID1｣のセルに移動します。"

    ''' <summary>
    ''' SprObj is handed unchanged to every builder. If SheetName matches no Case, no branch runs
    ''' and ContObj.Text keeps whatever it held before.
    ''' </summary>
    Public Sub Contents(ByVal SprObj As Object, ByVal ContObj As Object, ByVal SheetName As String, ByVal iRow As Integer, ByVal iCol As Integer)
        Try
            Select Case SheetName
                Case "解析セット"
                    ' The analysis-set, file-name and option sheets pass only iRow. Many other
                    ' sheets, such as material, pass only iCol. The rest pass both, so the
                    ' signature of each builder decides which index matters.
                    ContObj.Text = ContAnalisys(SprObj, iRow)
                Case "ファイル名"
                    ContObj.Text = ContFile(SprObj, iRow)
                Case "マテリアル"
                    ' Sheets that pass iCol alone get the same result for any row in a given
                    ' column.
                    ContObj.Text = ContMaterial(SprObj, iCol)
                Case "板プロパティ"
                    ContObj.Text = ContShell(SprObj, iCol)
                Case "梁プロパティ"
                    ContObj.Text = ContBar(SprObj, iRow, iCol)
                Case "ポイント"
                    ContObj.Text = ContPoint(SprObj, iCol)
                Case "ライン"
                    ContObj.Text = ContLine(SprObj, iRow, iCol)
                Case "カーブ"
                    ContObj.Text = ContCurve(SprObj, iRow, iCol)
                Case "サークル"
                    ContObj.Text = ContCircle(SprObj, iRow, iCol)
                Case "スプライン"
                    ContObj.Text = ContSpline(SprObj, iRow, iCol)
                Case "カーブ編集"
                    ContObj.Text = ContEditCurve(SprObj, iRow, iCol)
                Case "サーフェイス"
                    ContObj.Text = ContSurface(SprObj, iRow, iCol)
                Case "サーフェイス編集"
                    ContObj.Text = ContEditSurface(SprObj, iRow, iCol)
                Case "ソリッド"
                    ContObj.Text = ContSolid(SprObj, iRow, iCol)
                Case "ソリッド編集"
                    ContObj.Text = ContEditSolid(SprObj, iRow, iCol)
                Case "ソリッド分割"
                    ContObj.Text = ContSlicesSolid(SprObj, iRow, iCol)
                Case "ID設定"
                    ContObj.Text = ContIdSet(SprObj, iRow, iCol)
                Case "カーブメッシュ"
                    ContObj.Text = ContCurveMesh(SprObj, iCol)
                Case "サーフェイスメッシュアプローチ"
                    ContObj.Text = ContSurfaceMeshApproach(SprObj, iRow, iCol)
                Case "サーフェイスメッシュサイズ"
                    ContObj.Text = ContSurfaceMeshSize(SprObj, iCol)
                Case "サーフェイスオートメッシュ"
                    ContObj.Text = ContSurfaceAutoMesh(SprObj, iCol)
                Case "ソリッドメッシュサイズ"
                    ContObj.Text = ContSolidMeshSize(SprObj, iCol)
                Case "ソリッドオートメッシュ"
                    ContObj.Text = ContSolidAutoMesh(SprObj, iCol)
                Case "座標系"
                    ContObj.Text = ContCoordSys(SprObj, iCol)
                Case "座標系設定"
                    ContObj.Text = ContLocalId(SprObj, iRow, iCol)
                Case "ワークプレーン"
                    ContObj.Text = ContWorkSys(SprObj, iRow, iCol)
                Case "ワークプレーン設定"
                    ContObj.Text = ContWorkId(SprObj, iRow, iCol)
                Case "レイヤ"
                    ContObj.Text = ContLayerSys(SprObj, iCol)
                Case "レイヤ設定"
                    ContObj.Text = ContLayerId(SprObj, iRow, iCol)
                Case "節点質量"
                    ContObj.Text = ContNodeMass(SprObj, iCol)
                Case "剛体要素"
                    ContObj.Text = ContRigid(SprObj, iRow, iCol)
                Case "多点拘束"
                    ContObj.Text = ContCupling(SprObj, iRow, iCol)
                Case "サポート"
                    ContObj.Text = ContSupport(SprObj, iCol)
                Case "拘束条件"
                    ContObj.Text = ContBoundary(SprObj, iRow, iCol)
                Case "静解析"
                    ContObj.Text = ContLoad(SprObj, iRow, iCol)
                Case "固有値解析"
                    ContObj.Text = ContMode(SprObj, iCol)
                Case "動解析"
                    ContObj.Text = ContDload(SprObj, iCol)
                Case "ビュー"
                    ContObj.Text = ContView(SprObj, iCol)
                Case "オプション"
                    ContObj.Text = ContOption(SprObj, iRow)
            End Select
        Catch ex As Exception
            ' This shows any exception from a builder or from the late-bound Text assignment, with
            ' its message and stack trace. The Sub then returns normally, so the caller is not
            ' told of the failure, and Text is left unchanged when the builder throws.
            MessageBox.Show("予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf _
                            & ex.StackTrace,
                            "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

End Module
