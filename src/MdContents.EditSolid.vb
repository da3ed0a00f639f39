' Builds the guidance message for one cell of a solid-edit spreadsheet. The text depends on two
' things: the column header and the operation code typed in the first column of the same row. The
' sheet object is late-bound, which needs Option Strict Off. Any header/code pair that is not
' matched returns an empty string.
Option Strict Off
Option Explicit On
Imports FarPoint.Win
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports BELVOZA.CLASS_femap

Partial Module MdContents

    ''' <summary>
    ''' ソリッド編集
    ''' </summary>
    ''' <param name="SprObj">対象シート</param>
    ''' <param name="iRow">開始行</param>
    ''' <param name="iCol">開始列</param>
    Public Function ContEditSolid(SprObj As Object, iRow As Integer, iCol As Integer) As String
        Dim strMsg As String
        Dim strCont As String
        Dim strContT As String
        ' The operation code always comes from column 0 of the current row, whichever column is
        ' being edited.
        strCont = SprObj.ActiveSheet.Cells(iRow, 0).Text
        ' Uses only the first header row, so the match is on the top header text.
        strContT = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text

        With SprObj.ActiveSheet
            Select Case strContT
                Case "TYPE"
                    strMsg = "ソリッド編集の入力形式を選択して下さい。" & _
                                "ST:ステッチ、EXPL:分解、FI:フィレット、CH:面取り、SH:シェル、FA:フェイス、" & _
                                "AD:ソリッドの和、REMO:ソリッドの差、CO:ソリッドの積、EM:ソリッドの埋め込み、" & _
                                "IN:ソリッドの交差の入力です。"
                Case "ID"
                    strMsg = "ソリッド編集のIDを入力して下さい。" & MsgId
                ' The header text contains a line feed, so it must match the two-line header
                ' exactly.
                Case "ｷﾞｬｯﾌﾟ許容誤差" & vbLf & "半径/長さ/厚さ"
                    ' This one column means a tolerance, radius, length or thickness depending on
                    ' the operation; other codes get no message.
                    Select Case strCont
                        Case "ST"
                            strMsg = "ギャップ許容誤差を入力して下さい。"
                        Case "FI"
                            strMsg = "フィレットの半径を入力して下さい。"
                        Case "CH"
                            strMsg = "面取りの長さを入力して下さい。"
                        Case "SH"
                            strMsg = "シェルの板厚を入力して下さい。"
                        Case Else
                            strMsg = ""
                    End Select
                Case "ソリッドID"
                    Select Case strCont
                        Case "SH"
                            strMsg = "くり抜くソリッドIDを入力して下さい。"
                        ' REMO and CO share the wording for the base solid.
                        Case "REMO", "CO"
                            strMsg = "元になるソリッドIDを入力して下さい。"
                        Case "EM"
                            strMsg = "元のソリッドIDを入力して下さい。"
                        Case Else
                            strMsg = ""
                    End Select
                Case Else
                    ' Pads with two spaces before taking two characters, so a one-character header
                    ' does not throw. For example, "ID1" gives "ID", and "X" gives "X " and falls
                    ' to the final empty branch. A header of exactly "ID" is already caught above.
                    Select Case (strContT & Space(2)).Substring(0, 2)
                        Case "ID"
                            Select Case strCont
                                Case "ST"
                                    ' Under ST, only the first ID column explains that a negative
                                    ' ID skips cleanup; later ID columns append the shared suffix
                                    ' instead.
                                    If strContT = "ID1" Then
                                        strMsg = "スティッチするサーフェイスIDを入力して下さい。クリーンアップを行わない場合はマイナス符号として下さい。"
                                    Else
                                        strMsg = "スティッチするサーフェイスIDを入力して下さい。" & MsgSq
                                    End If
                                Case "EXPL"
                                    strMsg = "分解するソリッドIDを入力して下さい。" & MsgSq
                                Case "FI"
                                    strMsg = "フィレットをつけるカーブIDを入力して下さい。" & MsgSq
                                Case "CH"
                                    strMsg = "面取りするカーブIDを入力して下さい。" & MsgSq
                                Case "SH"
                                    strMsg = "くり抜くソリッドIDを入力して下さい。" & MsgSq
                                Case "REFA"
                                    strMsg = "ソリッドから削除するサーフェイスIDを入力して下さい。" & MsgSq
                                Case "AD"
                                    strMsg = "加算するソリッドIDを入力して下さい。" & MsgSq
                                Case "REMO"
                                    strMsg = "減算するソリッドIDを入力して下さい。" & MsgSq
                                Case "CO"
                                    strMsg = "交差をとるソリッドIDを入力して下さい。" & MsgSq
                                Case "EM"
                                    strMsg = "埋め込むソリッドIDを入力して下さい。" & MsgSq
                                Case "IN"
                                    strMsg = "交差させるソリッドIDを入力して下さい。" & MsgSq
                                Case Else
                                    strMsg = ""
                            End Select
                        Case Else
                            strMsg = ""
                    End Select
            End Select
        End With
        ' Every branch assigns strMsg, so the result is an empty string rather than Nothing when
        ' nothing matches.
        Return strMsg
    End Function
End Module
