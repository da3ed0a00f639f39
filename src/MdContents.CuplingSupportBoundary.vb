' Builds the guidance text shown for a cell in the coupling, support and boundary input sheets
' from the clicked column's header text and, where it matters, the row's type code in column 0.
' The sheet object is late-bound, so member calls resolve at run time under Option Strict Off.
' Each function is independent and keeps no shared state: header row 0 is checked first, then
' header row 1 or the type code. A blank string comes back when no case matches.
Option Strict Off
Option Explicit On
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports BELVOZA.MdContents
Imports BELVOZA.MdFemgHandModule
Partial Module MdContents
    ''' <summary>
    ''' Column 0 of the row holds the type code (N, P, C, S or blank), which decides the hint for ID
    ''' and coordinate columns; it is read once before any branching.
    ''' </summary>
    Public Function ContCupling(SprObj As Object, iRow As Integer, iCol As Integer) As String
        Dim TitleStr As String : Dim ItemStr As String
        Dim ItemNm As String

        ItemStr = SprObj.ActiveSheet.Cells(iRow, 0).Text
        ItemNm = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text
        Select Case ItemNm
            Case "TYPE"
                TitleStr = "Nは節点座標値、PはポイントID、" &
                                        "CはカーブID(ラインを含む)、" &
                                        "SはサーフェイスのIDを、" &
                                        "NP及びPNは節点座標値とポイントIDを入力して下さい。"
            Case "ID"
                TitleStr = "多点拘束のIDを入力して下さい。"
            Case "MID"
                TitleStr = "多点拘束の識別MIDを入力して下さい。"
            Case "スカラーID"
                TitleStr = "スカラーのIDを入力して下さい。複数の自由度を入力した場合は自由度をプラスしたIDとなります。"
            Case "自由度"
                TitleStr = "1～6の自由度を入力して下さい。"
            Case Else
                ' Columns without a recognised top header are grouped under header row 1, which
                ' separates the main-side and follower-side ID columns from the coordinate
                ' columns.
                Select Case SprObj.ActiveSheet.ColumnHeader.Cells(1, iCol).Text
                    Case "メインID"
                        Select Case ItemStr
                            Case "N"
                                TitleStr = "入力できません。メイン節点及び" &
                                           "追従節点の座標値を入力して下さい。"
                            Case "P"
                                TitleStr = "メインポイントのIDを入力して下さい。"
                            Case "C"
                                TitleStr = "メインカーブのIDを入力して下さい。"
                            Case "S"
                                TitleStr = "メインサーフェイスのIDを入力して下さい。"
                            Case Else
                                TitleStr = "メインのIDを入力して下さい。"
                        End Select
                    Case "追従ID"
                        Select Case ItemStr
                            Case "N"
                                TitleStr = "入力できません。メイン節点及び" &
                                           "追従節点の座標値を入力して下さい。"
                            Case "P"
                                TitleStr = "追従するポイントのIDを入力して下さい。"
                            Case "C"
                                TitleStr = "追従するカーブのIDを入力して下さい。"
                            Case "S"
                                TitleStr = "追従するサーフェイスのIDを入力して下さい。"
                            Case Else
                                TitleStr = "追従するIDを入力して下さい。"
                        End Select
                    Case Else
                        Select Case ItemStr
                            ' A coordinate column only takes input on an N row, so a blank or P, C
                            ' or S type gets a prompt to pick TYPE first.
                            Case "", "P", "C", "S"
                                TitleStr = "入力できません。TYPEを選択して下さい。"
                            Case "N"
                                ' The last three columns count as the follower's coordinates and
                                ' all earlier ones as the main's; with 10 columns, iCol 6 gives 6
                                ' < 7, so main, while iCol 7 gives follower.
                                If iCol < SprObj.ActiveSheet.Columncount - 3 Then
                                    TitleStr = "メインの" & SprObj.ActiveSheet.ColumnHeader.Cells(1, iCol).Text & "を入力して下さい。"
                                Else
                                    TitleStr = "追従の" & SprObj.ActiveSheet.ColumnHeader.Cells(1, iCol).Text & "を入力して下さい。"
                                End If
                            ' A type code outside the known set gives no hint for a coordinate
                            ' column.
                            Case Else
                                TitleStr = ""
                        End Select
                End Select
        End Select

        ContCupling = TitleStr
    End Function
    ''' <summary>
    ''' Only header row 0 is checked, so the row index is not needed; any other column gets an empty
    ''' string.
    ''' </summary>
    Public Function ContSupport(SprObj As Object, iCol As Integer) As String
        Dim TitleStr As String

        Select Case SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text
            Case "仮想支持節点"
                TitleStr = "仮想支持節点の節点番号を入力して下さい。ただし、モデル全体の節点数より大きくなる番号として下さい。"
            Case "自由度"
                TitleStr = "1～6の自由度を入力して下さい。"
            Case Else
                TitleStr = ""
        End Select

        ContSupport = TitleStr
    End Function
    ''' <summary>
    ''' Same header-first order as ContCupling, but a row whose own type cell is blank takes its
    ''' type from a row above it.
    ''' </summary>
    Public Function ContBoundary(SprObj As Object, iRow As Integer, iCol As Integer) As String
        Dim TitleStr As String : Dim ItemStr As String

        Select Case SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text
            Case "TYPE"
                TitleStr = "面で拘束する場合はX,Y,Z、" &
                           "ポイントで拘束する場合はP、" &
                           "節点座標値で拘束する場合はN、" &
                           "カーブ(ライン)で拘束する場合はC、" &
                           "サーフェイスで拘束する場合はSを選択して下さい。"
            Case "ID"
                TitleStr = "拘束のIDを入力して下さい。"
            Case "SID"
                TitleStr = "拘束の識別SIDを入力して下さい。"
            Case "自由度"
                TitleStr = "拘束する1～6の自由度を入力して下さい。"
            Case "面座標値"
                TitleStr = "TYPEでX、YまたはZを選択した場合は拘束する面の座標値を入力して下さい。"
            Case Else
                ItemStr = SprObj.ActiveSheet.Cells(iRow, 0).Text
                ' The search starts at the current row and moves up to row 0, stopping at the
                ' first non-blank type cell. If every cell up to row 0 is blank, ItemStr stays
                ' blank and the Else branch returns an empty string.
                If ItemStr.Trim.Length = 0 Then
                    For wkInt As Integer = iRow To 0 Step -1
                        If SprObj.ActiveSheet.Cells(wkInt, 0).Text.trim.length <> 0 Then
                            ItemStr = SprObj.ActiveSheet.Cells(wkInt, 0).Text.trim
                            Exit For
                        End If
                    Next
                End If
                ' Every recognised type appends MsgNb after the prompt.
                Select Case ItemStr
                    Case "P"
                        TitleStr = "拘束するポイントのIDを入力して下さい。" & MsgNb
                    Case "C"
                        TitleStr = "拘束するカーブ(ライン)のIDを入力して下さい。" & MsgNb
                    Case "S"
                        TitleStr = "拘束するサーフェイスのIDを入力して下さい。" & MsgNb
                    Case "N"
                        ' Uses the first three characters of header row 1, so that header must be
                        ' at least three characters long or Substring throws.
                        TitleStr = "拘束する節点座標の" & SprObj.ActiveSheet.ColumnHeader.Cells(1, iCol).Text.substring(0, 3) & "を入力して下さい。" & MsgNb
                    Case Else
                        TitleStr = ""
                End Select
        End Select

        ContBoundary = TitleStr
    End Function

End Module
