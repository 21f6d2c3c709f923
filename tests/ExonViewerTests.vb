''' <summary>
''' Checks the Exon Viewer that Find opens on a made-up Gene: its picture, the alignment text behind
''' its Text button, the case where nothing aligns, saving the picture from a right-click, Quit and
''' resizing. Each test fills the main window through Enter. It then reads the viewer inside the
''' answer that Find registers, before Find presses Quit, and keeps the bitmap or line array it read
''' there. Pixels are read back from two rows: row Height − 22 is the genomic line, where exons are
''' PowderBlue, and row 15 is the mRNA, where the ORF is PaleGreen.
''' </summary>
Public Class ExonViewerTests
    Inherits UiTest

    Private Shared Function Picture(ByVal viewer As ExonViewer) As Bitmap
        Return CType(viewer.PictureBox1.Image, Bitmap)
    End Function

    ''' <summary>How many exons meet the genomic line: the runs of blue just above it.</summary>
    Private Shared Function ExonsOnTheGenomicLine(ByVal bmp As Bitmap) As Integer
        Dim runs As Integer, inside As Boolean
        For x As Integer = 0 To bmp.Width - 1
            ' A run starts where a blue pixel follows a non-blue one, so two exons drawn touching
            ' would count as one.
            Dim blue As Boolean = bmp.GetPixel(x, bmp.Height - 22).ToArgb = Color.PowderBlue.ToArgb
            If blue And Not inside Then runs += 1
            inside = blue
        Next
        Return runs
    End Function

    ''' <summary>The colour of the picture at a base of a line that is drawn from x = 20 to the width less 20.</summary>
    Private Shared Function ColourAt(ByVal bmp As Bitmap, ByVal position As Integer, ByVal length As Integer, ByVal y As Integer) As Integer
        ' Maps a base onto a line with 20-pixel margins: on a 640-wide bitmap and a 1000-base
        ' sequence, base 500 falls at x = 20 + 500 × 600 / 1000 = 320.
        Return bmp.GetPixel(CInt(20 + position * (bmp.Width - 40) / length), y).ToArgb
    End Function

    ''' <summary>
    ''' Whether the alignment text shows the bases under the genomic DNA at a 1-based position:
    ''' the block's ruler, then its genomic line, then the aligned mRNA.
    ''' </summary>
    Private Shared Function AlignedAt(ByVal lines() As String, ByVal position As Integer, ByVal bases As String) As Boolean
        ' Blocks hold 60 bases under a ruler that begins with 12 spaces and the block's first
        ' position: for position 81, block = 61 and column = 12 + 20 = 32.
        Dim block As Integer = ((position - 1) \ 60) * 60 + 1, column As Integer = 12 + (position - 1) Mod 60
        Dim k As Integer = Array.FindIndex(lines, Function(l) l.StartsWith(Space(12) & block & " "))
        ' The mRNA line must show a blank just before the bases, so the aligned mRNA begins at
        ' that position and not earlier.
        Return k >= 0 AndAlso lines(k + 1).Substring(column, bases.Length) = bases AndAlso
            lines(k + 2).Substring(column - 1, bases.Length + 1) = " " & bases
    End Function

    Private Function AlignmentText(ByVal viewer As ExonViewer) As String()
        ' Text opens a ViewText window, which LastText reads as the last one opened.
        viewer.btnText.PerformClick()
        Return LastText()
    End Function

    <Fact>
    Public Sub OpeningDrawsEachExonAndTheOrf()
        Dim g As New Gene
        ' View is pressed before Find, which the ORF box on row 15 needs.
        Enter(g.mRNA, g.Genomic, view:=True)
        Dim bmp As Bitmap = Picture(Find())
        Assert.Equal(3, ExonsOnTheGenomicLine(bmp))
        For k As Integer = 0 To 2
            Assert.Equal(Color.PowderBlue.ToArgb, ColourAt(bmp, g.Starts(k) + 50, g.Genomic.Length, bmp.Height - 22))
        Next
        ' 150 bases before exon 2 is the middle of the 300-base first intron, which stays white.
        Assert.Equal(Color.White.ToArgb, ColourAt(bmp, g.Starts(1) - 150, g.Genomic.Length, bmp.Height - 22))
        ' The Gene's ORF covers mRNA bases 21 to 323, so base 170 is inside it and base 5 before
        ' it.
        Assert.Equal(Color.PaleGreen.ToArgb, ColourAt(bmp, 170, g.mRNA.Length, 15))
        Assert.Equal(Color.White.ToArgb, ColourAt(bmp, 5, g.mRNA.Length, 15))
        ' The first exon 11 bases into the genomic DNA.
        Main.txtGene.Text = g.Genomic.Substring(70)
        ' Find is pressed again after only the genomic box changed, without a new ORF scan.
        Assert.Equal(3, ExonsOnTheGenomicLine(Picture(Find())))
        ' A new scan, and no View for it: no ORF box.
        Enter("ccc" & g.mRNA, g.Genomic)
        ' The ORF would still cover base 170, 3 bases later, so the white here comes only from
        ' View not being pressed after this scan.
        Assert.Equal(Color.White.ToArgb, ColourAt(Picture(Find()), 170, g.mRNA.Length, 15))
    End Sub

    <Fact>
    Public Sub OpeningOnSequencesThatDoNotAlignSaysSoOnceAndCloses()
        Dim g As New Gene
        ' Bases continues the Gene's seeded Random, so these 1000 bases are the same on every run.
        Enter(g.mRNA, g.Bases(1000))
        Dim viewer As ExonViewer = Nothing
        ' Find is not used, since its answer presses Quit; here the viewer must end by itself once
        ' the No alignment window is closed.
        OnShown("Exon Viewer", Sub(f) viewer = f)
        OnShown("No alignment", Sub(f) f.Close())
        Main.btnFind.PerformClick()
        Assert.Equal(1, Titles().Where(Function(t) t = "No alignment").Count)
        Assert.Equal(DialogResult.Abort, viewer.DialogResult)
        Assert.False(viewer.Visible)
    End Sub

    <Fact>
    Public Sub ViewShowsEachExonUnderItsGenomicBlockWithItsTranslation()
        Dim g As New Gene
        Enter(g.mRNA, g.Genomic, view:=True)
        Dim lines() As String = Nothing
        Find(Sub(v) lines = AlignmentText(v))
        For k As Integer = 0 To 2
            Assert.True(AlignedAt(lines, g.Starts(k), g.Exons(k).Substring(0, 7)), "exon " & (k + 1))
        Next
        ' Range starts at 1 so that lines(k − 1) exists: the M of a translation line sits under
        ' the a of atg on the line above.
        Assert.Contains(Enumerable.Range(1, lines.Length - 1), Function(k) lines(k).Contains("M  ") AndAlso
            lines(k - 1).Substring(lines(k).IndexOf("M  "), 3) = "atg")
        ' With introns of 300 and 400 bases no Gap line appears, unlike the 1500-base intron
        ' below.
        Assert.DoesNotContain(lines, Function(l) l.Contains("Gap"))
    End Sub

    <Fact>
    Public Sub ViewCollapsesALongIntron()
        Dim g As New Gene(intron1:=1500)
        Enter(g.mRNA, g.Genomic)
        Dim lines() As String = Nothing
        Find(Sub(v) lines = AlignmentText(v))
        Assert.Contains(lines, Function(l) l.Trim = "***** Gap *****")
        ' Exon 2 is still found at its true genomic position, 81 + 150 + 1500 = 1731, so the
        ' collapsed intron does not change the numbering.
        Assert.True(AlignedAt(lines, g.Starts(1), g.Exons(1).Substring(0, 7)))
    End Sub

    <Fact>
    Public Sub ExonsWithinThirtyGenomicBasesAreMergedAndAPolyATailIsStripped()
        Dim g As New Gene
        ' One base of exon 2 differs in the genomic DNA, and the mRNA has a poly-A tail.
        Dim snp As Integer = g.Starts(1) + 60
        ' The base at 1-based position snp, string index snp − 1, is swapped for another, so exon
        ' 2 aligns with one mismatch; 3 blue runs show its two pieces are joined.
        Dim genomic As String = g.Genomic.Substring(0, snp - 1) & If(g.Genomic(snp - 1) = "a"c, "c", "a") & g.Genomic.Substring(snp)
        Enter(g.mRNA & New String("a"c, 30), genomic)
        Dim bmp As Bitmap = Nothing, lines() As String = Nothing
        Find(Sub(v)
                 bmp = Picture(v)
                 lines = AlignmentText(v)
             End Sub)
        Assert.Equal(3, ExonsOnTheGenomicLine(bmp))
        ' No run of 20 a's means the 30-base tail was left out of the alignment.
        Assert.DoesNotContain(lines, Function(l) l.Contains("aaaaaaaaaaaaaaaaaaaa"))
        Assert.True(AlignedAt(lines, g.Starts(2), g.Exons(2).Substring(0, 7)))
    End Sub

    <Fact>
    Public Sub RightClickSavesThePictureAndCancelSavesNothing()
        Dim g As New Gene
        Enter(g.mRNA, g.Genomic)
        ' A fresh GUID name, so the file cannot exist before the save.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString & ".bmp")
        Dim size As Size
        Find(Sub(v)
                 size = v.PictureBox1.Image.Size
                 ' Cancel comes first, while the file does not exist, so the first check shows
                 ' that Cancel writes nothing.
                 For Each answer As String In {Nothing, path}
                     OnShown("Enter name of file", Sub(d) Choose(d, answer))
                     Dim seen As Integer = Titles().Count
                     Dim p As Point = v.PictureBox1.PointToScreen(New Point(30, 30))
                     ' The right-click is made by the external xdotool program at the picture's
                     ' screen point (30, 30) and must finish before pumping starts.
                     Process.Start("xdotool", "mousemove " & p.X & " " & p.Y & " click 3").WaitForExit()
                     ' Waits until a new window has been seen and the last one opened is hidden
                     ' again, that is, the file dialog has been answered.
                     PumpUntil(Function() Titles().Count > seen AndAlso Not Opened.Last.Visible)
                     Assert.Equal(answer IsNot Nothing, File.Exists(path))
                 Next
             End Sub)
        ' Read after Find has quit the viewer; the file must have the picture's pixel size.
        Using saved As New Bitmap(path)
            Assert.Equal(size, saved.Size)
        End Using
    End Sub

    <Fact>
    Public Sub QuitClosesTheViewerAndResizingRedraws()
        Dim g As New Gene
        Enter(g.mRNA, g.Genomic)
        Dim before As Image = Nothing, after As Image = Nothing, width As Integer
        Dim viewer As ExonViewer = Find(Sub(v)
                                            before = v.PictureBox1.Image
                                            width = before.Width
                                            v.Width += 100
                                            after = v.PictureBox1.Image
                                        End Sub)
        ' Widening the form must put in a new Image, 100 pixels wider.
        Assert.NotSame(before, after)
        Assert.Equal(width + 100, after.Width)
        ' Quit, pressed by Find, closes with Cancel, unlike the Abort of a failed alignment.
        Assert.Equal(DialogResult.Cancel, viewer.DialogResult)
        Assert.False(viewer.Visible)
    End Sub
End Class
