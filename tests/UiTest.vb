''' <summary>
''' Base of the tests: each starts the main window as the program does, answers the windows that
''' the program opens by their titles, as a user would, and closes every window it leaves open.
''' </summary>
Public MustInherit Class UiTest
    Implements IDisposable

    Protected ReadOnly Main As New Form1
    ''' <summary>Every window that opened during the test, in order.</summary>
    Protected ReadOnly Opened As New List(Of Form)
    Private ReadOnly Answers As New Dictionary(Of String, Action(Of Form))
    Private WithEvents Watch As New Timer With {.Interval = 50}
    Private Failure As Exception

    Protected Sub New()
        Main.Show()
        Watch.Start()
    End Sub

    ''' <summary>
    ''' Answers each window with this title when it opens, from inside the loop that shows it.
    ''' </summary>
    Protected Sub OnShown(ByVal title As String, ByVal answer As Action(Of Form))
        Answers(title) = answer
    End Sub

    Private Sub Watch_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Watch.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
            If Opened.Contains(f) OrElse Not (f.Visible And f.IsHandleCreated) Then Continue For
            Opened.Add(f)
            If Not Answers.ContainsKey(f.Text) Then
                ' A dialog that the test does not expect would wait for ever: it fails the test.
                If f.Modal Then Failure = New Exception("Unexpected window: " & f.Text) : f.BeginInvoke(New MethodInvoker(AddressOf f.Close))
                Continue For
            End If
            Dim answer As Action(Of Form) = Answers(f.Text)
            ' Queued, not run here, so that a window the answer opens is answered in its turn.
            f.BeginInvoke(New MethodInvoker(Sub()
                                                Try
                                                    answer(f)
                                                Catch ex As Exception
                                                    Failure = ex : f.Close()
                                                End Try
                                            End Sub))
        Next
    End Sub

    Protected Function Titles() As List(Of String)
        Return Opened.Select(Function(f) f.Text).ToList
    End Function

    ''' <summary>The lines of the text window opened last.</summary>
    Protected Shared Function LastText() As String()
        Dim text As String = Application.OpenForms.OfType(Of ViewText).Last.txtView.Text
        Return text.Replace(vbCrLf, vbLf).Split(vbLf(0))
    End Function

    ''' <summary>Types the path into an Open or Save dialog and presses Open or Save; Nothing cancels.</summary>
    Protected Shared Sub Choose(ByVal dialog As Form, ByVal path As String)
        ' Mono lists the folder on a thread of its own that fails if the dialog has closed by then:
        ' the dialog gets the moment that a user would take.
        Dim ready As Date = Now.AddSeconds(0.5)
        PumpUntil(Function() Now > ready)
        If path Is Nothing Then CType(dialog.CancelButton, Button).PerformClick() : Return
        dialog.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
        CType(dialog.AcceptButton, Button).PerformClick()
    End Sub

    Protected Shared Sub PumpUntil(ByVal done As Func(Of Boolean))
        Dim limit As Date = Now.AddSeconds(10)
        Do Until done() OrElse Now > limit
            Application.DoEvents() : Threading.Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>Pastes the mRNA, presses ORF, pastes the genomic DNA and, if asked, presses View.</summary>
    Protected Sub Enter(ByVal mRNA As String, ByVal genomic As String, Optional ByVal view As Boolean = False)
        Main.txtcDNA.Text = mRNA
        Main.btnAnnotateOrf.PerformClick()
        Main.txtGene.Text = genomic
        If view Then Main.btnView.PerformClick()
    End Sub

    ''' <summary>Presses Find, runs look on the Exon Viewer it opens and presses its Quit.</summary>
    Protected Function Find(Optional ByVal look As Action(Of ExonViewer) = Nothing) As ExonViewer
        Dim shown As ExonViewer = Nothing
        OnShown("Exon Viewer", Sub(f)
                                   shown = f
                                   If look IsNot Nothing Then look(shown)
                                   shown.btnDone.PerformClick()
                                   If shown.DialogResult = DialogResult.None Then Failure = New Exception("Quit left the viewer open.") : shown.Close()
                               End Sub)
        Main.btnFind.PerformClick()
        Return shown
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Watch.Stop()
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
            f.Close()
        Next
        Main.Dispose()
        If Failure IsNot Nothing Then Throw New Exception("An answer to a window failed.", Failure)
    End Sub
End Class

''' <summary>
''' A made-up gene of three exons, 80 bases after the start of the genomic DNA, whose introns start
''' gtaagt and end ttttcag. Its mRNA holds one ORF of 303 bases at 21.
''' </summary>
Public Class Gene
    Public ReadOnly mRNA, Genomic As String
    Public ReadOnly Exons(2) As String
    ''' <summary>1-based genomic start of each exon.</summary>
    Public ReadOnly Starts(2) As Integer
    Private ReadOnly Rnd As New Random(7)

    Public Sub New(Optional ByVal intron1 As Integer = 300)
        Dim orf As New StringBuilder("atg")
        Do While orf.Length < 303
            Dim codon As String = Bases(3)
            If codon <> "taa" And codon <> "tag" And codon <> "tga" Then orf.Append(codon)
        Loop
        mRNA = Bases(20) & orf.ToString & "taa" & Bases(40)
        ' Exons 2 and 3 start with c, so that no exon runs on into the gt of the intron before it.
        Exons(0) = mRNA.Substring(0, 150)
        Exons(1) = "c" & mRNA.Substring(151, 119)
        Exons(2) = "c" & mRNA.Substring(271)
        mRNA = String.Concat(Exons)
        Genomic = Bases(80) & Exons(0) & Intron(intron1) & Exons(1) & Intron(400) & Exons(2) & Bases(60)
        Starts(0) = 81 : Starts(1) = 81 + 150 + intron1 : Starts(2) = Starts(1) + 120 + 400
    End Sub

    Public Function Bases(ByVal count As Integer) As String
        Dim sb As New StringBuilder
        For i As Integer = 1 To count
            sb.Append("acgt"(Rnd.Next(4)))
        Next
        Return sb.ToString
    End Function

    Private Function Intron(ByVal length As Integer) As String
        Return "gtaagt" & Bases(length - 13) & "ttttcag"
    End Function
End Class
