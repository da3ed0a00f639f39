' Validates the in-memory model input and returns an empty string when everything passes, or a
' Japanese message describing the first problem found. CheckInput works in a fixed order: file
' names and file existence, then what each analysis type requires, then the IDs named in the
' calculation control data, then cross-references between properties, materials, geometry, masses,
' rigid elements, local coordinate systems, work planes and boundaries. Every lookup goes through
' the shared MdMain.InIdx table, where a zero field is read as "no entry with that ID". The counts
' in MdMain.num bound each loop. CheckComp is a separate check on the digits of one
' degree-of-freedom value, and both functions turn any exception into a message instead of letting
' it propagate.
Option Strict Off
Option Explicit On

Imports FarPoint.Win
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports FarPoint.Win.Spread.CellType
Imports System.IO

Partial Module MdInput

    '・チェック機能
    ''' <summary>
    ''' インプットデータチェック関数
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Femap+から起動された場合は、その時点のFemapモデルの
    ''' モデルファイルは存在するものとするため存在チェックを行わない。
    ''' インプットデータのモデル部分のエラーは作成できにずFEMAPがエラー終了する場合があるため
    ''' インプットデータ上の不能なエラーを事前に検出する</remarks>
    Function CheckInput() As String

        ' Each check returns as soon as it fails, so only the first error is reported, and
        ' reordering the blocks changes which message the user sees when several problems exist.
        ' The Try covers everything because the lookups index MdMain.InIdx directly with
        ' user-entered IDs, and any failure there ends up in the Catch below.
        Try

            ' The geometry, local coordinate and work plane checks all use this string for the
            ' kind-of-ID prefix of a message, and it keeps its value between loop iterations.
            Dim strCaption As String = ""

            'ファイル名をチェック
            If MdMain.Main.StepNo <= 1 Then
                ' StepNo controls how much is required, and lower steps require more. StepNo 0
                ' requires the output name, the model file name and all analysis data. StepNo 1
                ' drops the analysis and control checks, and StepNo 2 also stops requiring the
                ' output name. At 3 or above none of these names is required, but any name that is
                ' given still gets the character check.
                If MdMain.Main.FileExport.Length = 0 Then
                    Return "アウトプットファイル名を必ず入力して下さい。"
                End If
            End If

            ' The character check runs whenever the name is non-empty, regardless of StepNo.
            If Not MdMain.Main.FileExport.Length = 0 Then
                If IsValidFileName(MdMain.Main.FileExport) = False Then
                    Return "アウトプットファイル名:" & MdMain.Main.FileExport & "に使用できない文字が使われています。"
                End If
            End If
            If MdMain.Main.StepNo <= 2 Then
                ' The model file name is only required to be non-empty here, and its existence on
                ' disk is not tested.
                If MdMain.Main.FileFemap.Length = 0 Then
                    Return "Femapモデルファイル名を必ず入力して下さい。"
                End If
            End If
            ' As with the output name, the model file name is checked for characters whenever it
            ' is present.
            If Not MdMain.Main.FileFemap.Length = 0 Then
                If IsValidFileName(MdMain.Main.FileFemap) = False Then
                    Return "アウトプットファイル名:" & MdMain.Main.FileFemap & "に使用できない文字が使われています。"
                End If
            End If
            If MdMain.Main.StepNo <= 2 Then
                ' According to its message, AnaType 2 is dynamic analysis, and only then is a
                ' floor response file demanded.
                If MdMain.Main.AnaType = 2 Then

                    If MdMain.Main.FileTable.Length = 0 Then
                        Return "動解析の場合は床応答ファイル名を必ず入力して下さい。"
                    End If
                    If Not MdMain.Main.FileTable.Length = 0 Then
                        ' The extension is compared in upper case, so ".tbl", ".Dat" or ".xlsx"
                        ' are accepted too. Text (.TBL/.DAT) and Excel (.XLS/.XLSX) files get
                        ' different not-found messages, and any other extension, including none,
                        ' is rejected without touching the disk.
                        If Path.GetExtension(MdMain.Main.FileTable).ToUpper = ".TBL" Or Path.GetExtension(MdMain.Main.FileTable).ToUpper = ".DAT" Then
                            If MdMain.Main.FileTable.Length <> 0 Then
                                If Not File.Exists(MdMain.Main.FileTable) Then
                                    Return "テキスト形式の床応答ファイル:" & MdMain.Main.FileTable & "は存在しません。"
                                End If
                            End If
                        ElseIf Path.GetExtension(MdMain.Main.FileTable).ToUpper = ".XLS" Or Path.GetExtension(MdMain.Main.FileTable).ToUpper = ".XLSX" Then
                            If MdMain.Main.FileTable.Length <> 0 Then
                                If Not File.Exists(MdMain.Main.FileTable) Then
                                    Return "Excel形式の床応答ファイル:" & MdMain.Main.FileTable & "は存在しません。"
                                End If
                            End If
                        Else
                            Return "アウトプットファイル名:" & MdMain.Main.FileTable & "の拡張子を確認して下さい。"
                        End If
                    End If
                End If
            End If

            '部材プロパティファイルの存在チェック
            If Not MdMain.Main.FileBarPropJis.Length = 0 Then
                ' Member property files are optional. When a name is given, the file must exist on
                ' disk, whatever StepNo is.
                If Not File.Exists(MdMain.Main.FileBarPropJis) Then
                    Return "JIS部材ファイル名:" & MdMain.Main.FileBarPropJis & "は存在しません。"
                End If
            End If
            If Not MdMain.Main.FileBarPropUser.Length = 0 Then
                If Not File.Exists(MdMain.Main.FileBarPropUser) Then
                    Return "ユーザー部材ファイル名:" & MdMain.Main.FileBarPropUser & "は存在しません。"
                End If
            End If

            '※ファイル名チェック
            If Not MdMain.Main.FileCheck.Length = 0 Then
                ' The check file name is only tested for invalid characters and never for
                ' existence.
                If IsValidFileName(MdMain.Main.FileCheck) = False Then
                    Return "チェックファイル名:に使用できない文字が使われています。"
                End If
            End If

            '解析条件のデータをチェック
            If MdMain.Main.StepNo <= 0 Then
                ' Only counts are tested here. AnaType 0 needs at least one static load entry, 1
                ' needs an eigenvalue entry, and 2 needs both eigenvalue and dynamic load entries;
                ' any other value passes this block. The matching of actual IDs happens in the
                ' next block.
                Select Case MdMain.Main.AnaType

                    Case Is = 0
                        If MdMain.num.Load = 0 Then
                            Return "静解析の場合は必ず静解析荷重データを入力して下さい。"
                        End If

                    Case Is = 1
                        If MdMain.num.Eigen = 0 Then
                            Return "固有値解析の場合は必ず固有値解析データを入力して下さい。"
                        End If

                    Case Is = 2
                        If MdMain.num.Eigen = 0 Then
                            Return "固有値解析の場合は必ず固有値解析データを入力して下さい。"
                        End If
                        If MdMain.num.Dload = 0 Then
                            Return "動解析の場合は必ず動解析荷重データを入力して下さい。"
                        End If
                End Select
            End If

            ' All the range-expansion loops below reuse these range bounds and this found flag.
            ' Each use sets them again before reading them.
            Dim iStartId As Integer
            Dim iEndId As Integer
            Dim bIdExistFlag As Boolean

            '★計算制御データのデータのチェック
            '拘束、荷重、多点拘束、固有値解析、動解析荷重制御データの存在チェック
            If MdMain.Main.StepNo <= 0 Then
                'SIDの指定がある場合は拘束条件データに指定があるか
                If MdMain.Main.Sid <> 0 Then
                    ' The count test comes first because with zero rows the loop below would not
                    ' run, and a nonzero Sid would pass silently.
                    If MdMain.num.Boundary = 0 Then
                        Return "計算制御データでsidを入力していますが拘束条件データは入力されていません。"
                    End If
                    ' The scan exits on the first match, and the not-found message fires only on
                    ' the last row, which is why the match test comes before the last-row test.
                    ' With three rows and Sid 7 on row 2 the loop exits at nc = 2; if no row holds
                    ' 7, row 3 triggers the return.
                    For nc = 1 To MdMain.num.Boundary
                        If MdMain.Main.Sid = MdMain.Bc(nc).sid Then Exit For
                        If nc = MdMain.num.Boundary Then
                            Return "計算制御データで指定したSID:" & MdMain.Main.Sid & "拘束条件データは入力されていません。"
                        End If
                    Next
                End If

                If MdMain.Main.Mid <> 0 Then
                    If MdMain.num.Mpc = 0 Then
                        Return "計算制御データでmidを入力していますが多点拘束条件データは入力されていません。"
                    End If
                    ' Same scan pattern as for Sid, applied to the multi-point constraint ID.
                    For nc = 1 To MdMain.num.Mpc
                        If MdMain.Main.Mid = MdMain.Mp(nc).mid Then Exit For
                        If nc = MdMain.num.Mpc Then
                            Return "計算制御データで指定したMID:" & MdMain.Main.Mid & "多点拘束条件データは入力されていません。"
                        End If
                    Next
                End If

                If MdMain.Main.Load <> 0 Then
                    If MdMain.num.Load = 0 Then
                        Return "計算制御データでloadを入力していますが荷重条件データは入力されていません。"
                    End If
                    ' Same scan pattern, matching the control load ID against each load row's Lid.
                    For nc = 1 To MdMain.num.Load
                        If MdMain.Main.Load = MdMain.Lo(nc).Lid Then Exit For
                        If nc = MdMain.num.Load Then
                            Return "計算制御データで指定したLOAD:" & MdMain.Main.Load & "荷重条件データは入力されていません。"
                        End If
                    Next
                End If

                If MdMain.Main.Meth <> 0 Then
                    If MdMain.num.Eigen = 0 Then
                        Return "計算制御データでmethを入力していますが固有値計算条件データは入力されていません。"
                    End If
                    ' Same scan pattern, matching METH against the id of each eigenvalue row.
                    For nc = 1 To MdMain.num.Eigen
                        If MdMain.Main.Meth = MdMain.Eg(nc).id Then Exit For
                        If nc = MdMain.num.Eigen Then
                            Return "計算制御データで指定したMETH:" & MdMain.Main.Meth & "固有値計算条件データは入力されていません。"
                        End If
                    Next

                End If
                If MdMain.Main.Dload <> 0 Then
                    If MdMain.num.Dload = 0 Then
                        Return "計算制御データでdloadを入力していますが動解析条件データは入力されていません。"
                    End If
                    ' Unlike the scans above, the dynamic load ID is resolved through InIdx
                    ' directly. A Dload value beyond the bounds of InIdx raises an exception and
                    ' ends in the Catch message instead of this one.
                    If MdMain.InIdx(MdMain.Main.Dload).Dl = 0 Then
                        Return "計算制御データで指定したDLOAD:" & MdMain.Main.Dload & "動解析条件データは入力されていません。"
                    End If

                End If
            End If
            '★部材座標系データの問題点チェック：梁（カーブ上の２点法以外）、多角形
            'プロパティIDの必須データ1のチェック
            With MdMain.num
                ' Each beam property's material ID must have an entry in the material index.
                For na = 1 To .Bar
                    With MdMain.Ba(na)
                        'マテリアルIDが未定義の場合エラー 
                        If MdMain.InIdx(.mid).Ma = 0 Then Return "梁プロパティID:" & CStr(.id) & "のマテリアルID:" & CStr(.mid) & "は存在しません。"
                    End With
                Next
            End With
            With MdMain.num
                ' Plate properties get the same material check as beam properties.
                For na = 1 To .Shell
                    With MdMain.Sh(na)
                        'マテリアルIDが未定義の場合エラー
                        If MdMain.InIdx(.mid).Ma = 0 Then Return "板プロパティID:" & CStr(.id) & "のマテリアルID:" & CStr(.mid) & "は存在しません。"
                    End With
                Next
            End With
            'ラインカーブ、サーフェイスのIDの整合性チェックループ
            With MdMain.num
                ' Geometry entries are split on iType. The first group covers lines, curves and
                ' circles, including the negative types, and 80 to 127 covers surfaces. Entries of
                ' any other type are not checked.
                For nb = 1 To .Geometry
                    With MdMain.Gm(nb)

                        Select Case .iType

                            Case 0 To 17, 20 To 35, 40 To 56, 60 To 76, -15 To -1

                                ' This inner Select only chooses the caption. Types in the outer
                                ' group that it does not list keep whatever strCaption already
                                ' holds.
                                Select Case .iType

                                    Case Is = 0
                                        strCaption = "ラインID:"

                                    Case 20 To 25
                                        strCaption = "カーブID:"
                                    Case 40 To 56
                                        strCaption = "サークルID:"
                                End Select

                                'プロパティIDが未定義の場合エラー
                                If .pid <> 0 Then
                                    ' A line, curve or circle property must exist among the beam
                                    ' properties, not the plate properties.
                                    If MdMain.InIdx(.pid).Ba = 0 Then Return strCaption & CStr(.id) & "のプロパティID:" & CStr(.pid) & "は存在しません。"
                                End If
                                ' ポイントID未定義エラー
                                If .p1 <> 0 Then
                                    ' A point reference is accepted if it exists either as a point
                                    ' or as a geometry entry. The outer test already requires the
                                    ' geometry index to be zero, so the OrElse below is true at
                                    ' once, and the message is returned exactly when the ID is
                                    ' neither a point nor a geometry entry.
                                    If MdMain.InIdx(.p1).Po = 0 And MdMain.InIdx(.p1).Gm = 0 Then
                                        If MdMain.InIdx(.p1).Gm = 0 OrElse MdMain.Gm(MdMain.InIdx(.p1).Gm).iType = 600 Or MdMain.Gm(MdMain.InIdx(.p1).Gm).iType = 601 Then
                                            Return strCaption & CStr(.id) & "のポイントID:" & CStr(.p1) & "は存在しません。"
                                        End If
                                    End If
                                End If
                                If .p2 <> 0 Then
                                    If MdMain.InIdx(.p2).Po = 0 And MdMain.InIdx(.p2).Gm = 0 Then
                                        If MdMain.InIdx(.p2).Gm = 0 OrElse MdMain.Gm(MdMain.InIdx(.p2).Gm).iType = 600 Or MdMain.Gm(MdMain.InIdx(.p2).Gm).iType = 601 Then
                                            Return strCaption & CStr(.id) & "のポイントID:" & CStr(.p2) & "は存在しません。"
                                        End If
                                    End If
                                End If
                                If .p3 <> 0 Then
                                    If MdMain.InIdx(.p3).Po = 0 And MdMain.InIdx(.p3).Gm = 0 Then
                                        If MdMain.InIdx(.p3).Gm = 0 OrElse MdMain.Gm(MdMain.InIdx(.p3).Gm).iType = 600 Or MdMain.Gm(MdMain.InIdx(.p3).Gm).iType = 601 Then
                                            Return strCaption & CStr(.id) & "のポイントID:" & CStr(.p3) & "は存在しません。"
                                        End If
                                    End If
                                End If

                                ' カーブ未定義エラー
                                If .t1 <> 0 Then
                                    ' The t1 and t2 references only need to exist as geometry
                                    ' entries, of any type.
                                    If MdMain.InIdx(.t1).Gm = 0 Then Return strCaption & CStr(.id) & "のカーブID:" & CStr(.t1) & "は存在しません。"
                                End If
                                If .t2 <> 0 Then
                                    If MdMain.InIdx(.t2).Gm = 0 Then Return strCaption & CStr(.id) & "のカーブID:" & CStr(.t2) & "は存在しません。"
                                End If


                            ' Surface types check their property against the plate property index
                            ' instead of the beam index.
                            Case 80 To 127
                                '※一部の方法ではすでにIDの存在確認を行っているので省略可能だがエラーメッセージは同じなので内容は同じ
                                'プロパティIDが未定義の場合エラー
                                If .pid <> 0 Then
                                    If MdMain.InIdx(.pid).Sh = 0 Then Return "サーフェイスID:" & CStr(.id) & "のプロパティID:" & CStr(.pid) & "は存在しません。"
                                End If

                                ' ポイント・カーブID未定義エラー
                                Select Case .iType

                                    ' Types 91, 107, 108 and 126 skip the ID list entirely. For
                                    ' the other surface types, only the types named in the inner
                                    ' Select below perform a lookup; the rest expand their list
                                    ' without checking it.
                                    Case Is = 91, 107 To 108, 126
                                    Case Else
                                        'タイプ91,107,108,126以外はIDの存在を確認する
                                        If .nId <> 0 Then
                                            ' lid is a zero-terminated list in which a positive
                                            ' entry names one ID and a negative entry closes a
                                            ' range that starts just after the previous entry. {5,
                                            ' -8, 12, 0} checks 5, then 6 to 8, then 12, and stops
                                            ' at the zero, while a negative first entry such as -3
                                            ' checks only 3. Here every ID in a range must exist;
                                            ' in the local coordinate and work plane lists below,
                                            ' one existing ID per range is enough.
                                            For i01 = 0 To .lid.Length - 1
                                                If .lid(i01) = 0 Then Exit For
                                                '連続の指定を行っている場合
                                                If 0 < .lid(i01) Then
                                                    iStartId = Math.Abs(.lid(i01))
                                                    iEndId = iStartId
                                                Else
                                                    If i01 <> 0 Then
                                                        iStartId = Math.Abs(.lid(i01 - 1)) + 1
                                                    Else
                                                        iStartId = Math.Abs(.lid(i01))
                                                    End If
                                                    iEndId = Math.Abs(.lid(i01))
                                                End If

                                                For nd = iStartId To iEndId
                                                    Select Case .iType

                                                        Case Is = 91, 106
                                                            ' Types 91 and 106 list points, while 80 and 100 to
                                                            ' 105 list curves and 82 lists surfaces. Curves and
                                                            ' surfaces are both looked up in the one geometry
                                                            ' index.
                                                            If MdMain.InIdx(nd).Po = 0 Then Return "サーフェイスID:" & CStr(.id) & "のポイントID:" & CStr(nd) & "は存在しません。"
                                                        Case Is = 80, 100 To 105
                                                            If MdMain.InIdx(nd).Gm = 0 Then Return "サーフェイスID:" & CStr(.id) & "のカーブID:" & CStr(nd) & "は存在しません。"
                                                        Case Is = 82
                                                            If MdMain.InIdx(nd).Gm = 0 Then Return "サーフェイスID:" & CStr(.id) & "のサーフェイスID:" & CStr(nd) & "は存在しません。"
                                                    End Select
                                                Next

                                            Next
                                        End If
                                End Select
                        End Select
                    End With
                Next
            End With
            'ポイント系の構成するIDが存在するかのチェック
            With MdMain.num
                For ne = 1 To .Mass
                    With MdMain.Ms(ne)

                        ' Only mass entries of type 2 are checked here, against the point index;
                        ' other mass types pass unchecked.
                        If .iType = 2 Then
                            '集中質量の場合ポイントIDの存在チェック
                            If MdMain.InIdx(.p).Po = 0 Then Return "節点質量ID:" & CStr(.id) & "のポイントID:" & CStr(.p) & "は存在しません。"

                        End If
                    End With
                Next
            End With
            With MdMain.num
                For nf = 1 To .Rigid
                    With MdMain.Rb(nf)
                        'メインタイプがポイント番号の場合（カーブ番号の場合は既にチェック済み)
                        'ポイントIDが存在する事を確認

                        If .MainType = 2 Then
                            ' MainType 2 means MainId is a point ID, so it must have a point
                            ' entry.
                            If MdMain.InIdx(.MainId).Po = 0 Then Return "剛体要素ID:" & CStr(.id) & "のポイントID:" & CStr(.MainId) & "は存在しません。"
                        End If

                        If .SubType = 2 Then
                            ' Subp is read up to its first zero, which ends the list, so entries
                            ' after a zero are ignored.
                            For Each iPID In .Subp
                                'サブタイプがポイント番号の場合
                                'ポイントIDが存在する事を確認
                                If iPID = 0 Then Exit For

                                If MdMain.InIdx(iPID).Po = 0 Then Return "剛体要素ID:" & CStr(.id) & "のポイントID:" & CStr(iPID) & "は存在しません。"
                            Next
                        End If
                    End With
                Next
            End With
            'ローカル座標系の存在チェック
            With MdMain.num
                For ng = 1 To .LocalId
                    With MdMain.Ln(ng)
                        ' Coordinate system IDs 0, 1 and 2 are accepted without a lookup. Any
                        ' other value must exist in the coordinate system index, and its sign is
                        ' dropped first, so -5 looks up 5 while the message still shows -5.
                        If Math.Abs(.defCsys) = 0 Then

                        ElseIf Math.Abs(.defCsys) = 1 Then

                        ElseIf Math.Abs(.defCsys) = 2 Then

                        Else
                            If MdMain.InIdx(Math.Abs(.defCsys)).Cs = 0 Then
                                Return "局所座標系データのモデル入力の座標系ID:" & CStr(.defCsys) & "は存在しません。"
                            End If
                        End If
                        '境界条件外部入力は座標系IDの存在を確認
                        If .outCsys = 0 Then

                        ' The output coordinate system gets the same 0, 1, 2 exemption, but it is
                        ' compared and looked up as stored, without Abs.
                        ElseIf .outCsys = 1 Then

                        ElseIf .outCsys = 2 Then

                        Else
                            If MdMain.InIdx(.outCsys).Cs = 0 Then
                                Return "局所座標系データ境界条件及び出力の座標系ID:" & CStr(.outCsys) & "は存在しません。"
                            End If
                        End If

                        'タイプや範囲指定を複数指定しているものも存在するためループ
                        Select Case .iType
                            ' iType 2 lists points, 3 lists curves and 4 lists surfaces; other
                            ' types have nothing checked here.
                            Case 2
                                '連続の指定を行っている場合
                                For i01 = 0 To .p.Length - 1
                                    ' The list is read like the surface ID lists above: it ends at
                                    ' a zero, and a negative entry closes a range that begins
                                    ' after the previous entry.
                                    If .p(i01) = 0 Then Exit For

                                    '連続の指定を行っている場合
                                    If 0 < .p(i01) Then
                                        iStartId = Math.Abs(.p(i01))
                                        iEndId = iStartId
                                    Else
                                        If i01 <> 0 Then
                                            iStartId = Math.Abs(.p(i01 - 1)) + 1
                                        Else
                                            iStartId = Math.Abs(.p(i01))
                                        End If
                                        iEndId = Math.Abs(.p(i01))
                                    End If
                                    ' The flag is reset for each range, and the inner loop stops
                                    ' at the first defined ID, so a range passes when any one of
                                    ' its IDs exists. For {10, -20, 0}, 10 must exist, and 11 to
                                    ' 20 passes if any of those points exists. The message gives
                                    ' both bounds when a range has none.
                                    bIdExistFlag = False

                                    For nd = iStartId To iEndId
                                        ' The InIdx fields are integers; under Option Strict Off a
                                        ' nonzero value converts to True here.
                                        If MdMain.InIdx(nd).Po Then
                                            bIdExistFlag = True
                                            Exit For
                                        End If
                                    Next

                                    If bIdExistFlag = False Then
                                        If iStartId = iEndId Then
                                            Return "座標系設定IDデータのポイントID:" & iStartId.ToString & "は存在しません。"
                                        Else
                                            Return "座標系設定IDデータのポイントID:" & iStartId.ToString & "～" & iEndId.ToString & "にIDは存在しません。"
                                        End If
                                    End If
                                Next
                            Case 3

                                'カーブ系を指定しているもの
                                '連続の指定を行っている場合
                                For i01 = 0 To .p.Length - 1
                                    If .p(i01) = 0 Then Exit For

                                    '連続の指定を行っている場合
                                    If 0 < .p(i01) Then
                                        iStartId = Math.Abs(.p(i01))
                                        iEndId = iStartId
                                    Else
                                        If i01 <> 0 Then
                                            iStartId = Math.Abs(.p(i01 - 1)) + 1
                                        Else
                                            iStartId = Math.Abs(.p(i01))
                                        End If
                                        iEndId = Math.Abs(.p(i01))
                                    End If
                                    bIdExistFlag = False

                                    For nd = iStartId To iEndId
                                        ' Curves in this list are looked up in the geometry index.
                                        If MdMain.InIdx(nd).Gm Then
                                            bIdExistFlag = True
                                            Exit For
                                        End If
                                    Next

                                    If bIdExistFlag = False Then

                                        ' Inside Case 3 the type is always 3, so this Select
                                        ' always yields the curve caption.
                                        Select Case .iType

                                            Case Is = 0, 10
                                                strCaption = "ラインID:"

                                            Case 3, 20 To 49
                                                strCaption = "カーブID:"
                                            Case 40 To 56
                                                strCaption = "サークルID:"
                                        End Select

                                        If iStartId = iEndId Then
                                            Return "座標系設定IDデータの" & strCaption & iStartId.ToString & "は存在しません。"
                                        Else
                                            Return "座標系設定IDデータの" & strCaption & iStartId.ToString & "～" & iEndId.ToString & "にIDは存在しません。"
                                        End If
                                    End If
                                Next
                            Case 4
                                'サーフェイスを指定しているもの
                                '連続の指定を行っている場合
                                For i01 = 0 To .p.Length - 1
                                    If .p(i01) = 0 Then Exit For

                                    '連続の指定を行っている場合
                                    If 0 < .p(i01) Then
                                        iStartId = Math.Abs(.p(i01))
                                        iEndId = iStartId
                                    Else
                                        If i01 <> 0 Then
                                            iStartId = Math.Abs(.p(i01 - 1)) + 1
                                        Else
                                            iStartId = Math.Abs(.p(i01))
                                        End If
                                        iEndId = Math.Abs(.p(i01))
                                    End If
                                    bIdExistFlag = False

                                    For nd = iStartId To iEndId
                                        ' Surfaces are looked up in the same geometry index as
                                        ' curves, with the same any-one-exists rule per range.
                                        If MdMain.InIdx(nd).Gm Then
                                            bIdExistFlag = True
                                            Exit For
                                        End If
                                    Next

                                    If bIdExistFlag = False Then
                                        If iStartId = iEndId Then
                                            Return "座標系設定IDデータデータのサーフェイスID:" & iStartId.ToString & "は存在しません。"
                                        Else
                                            Return "座標系設定IDデータデータのサーフェイスID:" & iStartId.ToString & "～" & iEndId.ToString & "にIDは存在しません。"
                                        End If
                                    End If
                                Next
                        End Select
                    End With
                Next
            End With

            With MdMain.num
                For ni = 1 To .CopyWp
                    With MdMain.Wp(ni)
                        'ワークプレーンIDが存在しない場合
                        If MdMain.InIdx(.wid).Ws = 0 Then Return "ワークプレーン設定データのWID:" & CStr(.wid) & "は存在しません。"

                        'タイプや範囲指定を複数指定しているものも存在するためループ
                        Select Case .iType
                            Case 3
                                'カーブ系を指定しているもの
                                '連続の指定を行っている場合
                                For i01 = 0 To .c.Length - 1
                                    ' The list in c uses the same zero terminator and negative
                                    ' range encoding as the other lists.
                                    If .c(i01) = 0 Then Exit For

                                    '連続の指定を行っている場合
                                    If 0 < .c(i01) Then
                                        iStartId = Math.Abs(.c(i01))
                                        iEndId = iStartId
                                    Else
                                        If i01 <> 0 Then
                                            iStartId = Math.Abs(.c(i01 - 1)) + 1
                                        Else
                                            iStartId = Math.Abs(.c(i01))
                                        End If
                                        iEndId = Math.Abs(.c(i01))
                                    End If
                                    bIdExistFlag = False
                                    For nd = iStartId To iEndId
                                        If MdMain.InIdx(nd).Gm Then
                                            bIdExistFlag = True
                                            Exit For
                                        End If
                                    Next

                                    If bIdExistFlag = False Then
                                        ' Here too the type is 3 inside Case 3, so the curve
                                        ' caption is chosen.
                                        Select Case .iType

                                            Case Is = 0, 1
                                                strCaption = "ラインID:"

                                            Case 3, -19
                                                strCaption = "カーブID:"
                                            Case 30 To 49
                                                strCaption = "サークルID:"
                                        End Select

                                        If iStartId = iEndId Then
                                            Return "ワークプレーン設定データの" & strCaption & iStartId.ToString & "は存在しません。"
                                        Else
                                            Return "ワークプレーン設定データの" & strCaption & iStartId.ToString & "～" & iEndId.ToString & "にIDは存在しません。"
                                        End If
                                    End If
                                Next
                            Case 4
                                'Nodal Coordinate System指定を行っている場合
                                '連続の指定を行っている場合
                                For i01 = 0 To .c.Length - 1
                                    ' The extra test on c(0) ends the loop at once when the list
                                    ' starts with zero, so an empty list passes.
                                    If .c(i01) = 0 Or .c(0) = 0 Then Exit For

                                    '連続の指定を行っている場合
                                    If 0 < .c(i01) Then
                                        iStartId = Math.Abs(.c(i01))
                                        iEndId = iStartId
                                    Else
                                        If i01 <> 0 Then
                                            iStartId = Math.Abs(.c(i01 - 1)) + 1
                                        Else
                                            iStartId = Math.Abs(.c(i01))
                                        End If
                                        iEndId = Math.Abs(.c(i01))
                                    End If
                                    bIdExistFlag = False
                                    For nd = iStartId To iEndId
                                        ' Entries are looked up in the geometry index, although
                                        ' the messages call them surfaces.
                                        If MdMain.InIdx(nd).Gm Then
                                            bIdExistFlag = True
                                            Exit For
                                        End If
                                    Next

                                    If bIdExistFlag = False Then
                                        If iStartId = iEndId Then
                                            Return "ワークプレーン設定データのサーフェイスID:" & iStartId.ToString & "は存在しません。"
                                        Else
                                            Return "ワークプレーン設定データのサーフェイスID:" & iStartId.ToString & "～" & iEndId.ToString & "にIDは存在しません。"
                                        End If
                                    End If
                                Next
                        End Select
                    End With
                Next
            End With

            With MdMain.num
                For nh = 1 To .Mpc
                    With MdMain.Mp(nh)

                    End With
                Next
            End With

            With MdMain.num
                For ni = 1 To .Boundary
                    With MdMain.Bc(ni)

                        ' Boundary types 2, 3 and 4 list points, lines or curves, and surfaces.
                        ' Each list stops at its first zero, and unlike the range lists above,
                        ' every listed ID must exist on its own.
                        Select Case .iType
                            Case 2
                                For Each iPID In .p
                                    'タイプジオメトリの０コンポーネント指定の場合
                                    'ポイントIDの存在チェック
                                    If iPID = 0 Then Exit For

                                    If MdMain.InIdx(iPID).Po = 0 Then Return "拘束条件ID:" & CStr(.id) & "のポイントID:" & CStr(iPID) & "は存在しません。"

                                Next
                            Case 3
                                For Each iPID In .p
                                    'タイプラインおよびカーブの場合のカーブIDの存在チェック
                                    If iPID = 0 Then Exit For

                                    If MdMain.InIdx(iPID).Gm = 0 Then Return "拘束条件ID:" & CStr(.id) & "のラインおよびカーブID:" & CStr(iPID) & "は存在しません。"

                                Next
                            Case 4
                                For Each iPID In .p
                                    'サーフェイスのサーフェイスIDの存在チェック
                                    If iPID = 0 Then Exit For

                                    If MdMain.InIdx(iPID).Gm = 0 Then Return "拘束条件ID:" & CStr(.id) & "のサーフェイスID:" & CStr(iPID) & "は存在しません。"

                                Next
                        End Select

                    End With
                Next
            End With

            ' The empty string is the success value, so a caller must treat any non-empty result
            ' as an error message.
            Return ""

        Catch ex As Exception
            ' The exception message and stack trace are appended after line feeds, so this result
            ' can be long and spread over several lines.
            Return "インプットデータのチェック中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' ComponentのInteger入力のLostFocusイベントのチェック項目
    ''' </summary>
    Function CheckComp(ByVal iVal As Integer) As String
        ' The decimal digits of the integer are read as a set of degree-of-freedom numbers. More
        ' than six digits is rejected, and each digit must be at most 6. For example, 123456 and
        ' 135 pass, 1237 fails on the 7, and 1234567 fails on its length.
        Try
            If iVal.ToString.Trim.Length() > 6 Then
                Return "自由度には７文字以上入力出来ません。"
            End If

            For i01 = 0 To iVal.ToString.Trim.Length() - 1
                ' Each character is parsed on its own. For a negative value the leading minus sign
                ' cannot be converted, so that case ends in the Catch and returns the
                ' unexpected-error message.
                If CInt(iVal.ToString.Trim.Substring(i01, 1)) > 6 Then
                    Return "自由度は1～6までです。"
                End If
            Next
            Return ""

        Catch ex As Exception
            Return "自由度のチェック中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function


End Module
