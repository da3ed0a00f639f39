' Builds the Japanese help text shown for a spreadsheet cell on four input sheets: surface mesh
' approach, surface mesh size, surface auto mesh and solid mesh size. Each function reads the
' header text of the column being edited from the active sheet and matches it against fixed
' labels, so the text depends on the column header rather than on the cell's value. The only
' exception is the approach sheet's P1/S column, which also reads a neighbouring cell. Option
' Strict Off is what lets the late-bound calls on the Object-typed sheet parameter compile, so a
' missing member fails only at run time.
Option Strict Off
Option Explicit On

Imports System.Math
Imports FarPoint.Win.Spread

Partial Module MdContents


#Region "サーフェイスメッシュアプローチ：説明"
    ''' <summary>
    ''' Unlike the other three functions this one also takes the row, because the P1/S text depends
    ''' on a value in the same row. The header row index 0 is the only header row consulted here.
    ''' </summary>
    Public Function ContSurfaceMeshApproach(ByVal SprObj As Object, ByVal iRow As Integer, ByVal iCol As Integer) As String

        '説明の追記
        Select Case SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text
            ' The TYPE text is returned without any of the MsgId, MsgNb or MsgYb suffixes that
            ' every other matched label in this module gets.
            Case "TYPE"
                ContSurfaceMeshApproach = "サーフェイスメッシュアプローチの入力形式を選択して下さい。"
            Case "ID"
                ContSurfaceMeshApproach = "サーフェイスメッシュアプローチのIDを入力して下さい。" & MsgId
            Case "最初のID"
                ' The text tells the user that entering 0 as the first ID selects all surfaces.
                ' The same wording is repeated in the other three functions.
                ContSurfaceMeshApproach = "サーフェイスメッシュアプローチを行うサーフェイスの最初のサーフェイスIDを入力して下さい。0を入力すると全サーフェイスが選択されます。" & MsgNb
            Case "最後のID"
                ContSurfaceMeshApproach = "サーフェイスメッシュアプローチを行うサーフェイスの最後のサーフェイスIDを入力して下さい。" & MsgYb
            Case "IDの増分"
                ContSurfaceMeshApproach = "サーフェイスメッシュアプローチを行う最初と最後のIDまでのIDの増分を入力して下さい。" & MsgYb

            Case "メッシュ育成タイプ"
                ContSurfaceMeshApproach = "サーフェイスのメッシュ生成アプローチタイプを選択して下さい。" & MsgNb
            ' This header is shared by two meanings, so the text is chosen from the cell
            ' immediately left of it in the same row.
            Case "P1/S"
                ' When that cell holds exactly 6, the column is described as the linked surface
                ' ID. Any other value, including an empty cell, gets the first corner point text.
                ' For example, a row whose type cell is 6 shows "リンク先のサーフェイスID…".
                If SprObj.ActiveSheet.Cells(iRow, iCol - 1).value = 6 Then
                    ContSurfaceMeshApproach = "リンク先のサーフェイスIDを入力して下さい。" & MsgNb
                Else
                    ContSurfaceMeshApproach = "マップドメッシュの「コーナー」になる最初のポイントのIDを入力して下さい。" & MsgNb
                End If
            Case "P2"
                ContSurfaceMeshApproach = "マップドメッシュの「コーナー」になる２番目のポイントのIDを入力して下さい。" & MsgNb
            Case "P3"
                ContSurfaceMeshApproach = "マップドメッシュの「コーナー」になる３番目のポイントのIDを入力して下さい。" & MsgNb
            Case "P4"
                ContSurfaceMeshApproach = "マップドメッシュの「コーナー」になる４番目のポイントのIDを入力して下さい。" & MsgNb

            ' Unknown headers give an empty string rather than Nothing, so callers can concatenate
            ' or test the result without a null check.
            Case Else
                ContSurfaceMeshApproach = ""
        End Select

    End Function

#End Region


#Region "サーフェイスメッシュサイズ：説明"
    ''' <summary>
    ''' There is no row parameter, so every cell in a column gets the same text whatever the row
    ''' holds.
    ''' </summary>
    Public Function ContSurfaceMeshSize(ByVal SprObj As Object, ByVal iCol As Integer) As String

        '説明の追記
        Select Case SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text
            Case "TYPE"
                ContSurfaceMeshSize = "サーフェイスメッシュサイズュの入力形式を選択して下さい。"
            Case "ID"
                ContSurfaceMeshSize = "サーフェイスメッシュサイズのIDを入力して下さい。" & MsgId
            Case "最初のID"
                ContSurfaceMeshSize = "サーフェイスメッシュサイズを行うサーフェイスの最初のサーフェイスIDを入力して下さい。0を入力すると全サーフェイスが選択されます。" & MsgNb
            Case "最後のID"
                ContSurfaceMeshSize = "サーフェイスメッシュサイズを行うサーフェイスの最後のサーフェイスIDを入力して下さい。" & MsgYb
            Case "IDの増分"
                ContSurfaceMeshSize = "サーフェイスメッシュサイズを行う最初と最後のIDまでのIDの増分を入力して下さい。" & MsgYb

            ' Two-line headers are matched with an embedded vbLf, so the header text must contain
            ' exactly a line feed at that point. A header written with a carriage return plus line
            ' feed, or with a space instead, falls through to Case Else and shows nothing.
            Case "エレメント" & vbLf & "サイズ"
                ContSurfaceMeshSize = "メッシュの大きさを入力して下さい。この数値でカーブの長さごとにエレメント数を計算し、分割数を設定する。0.0にすると、メッシュの大きさが自動で決まります。" & MsgYb
            Case "最小" & vbLf & "エレメント"
                ContSurfaceMeshSize = "エッジに最低でも設定するメッシュ分割数を入力して下さい。指定しない場合は0を入力して下さい。" & MsgYb
            Case "最大角度"
                ContSurfaceMeshSize = "ジオメトリ上の任意のノード位置のジオメトリ接線ベクトルと、任意のノードから次のノード位置までを結ぶベクトルを作ったとき、両ベクトルのなす最大角度（許容誤差）を入力して下さい。この調整を行わない場合は0.0を入力して下さい。" & MsgYb

            Case "フィーチャの" & vbLf & "最大エレメント"
                ContSurfaceMeshSize = "小さなフィーチャの最大エレメント数（フィーチャの基準大きさの値による）を入力して下さい。メッシュサイズを小さなフィーチャで調整しない場合は0を入力して下さい。" & MsgYb
            Case "フィーチャの" & vbLf & "基準大きさ"
                ContSurfaceMeshSize = "小さなフィーチャとみなす基準の大きさを入力して下さい。メッシュサイズを小さなフィーチャで調整しない場合は0.0を入力して下さい。" & MsgYb

            Case "頂点" & vbLf & "アスペクト比"
                ContSurfaceMeshSize = "頂点アスペクト比を入力して下さい。短いエッジと長いエッジが両方つながっている頂点でメッシュサイズの調整に使用します。頂点アスペクト比による調整をしない場合は0.0を入力して下さい。頂点アスペクト比を使うと、頂点のメッシュサイズが調整され、最長エレメントと最短エレメントの比が指定限界内に収まります。" & MsgYb

            Case "マップド" & vbLf & "メッシュ"
                ContSurfaceMeshSize = "マップドメッシュが設定可能なサーフェイスに対してマップドメッシュでの分割る場合にオンを選択して下さい。ただしマップドメッシュが可能なサーフェイスだとしても、確実にマップドメッシュを設定するとは限らないので、マップドメッシュが必要であれば、サーフェイスメッシュアプローチでサーフェイスにマップドメッシュを作成して下さい。" & MsgYb
            Case "成長ファクタ"
                ContSurfaceMeshSize = "サーフェイス内のメッシュサイズを調整する成長ファクタを入力して下さい。サーフェイス内の成長ファクタをスキップする場合は0.0を入力して下さい。" & MsgYb

            Case "曲率改善比"
                ' This is the only surface size text that gives a third choice: 0.0 skips
                ' curvature-based sizing and -1.0 also ignores the curvature limit.
                ContSurfaceMeshSize = "曲率ベースのメッシュ改善比を入力して下さい。カーブに沿った曲率の大きな領域でメッシュサイズを調整、曲率ベースのサイズ調整をスキップする場合は0.0を入力して下さい。曲率の制限も考慮しない場合は-1.0を入力して下さい。" & MsgYb
            Case Else
                ContSurfaceMeshSize = ""
        End Select

    End Function

#End Region


#Region "サーフェイスオートメッシュ：説明"
    ''' <summary>
    ''' The auto mesh sheet uses two header rows. Row 0 is matched first for the common columns, and
    ''' only when it matches none of them is row 1 of the same column checked. A column whose row 0
    ''' reads ID therefore never reaches the row 1 labels.
    ''' </summary>
    Public Function ContSurfaceAutoMesh(ByVal SprObj As Object, ByVal iCol As Integer) As String

        '説明の追記
        Select Case SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text
            Case "TYPE"
                ContSurfaceAutoMesh = "サーフェイスオートメッシュの入力形式を選択して下さい。"
            Case "ID"
                ContSurfaceAutoMesh = "サーフェイスオートメッシュのIDを入力して下さい。" & MsgId
            Case "最初のID"
                ContSurfaceAutoMesh = "サーフェイスオートメッシュを行うサーフェイスの最初のサーフェイスIDを入力して下さい。0を入力すると全サーフェイスが選択されます。" & MsgNb
            Case "最後のID"
                ContSurfaceAutoMesh = "サーフェイスオートメッシュを行うサーフェイスの最後のサーフェイスIDを入力して下さい。" & MsgYb
            Case "IDの増分"
                ContSurfaceAutoMesh = "サーフェイスオートメッシュを行う最初と最後のIDまでのIDの増分を入力して下さい。" & MsgYb
            ' Element type and mesher are found in row 0, so they are handled at the first level.
            Case "要素タイプ"
                ContSurfaceAutoMesh = "要素タイプを選択して下さい。" & MsgNb
            Case "メッシャー"
                ContSurfaceAutoMesh = "メッシャーを選択して下さい。" & MsgNb

            Case Else
                ' Columns under a grouped heading are told apart by their second header row. For
                ' example, a column whose row 0 is not in the list above and whose row 1 is "ねじれ角"
                ' returns the twist angle text.
                Select Case SprObj.ActiveSheet.ColumnHeader.Cells(1, iCol).Text
                    Case "ジオメトリ" & vbLf & "上に移動"
                        ContSurfaceAutoMesh = "要素タイプが二次の場合に中間節点をジオメトリ上へ移動する場合はオンを選択して下さい。" & MsgNb
                    Case "ねじれ角"
                        ContSurfaceAutoMesh = "中間節点をジオメトリ上へ移動する場合の最大ねじれ角を入力して下さい。移動しない場合は0.0をを入力して下さい。" & MsgNb
                    Case "エッジノード" & vbLf & "接続許容値"
                        ContSurfaceAutoMesh = "エッジノードへ接続の許容値を入力して下さい。隣接したエッジ上のノードへ接続しない場合は0.0をを入力して下さい。" & MsgNb
                    Case "スムージング"
                        ContSurfaceAutoMesh = "スムージングタイプを選択して下さい。" & MsgNb
                    Case "最大" & vbLf & "繰り返し数"
                        ContSurfaceAutoMesh = "スムージングの最大繰返し数を入力して下さい。" & MsgNb
                    Case "許容値誤差"
                        ContSurfaceAutoMesh = "スムージングの許容値誤差を入力して下さい。" & MsgNb
                    Case "位置"
                        ContSurfaceAutoMesh = "オフセットのエレメントの位置を選択して下さい。" & MsgNb
                    Case "オフセット距離"
                        ContSurfaceAutoMesh = "エレメントのオフセット量を入力して下さい。" & MsgNb
                    Case "オプション"
                        ContSurfaceAutoMesh = "マップドメッシャーオプションを選択して下さい。" & MsgNb
                    ' "最大" & vbLf & "角度ズレ" and the plain "角度ズレ" further down are distinct strings,
                    ' so each label gets its own text.
                    Case "最大" & vbLf & "角度ズレ"
                        ContSurfaceAutoMesh = "マップドメッシュオプションの最大角度ズレの値を入力して下さい。" & MsgNb
                    Case "最小" & vbLf & "コーナー角"
                        ContSurfaceAutoMesh = "マップドメッシュオプションの最少コーナー角の値を入力して下さい。" & MsgNb

                    Case "対辺" & vbLf & "メッシュサイズ"
                        ContSurfaceAutoMesh = "サーフェイスの対角上のカーブに対して同一のメッシュサイズが設定されている場合に同一のメッシュパターンとする場合オンを選択して下さい。" & MsgNb
                    Case "マップ再分割"
                        ContSurfaceAutoMesh = "オリジナル三角形メッシュを使用した場合のマップの再分割をする場合はオンを選択して下さい。オンにした場合はスムージングで設定されたスムースを行って再度マッドメッシュを作成します。" & MsgNb
                    Case "四角形マップ" & vbLf & "スプリット"
                        ContSurfaceAutoMesh = " 四角形マップスプリットする場合はオンを選択して下さい。" & MsgNb
                    Case "メッシュパターン" & vbLf & "切替-交互"
                        ContSurfaceAutoMesh = "マップドメッシュオプションのメッシュパターン切替-交互を選択する場合はオンを選択して下さい。" & MsgNb
                    Case "メッシュパターン" & vbLf & "切替-直行"
                        ContSurfaceAutoMesh = "マップドメッシュオプションのメッシュパターン切替-直交を選択する場合はオンを選択して下さい。" & MsgNb

                    Case "メッシュ" & vbLf & "クリーンアップ"
                        ContSurfaceAutoMesh = "再分割オプションの再分割時のメッシュクリーンアップを選択する場合はオンを選択して下さい。" & MsgNb
                    Case "メッシュ層"
                        ContSurfaceAutoMesh = "再分割オプションのエッジに沿った四角形メッシュの層数の値を選択して下さい。" & MsgNb
                    Case "角度ズレ"
                        ContSurfaceAutoMesh = "再分割オプションの四角形メッシュカット-角度ズレの値を入力して下さい。" & MsgNb
                    Case "最小分割数"
                        ContSurfaceAutoMesh = "再分割オプションの境界間の最少メッシュ分割数の値を入力して下さい。" & MsgNb
                    Case "アスペクト比"
                        ContSurfaceAutoMesh = "再分割オプションの最大エレメントアスペクト比の値を入力して下さい。" & MsgNb
                    Case "最低" & vbLf & "ノード数"
                        ContSurfaceAutoMesh = "再分割オプションの境界に用いる最低ノード数の値を入力して下さい。" & MsgNb
                    ' The empty result is reached only when neither header row matches.
                    Case Else
                        ContSurfaceAutoMesh = ""
                End Select
        End Select

    End Function

#End Region


#Region "ソリッドメッシュサイズ：説明"
    ''' <summary>
    ''' Follows the same row 0 lookup as the surface size function but speaks of solids. It adds
    ''' columns for element type, setting method, refinement, neighbour linking and colour
    ''' adjustment, and removes the mapped mesh and -1.0 curvature choices.
    ''' </summary>
    Public Function ContSolidMeshSize(ByVal SprObj As Object, ByVal iCol As Integer) As String

        '説明の追記
        Select Case SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text
            Case "TYPE"
                ContSolidMeshSize = "ソリッドメッシュサイズュの入力形式を選択して下さい。"
            Case "ID"
                ContSolidMeshSize = "ソリッドメッシュサイズのIDを入力して下さい。" & MsgId
            Case "最初のID"
                ContSolidMeshSize = "ソリッドメッシュサイズを行うソリッドの最初のソリッドIDを入力して下さい。0を入力すると全ソリッドが選択されます。" & MsgNb
            Case "最後のID"
                ContSolidMeshSize = "ソリッドメッシュサイズを行うソリッドの最後のソリッドIDを入力して下さい。" & MsgYb
            Case "IDの増分"
                ContSolidMeshSize = "ソリッドメッシュサイズを行う最初と最後のIDまでのIDの増分を入力して下さい。" & MsgYb

            Case "要素" & vbLf & "タイプ"
                ContSolidMeshSize = "要素のタイプを4面体または6面体を選択して下さい。" & MsgYb
            Case "エレメント" & vbLf & "サイズ"
                ContSolidMeshSize = "メッシュの大きさを入力して下さい。この数値で各カーブの分割数を計算する。0.0にすると、メッシュの大きさが自動で決まります。" & MsgYb
            Case "設定方法"
                ' The text asks the user to choose between resetting sizes on all curves of the
                ' selected solids and setting sizes only on curves that have none.
                ContSolidMeshSize = "選択した全ソリッドで全てのカーブのメッシュサイズを新規に設定しなおす場合は全カーブを、サイズが設定されていないカーブだけにサイズを設定する場合は未設定選択してください。" & MsgYb

            Case "最小" & vbLf & "エレメント"
                ContSolidMeshSize = "カーブの最少分割数を入力して下さい。最少数を指定しないときは0を入力して下さい。" & MsgYb
            Case "最大角度"
                ContSolidMeshSize = "ジオメトリの接線ベクトルと、カーブに沿った次のメッシュ位置までを結ぶベクトルを作ったとき、両ベクトルのなす最大角度（許容誤差）を入力して下さい。カーブ上の分割数を多くすることで、最大角度の範囲に収まっているか確認される。こうしたメッシュサイズの調整をしないときは0.0を入力して下さい。" & MsgYb

            Case "フィーチャの" & vbLf & "最大エレメント"
                ContSolidMeshSize = "小さなフィーチャの最大エレメント数を入力して下さい。メッシュサイズを小さなフィーチャで調整しないときは0を入力して下さい。" & MsgYb
            Case "フィーチャの" & vbLf & "基準大きさ"
                ContSolidMeshSize = "フィーチャとみなす基準の大きさを入力して下さい。メッシュサイズを小さなフィーチャで調整しないときは0.0を入力して下さい。" & MsgYb

            Case "頂点" & vbLf & "アスペクト比"
                ContSolidMeshSize = "頂点アスペクト比を入力して下さい。短いエッジと長いエッジが両方つながっている頂点でメッシュサイズの調整に使用します。頂点アスペクト比による調整をしないときは0.0を入力して下さい。頂点アスペクト比を使うと、頂点のメッシュサイズが調整され、最長エレメントと最短エレメントの比が指定限界内に収まります。" & MsgYb

            Case "メッシュサイズ" & vbLf & "リファイン"
                ' The text asks for 1 to request refinement toward mapped meshing. It warns that
                ' this is not guaranteed and points the user to setting the approach on the
                ' surface first.
                ContSolidMeshSize = "メッシュサイズをさらにリファインして、マップドメッシュに適したサーフェイスにする場合は1を入力して下さい。ただし、必ずしもマップドメッシュのサイズが設定されるとは限りません。そこで、マップドメッシュが必要であれば、そのアプローチをサーフェイスに設定してからサイズを設定して下さい。" & MsgYb

            Case "成長ファクタ"
                ContSolidMeshSize = "サーフェイス内のメッシュサイズを調整する成長ファクタを入力して下さい。サーフェイス内の成長ファクタをスキップする場合は0.0を入力して下さい。" & MsgYb

            Case "曲率改善比"
                ContSolidMeshSize = "曲率ベースのメッシュ改善比を入力して下さい。カーブに沿った曲率の大きな領域でメッシュサイズを調整します。曲率ベースのサイズ調整をスキップするには0.0を入力して下さい。" & MsgYb
            Case "表面メッシュ" & vbLf & "の改善"
                ContSolidMeshSize = "曲率の制限も考慮しながら、メッシュ内のサイズを調整するにはありを選択して下さい。" & MsgYb

            ' This label spans three header lines, so it matches only if both line feeds are
            ' present in the header text.
            Case "隣接" & vbLf & "サーフェス" & vbLf & "間のリンク"
                ContSolidMeshSize = "サイズを設定しているいくつものソリッドの間で、隣接サーフェイスを自動検索する場合はありを選択して下さい。隣接サーフェイスが見つかると「リンク」アプローチが自動で定義されます。" & MsgYb
            Case "カラー調整"
                ContSolidMeshSize = "メッシュサイズ設定とリンクがどのように行われたかを､サーフェイスの色を変更することにより確認する場合はありを選択して下さい。主に6面体メッシュのサイズ設定で使用します｡" & MsgYb

            ' Unmatched solid size headers return an empty string, in the same way as the other
            ' three functions.
            Case Else
                ContSolidMeshSize = ""
        End Select

    End Function

#End Region

End Module
