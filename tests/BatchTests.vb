''' <summary>The batch menus 一括処理 and ファイル比較, each on a folder of model files.</summary>
<Collection("Program")>
Public Class BatchTests

    Private Shared Function FolderOfModels() As String
        Dim dir = FemapTests.NewFolder()
        FemapTests.ModelIn(dir, "frame.inp")
        FemapTests.ModelIn(dir, "plate.inp")
        Return dir
    End Function

    <Fact>
    Public Sub RunAllBuildsEveryModel()
        Dim dir = FolderOfModels()
        ' The run covers both models from FolderOfModels, so the single message counts 2 and each
        ' model leaves its own .dat deck of the same base name.
        Dim messages = Ui.Click(SheetTests.NewForm().mnuAutoExce, Ui.Folders(dir))
        Assert.Equal({"2のファイルのFemapの処理を終了しました。"}, messages)
        Assert.True(File.Exists(Path.Combine(dir, "frame.dat")))
        Assert.True(File.Exists(Path.Combine(dir, "plate.dat")))
    End Sub

    <Fact>
    Public Sub ReadSaveThenCompareFolders()
        ' dir holds the models to read; out is an empty folder that receives the saved copies.
        Dim dir = FolderOfModels(), out = FemapTests.NewFolder()
        Dim frm = SheetTests.NewForm()
        ' Adding a third model to the two from FolderOfModels is why every message below counts 3.
        FemapTests.ModelIn(dir, "roundtrip.inp")
        Assert.Equal({"3のファイルを読み込み" & out & "に保存しました。"}, Ui.Click(frm.mnuAutoInputOutput, Ui.Folders(dir, out)))
        ' saved files read and save again to the same text
        Dim again = FemapTests.NewFolder()
        Assert.Equal({"3のファイルを読み込み" & again & "に保存しました。"}, Ui.Click(frm.mnuAutoInputOutput, Ui.Folders(out, again)))
        ' Each file of out is matched by name in again, so a file that the second pass did not
        ' write fails this check.
        Assert.All(Directory.GetFiles(out), Sub(f) Assert.Equal(File.ReadAllText(f), File.ReadAllText(Path.Combine(again, Path.GetFileName(f)))))

        ' Comparing dir with out writes both the batch file and the checklist into dir; the
        ' expected text keeps the space after the backslash before Z-CUI_Check.lst exactly as the
        ' message has it.
        Assert.Equal({"3のファイルを処理しました。" & vbLf & dir & "\Z-CUI_Check_ALL.batでバッチファイル" & vbLf & dir & "\ Z-CUI_Check.lstでチェックリストを保存しました。"},
                     Ui.Click(frm.mnuFileAutoFileChack, Ui.Folders(dir, out)))
        Dim bat = File.ReadAllLines(Path.Combine(dir, "Z-CUI_Check_ALL.bat"))
        ' There is one fc line per model, so three models give three lines.
        Assert.Equal(3, bat.Count(Function(l) l.StartsWith("fc ")))
        ' the batch runs on after the message: wait (up to 20 s) for fc to list every file
        Dim lst = Path.Combine(dir, "Z-CUI_Check.lst"), list = ""
        Dim names = {"frame.inp", "plate.inp", "roundtrip.inp"}
        ' 200 polls of 100 ms give the 20 s limit; the list is read in code page 932, the encoding
        ' ModelIn writes models in.
        For i = 1 To 200
            If File.Exists(lst) Then list = File.ReadAllText(lst, System.Text.Encoding.GetEncoding(932))
            If names.All(Function(n) list.Contains(n)) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' If the wait ran out, this names the model the list still lacks.
        Assert.All(names, Sub(n) Assert.Contains(n, list))
    End Sub

    <Fact>
    Public Sub PathChangeRewritesFileLines()
        Dim dir = FemapTests.NewFolder()
        ' File.Copy keeps the data file's own FP line, unlike ModelIn, so only the menu can make
        ' it point at dir.
        File.Copy(FileModelTests.Data("frame.inp"), Path.Combine(dir, "frame.inp"))
        Assert.Equal({"1のフォルダの1のファイルのパス名を変更しました。"}, Ui.Click(SheetTests.NewForm().mnuAutoPathChange, Ui.Folders(dir)))
        ' A whole line must equal "Fp , " plus the folder, so the key's case as written by the
        ' menu matters.
        Assert.Contains("Fp , " & dir, File.ReadAllLines(Path.Combine(dir, "frame.inp")))
    End Sub

    <Fact>
    Public Sub MissingFolderGetsMessage()
        Dim frm = SheetTests.NewForm()
        Assert.Equal({"実行するフォルダ【/no/such/folder】は存在しません。"}, Ui.Click(frm.mnuAutoExce, Ui.Folders("/no/such/folder")))
        ' An empty folder name gets its own message rather than the missing-folder one.
        Assert.Equal({"比較するフォルダ名が入力されていません。"}, Ui.Click(frm.mnuFileAutoFileChack, Ui.Folders("")))
    End Sub
End Class
