' Builds the Japanese guidance text for a cell on the load, eigenvalue-analysis, dynamic-load and
' view input grids, choosing the message from the header text of the cell's column. Each function
' reads the grid through late binding on a plain Object, which Option Strict Off allows, and
' returns a prompt or an empty string when the header is not recognised. Only ContLoad also looks
' at the row: the load type code in column 0 picks among variants for the vector columns and for
' the unnamed location columns. The functions keep no state between calls, so they can be called
' in any order.
Option Strict Off
Option Explicit On

Imports FarPoint.Excel
Imports FarPoint.Win.Spread
Imports System.Math
Imports VB = Microsoft.VisualBasic

Partial Module MdContents

#Region "解析前モデル"

    ''' <summary>
    ''' Returns the prompt for cell (iRow, iCol) of the load grid, using both the column header and
    ''' the type code typed in column 0 of that row.
    ''' </summary>
    Public Function ContLoad(ByVal SprObj As Object, iRow As Integer, iCol As Integer) As String

        Dim Temp1 As Object
        Dim Temp2 As String
        Dim temp3 As String

        ' The four trailing spaces make sure the Substring(0, 2) and Substring(0, 4) calls below
        ' never throw on an empty or short type. For example, "FO" becomes "FO    ", whose first
        ' four characters "FO  " match no code, so the result is "".
        Temp2 = SprObj.ActiveSheet.Cells(iRow, 0).Text & "    "
        Temp1 = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text
        ' Temp1 is declared Object, so this Select Case compares the header text with late binding
        ' at run time.
        Select Case Temp1
            Case "TYPE"
                ' The TYPE prompt lists every load code the other branches recognise. It is built
                ' in two concatenations before the closing instruction is appended.
                temp3 = "GRAV(加速度)、PRES,PREB(面圧)、FORN,FORP,FORC,FORS,FORB(荷重)、MOMN,MOMP,MOMC,MOMS,MOMB(モーメント)、DISN,DISP,DISC,DISS,DISB(変位)、ROTN,ROTP,ROTC,ROTS,ROTB(変位-回転)"
                temp3 = temp3 & "、PCFX,PCFY,PCFZ,PCXE,PCYE,PCZE(線分布荷重-カーブ)、PBFX,PBFY,PBFZ,PBXE,PBYE,PBZE(線分布荷重-範囲)"
                ContLoad = temp3 & "から荷重の入力方法を選択して下さい。"
            Case "ID"
                ContLoad = "荷重の識別IDを入力して下さい。" & MsgId
            Case "LID"
                ContLoad = "荷重の識別LIDを入力して下さい。" & MsgId
            Case "タイトル"
                ContLoad = "荷重のタイトルを入力して下さい。" & MsgYb
            Case "荷重"
                ContLoad = "荷重を入力して下さい。" & MsgYb
            Case "ベクトルX"
                ' Only the two-character family prefix matters here. For example, "FORN" gives
                ' "FO" and the X-direction force prompt, while "PCFX" gives "PC" and the P1
                ' coefficient prompt.
                Select Case Temp2.Substring(0, 2)
                    Case "FO"
                        Return "X方向のベクトルを入力して下さい。荷重の積が荷重になります" & MsgYb
                    Case "MO"
                        Return "X軸のモーメントを入力して下さい。荷重の積が荷重になります" & MsgYb
                    Case "TR"
                        Return "X方向の変位を入力して下さい。" & MsgYb
                    Case "RO"
                        Return "X軸の変位-回転を入力して下さい。" & MsgYb
                    ' For line-distributed loads (PC and PB), the X and Y vector columns hold the
                    ' P1 and P2 coefficients instead of vector components.
                    Case "PC", "PB"
                        Return "P1部の係数を入力して下さい。荷重にかける係数になります。P1とP2を0とした場合は荷重となります。" & MsgYb
                    Case Else
                        Return "X方向のベクトルを入力して下さい。荷重の積が荷重になります" & MsgYb
                End Select
            Case "ベクトルY"
                Select Case Temp2.Substring(0, 2)
                    Case "FO"
                        Return "Y方向のベクトルを入力して下さい。荷重の積が荷重になります" & MsgYb
                    Case "MO"
                        Return "Y軸のモーメントを入力して下さい。荷重の積が荷重になります" & MsgYb
                    Case "TR"
                        Return "Y方向の変位を入力して下さい。" & MsgYb
                    Case "RO"
                        Return "Y軸の変位-回転を入力して下さい。" & MsgYb
                    Case "PC", "PB"
                        Return "P2部の係数を入力して下さい。荷重にかける係数になります。P1とP2を0とした場合は荷重となります。" & MsgYb
                    Case Else
                        Return "Y方向のベクトルを入力して下さい。荷重との積が荷重になります" & MsgYb
                End Select
            Case "ベクトルZ"
                ' This Select has no PC or PB case, so line-distributed rows fall to Case Else and
                ' get the generic Z-direction prompt.
                Select Case Temp2.Substring(0, 2)
                    Case "FO"
                        Return "Z方向のベクトルを入力して下さい。荷重の積が荷重になります" & MsgYb
                    Case "MO"
                        Return "Z軸のモーメントを入力して下さい。荷重の積が荷重になります" & MsgYb
                    Case "TR"
                        Return "Z方向の変位を入力して下さい。" & MsgYb
                    Case "RO"
                        Return "Z軸の変位-回転を入力して下さい。" & MsgYb
                    Case Else
                        Return "Z方向のベクトルを入力して下さい。荷重との積が荷重になります。" & MsgYb
                End Select
            ' Any other header is treated as the location column of the row. Its prompt depends on
            ' the full four-character type code. For example, "FORP" asks for a point ID, while
            ' "FORB" asks for a coordinate range.
            Case Else
                If Temp2.Length = 0 Then Return ""
                Select Case Temp2.Substring(0, 4)
                    Case "PRES"
                        Return "面圧荷重のサーフェイスIDを入力して下さい。" & MsgNb & MsgSq
                    Case "PREB"
                        Return "面圧荷重要素の範囲を座標値で入力して下さい。" & MsgYb
                    Case "FORN"
                        Return "節点荷重の節点の座標値を入力して下さい。" & MsgYb
                    Case "FORP"
                        Return "節点荷重のポイントIDを入力して下さい。" & MsgNb & MsgSq
                    Case "FORC"
                        Return "節点荷重のラインまたはカーブIDを入力して下さい。" & MsgNb
                    Case "FORS"
                        Return "節点荷重のサーフェイスIDを入力して下さい。" & MsgNb & MsgSq
                    Case "FORB"
                        Return "節点荷重の範囲を座標値で入力して下さい。" & MsgYb
                    Case "MOMN"
                        Return "節点モーメントの節点の座標値を入力して下さい。" & MsgYb
                    Case "MOMP"
                        Return "節点モーメントのポイントIDを入力して下さい。" & MsgNb & MsgSq
                    Case "MOMC"
                        Return "節点モーメントのラインまたはカーブIDを入力して下さい。" & MsgNb & MsgSq
                    Case "MOMS"
                        Return "節点モーメントのサーフェイスIDを入力して下さい。" & MsgNb & MsgSq
                    Case "MOMB"
                        Return "節点モーメントの範囲を座標値で入力して下さい。" & MsgYb
                    Case "DISN"
                        Return "節点変位の節点の座標値を入力して下さい。" & MsgYb
                    Case "DISP"
                        Return "節点変位のポイントIDを入力して下さい。" & MsgNb & MsgSq
                    Case "DISC"
                        Return "節点変位のラインまたはカーブIDを入力して下さい。" & MsgNb & MsgSq
                    Case "DISS"
                        Return "節点変位のサーフェイスIDを入力して下さい。" & MsgNb & MsgSq
                    Case "DISB"
                        Return "節点変位の範囲を座標値で入力して下さい。" & MsgYb
                    Case "ROTN"
                        Return "節点変位-回転の節点の座標値を入力して下さい。" & MsgYb
                    Case "ROTP"
                        Return "節点変位-回転のポイントIDを入力して下さい。" & MsgNb & MsgSq
                    Case "ROTC"
                        Return "節点変位-回転のラインまたはカーブIDを入力して下さい。" & MsgNb & MsgSq
                    Case "ROTS"
                        Return "節点変位-回転のサーフェイスIDを入力して下さい。" & MsgNb & MsgSq
                    Case "ROTB"
                        Return "節点変位-回転の範囲を座標値で入力して下さい。" & MsgYb
                    Case "PCFX", "PCFY", "PCFZ", "PCXE", "PCYE", "PCZE"
                        Return "線分布荷重のラインまたはカーブIDを入力して下さい。" & MsgNb & MsgSq
                    Case "PBFX", "PBFY", "PBFZ", "PBXE", "PBYE", "PBZE"
                        Return "線分布荷重のラインまたはカーブの範囲を座標値で入力して下さい。" & MsgYb
                    Case Else
                        ' This case assigns instead of returning, so execution reaches End
                        ' Function and the function returns "".
                        ContLoad = ""
                End Select
        End Select

    End Function

    ''' <summary>
    ''' Returns the prompt for an eigenvalue-analysis grid column. Only the header of column iCol is
    ''' examined, so every row gets the same text.
    ''' </summary>
    Public Function ContMode(ByVal SprObj As Object, iCol As Integer) As String

        Dim Temp1 As String
        Dim Temp2 As Object

        With SprObj.ActiveSheet
            Temp2 = .ColumnHeader.Cells(0, iCol).Text
            Select Case Temp2
                Case "METHOD"
                    ContMode = "固有値解析のIDを入力して下さい。" & MsgId
                Case "最高周波数"
                    ContMode = "求める最高周波数を入力してく下さい。"
                Case Else
                    ContMode = ""
            End Select
        End With

    End Function

    ''' <summary>
    ''' Returns the prompt for a dynamic-load grid column. 係数1 and 係数2 both produce the same scale
    ''' prompt.
    ''' </summary>
    Public Function ContDload(ByVal SprObj As Object, iCol As Integer) As String

        Dim Temp1 As String
        Dim Temp2 As Object

        With SprObj.ActiveSheet
            Temp2 = .ColumnHeader.Cells(0, iCol).Text
            Select Case Temp2
                Case "DLOAD"
                    ContDload = "動解析のIDを入力して下さい。" & MsgId
                Case "係数1"
                    ContDload = "スケールを入力して下さい。"
                Case "係数2"
                    ContDload = "スケールを入力して下さい。"
                Case "テーブルID"
                    ContDload = "床応答のテーブルIDを入力して下さい。"
                Case "減衰比"
                    ContDload = "減衰比を入力して下さい。"
                Case "シート名"
                    ' The sheet-name and load-name prompts say these columns only matter when an
                    ' Excel file is given as the floor-response file.
                    ContDload = "床応答ファイル名にExcelファイルを入力した場合に、使用する床応答のシート名を入力して下さい。"
                Case "荷重名"
                    ContDload = "床応答ファイル名にExcelファイルを入力した場合に、使用する床応答の荷重名を入力して下さい。"
                Case Else
                    ContDload = ""
            End Select
        End With

    End Function

    ''' <summary>
    ''' Returns the prompt for a view grid column. The three rotation-angle prompts say those angles
    ''' apply only when no view type is selected.
    ''' </summary>
    Public Function ContView(ByVal SprObj As Object, iCol As Integer) As String

        Dim Temp1 As String
        Dim Temp2 As Object

        With SprObj.ActiveSheet
            Temp2 = .ColumnHeader.Cells(0, iCol).Text
            Select Case Temp2
                Case "ID"
                    ContView = "ビューのIDを入力して下さい。"
                Case "タイトル"
                    ContView = "ビューのタイトルを入力して下さい。" & MsgNb
                Case "タイプ"
                    ContView = "ビューを選択して下さい。" & MsgNb
                Case "X軸回転角度"
                    ContView = "タイプを選択しなかった場合はX軸の回転角度を入力して下さい。" & MsgNb
                Case "Y軸回転角度"
                    ContView = "タイプを選択しなかった場合はY軸の回転角度を入力して下さい。" & MsgNb
                Case "Z軸回転角度"
                    ContView = "タイプを選択しなかった場合はZ軸の回転角度を入力して下さい。" & MsgNb
                Case Else
                    ContView = ""
            End Select
        End With

    End Function

#End Region

End Module
