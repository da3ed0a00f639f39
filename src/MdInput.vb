' Reads a comma-separated model input file line by line and passes each line, chosen by the first
' two letters of its leading keyword, to a parser that fills shared module state such as Main and
' Output. Control runs in a fixed order: ClearData, open the file with code page 932, skip
' comments and JUMP blocks, handle title and file-name keywords, dispatch data keywords, then
' derive the analysis type, call ModelCopy and, when asked, write the check list. The result is an
' empty string on success; otherwise it is the first Japanese error message met, which stops the
' read at once. flagExec decides whether file-system checks and extra file reads happen.
Option Strict Off
Option Explicit On

Imports System.IO

Partial Module MdInput
    ''' <summary> Read input data from file </summary>
    ''' <param name="flagExec"> true: Execute input data check, false: Input data check only</param>
    ''' <param name="GetFile">  Input file full path</param>
    ''' <returns>Error message</returns>
    Public Function GetFileModel(ByVal flagExec As Boolean, ByVal GetFile As String) As String

        ' An empty string means success throughout. Every parser call below returns into this
        ' variable, and any non-empty value ends the function with that message.
        Dim CheckMessage As String = ""
        ' One-based number of the line just read. It counts blank, comment and skipped lines too,
        ' so error messages point at the physical line in the file.
        Dim LineCount As Integer = 0        'Number of lines read
        Dim sLine As String = ""            'Strings
        ' Opened in the first Try and closed in the Finally of the second Try. That Finally runs
        ' on every Return inside the loop as well as after an exception.
        Dim stRead As StreamReader

        ' Each of these flags starts True and is passed to every parser call of its keyword
        ' family. One flag therefore goes along with all lines of that family within this single
        ' read.
        Dim flagLine As Boolean = True      'True: Beam & Truss     flag
        Dim flagCurve As Boolean = True     'True(CURV) flag
        Dim flagCircle As Boolean = True    'True(CIRC) flag
        Dim flagSpline As Boolean = True    'True(SPLI) flag
        Dim flagEditCurve As Boolean = True 'True(EC) flag
        Dim flagSurface As Boolean = True   'True(SURF) flag
        Dim flagEditSurface As Boolean = True   'True(EDSU) flag
        Dim flagEditSolid As Boolean = True     'True(EDSO) flag
        Dim flagSliceSolid As Boolean = True    'True(SUSO) flag
        Dim flagSolid As Boolean = True         'True(SOLI) flag
        Dim flagIdSet As Boolean = True         'True(IDPO~IDSAS) flag
        Dim flagCurveMesh As Boolean = True     'True(MCUR) flag
        Dim flagSurfaceMeshApproach As Boolean = True  'True(MSUA~) flag
        Dim flagSurfaceMeshSize As Boolean = True      'True(MSUS~) flag
        Dim flagSurfaceAutoMesh As Boolean = True      'True(MSUA~) flag
        Dim flagSolidMeshSize As Boolean = True        'True(MSOS~) flag
        Dim flagSolidAutoMesh As Boolean = True        'True(MSOA~) flag

        ' True from a line starting with JUMP until the next line starting with ENDJ. Lines read
        ' while it is set are skipped without parsing.
        Dim flagJump As Boolean = False

        ' ClearData runs before the file is touched. A non-empty result from it is returned
        ' unchanged, and nothing is read.
        CheckMessage = ClearData()
        If CheckMessage.Length <> 0 Then Return CheckMessage
        ' Checked before opening, so a missing file gets its own message instead of the generic
        ' open-failure message below.
        If File.Exists(GetFile) = False Then Return "モデルファイル" & GetFile & "は存在しません。"

        Try
            ' Code page 932 is the Japanese Shift_JIS encoding, so the file is decoded as such.
            ' Any exception while constructing the reader becomes the open-failure message.
            stRead = New StreamReader(GetFile, System.Text.Encoding.GetEncoding(932))
        Catch ex As Exception
            Return "モデルファイル" & GetFile & "のオープンに失敗しました。"
        End Try

        Try
            ' These flags and AnaType are reset inside the Try, so each call starts from the same
            ' state. The value -1 marks AnaType as unset for the derivation after the loop.
            flagJisBarData = False
            flagUserBarData = False
            Main.AnaType = -1

            ' Reading stops at end of stream or at a line holding only END. Lines after an END
            ' line are never read.
            Do While stRead.EndOfStream <> True
                ' Padding with 200 spaces lets the fixed Substring calls below take four
                ' characters even from a short line. For example, "TI,A" becomes long enough for
                ' Substring(0, 4) without an exception.
                sLine = stRead.ReadLine() & Space(200)
                LineCount = LineCount + 1

                'Jump messsage 
                If sLine.Trim.Length() = 0 Then Continue Do
                ' Only a line whose trimmed text is exactly three characters and equals END, in
                ' any case, stops the loop. Lines such as "END,1" or "ENDJ" do not stop it.
                If sLine.Trim.Length() = 3 AndAlso sLine.Trim().Substring(0, 3).ToUpper() = "END" Then Exit Do
                ' This test uses the untrimmed line, so JUMP and ENDJ count only when they start
                ' in the first column. The inner test then decides which of the two it was.
                If sLine.Substring(0, 4).ToUpper() = "JUMP" Or sLine.Substring(0, 4).ToUpper() = "ENDJ" Then
                    If sLine.Trim().Substring(0, 4).ToUpper() = "JUMP" Then
                        flagJump = True
                    Else
                        flagJump = False
                    End If
                    Continue Do
                End If
                ' Lines inside a JUMP block are dropped here, after the JUMP/ENDJ test above.
                ' Because of that order, an ENDJ line inside the block can still end the block.
                If flagJump = True Or sLine.Length = 0 Then Continue Do
                ' A line whose first non-blank character is a dollar sign is a whole-line comment.
                If sLine.Trim().Substring(0, 1) = "$" Then Continue Do
                ' Everything from the first dollar sign onward is cut away as an inline comment,
                ' which also removes the padding added at the read. For example, "PO,1,2,$note"
                ' becomes "PO,1,2,".
                If InStr(sLine, "$") <> 0 Then sLine = Left(sLine, InStr(sLine, "$") - 1)

                Dim i As Integer
                ' Scans from the end and keeps the line up to its last character that is not a
                ' comma. The "PO,1,2," case above thus becomes "PO,1,2", and Split gives no empty
                ' trailing field for it.
                For i = sLine.Length() - 1 To 0 Step -1
                    If sLine.Substring(i, 1) <> "," Then
                        sLine = sLine.Substring(0, i + 1)
                        Exit For
                    End If
                Next

                'Divide strings with comma
                Dim sBuf() As String
                ' Split keeps empty fields between commas, so "PO,1,,3" yields four entries with
                ' an empty third one. Parsers receive the whole array, with the keyword at index
                ' 0.
                sBuf = Split(sLine, ",")
                Dim strCom As String = ""

                'Check the run type
                If sBuf.Length() < 2 Then
                    Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & vbLf & _
                            "最初の文字と最低１つの項目は入力して下さい。"
                End If
                ' Only the keyword field is trimmed and uppercased here. The other fields keep
                ' their spaces, which is why values such as sBuf(1) are trimmed where they are
                ' read.
                sBuf(0) = sBuf(0).Trim()
                If sBuf(0).Length() <> 0 Then
                    strCom = sBuf(0).ToUpper()
                    ' The bare keyword SO is renamed SV so that it reaches the solid property
                    ' branch. Longer keywords starting with SO, such as SOPEX, keep their spelling
                    ' and reach the solid geometry branch instead.
                    If strCom = "SO" Then strCom = "SV"
                End If

                'Check the run content
                If sBuf.Length() > 1 Then
                    ' First pass over title and file-name keywords, picked by their first two
                    ' letters. A keyword is accepted only when it is exactly those two letters, so
                    ' "TIX" is rejected rather than ignored. A keyword of fewer than two
                    ' characters makes Substring throw, and the Catch at the end reports that with
                    ' the line number.
                    Select Case strCom.Substring(0, 2).ToUpper()
                        Case "TI"
                            If strCom = "TI" Then
                                ' Title and subtitle take only the second field; any further
                                ' fields on the line are ignored.
                                Main.Title = sBuf(1).Trim()
                            Else
                                Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & vbLf & _
                                        "最初の文字の" & sBuf(0) & "は使用できません。"
                            End If
                        Case "ST"
                            If strCom = "ST" Then
                                Main.SubTitle = sBuf(1).Trim()
                            Else
                                Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & vbLf & _
                                        "最初の文字の" & sBuf(0) & "は使用できません。"
                            End If
                        Case "FP"
                            If strCom = "FP" Then
                                ' Sets Main.FilePath, which the FJ, FU, FT, FE, FF and FC branches
                                ' use as the folder to rebase onto. It affects only those lines
                                ' that come after it in the file.
                                Main.FilePath = sBuf(1).Trim()
                                ' Folder existence is checked only in execute mode; a check-only
                                ' run accepts any folder text.
                                If flagExec = True AndAlso Directory.Exists(Main.FilePath) = False Then
                                    Return "フォルダ" & Main.FilePath & "は存在しません。"
                                End If
                            Else
                                Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & vbLf & _
                                        "最初の文字の" & sBuf(0) & "は使用できません。"
                            End If
                        Case "FJ"
                            If strCom = "FJ" Then
                                Main.FileBarPropJis = sBuf(1).Trim()
                                ' With a folder set, only the file name of the given path is kept
                                ' and joined to that folder. For example, folder C:\work and path
                                ' D:\lib\bars.xlsx give C:\work\bars.xlsx. With no folder set, the
                                ' path is used as written.
                                If Main.FilePath.Length() <> 0 AndAlso Main.FileBarPropJis.Length() <> 0 Then Main.FileBarPropJis = Main.FilePath & "\" & System.IO.Path.GetFileName(Main.FileBarPropJis)
                                ' In check-only mode the file is not looked for, so a wrong name
                                ' shows up only when flagExec is True.
                                If flagExec = True AndAlso File.Exists(Main.FileBarPropJis) = False Then
                                    Return "Excelファイル" & Main.FileBarPropJis & "は存在しません。"
                                End If
                            Else
                                Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & vbLf & _
                                        "最初の文字の" & sBuf(0) & "は使用できません。"
                            End If
                        Case "FU"
                            If strCom = "FU" Then
                                Main.FileBarPropUser = sBuf(1).Trim()
                                If Main.FilePath.Length() <> 0 AndAlso Main.FileBarPropUser.Length() <> 0 Then Main.FileBarPropUser = Main.FilePath & "\" & System.IO.Path.GetFileName(Main.FileBarPropUser)
                                If flagExec = True AndAlso File.Exists(Main.FileBarPropUser) = False Then
                                    Return "Excelファイル" & Main.FileBarPropUser & "は存在しません。"
                                End If
                            Else
                                Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & vbLf & _
                                        "最初の文字の" & sBuf(0) & "は使用できません。"
                            End If
                        Case "FT"
                            If strCom = "FT" Then
                                Main.FileTable = sBuf(1).Trim()
                                ' Uses the same rebasing as the bar property files. The extension
                                ' test below then runs on the rebased name, which keeps the
                                ' original extension.
                                If Main.FilePath.Length() <> 0 AndAlso Main.FileTable.Length() <> 0 Then Main.FileTable = Main.FilePath & "\" & System.IO.Path.GetFileName(Main.FileTable)
                                ' The extension, compared in upper case, chooses the table format.
                                ' .TBL or .DAT means a text table, .XLS or .XLSX means an Excel
                                ' table, and anything else is an error even in check-only mode.
                                If System.IO.Path.GetExtension(Main.FileTable).ToUpper() = ".TBL" Or _
                                    System.IO.Path.GetExtension(Main.FileTable).ToUpper() = ".DAT" Then
                                    'Text format table
                                    If flagExec = True AndAlso File.Exists(Main.FileTable) = False Then
                                        Return "床応答テーブルのテキスト形式のテーブルファイル" & Main.FileTable & "は存在しません。"
                                    End If
                                    ' A text table is read right away by GetFileTableText, in
                                    ' execute mode only, and its message is returned as the
                                    ' failure of this whole read. An Excel table is only checked
                                    ' for existence here.
                                    If flagExec = True Then
                                        CheckMessage = GetFileTableText(Main.FileTable)
                                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                                    End If
                                ElseIf System.IO.Path.GetExtension(Main.FileTable).ToUpper() = ".XLS" Or _
                                    System.IO.Path.GetExtension(Main.FileTable).ToUpper() = ".XLSX" Then
                                    If flagExec = True AndAlso File.Exists(Main.FileTable) = False Then
                                        Return "床応答テーブルのExcel形式のテーブルファイル" & Main.FileTable & "は存在しません。"
                                    End If
                                Else
                                    ' An empty FT value also ends up here, because its extension
                                    ' is empty.
                                    Return "床応答テーブルのファイル" & Main.FileTable & "の拡張子を確認して下さい。"
                                End If
                            Else
                                Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & vbLf & _
                                        "最初の文字の" & sBuf(0) & "は使用できません。"
                            End If
                        Case "FE"
                            If strCom = "FE" Then
                                Main.FileExport = sBuf(1).Trim()
                                ' Output file names do not have to exist. In execute mode,
                                ' IsValidFileName judges only the rebased name.
                                If Main.FilePath.Length() <> 0 AndAlso Main.FileExport.Length() <> 0 Then Main.FileExport = Main.FilePath & "\" & System.IO.Path.GetFileName(Main.FileExport)
                                If flagExec = True AndAlso IsValidFileName(Main.FileExport) = False Then
                                    Return "アウトプットファイル名に不正があります。"
                                End If
                            Else
                                Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & vbLf & _
                                        "最初の文字の" & sBuf(0) & "は使用できません。"
                            End If
                        Case "FF"
                            If strCom = "FF" Then
                                Main.FileFemap = sBuf(1).Trim()
                                ' The model file name uses the same rebasing and name check as the
                                ' export file.
                                If Main.FilePath.Length() <> 0 AndAlso Main.FileFemap.Length() <> 0 Then Main.FileFemap = Main.FilePath & "\" & System.IO.Path.GetFileName(Main.FileFemap)
                                If flagExec = True AndAlso IsValidFileName(Main.FileFemap) = False Then
                                    Return "Femapモデルファイル名に不正があります。"
                                End If
                            Else
                                Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & vbLf & _
                                        "最初の文字の" & sBuf(0) & "は使用できません。"
                            End If
                        Case "FC"
                            If strCom = "FC" Then
                                Main.FileCheck = sBuf(1).Trim()
                                ' The check list path set here is the one written by
                                ' CheckInputList after the loop, and only when the path is
                                ' non-empty.
                                If Main.FilePath.Length() <> 0 AndAlso Main.FileCheck.Length() <> 0 Then Main.FileCheck = Main.FilePath & "\" & System.IO.Path.GetFileName(Main.FileCheck)
                                If flagExec = True AndAlso IsValidFileName(Main.FileCheck) = False Then
                                    Return "チェックリストファイル名に不正があります。"
                                End If
                            Else
                                Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & vbLf & _
                                        "最初の文字の" & sBuf(0) & "は使用できません。"
                            End If
                    End Select
                End If

                'Run the content
                Select Case strCom.Substring(0, 2).ToUpper()
                    ' Second pass: every keyword reaches this Select. The title and file keywords
                    ' were fully handled above and pass through here with nothing to do.
                    Case "TI", "ST", "FP", "FJ", "FU", "FT", "FE", "FF", "FC"
                        'Already done

                        '-------------------------------------------------------------------------
                        'Input data 1          ANalysis Parm      

                    Case "AN"
                        ' Like the other bare two-letter keywords, AN accepts only its exact
                        ' spelling. The parser gets the line number and the split fields.
                        If strCom = "AN" Then
                            CheckMessage = GetFileAnalisys(LineCount, sBuf)
                            If CheckMessage.Length() <> 0 Then Return CheckMessage
                        Else
                            Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & vbLf & _
                                    "最初の文字の" & sBuf(0) & "は使用できません。"
                        End If
                        '-------------------------------------------------------------------------
                        'Input data 2          ConTroL Parm      

                    Case "CN"
                        If strCom = "CN" Then
                            CheckMessage = GetFileControl(LineCount, sBuf)
                            If CheckMessage.Length() <> 0 Then Return CheckMessage
                        Else
                            Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & vbLf & _
                                    "最初の文字の" & sBuf(0) & "は使用できません。"
                        End If
                        '-------------------------------------------------------------------------
                        'Input data 3          OUtput Parm      

                    Case "OU"
                        ' OU lines take one of three keywords. OUC also sets the corner flag,
                        ' while OUN and OUE set nothing beyond the requested items.
                        If strCom <> "OUN" AndAlso strCom <> "OUE" AndAlso strCom <> "OUC" Then
                            Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & vbLf & _
                                    "最初の文字の" & sBuf(0) & "は使用できません。"
                        End If
                        With Output
                            'Check the run type
                            If strCom = "OUC" Then .flagCorner = True
                            'Set the structure
                            Dim k As Integer
                            ' Every field after the keyword is an output request name, and empty
                            ' fields are skipped. Each known name sets the shared flag plus its
                            ' own item flag; for example, "OUN,DISP,,STRE" sets flag, flagDisp and
                            ' flagStre.
                            For k = 1 To sBuf.Length() - 1
                                If sBuf(k).Trim().Length() = 0 Then Continue For
                                ' Names are trimmed and compared in upper case, so " disp" is
                                ' accepted. Requests here only ever switch flags on, and repeating
                                ' a name changes nothing further.
                                Select Case sBuf(k).Trim().ToUpper()
                                    Case "DISP"
                                        .flag = True
                                        .flagDisp = True
                                    Case "OLOA"
                                        .flag = True
                                        .flagOloa = True
                                    Case "SPCF"
                                        .flag = True
                                        .flagSpcf = True
                                    Case "MPCF"
                                        .flag = True
                                        .flagMpc = True
                                    Case "GPFO"
                                        .flag = True
                                        .flagGpfo = True
                                    Case "VELO"
                                        .flag = True
                                        .flagVelo = True
                                    Case "ACCE"
                                        .flag = True
                                        .flagAcce = True
                                    Case "FORC"
                                        .flag = True
                                        .flagForc = True
                                    Case "STRE"
                                        .flag = True
                                        .flagStre = True
                                    Case "STRA"
                                        .flag = True
                                        .flagStra = True
                                    Case "ESE"
                                        .flag = True
                                        .flagEse = True
                                    Case Else
                                        ' An unknown request name ends the read; the message
                                        ' quotes the whole line and the offending name.
                                        Return LineCount.ToString() & "行目の" & sLine.Trim() & "をチェックして下さい。" & vbLf & _
                                                "出力要求文字の" & sBuf(k) & "は使用できません。"
                                End Select
                            Next
                        End With
                        '-------------------------------------------------------------------------
                        'Input data 4          MAterial' property

                    Case "MA"
                        If strCom = "MA" Then
                            CheckMessage = GetFileMaterial(LineCount, sBuf)
                            If CheckMessage.Length() <> 0 Then Return CheckMessage
                        Else
                            Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & vbLf & _
                                    "最初の文字の" & sBuf(0) & "は使用できません。"
                        End If
                        '-------------------------------------------------------------------------
                        'Input data 5          Beam' PROPerty
                        '                      BAr' PROPerty
                    Case "BA"
                        If strCom = "BA" Then
                            ' The bar property parser is the only data parser here that receives
                            ' flagExec, so its work can differ between execute and check-only
                            ' runs.
                            CheckMessage = GetFilePBar(flagExec, LineCount, sBuf)
                            If CheckMessage.Length() <> 0 Then Return CheckMessage
                        Else
                            Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & vbLf & _
                                    "最初の文字の" & sBuf(0) & "は使用できません。"
                        End If
                        '-------------------------------------------------------------------------
                        'Input data 6          SHell' PROPerty

                    Case "SH"
                        If strCom = "SH" Then
                            CheckMessage = GetFilePShell(LineCount, sBuf)
                            If CheckMessage.Length() <> 0 Then Return CheckMessage
                        Else
                            Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & vbLf & _
                                    "最初の文字の" & sBuf(0) & "は使用できません。"
                        End If
                        '-------------------------------------------------------------------------
                        'Input data 7          SoliD' PROPerty

                    Case "SV"
                        If strCom = "SV" Then
                            CheckMessage = GetFilePSolid(LineCount, sBuf)
                            If CheckMessage.Length() <> 0 Then Return CheckMessage
                        Else
                            Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & vbLf & _
                                    "最初の文字の" & sBuf(0) & "は使用できません。"
                        End If
                        '-------------------------------------------------------------------------
                        'Input data 9          POint data

                    Case "PO"
                        If strCom = "PO" Then
                            CheckMessage = GetFilePoint(LineCount, sBuf)
                            If CheckMessage.Length() <> 0 Then Return CheckMessage
                        Else
                            Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & _
                                    "最初の文字の" & sBuf(0) & "は使用できません。"
                        End If
                        '-------------------------------------------------------------------------
                        'Input data 10          LINe data                           

                    Case "LI"
                        ' Families with several keyword forms list every allowed keyword. KeyCheck
                        ' also receives a Japanese family label, and a non-empty result stops the
                        ' read before the parser is called.
                        Dim KeyWord() As String = {"LIP", "LIPH", "LIPV", "LIPP", "LIPA", "LIPC", "LIPT", "LIPO", "LICC", "LICM", _
                                "LIN", "LINH", "LINV", "LINP", "LINA", "LINC", "LINT", "LINO", "LICN"}
                        CheckMessage = KeyCheck(LineCount, "ライン", strCom, KeyWord)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        ' flagLine goes to every line that GetFileLine parses during this read.
                        CheckMessage = GetFileLine(LineCount, sBuf, flagLine)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        '-------------------------------------------------------------------------
                        'Input data 11          CUrVe data

                    Case "CU"
                        Dim KeyWord() As String = {"CUP3P", "CUPCSE", "CUPSER", "CUPSEA", "CUPCSA", "CUPCSL", _
                            "CUN3P", "CUNCSE", "CUNSER", "CUNSEA", "CUNCSA", "CUNCSL"}
                        CheckMessage = KeyCheck(LineCount, "カーブ", strCom, KeyWord)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        CheckMessage = GetFileCurve(LineCount, sBuf, flagCurve)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        '-------------------------------------------------------------------------
                        'Input data 12          CIrcle data

                    Case "CI"
                        Dim KeyWord() As String = {"CIP3P", "CIP2P", "CIP2PD", "CIPCPD", "CIPCPR", "CIP2PR", "CIPC", "CICCR", "CICR", _
                            "CIN3P", "CIN2P", "CIN2PD", "CINCPD", "CINCPR", "CIN2PR", "CINC"}
                        CheckMessage = KeyCheck(LineCount, "サークル", strCom, KeyWord)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        CheckMessage = GetFileCircle(LineCount, sBuf, flagCircle)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        '-------------------------------------------------------------------------
                        'Input data 13          SPline data

                    Case "SP"
                        Dim KeyWord() As String = {"SPPF", "SPPC", "SPPE", "SPPP", "SPPH", "SPPT", "SPPB", _
                            "SPNF", "SPNC", "SPNE", "SPNP", "SPNH", "SPNT", "SPNB"}
                        CheckMessage = KeyCheck(LineCount, "スプライン", strCom, KeyWord)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        CheckMessage = GetFileSpline(LineCount, sBuf, flagSpline)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        '-------------------------------------------------------------------------
                        'Input data 14          Edit CUrVe data

                    Case "EC"
                        Dim KeyWord() As String = {"ECPTR", "ECPEX", "ECPJO", "ECPFI", "ECPCH", "ECPBR", _
                            "ECNTR", "ECNEX", "ECNJO", "ECNFI", "ECNCH", "ECNBR"}
                        CheckMessage = KeyCheck(LineCount, "カーブ編集", strCom, KeyWord)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        CheckMessage = GetFileEditCurve(LineCount, sBuf, flagEditCurve)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        '-------------------------------------------------------------------------
                        'Input data 15          SUrface data

                    Case "SU"
                        Dim KeyWord() As String = {"SUBC", "SUBP", "SUBN", "SUBS", "SUC4", "SUAC", "SURU", _
                            "SUEX", "SUER", "SUSW", "SUPP", "SUCY", "SUNP"}
                        CheckMessage = KeyCheck(LineCount, "サーフェイス", strCom, KeyWord)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        CheckMessage = GetFileSurface(LineCount, sBuf, flagSurface)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        '-------------------------------------------------------------------------
                        'Input data 16          Edit Surface data

                    Case "ES"
                        ' The ES family is split again on its third letter. ESU selects surface
                        ' editing and ESO selects solid editing, each with its own keyword list
                        ' and flag.
                        Select Case strCom.Substring(0, 3).ToUpper()
                            Case "ESU"
                                Dim KeyWord() As String = {"ESUCI", "ESUSU", "ESUPA", "ESUPS", "ESUEP", "ESUPN", "ESUEN"}
                                CheckMessage = KeyCheck(LineCount, "サーフェイス編集", strCom, KeyWord)
                                If CheckMessage.Length() <> 0 Then Return CheckMessage
                                CheckMessage = GetFileEditSurface(LineCount, sBuf, flagEditSurface)
                                If CheckMessage.Length() <> 0 Then Return CheckMessage
                                '-------------------------------------------------------------------------
                                'Input data 17          Edit SOlid data

                            Case "ESO"
                                Dim KeyWord() As String = {"ESOST", "ESOEXPL", "ESOFI", "ESOCH", "ESOSH", "ESOREFA", _
                                    "ESOAD", "ESOREMO", "ESOCO", "ESOEM", "ESOIN"}
                                CheckMessage = KeyCheck(LineCount, "ソリッド編集", strCom, KeyWord)
                                If CheckMessage.Length() <> 0 Then Return CheckMessage
                                CheckMessage = GetFileEditSolid(LineCount, sBuf, flagEditSolid)
                                If CheckMessage.Length() <> 0 Then Return CheckMessage
                            ' Any other third letter after ES is rejected here, before any
                            ' KeyCheck runs.
                            Case Else
                                Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & vbLf & _
                                        "最初の文字の" & sBuf(0) & "は使用できません。"
                        End Select
                        '-------------------------------------------------------------------------
                        'Input data 18          Slice SOlid data

                    Case "SS"
                        Dim KeyWord() As String = {"SSOPPL", "SSOPPLX", "SSOPPLY", "SSOPPLZ", "SSOPMA", "SSOAL", _
                            "SSOPEM", "SSONPL", "SSONPLX", "SSONPLY", "SSONPLZ", "SSONMA", "SSONEM"}
                        CheckMessage = KeyCheck(LineCount, "ソリッド分割", strCom, KeyWord)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        CheckMessage = GetFileSliceSolid(LineCount, sBuf, flagSliceSolid)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        '-------------------------------------------------------------------------
                        'Input data 19          SOlid data

                    Case "SO"
                        ' KeyCheck receives the five solid geometry keywords. The bare SO keyword
                        ' never arrives here, because it was renamed SV earlier.
                        Dim KeyWord() As String = {"SOPEX", "SOPRE", "SOPR", "SONEX", "SONRE"}
                        CheckMessage = KeyCheck(LineCount, "ソリッド", strCom, KeyWord)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        CheckMessage = GetFileSolid(LineCount, sBuf, flagSolid)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        '-------------------------------------------------------------------------
                        'Input data 20          ID data

                    Case "ID"
                        ' One list holds every accepted ID keyword. Any other keyword starting
                        ' with ID is passed to KeyCheck, which judges it against this list.
                        Dim KeyWord() As String = {"IDPOCU", "IDPOCUNE", "IDPOCUCE", "IDPOCUX1", "IDPOCUX2", "IDPOCUY1", "IDPOCUY2", "IDPOCUZ1", "IDPOCUZ2", _
                                                   "IDPOSU", "IDPOSO", "IDCUN", "IDCUP", "IDCUCN", "IDCUCP", "IDCUNE", "IDCUSUN", "IDCUSUP", "IDCUSON", "IDCUSOP", _
                                                   "IDSUN", "IDSUP", "IDSUNE", "IDSUCU", "IDSUSUN", "IDSUSUP", "IDSUSUC", "IDSUSON", "IDSUSOP", "IDSUSOC", "IDSON", "IDSOP", "IDSONE", "IDSOCU", "IDSOSU", _
                                                   "IDSAPO", "IDSACU", "IDSASU", "IDSASO"}
                        CheckMessage = KeyCheck(LineCount, "ID設定", strCom, KeyWord)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        CheckMessage = GetFileIdSet(LineCount, sBuf, flagIdSet)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        '-------------------------------------------------------------------------
                        'Input data 21          Curve MeSh data

                    Case "MC"
                        Dim KeyWord() As String = {"MCUSI"}
                        CheckMessage = KeyCheck(LineCount, "カーブメッシュサイズ", strCom, KeyWord)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        CheckMessage = GetFileCurveMesh(LineCount, sBuf, flagCurveMesh)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        '-------------------------------------------------------------------------
                        'Input data 22          Surface MeSh data

                    Case "MS"
                        ' The MS sub-branch is chosen by the whole uppercased keyword, which
                        ' equals strCom here. Each branch's one-item list therefore names the
                        ' keyword that selected it.
                        Select Case sBuf(0).Trim().ToUpper()
                            Case "MSUAP"
                                Dim KeyWord() As String = {"MSUAP"}
                                CheckMessage = KeyCheck(LineCount, "サーフェイスメッシュアプローチ", strCom, KeyWord)
                                If CheckMessage.Length() <> 0 Then Return CheckMessage
                                CheckMessage = GetFileSurfaceMeshApproach(LineCount, sBuf, flagSurfaceMeshApproach)
                                If CheckMessage.Length() <> 0 Then Return CheckMessage
                                '-------------------------------------------------------------------------
                                'Input data 23          Surface MeSh data

                            Case "MSUSI"
                                Dim KeyWord() As String = {"MSUSI"}
                                CheckMessage = KeyCheck(LineCount, "サーフェイスメッシュサイズ", strCom, KeyWord)
                                If CheckMessage.Length() <> 0 Then Return CheckMessage
                                CheckMessage = GetFileSurfaceMeshSize(LineCount, sBuf, flagSurfaceMeshSize)
                                If CheckMessage.Length() <> 0 Then Return CheckMessage
                                '-------------------------------------------------------------------------
                                'Input data 24          Surface AUto mesh data

                            Case "MSUAU"
                                Dim KeyWord() As String = {"MSUAU"}
                                CheckMessage = KeyCheck(LineCount, "サーフェイスオートメッシュ", strCom, KeyWord)
                                If CheckMessage.Length() <> 0 Then Return CheckMessage
                                CheckMessage = GetFileSurfaceAutoMesh(LineCount, sBuf, flagSurfaceAutoMesh)
                                If CheckMessage.Length() <> 0 Then Return CheckMessage
                                '-------------------------------------------------------------------------
                                'Input data 25          SOlid MeSh data

                            Case "MSOSI"
                                Dim KeyWord() As String = {"MSOSI"}
                                CheckMessage = KeyCheck(LineCount, "ソリッドメッシュサイズ", strCom, KeyWord)
                                If CheckMessage.Length() <> 0 Then Return CheckMessage
                                CheckMessage = GetFileSolidMeshSize(LineCount, sBuf, flagSolidMeshSize)
                                If CheckMessage.Length() <> 0 Then Return CheckMessage
                                '-------------------------------------------------------------------------
                                'Input data 26          SOlid AUto mesh data

                            Case "MSOAU"
                                Dim KeyWord() As String = {"MSOAU"}
                                CheckMessage = KeyCheck(LineCount, "ソリッドオートメッシュ", strCom, KeyWord)
                                If CheckMessage.Length() <> 0 Then Return CheckMessage
                                CheckMessage = GetFileSolidAutoMesh(LineCount, sBuf, flagSolidAutoMesh)
                                If CheckMessage.Length() <> 0 Then Return CheckMessage
                            ' Any other MS keyword, for example MSUXX, is rejected here rather
                            ' than by KeyCheck.
                            Case Else
                                Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & vbLf & _
                                        "最初の文字の" & sBuf(0) & "は使用できません。"
                        End Select
                        '-------------------------------------------------------------------------
                        'Input data 27          Node MASs data

                    Case "NM"
                        ' Node mass lines take NMP or NMN and are parsed without a family flag.
                        Dim KeyWord() As String = {"NMP", "NMN"}
                        CheckMessage = KeyCheck(LineCount, "節点質量", strCom, KeyWord)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        CheckMessage = GetFileMass(LineCount, sBuf)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        '-------------------------------------------------------------------------
                        'Input data 28          ELement ASsign

                    Case "EL", "RB"
                        ' EL and RB share one list and one parser. Rigid element lines may start
                        ' with ELAS, RBE2 or RBE3, and all of them go to GetFileRigid.
                        Dim KeyWord() As String = {"ELASN", "ELASP", "ELASC", "ELASS", "ELASNP", "ELASNC", "ELASNS", "ELASPN", "ELASPC", "ELASPS", _
                                                    "RBE2N", "RBE2P", "RBE2C", "RBE2S", "RBE2NP", "RBE2NC", "RBE2NS", "RBE2PN", "RBE2PC", "RBE2PS", _
                                                   "RBE3N", "RBE3P", "RBE3C", "RBE3S", "RBE3NP", "RBE3NC", "RBE3NS", "RBE3PN", "RBE3PC", "RBE3PS"}
                        CheckMessage = KeyCheck(LineCount, "剛体要素", strCom, KeyWord)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        CheckMessage = GetFileRigid(LineCount, sBuf)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        '-------------------------------------------------------------------------
                        ' COPY

                    Case "CP"
                        ' CP lines are not checked against a keyword list here; any keyword
                        ' starting with CP goes straight to GetFileCopy.
                        CheckMessage = GetFileCopy(LineCount, sBuf)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        '-------------------------------------------------------------------------
                        'Coordinate SyStem

                    Case "CS"
                        ' CS alone is passed to GetFileCoordSys, and longer spellings are
                        ' rejected. LN lines below go to GetFileLocalId with their own list.
                        If strCom = "CS" Then
                            CheckMessage = GetFileCoordSys(LineCount, sBuf)
                            If CheckMessage.Length() <> 0 Then Return CheckMessage
                        Else
                            Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & vbLf & _
                                    "最初の文字の" & sBuf(0) & "は使用できません。"
                        End If
                        '-------------------------------------------------------------------------
                        'LoCal coordinate data

                    Case "LN"
                        Dim KeyWord() As String = {"LNPX", "LNPY", "LNPZ", "LNNO", "LNPO", "LNCU", "LNSU", "LNSO", "LNID", _
                                    "LNMA", "LNRI", "LNMP", "LNBC", "LNST"}
                        CheckMessage = KeyCheck(LineCount, "座標系設定", strCom, KeyWord)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        CheckMessage = GetFileLocalId(LineCount, sBuf)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        '-------------------------------------------------------------------------
                        'Work System data

                    Case "WS"
                        ' WS and WP, like LS and LY, are separate keyword families with separate
                        ' parsers, each selected by its own two letters.
                        Dim KeyWord() As String = {"WSX", "WSY", "WSZ", "WSN", "WSP"}
                        CheckMessage = KeyCheck(LineCount, "ワークプレーン", strCom, KeyWord)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        CheckMessage = GetFileWorkSys(LineCount, sBuf)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        '-------------------------------------------------------------------------
                        'WaorKingPlane data

                    Case "WP"
                        Dim KeyWord() As String = {"WPC", "WPS"}
                        CheckMessage = KeyCheck(LineCount, "ワークプレーン設定", strCom, KeyWord)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        CheckMessage = GetFileWorkId(LineCount, sBuf)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        '-------------------------------------------------------------------------
                        'Layer System data

                    Case "LS"
                        ' The layer family accepts only the bare LS keyword, which is given to
                        ' KeyCheck as a one-item list.
                        Dim KeyWord() As String = {"LS"}
                        CheckMessage = KeyCheck(LineCount, "レイヤ", strCom, KeyWord)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        CheckMessage = GetFileLayerSys(LineCount, sBuf)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        '-------------------------------------------------------------------------
                        'LaYer Setting data

                    Case "LY"
                        Dim KeyWord() As String = {"LYP", "LYC", "LYS"}
                        CheckMessage = KeyCheck(LineCount, "レイヤ設定", strCom, KeyWord)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        CheckMessage = GetFileLayerId(LineCount, sBuf)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        '-------------------------------------------------------------------------
                        'Multi Point canstraint data

                    Case "MP"
                        ' Multi-point constraint lines take six keywords and go to GetFileCupling.
                        Dim KeyWord() As String = {"MPN", "MPP", "MPC", "MPS", "MPNP", "MPPN"}
                        CheckMessage = KeyCheck(LineCount, "多点拘束", strCom, KeyWord)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        CheckMessage = GetFileCupling(LineCount, sBuf)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        '-------------------------------------------------------------------------
                        'BouCdary condition data

                    Case "BC"
                        ' Boundary lines take seven keywords and go to GetFileBoundary.
                        Dim KeyWord() As String = {"BCX", "BCY", "BCZ", "BCN", "BCP", "BCC", "BCS"}
                        CheckMessage = KeyCheck(LineCount, "拘束条件", strCom, KeyWord)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        CheckMessage = GetFileBoundary(LineCount, sBuf)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        '-------------------------------------------------------------------------
                        'Support Setting data

                    Case "VS"
                        ' Only the bare VS keyword reaches GetFileSupport; any longer VS spelling
                        ' is rejected.
                        If strCom = "VS" Then
                            CheckMessage = GetFileSupport(LineCount, sBuf)
                            If CheckMessage.Length() <> 0 Then Return CheckMessage
                        Else
                            Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & _
                                    "最初の文字の" & sBuf(0) & "は使用できません。"
                        End If

                        '-------------------------------------------------------------------------
                        'LOAD Setting data

                    Case "LO"
                        If strCom = "LO" Then
                            CheckMessage = GetFileLoad(LineCount, sBuf)
                            If CheckMessage.Length() <> 0 Then Return CheckMessage
                        Else
                            Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & vbLf & _
                                    "最初の文字の" & sBuf(0) & "は使用できません。"
                        End If
                        '-------------------------------------------------------------------------
                        'EIgen analysis data

                    Case "EI"
                        If strCom = "EI" Then
                            CheckMessage = GetFileEigen(LineCount, sBuf)
                            If CheckMessage.Length() <> 0 Then Return CheckMessage
                        Else
                            Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & vbLf & _
                                    "最初の文字の" & sBuf(0) & "は使用できません。"
                        End If
                        '-------------------------------------------------------------------------
                        'Dynamic LOAD data

                    Case "DL"
                        If strCom = "DL" Then
                            CheckMessage = GetFileDload(LineCount, sBuf)
                            If CheckMessage.Length() <> 0 Then Return CheckMessage
                        Else
                            Return LineCount.ToString() & "行目のラインデータをチェックして下さい。" & vbLf & _
                                    "最初の文字の" & sBuf(0) & "は使用できません。"
                        End If
                        '-------------------------------------------------------------------------
                        'VIew data

                    Case "VI"
                        ' The VI family accepts only VIRO. Its error message refers to view data
                        ' instead of line data.
                        If strCom = "VIRO" Then
                            CheckMessage = GetFileView(LineCount, sBuf)
                            If CheckMessage.Length() <> 0 Then Return CheckMessage
                        Else
                            Return LineCount.ToString() & "行目のビューデータをチェックして下さい。" & vbLf & _
                                    "最初の文字の" & sBuf(0) & "は使用できません。"
                        End If
                        '-------------------------------------------------------------------------
                        'OPtion Setting data

                    Case "OP"
                        ' Option lines accept four keywords and go to GetFileOption.
                        Dim KeyWord() As String = {"OPEX", "OPND", "OPBA", "OPOU"}
                        CheckMessage = KeyCheck(LineCount, "オプション", strCom, KeyWord)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        CheckMessage = GetFileOption(LineCount, sBuf)
                        If CheckMessage.Length() <> 0 Then Return CheckMessage
                        '-------------------------------------------------------------------------

                    Case Else
                        ' Any first two letters not listed above end the read; the message quotes
                        ' the trimmed line and the keyword field as written.
                        Return LineCount.ToString() & "行目の" & sLine.Trim() & "をチェックして下さい。" & vbLf & _
                                "最初の文字の" & sBuf(0) & "は使用できません。"
                End Select
            Loop

            'Set the analysis type
            If CheckMessage.Length() = 0 AndAlso Main.AnaType = -1 Then
                ' Runs only when AnaType is still -1 after the loop. A non-zero Load gives 0.
                ' Otherwise, non-zero Dload together with non-zero Meth gives 2, non-zero Meth
                ' alone gives 1, and anything else gives 0. For example, Load 0, Dload 5, Meth 1
                ' gives 2, and Load 0, Dload 0, Meth 1 gives 1.
                If Main.Load <> 0 Then
                    Main.AnaType = 0
                ElseIf Main.Dload <> 0 AndAlso Main.Meth <> 0 Then
                    Main.AnaType = 2
                Else
                    If Main.Meth <> 0 Then
                        Main.AnaType = 1
                    Else
                        Main.AnaType = 0
                    End If
                End If
            End If

            'Copy model data
            If CheckMessage.Length() = 0 Then CheckMessage = ModelCopy()

            'Write the input check list
            If flagExec = True AndAlso CheckMessage.Length() = 0 AndAlso Main.FileCheck.Length() <> 0 Then
                ' ModelCopy runs after parsing, so it sees every accepted line. The check list is
                ' written only in execute mode, only when no error has occurred so far, and only
                ' when an FC line gave a file name.
                CheckMessage = CheckInputList(Main.FileCheck)
            End If
            ' Reaching this point with an empty string is the only success result.
            Return CheckMessage
        Catch ex As Exception
            ' Any exception in the loop or in the steps after it is returned as a message instead
            ' of being thrown. With LineCount 0 no line number is given; otherwise the last line
            ' read is named. The exception text and stack trace follow in both cases.
            If LineCount = 0 Then
                Return "インプットデータの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
            Else
                Return "インプットデータの読込み中に予期しないエラーが発生しました。" & LineCount.ToString() & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace
            End If
        Finally
            ' Runs on every exit from the second Try, including each early Return of an error
            ' message, so the reader opened above is closed on each of those paths.
            stRead.Close()
            stRead = Nothing
        End Try
    End Function

End Module
