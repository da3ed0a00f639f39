Option Strict Off
Option Explicit On
Partial Module MdContents

    '☆CUI説明文を設定する
    '-------------------------------------------------------------------------------
    Public Function ContAnalisys(
        ByVal SprObj As Object,
        ByVal iRow As Integer) As String

        '変数定義_____________________________
        Dim Msg As String
        ' Str1 first holds the column 0 row header text, which is matched against fixed labels; if
        ' none match, it is overwritten with the column 1 text, which names an output item. SprObj
        ' is late-bound under Option Strict Off, so a wrong member path fails only at run time.
        Dim Str1 As String

        '説明文を設定_________________________
        Str1 = SprObj.ActiveSheet.RowHeader.Cells(iRow, 0).Text

        ' Matches need exact string equality, so a header with an extra space or a different label
        ' falls through to the output-item checks.
        If Str1 = "タイトル" Then
            Msg = "タイトルを入力して下さい。"
        ElseIf Str1 = "サブタイトル" Then
            Msg = "サブタイトルを入力して下さい。"
        ElseIf Str1 = "ソルバー" Then
            Msg = "ソルバーを選択して下さい。"
        ElseIf Str1 = "解析タイプ" Then
            Msg = "解析タイプ選択して下さい。"
        ElseIf Str1 = "処理ステップ" Then
            Msg = "処理ステップを選択して下さい。"
        ElseIf Str1 = "拘束(SID)" Then
            Msg = "拘束のIDを入力して下さい。"
        ElseIf Str1 = "多点拘束(MID)" Then
            Msg = "多点拘束のIDを入力して下さい。"
        ElseIf Str1 = "静荷重(LID)" Then
            Msg = "静荷重解析の場合に静荷重のIDを入力して下さい。"
        ElseIf Str1 = "固有値解析(METHOD)" Then
            Msg = "固有値解析及び動解析の場合に固有値解析のIDを入力して下さい。"
        ElseIf Str1 = "動解析(DLOAD)" Then
            Msg = "動解析の場合に動解析のIDを入力して下さい。"
        Else
            '出力項目を設定_______________________
            Str1 = SprObj.ActiveSheet.RowHeader.Cells(iRow, 1).Text

            '節点の出力設定_______________________
            If Str1 = "変位" _
                OrElse Str1 = "荷重" _
                OrElse Str1 = "拘束点反力" _
                OrElse Str1 = "加速度" _
                OrElse Str1 = "拘束条件式反力" _
                OrElse Str1 = "力バランス" _
                OrElse Str1 = "速度" Then

                ' The item name is inserted into the message, so "変位" produces "節点の変位を出力する…".
                Msg = "節点の" & SprObj.ActiveSheet.RowHeader.Cells(iRow, 1).Text & "を出力する場合はチェックして下さい。全てチェックしなかった場合は初期設定の出力を行います。"

                '要素の出力設定__________________
            ElseIf Str1 = "コーナー" Then
                ' The corner row gets a fixed message without the note about default output,
                ' unlike the node and element items.
                Msg = "要素コーナー値を出力する場合はチェックして下さい。"
            ElseIf Str1 = "要素内力" _
                OrElse Str1 = "応力" _
                OrElse Str1 = "ひずみ" _
                OrElse Str1 = "ひずみエネルギー" _
                Then

                ' This follows the same pattern as the node items, with an element prefix, so "応力"
                ' yields "要素の応力を出力する場合は…".
                Msg = "要素の" & SprObj.ActiveSheet.RowHeader.Cells(iRow, 1).Text & "を出力する場合はチェックして下さい。全てチェックしなかった場合は初期設定の出力を行います。"

            Else
                ' An unknown header returns an empty string, not Nothing.
                Msg = ""
            End If
        End If

        ' Every branch assigns Msg, so the result is always a string, possibly empty.
        Return Msg

    End Function

    '☆CUI説明文を設定する
    '-------------------------------------------------------------------------------
    Public Function ContFile(
        ByVal SprObj As Object,
        ByVal iRow As Integer) As String

        '変数定義_____________________________
        Dim Msg As String
        ' This reads only column 0 of the row header, unlike ContAnalisys, which falls back to
        ' column 1.
        Dim Str1 As String

        '説明文を設定_________________________
        Str1 = SprObj.ActiveSheet.RowHeader.Cells(iRow, 0).Text

        ' Only the folder row has its own wording; both branches end with MsgDl appended.
        If Str1 = "フォルダ" Then
            Msg = "フｧイルを名を相対パスとする場合にフォルダ名を入力して下さい。" & MsgDl
        Else
            ' This is the same cell as before, so Str1 keeps its value. For a header "出力" the
            ' result is "出力名を入力して下さい。" plus MsgDl, and an empty header gives just "名を入力して下さい。"
            ' plus MsgDl.
            Str1 = SprObj.ActiveSheet.RowHeader.Cells(iRow, 0).Text
            ' Every row except the folder row gets its own header text followed by "名を入力…".
            Msg = Str1 & "名を入力して下さい。" & MsgDl
        End If

        Return Msg

    End Function

    '☆CUI説明文を設定する
    '-------------------------------------------------------------------------------
    Public Function ContMaterial(
        ByVal SprObj As Object,
        ByVal iCol As Integer) As String

        '変数定義_____________________________
        Dim Msg As String
        ' The material and shell helpers look up column header row 0 at iCol, so they are keyed by
        ' column rather than by row.
        Dim Str1 As String

        '説明文を設定_________________________
        Str1 = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text

        ' Only the ID column appends MsgId; the other labels return plain text, and an unknown
        ' header returns an empty string.
        If Str1 = "MID" Then
            Msg = "マテリアルのIDを入力して下さい。" & MsgId
        ElseIf Str1 = "タイトル" Then
            Msg = "マテリアルのタイトルを入力して下さい。"
        ElseIf Str1 = "ヤング率" Then
            Msg = "ヤング率を入力して下さい。"
        ElseIf Str1 = "ポアソン比" Then
            Msg = "ポアソン比を入力して下さい。"
        ElseIf Str1 = "質量密度" Then
            Msg = "質量密度を入力して下さい。"
        Else
            Msg = ""
        End If

        Return Msg

    End Function

    '☆CUI説明文を設定する
    '-------------------------------------------------------------------------------
    Public Function ContShell(
        ByVal SprObj As Object,
        ByVal iCol As Integer) As String

        '変数定義_____________________________
        Dim Msg As String
        Dim Str1 As String

        '説明文を設定_________________________
        Str1 = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text

        ' PID appends MsgId here, but the shell's MID column does not, unlike the MID column in
        ' ContMaterial.
        If Str1 = "PID" Then
            Msg = "プロパティのIDを入力して下さい。" & MsgId
        ElseIf Str1 = "タイトル" Then
            Msg = "プロパティタイトルを入力して下さい。"
        ElseIf Str1 = "MID" Then
            Msg = "マテリアルのIDを入力して下さい。"
        ElseIf Str1 = "板厚" Then
            Msg = "板厚を必ず入力して下さい。"
        ElseIf Str1 = "要素タイプ" Then
            Msg = "メッシュを作成する要素タイプを選択して下さい。"
        ElseIf Str1 = "マップ" Then
            Msg = "マップドオプションを選択して下さい。"
        ElseIf Str1 = "中間ノード" Then
            ' The two parts are joined into one message explaining both placement choices for the
            ' mid-side node.
            Msg = "中間ノードの作成位置を選択して下さい。" _
                & "線上の場合はジオメトリ上に、中間の場合はコーナー間の中間に作成されます。"
        Else
            Msg = ""
        End If

        ' An unmatched column header returns "" from the Else branch, so callers get an empty
        ' message, never Nothing.
        Return Msg

    End Function

End Module
