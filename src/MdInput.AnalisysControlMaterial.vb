' Resets the shared model state and parses single rows of the analysis, control and material input
' sections into it. ClearData blanks the Main, Output and num structures and the storage arrays,
' then calls InitOption to reload option and format values from the registry. The row readers take
' a row number and a split row whose fields start at index 1. They pad the row, validate each
' field and write into Main or into the material table Ma with its id index InIdx. Every routine
' returns a message string, where an empty string means success and the first bad field stops the
' row with a Japanese message naming it.
Imports BELVOZA.MdMain

Partial Module MdInput
    ''' <summary>
    ''' Returns "" when the uppercased InputKey equals some CheckKey entry, otherwise a message
    ''' citing the row and InputName. The match is exact after uppercasing, so only uppercase
    ''' CheckKey entries can ever match. An empty CheckKey array always yields the message.
    ''' </summary>
    Public Function KeyCheck(ByVal numRow As Integer, ByVal InputName As String, ByVal InputKey As String, ByVal CheckKey() As String) As String
        Dim i As Integer
        Dim tmp As String

        InputKey = InputKey.ToUpper
        For i = 0 To CheckKey.Length - 1
            If InputKey = CheckKey(i) Then                 'yes, found it
                tmp = ""
                Exit For
            End If
        Next

        ' Exit For leaves i at the matching index, while a loop that finds nothing ends with i
        ' equal to Length. For example, CheckKey {"A","B"} with key "c" becomes "C", i ends at 2
        ' and the message is built.
        If i = CheckKey.Length Then
            tmp = numRow.ToString & "行目の" & InputName & "データををチェックして下さい。" & vbLf & _
                "最初の文字の" & InputKey & "は使用出ません。"
        End If

        Return tmp
    End Function

    ''' <summary>
    ''' データ部を消去して初期化をする
    ''' </summary>
    ''' <returns></returns>
    Public Function ClearData() As String
        ' Returns "" on success, the InitOption message if reloading options fails, or the
        ' exception text if any clearing step throws. Steps after the failure point are then not
        ' done.
        Dim er As String

        Try
            er = ""
            With Main
                .Title = ""                                         '1 title
                .SubTitle = ""                           '2 subTitle
                ' Unlike the other fields, the version is taken from the running assembly instead
                ' of being blanked.
                .Version = My.Application.Info.Version.ToString
                .Solver = 0                                         '4 solverID  0
                ' GetFileAnalisys overwrites this with 0 or a nonnegative row value, so -1 marks
                ' that no analysis row has been stored since the clear.
                .AnaType = -1                            '5 ana_type
                .StepNo = 0                                 '6 stepId
                .Sid = 0                                    '6 sid
                .Mid = 0                                    '7 mid
                .Load = 0                                '8 load
                .Meth = 0                                '8 meth
                .Dload = 0                               '8 dload
                .FilePath = ""
                .FileBarPropJis = ""                    '鋼材ライブラリ読み込み用
                .FileBarPropUser = ""                    'ユーザー鋼材ライブラリ読み込み用
                .FileTable = ""                    'データ読み込み用
                .FileExport = ""                    'データEXPORT
                .FileFemap = ""                    'FEMAP起動ファイル名
                .FileCheck = ""                    'FEMAPチェック用
            End With

            With Output
                .flag = False                             '9:結果有の時、trueにする
                .Destination = 3                                '9:設定時に直接出力
                .flagDisp = False
                .flagOloa = False
                .flagSpcf = False
                .flagMpc = False
                .flagGpfo = False                             '22 projection_frequency_response_function_print
                ' projection_frequency_response_function_punch
                .flagVelo = False                             '23 velocity_spectral_response_print
                ' velocity_spectral_response_punch
                .flagAcce = False                             '24 acceleration_spectral_response_print
                ' acceleration_spectral_response_punch
                .flagCorner = False
                .flagForc = False
                .flagStre = False
                .flagStra = False
                .flagEse = False
            End With

            ' カウンタ初期化
            With num
                ' num.Material is the last filled slot of Ma for GetFileMaterial, so zero here
                ' makes the next material go into slot 1.
                .View = 0
                .Table = 0
                .Material = 0
                .Bar = 0
                .Shell = 0
                .Solid = 0
                .Csys = 0
                .LocalId = 0                            '10:local_id
                .WorkSys = 0
                .WorkId = 0
                .LayerSys = 0
                .LayerId = 0
                .Point = 0
                .Geometry = 0
                .CurveMesh = 0
                .SurfMeshAppr = 0
                .SurfMeshSize = 0
                .SurfAutoMesh = 0
                .SolidMeshSize = 0
                .SolidAutoMesh = 0
                .Mass = 0
                .Rigid = 0
                .Elas = 0
                .Mpc = 0
                .Support = 0
                .Boundary = 0
                .Load = 0
                .Eigen = 0
                .Dload = 0
                .CopyLn = 0                             '複製インプットのnumber
                .CopyWs = 0                             '複製インプットのnumber
                .CopyWp = 0                             '複製インプットのnumber
                .CopyLy = 0                             '複製インプットのnumber
                .CopyPo = 0                             '複製インプットのnumber
                .CopyLi = 0                             '複製インプットのnumber
                .CopySu = 0                             '複製インプットのnumber
                .CopyEsu = 0                            '複製インプットのnumber
                .CopySo = 0                             '複製インプットのnumber
                .CopyEso = 0                            '複製インプットのnumber
                .CopySso = 0                            '複製インプットのnumber
                .CopyId = 0                             '複製インプットのnumber
                .CopyCum = 0                             '複製インプットのnumber
                .CopySua = 0
                .CopySum = 0                             '複製インプットのnumber
                .CopySup = 0                             '複製インプットのnumber
                .CopySom = 0                             '複製インプットのnumber
                .CopySop = 0                             '複製インプットのnumber
                .CopyMs = 0                             '複製インプットのnumber
                .CopyRe = 0                             '複製インプットのnumber
                .CopyMp = 0                             '複製インプットのnumber
                .CopyBc = 0                             '複製インプットのnumber
                .CopyLo = 0                             '複製インプットのnumber
            End With

            ' データ格納領域を初期化
            System.Array.Clear(InIdx, 0, InIdx.Length)
            ' Array.Clear keeps each array's length and resets elements to their defaults, so the
            ' arrays must already be allocated or .Length throws into the Catch. Clearing InIdx
            ' just above is what makes GetFileMaterial's duplicate-id test start empty.
            System.Array.Clear(Vi, 0, Vi.Length)
            System.Array.Clear(Ta, 0, Ta.Length)
            System.Array.Clear(Ma, 0, Ma.Length)
            System.Array.Clear(Ba, 0, Ba.Length)
            System.Array.Clear(Sh, 0, Sh.Length)
            System.Array.Clear(Cs, 0, Cs.Length)
            System.Array.Clear(Ln, 0, Ln.Length)
            System.Array.Clear(Ws, 0, Ws.Length)
            System.Array.Clear(Wp, 0, Wp.Length)
            System.Array.Clear(Ls, 0, Ls.Length)
            System.Array.Clear(Ly, 0, Ly.Length)
            System.Array.Clear(Po, 0, Po.Length)
            System.Array.Clear(Gm, 0, Gm.Length)
            System.Array.Clear(Cum, 0, Cum.Length)
            System.Array.Clear(Sua, 0, Sua.Length)
            System.Array.Clear(Sum, 0, Sum.Length)
            System.Array.Clear(Sup, 0, Sup.Length)
            System.Array.Clear(Som, 0, Som.Length)
            System.Array.Clear(Sop, 0, Sop.Length)
            System.Array.Clear(Ms, 0, Ms.Length)
            System.Array.Clear(Rb, 0, Rb.Length)
            System.Array.Clear(El, 0, El.Length)
            System.Array.Clear(Mp, 0, Mp.Length)
            System.Array.Clear(Vs, 0, Vs.Length)
            System.Array.Clear(Bc, 0, Bc.Length)
            System.Array.Clear(Lo, 0, Lo.Length)
            System.Array.Clear(Dl, 0, Dl.Length)
            System.Array.Clear(Eg, 0, Eg.Length)
            System.Array.Clear(CopyLn, 0, CopyLn.Length)
            System.Array.Clear(CopyWs, 0, CopyWs.Length)
            System.Array.Clear(CopyWp, 0, CopyWp.Length)
            System.Array.Clear(CopyLy, 0, CopyLy.Length)
            System.Array.Clear(CopyPo, 0, CopyPo.Length)
            System.Array.Clear(CopyLi, 0, CopyLi.Length)
            System.Array.Clear(CopySu, 0, CopySu.Length)
            System.Array.Clear(CopyEsu, 0, CopyEsu.Length)
            System.Array.Clear(CopySo, 0, CopySo.Length)
            System.Array.Clear(CopyEso, 0, CopyEso.Length)
            System.Array.Clear(CopySso, 0, CopySso.Length)
            System.Array.Clear(CopyId, 0, CopyId.Length)
            System.Array.Clear(CopyCum, 0, CopyCum.Length)
            System.Array.Clear(CopySua, 0, CopySua.Length)
            System.Array.Clear(CopySum, 0, CopySum.Length)
            System.Array.Clear(CopySup, 0, CopySup.Length)
            System.Array.Clear(CopySom, 0, CopySom.Length)
            System.Array.Clear(CopySop, 0, CopySop.Length)
            System.Array.Clear(CopyMs, 0, CopyMs.Length)
            System.Array.Clear(CopyRe, 0, CopyRe.Length)
            System.Array.Clear(CopyMp, 0, CopyMp.Length)
            System.Array.Clear(CopyBc, 0, CopyBc.Length)
            System.Array.Clear(CopyLo, 0, CopyLo.Length)

            ' オプションデータ格納領域を初期化
            er = InitOption()
            ' An InitOption failure is passed through unchanged, so the caller sees the registry
            ' message rather than the generic one below.
            If er.Length <> 0 Then
                Return er
            End If

            er = ""
        Catch ex As Exception
            er = "データクリア中に予期しないエラーが発生しました。" & vbLf & _
                ex.Message & vbLf & _
                ex.StackTrace
        End Try
        Return er
    End Function

    ''' <summary>
    ''' オプションデータをレジストリに読み込む　初期設定
    ''' </summary>
    ''' <returns></returns>
    Public Function InitOption() As String
        ' Reads each setting with VB GetSetting under the product name. When a key is absent, the
        ' given default is used. The string result is implicitly converted to the field's type.
        Dim er As String

        Try
            With Opt

                ' The command fields are blanked on every call and are not read from the registry.
                .CommandName = ""                      '7 command_name
                .CommandPara = ""                      '8 command_para

                ' エラー判定値
                .ErDou = GetSetting(My.Application.Info.ProductName, "Option", "ErDou", 0.05)
                .ErDoa = GetSetting(My.Application.Info.ProductName, "Option", "ErDoa", 0.0005)
                .ErRbe = GetSetting(My.Application.Info.ProductName, "Option", "ErRbe", 2.0)
                .ErMpc = GetSetting(My.Application.Info.ProductName, "Option", "ErMpc", 2.0)
                ' bar判定設定
                .flagBarCalc = GetSetting(My.Application.Info.ProductName, "Option", "flagBarCalc", False)
                ' 丸め桁数
                .iRoundA = GetSetting(My.Application.Info.ProductName, "Option", "iRoundA", -1)
                .iRoundI = GetSetting(My.Application.Info.ProductName, "Option", "iRoundI", -1)
                .iRoundO = GetSetting(My.Application.Info.ProductName, "Option", "iRoundO", 0)
                .iRoundK = GetSetting(My.Application.Info.ProductName, "Option", "iRoundK", -1)
                .iDecA = GetSetting(My.Application.Info.ProductName, "Option", "iDecA", 4)
                .iDecI = GetSetting(My.Application.Info.ProductName, "Option", "iDecI", 3)
                .iDecO = GetSetting(My.Application.Info.ProductName, "Option", "iDecO", 6)
                .iDecK = GetSetting(My.Application.Info.ProductName, "Option", "iDecK", 6)
            End With

            With FmtL
                ' Field widths and decimal counts come from a separate "Format" section with their
                ' own defaults.
                .IntW = GetSetting(My.Application.Info.ProductName, "Format", "IntW", 8)
                .DouW = GetSetting(My.Application.Info.ProductName, "Format", "DouW", 12)
                .DouD = GetSetting(My.Application.Info.ProductName, "Format", "DouD", 5)
                .ExpW = GetSetting(My.Application.Info.ProductName, "Format", "ExpW", 15)
                .ExpD = GetSetting(My.Application.Info.ProductName, "Format", "ExpD", 5)
            End With

            er = ""
        Catch ex As Exception
            ' A stored value that cannot be converted to its field's type, such as non-numeric
            ' text for a Double, throws here. Fields assigned before it keep their new values.
            er = "オプションをレジストリ読み込み中に予期しないエラーが発生しました。" & vbLf & _
                ex.Message & vbLf & _
                ex.StackTrace
        End Try
        Return er
    End Function

    ''' <summary>
    ''' 有効なファイルパスであればTrueを返します。
    ''' </summary>
    ''' <param name="fileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsValidFileName(ByVal fileName As String) As Boolean
        ' Validity means only that GetFullPath resolves the string without one of these four
        ' exceptions. Existence is not checked, and any other exception type goes to the caller.
        ' Nothing is an ArgumentNullException, so it gives False.
        Try
            System.IO.Path.GetFullPath(fileName)
        Catch ex As ArgumentException
            Return False
        Catch ex As Security.SecurityException
            Return False
        Catch ex As NotSupportedException
            Return False
        Catch ex As System.IO.PathTooLongException
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Both parameters are untyped, so str is used late-bound as an array. Element 0 is never read,
    ''' and fields 1 to 3 are the analysis type, solver and dimension, each a nonnegative integer.
    ''' </summary>
    Public Function GetFileAnalisys(ByVal numRow, ByVal str) As String
        Dim i As Integer, res As Integer

        Const ColLast As Integer = 6
        Dim sItem() As String

        Try
            ' Pads short rows to 7 elements so indexing up to 6 cannot fail. For example, a
            ' 4-element row gets indices 4 to 6 set to "". Because str is ByVal, ReDim Preserve
            ' rebinds only the local reference and the caller's array is unchanged.
            For i = str.Length To ColLast
                ReDim Preserve str(i)
                str(i) = ""
            Next

            ' 解析条件の読込み
            With Main
                ' Defaults are stored before parsing so blank columns leave them in place: type 0,
                ' solver 2, dimension 0.
                .AnaType = 0                   '解析タイプ default "0"
                .Solver = 2           'ソルバー default "2"
                .Dimension = 0                   '次元数 default "0"
            End With

            sItem = {"解析タイプ番号", "ソルバー番号", "次元数"}

            For i = 1 To str.Length - 1
                If str(i).Trim.Length = 0 Then
                    Continue For
                End If
                ' Columns accepted before a failing one are already written into Main when the
                ' error message returns.
                If Integer.TryParse(str(i), res) Then
                    If res < 0 Then
                        Return numRow.ToString & "行目の解析条件データの" & sItem(i - 1) & "をチェックして下さい。" & vbLf & _
                            sItem(i - 1) & "には0以上を入力して下さい。"
                    End If
                    Select Case i
                        Case 1
                            Main.AnaType = res
                        Case 2
                            Main.Solver = res
                        Case 3
                            Main.Dimension = res
                    End Select
                Else
                    Return numRow.ToString & "行目の解析条件データの" & sItem(i - 1) & "をチェックして下さい。" & vbLf & _
                        sItem(i - 1) & "には整数を入力して下さい。"
                End If
            Next

            ' Dimension 0 means not given and becomes 3. Any other value must be 2 or 3, so "5" is
            ' rejected while a blank column ends as 3.
            If Main.Dimension = 0 Then
                Main.Dimension = 3
            Else
                If Not Main.Dimension = 2 And Not Main.Dimension = 3 Then
                    Return numRow.ToString & "行目の解析条件データの" & sItem(2) & "をチェックして下さい。" & vbLf & _
                        sItem(2) & "には2または3(0:初期値)を入力して下さい。"
                End If
            End If

            Return ""
        Catch ex As Exception
            Return "｢解析セット｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & _
                ex.Message & vbLf & _
                ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' Reads six nonnegative integers into the step number and the five ids in Main. Unlike
    ''' GetFileAnalisys, it sets no defaults, so a blank column keeps whatever Main already holds,
    ''' such as the zeros from ClearData.
    ''' </summary>
    Public Function GetFileControl(ByVal numRow, ByVal str) As String
        Dim i As Integer, res As Integer

        Const ColLast As Integer = 6
        Dim sItem() As String

        Try
            ' Same padding as in GetFileAnalisys, to 7 elements, affecting only the local array.
            For i = str.Length To ColLast
                ReDim Preserve str(i)
                str(i) = ""
            Next

            sItem = {"処理ステップ№", "拘束id", "多点拘束id", "1荷重id", "meth:固有値計算id", "dload:動解析荷重id"}

            For i = 1 To str.Length - 1
                If str(i).Trim.Length = 0 Then
                    Continue For
                End If
                ' The first negative or non-integer column ends the row with that column's label.
                ' Earlier columns are already stored.
                If Integer.TryParse(str(i), res) Then
                    If res < 0 Then
                        Return numRow.ToString & "行目の計算条件データの" & sItem(i - 1) & "をチェックして下さい。" & vbLf & _
                            sItem(i - 1) & "には0以上を入力して下さい。"
                    End If
                    Select Case i
                        Case 1
                            Main.StepNo = res
                        Case 2
                            Main.Sid = res
                        Case 3
                            Main.Mid = res
                        Case 4
                            Main.Load = res
                        Case 5
                            Main.Meth = res
                        Case 6
                            Main.Dload = res
                    End Select
                Else
                    Return numRow.ToString & "行目の計算条件データの" & sItem(i - 1) & "をチェックして下さい。" & vbLf & _
                        sItem(i - 1) & "には整数を入力して下さい。"
                End If
            Next

            Return ""
        Catch ex As Exception
            Return "｢解析セット｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & _
                ex.Message & vbLf & _
                ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' Registers one material row. Field 1 is the id, field 2 the title, and fields 3 to 6 are four
    ''' nonnegative reals. Each accepted id takes the next slot of Ma, and InIdx maps the id back to
    ''' that slot.
    ''' </summary>
    Public Function GetFileMaterial(ByVal numRow, ByVal str) As String
        Dim i As Integer, res As Integer, d As Double

        Const ColLast As Integer = 6
        Dim sItem() As String

        Try
            For i = str.Length To ColLast
                ReDim Preserve str(i)
                str(i) = ""
            Next

            ' The id column alone may not be blank. The title and, after the first material, the
            ' value columns may be.
            If str(1).trim.length = 0 Then
                Return numRow.ToString & "行目の物性値データのIDをチェックして下さい。idは必ず入力して下さい。"
            End If

            If Integer.TryParse(str(1), res) Then
                ' The slot count is tested before the id. Once 999 materials are stored, every
                ' further row is refused whatever its id. Ids are limited to 1 to 999 because
                ' InIdx is indexed directly by id.
                If num.Material = 999 Then
                    Return numRow.ToString & "行目の物性値データをチェックして下さい。物性値データ数が制限" & 999 & "を超えています。"
                ElseIf 999 < res Then
                    Return numRow.ToString & "行目の物性値データのIDをチェックして下さい。idが制限" & 999 & "を超えています。"
                ElseIf res <= 0 Then
                    Return numRow.ToString & "行目の物性値データのIDをチェックして下さい。idには1以上を入力して下さい。"
                ElseIf InIdx(res).Ma <> 0 Then
                    Return numRow.ToString & "行目の物性値データのIDをチェックして下さい。idが重複しています。"
                End If
                ' The counter is advanced before storing. For example, a first row with id 10
                ' gives num.Material 1, Ma(1).id 10 and InIdx(10).Ma 1.
                num.Material += 1
                Ma(num.Material).id = res
                InIdx(res).Ma = num.Material
            Else
                Return numRow.ToString & "行目の物性値データのIDをチェックして下さい。idには整数を入力して下さい。"
            End If

            ' The title is trimmed and may be empty.
            Ma(num.Material).Title = str(2).trim

            sItem = {"縦弾性係数", "横弾性係数", "ポアソン比", "質量密度"}

            ' A blank value column takes the value of the previous slot. For example, a second
            ' material with a blank column 3 gets the first material's Ex.
            For i = 3 To str.Length - 1
                If str(i).Trim.Length = 0 Then
                    ' For the first material only columns 3 and 4 are required. Blanks in columns
                    ' 5 or 6 copy from slot 0, which ClearData left at defaults.
                    If num.Material = 1 And i < 5 Then
                        Return numRow.ToString & "行目の物性値ルデータの" & sItem(i - 3) & "をチェックして下さい。" & vbLf & _
                            "最初の物性値データは全て入力して下さい。"
                    Else
                        Select Case i
                            Case 3
                                Ma(num.Material).Ex = Ma(num.Material - 1).Ex
                            Case 4
                                Ma(num.Material).Gx = Ma(num.Material - 1).Gx
                            Case 5
                                Ma(num.Material).Nuxy = Ma(num.Material - 1).Nuxy
                            Case 6
                                Ma(num.Material).den = Ma(num.Material - 1).den
                        End Select
                    End If

                    Continue For
                End If

                ' Double.TryParse follows the current culture's number format. Zero is accepted
                ' and only negatives are refused.
                If Double.TryParse(str(i), d) Then
                    If d < 0 Then
                        ' The material was already counted and entered in InIdx before this check,
                        ' so after this error its id stays taken and its slot stays filled.
                        Return numRow.ToString & "行目の物性値データの" & sItem(i - 3) & "をチェックして下さい。" & vbLf & _
                            "データには0以上を入力して下さい。"
                    End If
                    Select Case i
                        Case 3
                            Ma(num.Material).Ex = d
                        Case 4
                            Ma(num.Material).Gx = d
                        Case 5
                            Ma(num.Material).Nuxy = d
                        Case 6
                            Ma(num.Material).den = d
                    End Select
                Else
                    Return numRow.ToString & "行目の物性値データの" & sItem(i - 3) & "をチェックして下さい。" & vbLf & _
                        sItem(i - 3) & "には実数を入力して下さい。"
                End If
            Next

            Return ""
        Catch ex As Exception
            ' Any unexpected exception, such as an index past the end of Ma or InIdx, is reported
            ' with the row number and stack trace.
            Return "｢マテリアル｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & _
                ex.Message & vbLf & _
                ex.StackTrace
        End Try
    End Function


End Module
