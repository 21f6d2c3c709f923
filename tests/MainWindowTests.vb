''' <summary>
''' Drives the main window through its buttons and menus: the ORF scan and its list, the ORF text
''' view and its translation, import from a file, reverse complement, Clear, and when Find becomes
''' available. Each test sets the text boxes directly, clicks with PerformClick, then reads the ORF
''' list, the boxes or the lines of the last ViewText window, while dialogs are answered by title
''' through the base class. The helpers build exact inputs: Orf(n) puts n bases before a stop codon,
''' and Item builds the list line the scan should show for such an ORF.
''' </summary>
Public Class MainWindowTests
    Inherits UiTest

    Private Shared Function Codons(ByVal count As Integer) As String
        Return String.Concat(Enumerable.Repeat("gcc", count))
    End Function

    ''' <summary>An ATG, gcc codons up to the given length, and the stop codon.</summary>
    Private Shared Function Orf(ByVal length As Integer, Optional ByVal stopCodon As String = "taa") As String
        ' Orf(90) is atg, 29 gcc and taa, 93 characters; the length counts the bases before the
        ' stop, so it should be a multiple of 3.
        Return "atg" & Codons(length \ 3 - 1) & stopCodon
    End Function

    Private Function Items() As List(Of String)
        Return Main.lsbOrfs.Items.Cast(Of String).ToList
    End Function

    Private Shared Function Item(ByVal length As Integer, ByVal start As Integer, ByVal frame As String) As String
        ' The end is start + length, the first base of the stop codon: an ORF of 90 at 3 reads (3
        ' to 93).
        Return length & "bps" & vbTab & "(" & start & vbTab & "to" & vbTab & start + length & ")" & vbTab & frame & " frame"
    End Function

    ''' <summary>The translation in the text window opened last: the line under each block's bases.</summary>
    Private Shared Function Protein() As String
        Dim lines() As String = LastText()
        ' Ruler lines are those whose trimmed text starts with a digit; each translation is two
        ' lines below its ruler, so k stops at Length − 3.
        Return String.Concat(Enumerable.Range(0, lines.Length - 2).
            Where(Function(k) lines(k).Trim.Length > 0 AndAlso Char.IsDigit(lines(k).Trim()(0))).
            Select(Function(k) lines(k + 2).Replace(" ", "")))
    End Function

    <Fact>
    Public Sub StartOpensTheMainWindowWithItsMenus()
        Assert.True(Main.Visible)
        Assert.StartsWith("Exon finder", Main.Text)
        Assert.Equal({"Import", "Invert", "Help"}, Main.Menu.MenuItems.Cast(Of MenuItem).Select(Function(m) m.Text))
    End Sub

    <Fact>
    Public Sub OrfCleansTheTextAndListsTheOrf()
        ' Digits, spaces, a line break and upper case are mixed in; only the letters stay, in
        ' lower case.
        Main.txtcDNA.Text = "1 CC" & Orf(90).ToUpper & vbCrLf & "  2 ccc"
        Main.btnAnnotateOrf.PerformClick()
        Assert.Equal("cc" & Orf(90) & "ccc", Main.txtcDNA.Text)
        ' After cc the ORF starts at 1-based 3, string index 2, hence the 3rd frame.
        Assert.Equal({Item(90, 3, "3rd")}, Items())
        Assert.Equal(0, Main.lsbOrfs.SelectedIndex)
        Assert.True(Main.btnView.Enabled)
    End Sub

    <Fact>
    Public Sub OrfFindsTheThreeFramesFrom90BasesLongestFirst()
        ' 90 bases at index 0 (1st frame), 87 at 97 (2nd), 120 at 191 (3rd), then an ATG at 316
        ' that no stop follows.
        Main.txtcDNA.Text = Orf(90) & "cccc" & Orf(87) & "cccc" & Orf(120) & "cc" & "atg" & Codons(40)
        Main.btnAnnotateOrf.PerformClick()
        ' The 87-base ORF and the unfinished one at 316 are left out, and the rest are listed
        ' longest first.
        Assert.Equal({Item(120, 192, "3rd"), Item(90, 1, "1st")}, Items())
        Main.txtcDNA.Text = "cc" & Orf(87) & "c"
        Main.btnAnnotateOrf.PerformClick()
        ' 87 bases after cc is one codon short of 90, so only the hint shows and View is disabled.
        Assert.Equal({"No orf found, try inverting the sequence"}, Items())
        Assert.False(Main.btnView.Enabled)
        Main.txtcDNA.Text = ""
        Main.btnAnnotateOrf.PerformClick()
        Assert.Equal({"No orf found, try inverting the sequence"}, Items())
    End Sub

    <Fact>
    Public Sub ViewShowsTheOrfInCapitalsOverItsTranslation()
        ' 191 bases: the last block holds 11, and its ruler still ends at its 60th position.
        Main.txtcDNA.Text = "cc" & Orf(90) & New String("c"c, 96)
        Main.btnAnnotateOrf.PerformClick()
        Main.btnView.PerformClick()
        Dim lines() As String = LastText()
        ' The 1 sits at column 10 and the right-aligned 60 ends at column 69, so a block spans 60
        ' columns.
        Assert.Equal(Space(10) & "1" & Space(9) & "60".PadLeft(50), lines(0))
        ' The flanking cc stay lower case while the ORF is capitalised.
        Assert.StartsWith(Space(10) & "ccATGGCC", lines(1))
        ' Each amino acid sits under its codon's first base: the A of ATG is at column 12 and the
        ' letters step by 3.
        Assert.StartsWith(Space(12) & "M  A  A  ", lines(2))
        ' Three-digit starts get 7 spaces instead of 9, so the end number keeps its column; the
        ' last block reads 181 to 240 though the sequence ends at 191.
        Assert.Contains(Space(10) & "121" & Space(7) & "180".PadLeft(50), lines)
        Assert.Contains(Space(10) & "181" & Space(7) & "240".PadLeft(50), lines)
        ' An edit after the scan: View still shows the scanned sequence.
        Main.txtcDNA.Text = "acgt"
        Main.btnView.PerformClick()
        Assert.StartsWith(Space(10) & "ccATGGCC", LastText()(1))
    End Sub

    <Fact>
    Public Sub ViewTranslatesCodonsAmbiguousThirdBasesAndTheThreeStops()
        ' Codons: aar K, aay N, agy S, agr R, car Q, cay H, gay D, gar E, tay Y, tgy C, tty F, ttr
        ' L, acn T, aan X (K or N), tgg W, ata I, tar *.
        Dim body As String = "aaraayagyagrcarcaygaygartaytgyttyttracnaantggatatar"
        For Each stopCodon As String In {"taa", "tag", "tga"}
            Main.txtcDNA.Text = "atg" & body & Codons(17) & stopCodon
            Main.btnAnnotateOrf.PerformClick()
            Main.btnView.PerformClick()
            ' The tar shows as * yet the translation runs on through 17 gcc to the real stop,
            ' which each stop codon ends with a second *.
            Assert.Equal("MKNSRQHDEYCFLTXWI*" & New String("A"c, 17) & "*", Protein())
        Next
    End Sub

    ''' <summary>Chooses a new text file with this text in the dialog that the menu item opens; Nothing cancels.</summary>
    Private Sub Import(ByVal item As MenuItem, ByVal title As String, ByVal text As String)
        Dim path As String = Nothing
        If text IsNot Nothing Then
            ' GetTempFileName creates a .tmp file; the .txt path beside it is a new name, written
            ' here.
            path = IO.Path.ChangeExtension(IO.Path.GetTempFileName, ".txt")
            File.WriteAllText(path, text)
        End If
        OnShown(title, Sub(d) Choose(d, path))
        item.PerformClick()
    End Sub

    <Fact>
    Public Sub ImportFillsTheMrnaBoxWithTheLettersOfTheFileAndCancelKeepsIt()
        ' Line numbers, spaces and both LF and CRLF endings are dropped: 15 letters on the first
        ' line plus ttaa give 19.
        Import(Main.mimRNASequence, "Select mRNA sequence", "    1 acgtacgtac gtacg" & vbLf & "   16 ttaa" & vbCrLf)
        Assert.Equal("acgtacgtacgtacgttaa", Main.txtcDNA.Text)
        Import(Main.mimRNASequence, "Select mRNA sequence", Nothing)
        Assert.Equal("acgtacgtacgtacgttaa", Main.txtcDNA.Text)
        ' The dialog opened both times, so the kept text comes from a real Cancel.
        Assert.Equal(2, Titles().Where(Function(t) t = "Select mRNA sequence").Count)
    End Sub

    <Fact>
    Public Sub ImportFillsTheGenomicBox()
        Import(Main.miGenomicSequence, "Select genomic sequence", "1 GGATCC" & vbLf & "7 aat" & vbLf)
        ' The genomic box keeps the upper-case GGATCC as read.
        Assert.Equal("GGATCCaat", Main.txtGene.Text)
    End Sub

    <Fact>
    Public Sub InvertGivesTheMrnaReverseComplementWithIupacCodes()
        ' Enter fills the ORF list first, so the test can show that inverting clears it.
        Enter("cc" & Orf(90) & "c", "")
        Main.txtcDNA.Text = "ACGT bdhk" & vbCrLf & "mrsvwy 1 nxuz"
        Main.mimRNA.PerformClick()
        ' The letters read backwards are complemented: b and v, d and h, k and m, r and y swap, x
        ' becomes n, s, w, n, u and z stay, and every letter comes out lower case.
        Assert.Equal("zunnrwbsykmdhvacgt", Main.txtcDNA.Text)
        Assert.Equal(0, Main.lsbOrfs.Items.Count)
        Assert.False(Main.btnView.Enabled)
    End Sub

    <Fact>
    Public Sub InvertGivesTheGenomicReverseComplement()
        Main.miGenomicDNA.PerformClick()
        Assert.Equal("", Main.txtGene.Text)
        Main.txtGene.Text = "AAC gtr"
        Main.miGenomicDNA.PerformClick()
        ' AACgtr read backwards is rtgCAA, complemented to yacgtt.
        Assert.Equal("yacgtt", Main.txtGene.Text)
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheWindow()
        Enter("cc" & Orf(90) & "c", "acgt")
        Main.btnClear.PerformClick()
        Assert.Equal("", Main.txtcDNA.Text & Main.txtGene.Text)
        Assert.Equal(0, Main.lsbOrfs.Items.Count)
        Assert.False(Main.btnFind.Enabled Or Main.btnView.Enabled)
        Main.txtGene.Text = "acgt"
        ' Find stays disabled with genomic text alone, since Clear emptied the ORF list.
        Assert.False(Main.btnFind.Enabled)
    End Sub

    <Fact>
    Public Sub FindOpensTheExonViewerOnceBothBoxesAndTheOrfsAreThere()
        Dim g As New Gene
        ' Find needs both a scan that found an ORF and genomic text; each step below adds one
        ' condition.
        Main.txtGene.Text = g.Genomic
        Assert.False(Main.btnFind.Enabled)
        Enter("acgt", "")
        Main.txtGene.Text = g.Genomic
        Assert.False(Main.btnFind.Enabled, "no orf found")
        Enter(g.mRNA, "")
        Assert.False(Main.btnFind.Enabled)
        Main.txtGene.Text = g.Genomic
        Assert.True(Main.btnFind.Enabled)
        ' Answered only in case it opens, so it cannot block; the next asserts require that it did
        ' not open.
        OnShown("No alignment", Sub(f) f.Close())
        Dim viewer As ExonViewer = Find()
        Assert.NotNull(viewer)
        Assert.DoesNotContain("No alignment", Titles())
        Assert.NotNull(viewer.PictureBox1.Image)
    End Sub

    <Fact>
    Public Sub AboutAndInstructionsShowTheirTexts()
        OnShown("About", Sub(f) f.Close())
        Main.miAbout.PerformClick()
        Assert.Contains("About", Titles())
        Main.miInstructions.PerformClick()
        ' Instructions opens in a ViewText window, read through LastText.
        Assert.Contains("Import > mRNA sequence", String.Join(" ", LastText()))
    End Sub
End Class
