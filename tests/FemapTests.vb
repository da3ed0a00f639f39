Imports System.Text

''' <summary>Femap実行 > 実行 and ファイルを開いて実行: the model built in FEMAP (the stand-in) and exported as
''' a NASTRAN deck, checked for what the program decides from its input.</summary>
<Collection("Program")>
Public Class FemapTests

    Friend Shared Function NewFolder() As String
        Dim dir = Path.Combine(Path.GetTempPath(), "zcui-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>Copies a test model into dir, its file path (FP) pointing at dir.</summary>
    Friend Shared Function ModelIn(dir As String, name As String) As String
        Dim f = Path.Combine(dir, name)
        Dim text = File.ReadAllText(FileModelTests.Data(name)).Replace("FP , /tmp/zcui-example", "FP , " & dir)
        File.WriteAllText(f, text, Encoding.GetEncoding(932))
        Return f
    End Function

    ''' <summary>ファイルを開く, then Femap実行 > 実行.</summary>
    Friend Shared Function Run(dir As String, name As String) As frmMain
        Dim frm = SheetTests.Opened(ModelIn(dir, name))
        Dim messages = Ui.Click(frm.MnuFemapExecEexec)
        Assert.Equal({"Femapの処理を終了しました。"}, messages)
        Return frm
    End Function

    Private Shared Function Deck(dir As String, name As String) As String()
        Return File.ReadAllLines(Path.Combine(dir, Path.ChangeExtension(name, ".dat")))
    End Function

    ''' <summary>The deck's small fields (8 characters) of a card's lines.</summary>
    Private Shared Function Cards(lines As String(), card As String) As List(Of String())
        Return lines.Where(Function(l) l.StartsWith(card.PadRight(8))).
            Select(Function(l) Enumerable.Range(0, (l.Length + 7) \ 8).Select(Function(i) l.Substring(i * 8, Math.Min(8, l.Length - i * 8)).Trim()).ToArray()).ToList()
    End Function

    ''' <summary>The GRID at a point's coordinates.</summary>
    Private Shared Function NodeAt(lines As String(), x As Double, y As Double, z As Double) As String
        Return Cards(lines, "GRID").Single(Function(g) CDbl(g(3)) = x AndAlso CDbl(g(4)) = y AndAlso CDbl(g(5)) = z)(1)
    End Function

    <Fact>
    Public Sub FrameIsBuiltAndExported()
        Dim dir = NewFolder()
        Run(dir, "frame.inp")
        Dim lines = Deck(dir, "frame.inp")
        Dim foot1 = NodeAt(lines, 0, 0, 0), top1 = NodeAt(lines, 0, 0, 3000), foot2 = NodeAt(lines, 4000, 0, 0)
        Assert.Equal({foot1, foot2}, Cards(lines, "SPC1").Select(Function(c) c(3)).OrderBy(Function(n) CInt(n)))
        Assert.All(Cards(lines, "SPC1"), Sub(c) Assert.Equal("123456", c(2)))
        Assert.Equal({"FORCE", "1", top1, "", "10000.", "1.", "0.", "0."}, Cards(lines, "FORCE").Single())
        Assert.Contains("$ Femap with NX Nastran Property 1 : BAR50X100", lines)
        Assert.Equal({"50.", "100."}, lines(Array.FindIndex(lines, Function(l) l.StartsWith("PBARL   1")) + 1).Split({" "c}, StringSplitOptions.RemoveEmptyEntries))
        Assert.Equal({"MAT1", "1", "205000.", "79000.", "0.3", "7.85-9"}, Cards(lines, "MAT1").Single())
        Assert.True(File.Exists(Path.Combine(dir, "frame.modfem")))
        ' ID設定 by a curve's centre (type 614) over a solid's edge (curve type 5) from foot to foot
        Dim column1 = MdFemap.femap.feCurve, column2 = MdFemap.femap.feCurve, edge = MdFemap.femap.feCurve, id As Integer
        column1.Get(Gm(InIdx(1).Gm).fidx) : column2.Get(Gm(InIdx(3).Gm).fidx)
        edge.type = 5 : edge.StdPoint(0) = column1.StdPoint(0) : edge.StdPoint(1) = column2.StdPoint(1) : edge.Put(99)
        Assert.Equal("", MdFemapIdSet.GetLineIdCenter(2000, 0, 0, id))
        Assert.Equal(99, id)
    End Sub

    ''' <summary>The edge x = 0 (curve 4) is fixed: every node on it, the corners other meshes made too.</summary>
    <Fact>
    Public Sub PlateEdgeSupportFixesEveryNodeOnTheCurve()
        Dim dir = NewFolder()
        Run(dir, "plate2.inp")
        Dim lines = Deck(dir, "plate2.inp")
        Dim onEdge = Cards(lines, "GRID").Where(Function(g) CDbl(g(3)) = 0).Select(Function(g) g(1)).OrderBy(Function(n) CInt(n)).ToList()
        Assert.Equal(onEdge, Cards(lines, "SPC1").Select(Function(c) c(3)).OrderBy(Function(n) CInt(n)).ToList())
        Assert.Contains(NodeAt(lines, 0, 0, 0), onEdge)
        Assert.Contains(NodeAt(lines, 0, 1000, 0), onEdge)
        Assert.Equal({"PSHELL", "5", "1", "12."}, Cards(lines, "PSHELL").Single().Take(4))
        Assert.Equal(NodeAt(lines, 2000, 1000, 0), Cards(lines, "FORCE").Single()(2))
    End Sub

    <Theory>
    <InlineData("curves.inp", "CBAR", "1")>
    <InlineData("editcurve.inp", "CBAR", "1", 20, 21, 22, 23, 24, 25, 26)>
    <InlineData("editsurface2.inp", "CQUAD4", "2", 40, 41)>
    <InlineData("slicesolid.inp", "CTETRA", "3", 40, 41, 50, 51, 52)>
    <InlineData("primitives.inp", "CTETRA", "3")>
    <InlineData("editsolid.inp", "CTETRA", "3", 45)>
    Public Sub EditedAndDerivedGeometryIsMeshedWithItsProperty(model As String, card As String, pid As String, ParamArray edited As Integer())
        Dim dir = NewFolder()
        Run(dir, model)
        Assert.Contains(Cards(Deck(dir, model), card), Function(e) e(2) = pid)
        ' each edit row holds the FEMAP entity its edit made (fillets, chamfers and shells of solids keep none)
        Assert.All(edited, Sub(id) Assert.NotEqual(0, Gm(InIdx(id).Gm).fidx))
    End Sub

    ''' <summary>Analysis (step 0) with the MSC/NASTRAN command: &amp;INPUT gives the exported file as one
    ''' argument though its folder's name holds a space.</summary>
    <Fact>
    Public Sub SolverGetsTheExportedFile()
        Dim dir = Path.Combine(NewFolder(), "with space"), solver = Path.Combine(NewFolder(), "solver")
        Directory.CreateDirectory(dir)
        File.WriteAllText(solver, "#!/bin/sh" & vbLf & "printf '%s\n' ""$@"" > ""$0.args""" & vbLf)
        Process.Start("chmod", "+x " & solver).WaitForExit()
        Dim f = ModelIn(dir, "frame.inp")
        File.WriteAllText(f, File.ReadAllText(f).Replace("AN , 0 , 1", "AN , 0 , 0").Replace("CN , 1", "CN , 0").Replace("END", "OPEX , " & solver & " , &INPUT bat=no" & vbCrLf & "END"))
        Assert.Empty(Ui.Click(SheetTests.Opened(f).MnuFemapExecEexec))   ' step 0 offers the results menu instead of a message
        Assert.Equal({dir & "\frame.dat", "BAT=NO"}, File.ReadAllLines(solver & ".args"))
    End Sub

    <Fact>
    Public Sub EmptyGeometryIsRefused()
        Dim frm = SheetTests.NewForm()
        Dim messages = Ui.Click(frm.MnuFemapExecEexec)
        Assert.Contains("ジオメトリデータが入力されていません。", messages)
    End Sub

    <Fact>
    Public Sub OpenAndRunBuildsTheFile()
        Dim dir = NewFolder()
        Dim frm = SheetTests.NewForm()
        Assert.Empty(Ui.Click(frm.MnuFileOpenExec))   ' the file dialog cancelled: nothing is checked or run
        Assert.Equal({"Femapの処理を終了しました。"}, Ui.Click(frm.MnuFileOpenExec, Ui.FileName(ModelIn(dir, "frame.inp"))))
        Assert.Equal("PORTAL FRAME", Main.Title.Trim())
        Assert.True(File.Exists(Path.Combine(dir, "frame.dat")))
        ' a JIS section the workbook lacks is looked up by the reader and refused at its line
        Dim jis = ModelIn(dir, "frame.inp")
        File.WriteAllText(jis, File.ReadAllText(jis).Replace("BAR , 50.0 , 100.0", "JL99x99x9"))
        Assert.Equal({"10行目の梁プロパティデータをチェックして下さい。" & vbLf & "断面タイプJL99x99x9はJIS梁部材データベースにありません。"}, Ui.Click(frm.MnuFileOpenExec, Ui.FileName(jis)))
        ' a user section, with the JIS workbook named in the file (FJ) and no user workbook (FU): the default one
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "部材合成_JIS.xlsx"), Path.Combine(dir, "jis.xlsx"))
        File.WriteAllText(jis, File.ReadAllText(jis).Replace("JL99x99x9", "UL100x100x8").Replace("FE ,", "FJ , jis.xlsx" & vbLf & "FE ,"))
        Assert.Equal({"Femapの処理を終了しました。"}, Ui.Click(frm.MnuFileOpenExec, Ui.FileName(jis)))
        ' a user section that only the user workbook named in the file (FU) holds
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "部材合成_USER.xlsx"), Path.Combine(dir, "user.xlsx"))
        Using zip As New Compression.ZipArchive(File.Open(Path.Combine(dir, "user.xlsx"), FileMode.Open), Compression.ZipArchiveMode.Update)
            Using strings = zip.GetEntry("xl/sharedStrings.xml").Open()
                Dim xml = New StreamReader(strings).ReadToEnd()
                strings.SetLength(0)
                Dim w As New StreamWriter(strings) : w.Write(xml.Replace("150X150X12", "160X160X12")) : w.Flush()
            End Using
        End Using
        File.WriteAllText(jis, File.ReadAllText(jis).Replace("UL100x100x8", "UL160x160x12").Replace("FE ,", "FU , user.xlsx" & vbLf & "FE ,"))
        Assert.Equal({"Femapの処理を終了しました。"}, Ui.Click(frm.MnuFileOpenExec, Ui.FileName(jis)))
    End Sub

    <Fact>
    Public Sub ResultsMenuAttachesToRunningModel()
        Dim frm = Run(NewFolder(), "frame.inp")
        Dim running = MdFemap.femap
        MdFemap.femap = Nothing
        Assert.Empty(Ui.Click(frm.MnuFemapExeOutput))
        Assert.Same(running, MdFemap.femap)
    End Sub

    ''' <summary>ファイル > PBARに寸法コメントの追加: section comments after each property line.</summary>
    <Fact>
    Public Sub PbarMenuAddsSectionComments()
        Dim deck = Path.Combine(NewFolder(), "bars.dat")
        File.WriteAllLines(deck, {"$ Femap with NX Nastran Property 1 : L100X100X10", "PBAR           1       1    1900.", "$ Femap with NX Nastran Property 2 : H200X100X5.5X8", "PBAR           2       1    2667."})
        Assert.Equal({deck & "ファイルのPBARに寸法のコメントを追加しました。"}, Ui.Click(SheetTests.NewForm().MnuFilePBar, Ui.FileName(deck)))
        Dim lines = File.ReadAllLines(deck)
        Assert.Equal(2, lines.Count(Function(l) l.StartsWith("PBAR")))
        Assert.Contains("$ Femap with NX Nastran PropShape 1 : 11,0.,100,100,0.,0.,10,10", lines)
        Assert.Equal(2, lines.Count(Function(l) l.StartsWith("$ Femap with NX Nastran PropShape")))
    End Sub

    ''' <summary>A 座標系設定 row of type BC puts the BCY plane (θ = 30°) in cylindrical system 3, where
    ''' only point 3 lies.</summary>
    <Fact>
    Public Sub LocalSystemRowPlacesTheSupportPlane()
        Dim dir = NewFolder()
        Run(dir, "csys_lnbc.inp")
        Dim lines = Deck(dir, "csys_lnbc.inp")
        Assert.Equal({"SPC1", "1", "3", NodeAt(lines, 866.0254, 500, 0)}, Cards(lines, "SPC1").Single(Function(c) c(2) = "3"))
        ' MPC 2 (no scalar point) counts its six equations on from MPC 1's, whose scalar point is 6
        Assert.Equal(7, Cards(lines, "MPC").Count)
    End Sub
End Class
