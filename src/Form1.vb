' Finds open reading frames in a pasted or imported mRNA sequence, translates the chosen one, and
' passes it with a genomic sequence to an exon viewer. The ORF button cleans the mRNA into screen
' and records ATG and stop codon positions per reading frame. It then pairs each stop with the
' first ATG after the previous in-frame stop and lists pairs of 90 or more bases, longest first.
' View parses the selected list entry back into positions, so it depends on the exact text format
' built by the scan, and fills thisAA and orfLimits. Find hands screen, thisGene, thisAA and
' orfLimits on, and the ignore flag lets code set the gene box without its TextChanged handler
' rewriting thisGene.
Imports System.Text.RegularExpressions
Imports System.Text
Partial Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "Dimensions"
    '----------------------------------------------------------------------------------
    ' Coordinates of the selected ORF in the input sequence.
    ' And the theoretical translation of the selected ORF
    '----------------------------------------------------------------------------------
    Dim orfLimits As Point
    ''' <summary>
    ''' Lowercase, letters-only mRNA from the last ORF scan or strand inversion; View and Find read
    ''' this rather than the text box.
    ''' </summary>
    Dim screen As String
    ''' <summary>
    ''' thisGene holds the letters-only genomic text, kept in step with txtGene by its TextChanged
    ''' handler unless ignore is set; Find does nothing while it is empty.
    ''' </summary>
    Dim thisGene As String = "", thisAA As String
#End Region

    '----------------------------------------------------------------------------------
    'Sub btnAnnotateOrf_Click
    'Code to 
    '(i) compile a list of all possible open reading frames
    '(ii) calculate the theoretical protein sequence of the ORFs
    '(iii) put these options into a combobox
    '----------------------------------------------------------------------------------
    Private Sub btnAnnotateOrf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnnotateOrf.Click
        ' The cleaned text is written back so the listed positions match the text box.
        ' btnView_Click reads screen, so they still fit after the box is edited.
        screen = CleanUp(txtcDNA.Text).ToLower
        txtcDNA.Text = screen
        ' An empty box ends the scan before the list or the buttons are touched.
        If screen.Length = 0 Then Return
        ' The ORF that View chose and translated belongs to the last scan.
        thisAA = "" : orfLimits = New Point
        ' Positions are gathered per frame as colon-prefixed strings, for example ":0:12:57", and
        ' parsed into integer arrays further down.
        Dim AtgPosition() As String = {"", "", ""}, StopPosition() As String = {"", "", ""}
        Dim Frame() As String = {"1st", "2nd", "3rd"}, stop_codon() As String = {"taa", "tag", "tga"}
        Dim CodonPattern As Regex, mc As MatchCollection, m As Match
        Dim gc As GroupCollection
        Dim i, j, col, row As Integer
        ' screen is already lowercase, so IgnoreCase only matters if the pattern's case differs.
        CodonPattern = New Regex("ATG", RegexOptions.IgnoreCase)
        mc = CodonPattern.Matches(screen)
        '----------------------------------------------------------------------------------
        ' Scan the sequence for all instances of methionine (ATG codon) and store the 
        ' positions per reading frame.
        '----------------------------------------------------------------------------------
        If (mc.Count > 0) Then
            For Each m In mc
                gc = m.Groups
                ' The pattern has no capture groups, so each match has just group 0, the whole
                ' codon, and each position is recorded once.
                For i = 0 To gc.Count - 1
                    j = gc.Item(i).Index
                    ' IEEERemainder rounds j/3 to the nearest integer, so 0-based positions give
                    ' 0, 1 or -1 rather than 0, 1 or 2: j=6 gives 0, j=7 gives 1, j=5 gives
                    ' 5-6=-1. Each value becomes one of the three reading frames.
                    Select Case Math.IEEERemainder(j, 3)
                        Case 0
                            AtgPosition(0) &= ":" & j.ToString
                        Case 1
                            AtgPosition(1) &= ":" & j.ToString
                        Case -1
                            AtgPosition(2) &= ":" & j.ToString
                    End Select
                Next
            Next
        End If
        '----------------------------------------------------------------------------------
        ' Scan the sequence for stop codons and store the positions per reading frame
        '----------------------------------------------------------------------------------
        For row = 0 To 2
            ' Regex matches never overlap, but none of the three stop codons can overlap a copy of
            ' itself, so no occurrence is lost.
            CodonPattern = New Regex(stop_codon(row), RegexOptions.IgnoreCase)
            mc = CodonPattern.Matches(screen)
            If (mc.Count > 0) Then
                For Each m In mc
                    gc = m.Groups
                    For i = 0 To gc.Count - 1
                        j = gc.Item(i).Index
                        Select Case Math.IEEERemainder(j, 3)
                            Case 0
                                StopPosition(0) &= ":" & j.ToString
                            Case 1
                                StopPosition(1) &= ":" & j.ToString
                            Case -1
                                StopPosition(2) &= ":" & j.ToString
                        End Select
                    Next
                Next
            End If
        Next
        '----------------------------------------------------------------------------------
        ' Walk through the position lists to calculate start and end positions for which 
        ' an ORF exists.
        '----------------------------------------------------------------------------------
        Dim Orf_list As New Collection

        For row = 0 To 2
            ' A frame needs at least one ATG and one stop to yield an ORF.
            If Not (StopPosition(row).Length = 0 Or AtgPosition(row).Length = 0) Then
                Dim tmp1() As String = AtgPosition(row).Substring(1).Split(":")
                Dim atgPositions(tmp1.Length - 1) As Integer
                For col = 0 To atgPositions.GetUpperBound(0)
                    atgPositions(col) = CType(tmp1(col), Integer)
                Next
                ' ATG positions already come in order from a single pattern, but stop positions
                ' are concatenated from three patterns and must be sorted before pairing.
                Array.Sort(atgPositions)

                Dim tmp2() As String = StopPosition(row).Substring(1).Split(":")
                Dim stopPositions(tmp2.Length - 1) As Integer

                For col = 0 To stopPositions.GetUpperBound(0)
                    stopPositions(col) = CType(tmp2(col), Integer)
                Next
                Array.Sort(stopPositions)

                i = 0
                j = 0
                ' Two-pointer walk: i steps through stops, j through ATGs. When a stop lies beyond
                ' the current ATG, that pair is a candidate, and j then jumps past every ATG
                ' before that stop, so later ATGs inside the same ORF are not listed. Example:
                ' ATGs {0, 30, 210}, stops {120, 150, 330} gives 0-120 and 210-330; the ATG at 30
                ' is skipped, and the stop at 150 is skipped because it comes before the next ATG.
                Do
                    If stopPositions(i) > atgPositions(j) Then
                        ' The length excludes the stop codon; 90 bases is 30 codons.
                        If stopPositions(i) - atgPositions(j) >= 90 Then
                            ' Entry format, for ATG 0 and stop 99: "99bps", tab, "(1", tab, "to",
                            ' tab, "100)", tab, "1st frame". Positions are 1-based and the end is
                            ' the first base of the stop codon. btnView_Click and TwoDSort parse
                            ' this text, so its layout must not change.
                            Orf_list.Add((stopPositions(i) - atgPositions(j)).ToString & "bps" & vbTab & "(" & (atgPositions(j) + 1).ToString & vbTab & "to" & vbTab & (stopPositions(i) + 1).ToString & ")" & vbTab & Frame(row) & " frame")
                        End If
                        Do
                            If atgPositions(j) > stopPositions(i) Then Exit Do
                            j += 1
                        Loop While j <= atgPositions.GetUpperBound(0)
                    End If
                    i += 1
                Loop Until i > stopPositions.GetUpperBound(0) Or j > atgPositions.GetUpperBound(0)
            End If
        Next
        '----------------------------------------------------------------------------------
        ' Walk through the list of orfs and update the listbox accordingly.
        '----------------------------------------------------------------------------------
        lsbOrfs.Items.Clear()
        If (Orf_list.Count = 0) Then
            lsbOrfs.Items.Add("No orf found, try inverting the sequence")
            btnView.Enabled = False
            btnFind.Enabled = False
        Else
            ' The Collection is copied into a string array so Array.Sort can apply the length
            ' comparer.
            Dim Orfs(Orf_list.Count - 1), Name As String, Index As Integer = 0
            For Each Name In Orf_list
                Orfs(Index) = Name
                Index += 1
            Next
            Dim TwoDSort As New TwoDSort
            Array.Sort(Orfs, TwoDSort)

            For Index = 0 To Orfs.GetUpperBound(0)
                lsbOrfs.Items.Add(Orfs(Index))
            Next
            ' Selecting index 0 picks the longest ORF, and the buttons are then re-evaluated so
            ' Find can be enabled.
            lsbOrfs.SelectedIndex = 0
            btnView.Enabled = True
            buttons()
        End If

    End Sub
    ''' <summary>
    ''' Replaces every non-letter with a space and then strips all spaces, so digits, whitespace,
    ''' line breaks and punctuation vanish while letters keep their case: "1 atg cc" becomes
    ''' "atgcc".
    ''' </summary>
    Public Function CleanUp(ByVal Formatted As String) As String
        Dim CodeArray As Char() = Formatted.ToCharArray(), i As Integer
        For i = 0 To CodeArray.GetUpperBound(0)
            If Not Char.IsLetter(CodeArray(i)) Then
                CodeArray(i) = " "c
            End If
        Next
        Return New String(CodeArray).Replace(" ", "")
    End Function

#Region "Coding Region Viewer"
    '----------------------------------------------------------------------------------
    ' Click event. Performed when an ORF is selected from the combo box, i.e. an 
    ' ORF of 90+ bps was identified in the input sequence.
    '
    ' This event simply pulls out of the transcript the coding region and does a 
    ' translation.
    '----------------------------------------------------------------------------------
    Protected Sub btnView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnView.Click
        ' Nothing is selected, for example after the list was cleared.
        If (lsbOrfs.SelectedIndex = -1) Then Return
        '----------------------------------------------------------------------------------
        ' Calculate and display the sequence for the corresponding protein.
        '----------------------------------------------------------------------------------
        Dim ARRAY_SIZE As Integer = 60
        Dim ThisAminoAcid As New System.Text.StringBuilder, tempSequence, CodingRegion As String, TempBuff(1) As String, DisplayBuffer, DisplayBufferMargin As String
        Dim OrfItem As String = lsbOrfs.Text, orfPositions() As String
        Dim Length, Position, DisplayIndex, i As Integer, OrfStart, OrfLength As String

        ' Splitting the list entry on tabs gives "99bps" and "(1" as the first two fields, so the
        ' length is 99 and the 1-based start is 1.
        orfPositions = OrfItem.Split(vbTab)
        OrfLength = orfPositions(0).Replace("bps", "")
        OrfStart = orfPositions(1).Substring(1)
        tempSequence = screen
        ' The extracted region adds 3 bases so the stop codon is included and translated as "*".
        CodingRegion = tempSequence.Substring(CType(OrfStart, Integer) - 1, CType(OrfLength, Integer) + 3)
        ' X is the 0-based ATG index; Y is the 1-based start plus the length, which equals the
        ' 0-based stop index plus one.
        orfLimits = New Point(CType(OrfStart, Integer) - 1, CType(OrfStart, Integer) + CType(OrfLength, Integer))
        ' Every occurrence of the coding region in the display copy is uppercased; screen itself
        ' stays lowercase.
        tempSequence = tempSequence.Replace(CodingRegion, CodingRegion.ToUpper())
        '----------------------------------------------------------------------------------
        ' The input text is buffered into an ARRAY_SIZE element long array. 
        ' This is just to enable fixed width output, which is much easier to read than 
        ' infinitely long lines.
        '----------------------------------------------------------------------------------
        CodingRegion = CodingRegion.ToUpper

        Length = CodingRegion.Length
        ' Position starts at 0. The region's length is a multiple of 3, so each Substring takes a
        ' whole codon.
        Do
            ThisAminoAcid.Append(Translate(CodingRegion.Substring(Position, 3)))
            Position += 3
        Loop While (Position < Length)

        TempBuff(0) = tempSequence
        ' Translate returns three characters per codon, so each amino acid letter sits under the
        ' first base of its codon. Leading spaces shift the protein to the ATG, and padding makes
        ' the row as long as the DNA row, which the 60-character slicing below requires.
        TempBuff(1) = (Space(CType(OrfStart, Integer) - 1) & ThisAminoAcid.ToString).PadRight(tempSequence.Length, " "c)
        thisAA = TempBuff(1)

        DisplayBufferMargin = "          "
        DisplayBuffer = ""
        i = 1

        ' Each pass writes one 60-base block: a ruler line, then the DNA row and the protein row,
        ' and then drops those 60 characters from both buffers.
        While (TempBuff(0).Length > ARRAY_SIZE)

            ' The ruler is 10 spaces, the block's first position left-aligned in 10 characters,
            ' then its last position right-aligned in 50, so the numbers line up over a
            ' 60-character row after the 10-space margin: 1 and 60, then 61 and 120.
            DisplayBuffer &= "          " & i.ToString.PadRight(10, " "c) : i += ARRAY_SIZE
            DisplayBuffer &= (i - 1).ToString.PadLeft(ARRAY_SIZE - 10, " "c) & vbCrLf
            '----------------------------------------------------------------------------------
            ' Write out the DNA and protein sequences in fixed (60) length lines.
            '----------------------------------------------------------------------------------
            For DisplayIndex = 0 To TempBuff.GetUpperBound(0)
                ' A protein slice that is all spaces, outside the ORF, is left out.
                If Not TempBuff(DisplayIndex).Substring(0, ARRAY_SIZE).Trim = "" Then
                    DisplayBuffer &= DisplayBufferMargin & TempBuff(DisplayIndex).Substring(0, ARRAY_SIZE) & vbCrLf
                    DisplayBufferMargin = "          "
                End If
                TempBuff(DisplayIndex) = TempBuff(DisplayIndex).Substring(ARRAY_SIZE)
            Next
            DisplayBuffer &= vbCrLf
        End While

        ' The tail block gets the same ruler, whose end number is always the full block end even
        ' when fewer than 60 bases remain.
        DisplayBuffer &= "          " & i.ToString.PadRight(10, " "c) : i += ARRAY_SIZE
        DisplayBuffer &= (i - 1).ToString.PadLeft(ARRAY_SIZE - 10, " "c) & vbCrLf

        For DisplayIndex = 0 To TempBuff.GetUpperBound(0)
            If Not TempBuff(DisplayIndex).Replace(",", " ").Trim = "" Then
                DisplayBuffer &= DisplayBufferMargin & TempBuff(DisplayIndex).Replace(",", " ") & vbCrLf
            End If
            DisplayBufferMargin = "          "
        Next

        Dim em As New ViewText
        em.TextData(DisplayBuffer)
        em.Show()

    End Sub
#End Region

    ''' <summary>
    ''' Maps one codon to a one-letter amino acid followed by two spaces, so the output is as wide
    ''' as the codon. Third-position codes r and y are accepted where they don't change the amino
    ''' acid, and a codon whose second base alone decides it, such as "ccn" for P, matches whatever
    ''' its third letter. A leading space gives "-", and anything unmatched falls through to "X".
    ''' Callers pass three characters; "tgg" returns "W  " and "taa" returns "*  ".
    ''' </summary>
    Private Function Translate(ByVal Codon As String) As String
        Codon = Codon.ToLower()
        Dim seconddigit As String, firstdigit As String = Codon.Substring(0, 1)

        Select Case firstdigit
            Case "a"
                seconddigit = Codon.Substring(1, 1)
                Select Case seconddigit
                    Case "a"
                        If Codon = "aaa" Or Codon = "aag" Or Codon = "aar" Then Return "K  "
                        If Codon = "aac" Or Codon = "aat" Or Codon = "aay" Then Return "N  "
                    Case "c"
                        Return "T  "
                    Case "g"
                        If Codon = "agc" Or Codon = "agt" Or Codon = "agy" Then
                            Return "S  "
                        ElseIf Codon = "aga" Or Codon = "agg" Or Codon = "agr" Then
                            Return "R  "
                        End If
                    Case "t"
                        If Microsoft.VisualBasic.Left(Codon, 2) = "at" Then
                            ' Every other codon starting "at" is read as isoleucine.
                            If Codon = "atg" Then Return "M  " Else Return "I  "
                        End If

                End Select
            Case "c"
                seconddigit = Codon.Substring(1, 1)
                Select Case seconddigit
                    Case "a"
                        If Codon = "caa" Or Codon = "cag" Or Codon = "car" Then Return "Q  "
                        If Codon = "cac" Or Codon = "cat" Or Codon = "cay" Then Return "H  "
                    Case "c"
                        Return "P  "
                    Case "g"
                        Return "R  "
                    Case "t"
                        Return "L  "
                End Select
            Case "g"
                seconddigit = Codon.Substring(1, 1)
                Select Case seconddigit
                    Case "a"
                        If Codon = "gac" Or Codon = "gat" Or Codon = "gay" Then Return "D  "
                        If Codon = "gaa" Or Codon = "gag" Or Codon = "gar" Then Return "E  "
                    Case "c"
                        Return "A  "
                    Case "g"
                        Return "G  "
                    Case "t"
                        Return "V  "
                End Select
            Case "t"
                seconddigit = Codon.Substring(1, 1)
                Select Case seconddigit
                    Case "a"
                        If Codon = "tac" Or Codon = "tat" Or Codon = "tay" Then Return "Y  "
                        If Codon = "taa" Or Codon = "tag" Or Codon = "tar" Then Return "*  "
                    Case "c"
                        Return "S  "
                    Case "g"
                        If Codon = "tgc" Or Codon = "tgt" Or Codon = "tgy" Then Return "C  "
                        If Codon = "tga" Then Return "*  "
                        If Codon = "tgg" Then Return "W  "
                    Case "t"
                        If Codon = "ttc" Or Codon = "ttt" Or Codon = "tty" Then Return "F  "
                        If Codon = "tta" Or Codon = "ttg" Or Codon = "ttr" Then Return "L  "
                End Select
            Case " "
                Return "-  "
        End Select
        Return "X  "

    End Function
#Region "maintain items"
    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        '----------------------------------------------------------------------------------
        ' Show the exon viewer template
        '----------------------------------------------------------------------------------
        If thisGene = "" Then Return
        ' The dialog is modal, so the form waits until the viewer closes.
        Dim frm As New ExonViewer(screen, thisGene, thisAA, orfLimits) : frm.ShowDialog()
    End Sub
    Private Sub miAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miAbout.Click
        MsgBox(Me.Text, MsgBoxStyle.Information, "About")
    End Sub
    Private Sub miInstructions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miInstructions.Click
        Dim em As New ViewText
        em.Text = "Instructions"
        em.TextData("1. Paste the mRNA into its box, or use Import > mRNA sequence." & vbCrLf & _
            "2. Press ORF, choose a reading frame and press View for its translation." & vbCrLf & _
            "3. Paste the genomic DNA into its box, or use Import > Genomic sequence." & vbCrLf & _
            "4. Press Find for the Exon Viewer. Its View shows the alignment, and a" & vbCrLf & _
            "   right click on the picture saves it." & vbCrLf & _
            "Invert gives the other strand of either sequence; Clear starts again.")
        em.Show()
    End Sub
    Private Sub mimRNA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mimRNA.Click
        ' The cleaned mRNA is replaced by its reverse complement. Old list positions no longer
        ' apply, so the list is cleared and View and Find are disabled.
        screen = CleanUp(txtcDNA.Text).ToLower : screen = Invert(screen) : txtcDNA.Text = screen
        lsbOrfs.Items.Clear() : btnFind.Enabled = False : btnView.Enabled = False
    End Sub
    Private Sub miGenomicDNA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miGenomicDNA.Click
        ' The ignore flag keeps txtGene_TextChanged from re-deriving thisGene from the box while
        ' it is being set; Finally resets the flag even if the assignment throws.
        thisGene = Invert(thisGene)
        Try
            ignore = True
            txtGene.Text = thisGene
        Catch ex As Exception

        Finally
            ignore = False
        End Try
    End Sub
    ''' <summary>
    ''' Builds the reverse complement by reading from the last character to the first and mapping
    ''' each base, including the two-base and three-base ambiguity codes, to its complement: "atgc"
    ''' gives "gcat". x becomes n, and any other character is copied as it is. An empty string gives
    ''' an empty result, because the upper bound is -1.
    ''' </summary>
    Public Function Invert(ByVal Sequence As String) As String
        Dim complement As Char() = Sequence.ToLower().ToCharArray(), Index As Integer, sb As New StringBuilder
        Index = complement.GetUpperBound(0)
        While (Index >= 0)
            Select Case complement(Index)
                Case "a"c
                    sb.Append("t")
                    Index -= 1
                Case "c"c
                    sb.Append("g")
                    Index -= 1
                Case "g"c
                    sb.Append("c")
                    Index -= 1
                Case "t"c
                    sb.Append("a")
                    Index -= 1
                Case "n"c, "x"c
                    sb.Append("n")
                    Index -= 1
                Case "b"c
                    sb.Append("v")
                    Index -= 1
                Case "d"c
                    sb.Append("h")
                    Index -= 1
                Case "h"c
                    sb.Append("d")
                    Index -= 1
                Case "k"c
                    sb.Append("m")
                    Index -= 1
                Case "m"c
                    sb.Append("k")
                    Index -= 1
                Case "r"c
                    sb.Append("y")
                    Index -= 1
                Case "s"c
                    sb.Append("s")
                    Index -= 1
                Case "v"c
                    sb.Append("b")
                    Index -= 1
                Case "w"c
                    sb.Append("w")
                    Index -= 1
                Case "y"c
                    sb.Append("r")
                    Index -= 1
                Case Else
                    sb.Append(complement(Index))
                    Index -= 1
            End Select
        End While
        Return sb.ToString
    End Function

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click

        Try
            ' With ignore set, clearing the boxes does not trigger cleanup in the TextChanged
            ' handlers, and the fields are reset directly instead.
            ignore = True
            txtcDNA.Text = "" : txtGene.Text = "" : lsbOrfs.Items.Clear()
            btnFind.Enabled = False : btnView.Enabled = False : orfLimits = New Point
            screen = "" : thisGene = "" : thisAA = ""
        Catch ex As Exception

        Finally
            ignore = False
        End Try
    End Sub
    Private Sub mimRNASequence_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mimRNASequence.Click
        ' An empty or "Cancel" result ends the import without reading.
        Dim SourceFilePath As String = FileAccessClass.FileString(FileAccessClass.FileJob.Open, "Select mRNA sequence", "Sequence text file (*.txt)|*.txt")
        If SourceFilePath = "" Or SourceFilePath = "Cancel" Then Return
        Dim reader As System.IO.StreamReader
        Try
            Dim builder As New StringBuilder
            reader = New System.IO.StreamReader(SourceFilePath)
            ' Peek returns -1 at end of file. Each line is cleaned before appending, so line
            ' breaks and numbering in formatted files are dropped.
            While reader.Peek > 0
                builder.Append(CleanUp(reader.ReadLine))
            End While
            ' Only the text box is filled; screen is set when the ORF scan runs.
            txtcDNA.Text = builder.ToString

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)

        Finally
            Try
                ' Close is wrapped so a failure, including when the reader was never created, does
                ' not escape the Finally.
                reader.Close()
            Catch ex As Exception

            End Try
        End Try

    End Sub
    Private Sub miGenomicSequence_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miGenomicSequence.Click
        Dim SourceFilePath As String = FileAccessClass.FileString(FileAccessClass.FileJob.Open, "Select genomic sequence", "Sequence text file (*.txt)|*.txt")
        If SourceFilePath = "" Or SourceFilePath = "Cancel" Then Return
        Dim reader As System.IO.StreamReader
        Try
            Dim builder As New StringBuilder
            reader = New System.IO.StreamReader(SourceFilePath)
            While reader.Peek > 0
                builder.Append(CleanUp(reader.ReadLine))
            End While
            ' thisGene is set directly, so ignore stops the TextChanged handler from overwriting
            ' it from the box.
            ignore = True
            txtGene.Text = builder.ToString : thisGene = builder.ToString
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)

        Finally
            ignore = False
            Try
                reader.Close()
            Catch ex As Exception

            End Try
        End Try
    End Sub

    ''' <summary>
    ''' While True, the TextChanged handlers leave thisGene alone; code that assigns the gene box
    ''' sets it and clears it in a Finally.
    ''' </summary>
    Private ignore As Boolean

    Private Sub txtGene_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGene.TextChanged
        If Not ignore Then
            ' Typed text is cleaned of non-letters but its case is kept.
            thisGene = CleanUp(txtGene.Text)
        End If
        buttons()
    End Sub

    Private Sub txtcDNA_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtcDNA.TextChanged
        If Not ignore Then
            thisGene = CleanUp(txtGene.Text)
        End If
        ' Any change to the mRNA box re-evaluates whether Find can be enabled.
        buttons()
    End Sub

    ''' <summary>
    ''' btnFind is enabled only when both text boxes hold text and ORFs are listed, which is when
    ''' btnView is enabled.
    ''' </summary>
    Private Sub buttons()
        If txtcDNA.Text = "" Then
            btnFind.Enabled = False
        ElseIf txtGene.Text = "" Then
            btnFind.Enabled = False
        ElseIf lsbOrfs.Items.Count = 0 Or Not btnView.Enabled Then
            btnFind.Enabled = False
        Else
            btnFind.Enabled = True
        End If
    End Sub
#End Region

    ' Sorts ORF descriptions by their length in base pairs, longest first.
    Public Class TwoDSort
        Implements IComparer

        ''' <summary>
        ''' Reads the number before the first "b" in each entry ("120" from "120bps...") and
        ''' converts it to Integer by assignment. It returns len2 - len1, so longer ORFs sort first:
        ''' 120 against 99 gives -21. An entry that can't be parsed makes the comparison return 0,
        ''' which treats it as equal.
        ''' </summary>
        Public Function Compare(ByVal x As [Object], ByVal y As [Object]) As Integer Implements System.Collections.IComparer.Compare
            Dim len1 As Integer, len2 As Integer
            Try
                Dim s1 As String = CType(x, String)
                Dim s2 As String = CType(y, String)

                If s1 Is Nothing OrElse s2 Is Nothing Then
                    If Not s2 Is Nothing Then
                        len2 = s2.Substring(0, s2.IndexOf("b")).Trim
                        Return len1 - len2
                    End If
                    If Not s1 Is Nothing Then
                        len1 = s1.Substring(0, s1.IndexOf("b")).Trim
                        Return len1
                    End If
                    Return 0
                End If

                len1 = s1.Substring(0, s1.IndexOf("b")).Trim
                len2 = s2.Substring(0, s2.IndexOf("b")).Trim

                Return len2 - len1
            Catch ex As Exception
                Return 0
            End Try
        End Function

    End Class
End Class
