' Aligns a cDNA sequence to a genomic sequence and draws each matched exon as a trapezium that
' joins cDNA positions on a top line to genomic positions on a bottom line; on request it also
' produces a 60-column text alignment. Load runs Find, SortOut and DrawExons in that order. Find
' slides 15-base probes along the cDNA, and Extended grows each hit to its longest genomic match
' and records it with clsExonFinder and with ExonSpliceArray, which builds the strExon and
' strSplice strings that the drawing parses. SortOut trims the exon store and rebuilds those
' strings. The text button runs Construct, which orders the exons, lays out the gapped genomic,
' cDNA and amino-acid lines and calls Adjuster before GenerateOutput and FindIntrons format and
' shorten them.
Imports System.Drawing.Imaging

Public Class ExonViewer
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handed to each new clsExonFinder and read back as clsExonStore items. After SortOut it is
    ''' replaced by a collection keyed "0", "1", ... in kept order, which FirstcDNAPoint relies on.
    ''' </summary>
    Dim colClsExonStore As Collection   '=storage class for the exons
    ''' <summary>
    ''' Filled only by GetExonPositions with start/end Points over strHomo; CorrectExons returns
    ''' Nothing until that has run.
    ''' </summary>
    Dim colExons As Collection
    Dim ThisORF As String           'contains the mRNA sequence of the gene
    Dim ThisGene As String          'contains the Gene sequence
    Dim strHomologyAA As String     'contains the align amino acid Sequence
    Dim strHomoPlus As String       'The homologus sequence with additional spaces either side of the actual Exon.
    Dim strHomoAAPlus As String     'as above but for Amino acid sequence.
    Dim strExon As String
    Dim strSplice As String
    ''' <summary>
    ''' Set by Extended when a match runs to the end of the cDNA; ExonFinder stops scanning once it
    ''' is True.
    ''' </summary>
    Dim blncDNA As Boolean             'Determines that all mRNA found as exons
    ''' <summary>
    ''' When True, GenerateOutput puts a blank line after each 60-column block.
    ''' </summary>
    Dim chkSpace As Boolean = True
    Dim clsExonFind As clsExonFinder
    Dim strHomo As String
    Dim strHomoAA As String
    Dim strConst As String
    Dim OutPutText As String
    Dim newSplice As String
    ''' <summary>
    ''' cDNA positions (X start, Y end) drawn by DrawExons as a 10-pixel green bar above the top
    ''' line; (0,0) suppresses the bar.
    ''' </summary>
    Dim pOrflimits As System.Drawing.Point

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Reads the item keyed "0", which after SortOut is the first exon kept; Collection.Item throws
    ''' if no item has that key.
    ''' </summary>
    Friend ReadOnly Property FirstcDNAPoint() As Integer
        Get
            Dim clsExon As clsExonStore
            clsExon = colClsExonStore.Item("0")
            Return clsExon.ExoncDNA
        End Get
    End Property

    Friend ReadOnly Property CorrectExons() As Collection
        Get
            CorrectExons = colExons
        End Get
    End Property

    ''' <summary>
    ''' Returns the store as SortOut left it, which may hold fewer exons than the search found.
    ''' </summary>
    Friend ReadOnly Property Exons() As Collection
        Get
            Exons = colClsExonStore
        End Get
    End Property

    Friend ReadOnly Property SpliceSites() As String
        Get
            SpliceSites = newSplice
        End Get
    End Property

    Friend ReadOnly Property HomologyPlus() As String
        Get
            HomologyPlus = strHomoPlus
        End Get
    End Property

    Friend ReadOnly Property HomologyAAPlus() As String
        Get
            HomologyAAPlus = strHomoAAPlus
        End Get
    End Property

    Friend ReadOnly Property Homology() As String
        Get
            Homology = strHomo
        End Get
    End Property

    Friend ReadOnly Property HomologyAA() As String
        Get
            HomologyAA = strHomoAA
        End Get
    End Property

    Friend ReadOnly Property GeneAlignment() As String
        Get
            GeneAlignment = strConst
        End Get
    End Property

    ''' <summary>
    ''' The nucleotide sequences are lowercased here, so every later search works on lowercase text;
    ''' the InStr searches are case-insensitive anyway, but the IndexOf calls in Construct are not.
    ''' The amino-acid string keeps its case and is indexed in step with the cDNA. The parameterless
    ''' constructor leaves the sequences Nothing, which VB compares equal to "", so Find reports no
    ''' cDNA and DrawExons returns False.
    ''' </summary>
    Public Sub New(ByVal mRNA As String, ByVal genomic As String, ByVal aa As String, ByVal orfLimits As System.Drawing.Point)

        MyBase.New()
        InitializeComponent()

        ThisORF = mRNA.ToLower
        ThisGene = genomic.ToLower
        strHomologyAA = aa
        pOrflimits = orfLimits

    End Sub

    ''' <summary>
    ''' Order matters: Find fills the exon store and strExon/strSplice, SortOut trims and rebuilds
    ''' them, and DrawExons parses them. A False from DrawExons closes the form with
    ''' DialogResult.Abort, so the caller can tell that no picture was made.
    ''' </summary>
    Private Sub ExonViewer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim retBool As Boolean

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.Text = "Exon Viewer"
        colClsExonStore = New Collection
        Find()
        SortOut()
        retBool = DrawExons()

        If retBool = False Then
            DialogResult = Windows.Forms.DialogResult.Abort
            Me.Close()
        End If
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub Find()

        ' After this early exit Load still runs SortOut, and DrawExons then returns False on the
        ' empty sequence, so the form closes.
        If ThisORF = "" Then
            MsgBox("No cDNA sequence found.", MsgBoxStyle.Information)
            Exit Sub
        ElseIf ThisGene = "" Then
            MsgBox("No Genomic sequence found.", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim strWork As String
        Try
            strWork = ThisORF
            ' Strips a trailing poly-A run, so "atgcaaaa" becomes "atgc", and the search and all
            ' later cDNA lengths use the trimmed sequence. A sequence made only of "a" shrinks to
            ' empty, and the next index raises an exception that lands in the Catch.
            If strWork(strWork.Length - 1) = "a"c Then
                Do Until strWork(strWork.Length - 1) <> "a"c
                    strWork = strWork.Substring(0, strWork.Length - 1)
                Loop
                ThisORF = strWork
            End If
            clsExonFind = New clsExonFinder(colClsExonStore)

            clsExonFind.GenomicLength = Len(ThisGene)
            clsExonFind.cDNAseq = ThisORF
            ' The all-ones call appends nothing. It only resets ExonSpliceArray's previous-exon
            ' fields to start 1 and length 1 before a new scan.
            ExonSpliceArray(1, 1, 1, False)
            ExonFinder()
            btnText.Enabled = True
        Catch ex As Exception
            btnText.Enabled = False
        End Try

    End Sub
    'Puts out any exons that are in duplicate
    'If any are found this gets deleted and the remaining exons readjusted to fit.
    Private Sub SortOut()
        Dim Exon As clsExonStore
        Dim LessExons As New Collection
        Dim d As Integer

        ' The Lastend of each exon is the previous exon's StartcDNA + ExoncDNA, or 0 for the first
        ' exon.
        For Each Exon In colClsExonStore
            Exon.Lastend = d
            d = Exon.StartcDNA + Exon.ExoncDNA
        Next Exon
        ' Keeps exons in order until one starts 30 or more cDNA positions past its Lastend, then
        ' drops that exon and all later ones. For example, Lastend 150 and StartcDNA 185 give 35,
        ' so the walk stops there.
        For Each Exon In colClsExonStore
            If Exon.StartcDNA - Exon.Lastend >= 30 Then Exit For
            LessExons.Add(Exon, LessExons.Count.ToString, , )
        Next Exon
        ' strExon and strSplice are rebuilt from scratch for the kept exons only, after the same
        ' reset call Find makes. No closing blnLast call follows, and DrawExons reads only the
        ' first strSplice value.
        strExon = ""
        strSplice = ""
        clsExonFind = New clsExonFinder(colClsExonStore)
        clsExonFind.GenomicLength = Len(ThisGene)
        clsExonFind.cDNAseq = ThisORF
        ExonSpliceArray(1, 1, 1, False)
        For Each Exon In LessExons
            ExonSpliceArray(Exon.StartcDNA, Exon.StartGene, Exon.Length, False)
        Next Exon
        colClsExonStore = LessExons

    End Sub

    ''' <summary>
    ''' Copies two characters from each side of every long gap in strHomo into the gap's edges,
    ''' which gives strHomoPlus, plus strHomoAAPlus when an amino-acid line exists. strHomo itself
    ''' keeps its content because the work is done on a character array.
    ''' </summary>
    Private Sub AdjusterPlus()
        Dim chkAA As Boolean
        Dim chkSpaces As New Collection
        Dim cFar As System.Text.StringBuilder
        Dim cTwo As System.Text.StringBuilder
        Dim Point1 As System.Drawing.Point
        Dim chkBool As Boolean = True
        Dim chkBoolT As Boolean = True
        Dim chkCharAA() As Char

        If strHomoAA <> "" Then
            chkCharAA = strHomoAA.ToCharArray
            chkAA = True
        Else
            chkCharAA = " ".ToCharArray
        End If
        Dim cHomo() As Char = strHomo.ToCharArray
        Dim intk As Integer
        Dim j As Integer
        ' Gap scan: chkBool turns False at the first non-space, so leading padding is skipped. A
        ' later space opens a run at X, and the next non-space closes it at Y. Only runs with X >
        ' 0 and more than 30 spaces are kept, keyed "0", "1", and so on.
        For intk = 0 To cHomo.Length - 1
            If cHomo(intk) <> " "c And chkBool = True Then
                chkBool = False
            ElseIf cHomo(intk) = " "c And chkBoolT = True And chkBool = False Then
                Point1.X = intk
                chkBoolT = False
            ElseIf cHomo(intk) <> " "c And chkBoolT = False And chkBool = False Then
                chkBoolT = True
                Point1.Y = intk
                If Point1.X > 0 And Point1.Y - Point1.X > 30 Then
                    chkSpaces.Add(Point1, chkSpaces.Count.ToString)
                    Point1 = Nothing
                End If

            End If
        Next
        For intk = 1 To chkSpaces.Count
            Point1 = chkSpaces.Item((intk - 1).ToString)
            ' For a gap with X=100 and Y=140, positions 138 and 139 take the characters at 98 and
            ' 99, and positions 100 and 101 take those at 140 and 141. Each edge of the gap then
            ' shows the two bases that flank its other side.
            For j = 1 To 2
                cHomo(Point1.Y - j) = cHomo(Point1.X - j)
                cHomo(Point1.X + j - 1) = cHomo(Point1.Y + j - 1)
                If chkAA = True Then
                    chkCharAA(Point1.Y - j) = chkCharAA(Point1.X - j)
                    chkCharAA(Point1.X + j - 1) = chkCharAA(Point1.Y + j - 1)
                End If
            Next
        Next
        cFar = New System.Text.StringBuilder
        cTwo = New System.Text.StringBuilder
        For intk = 0 To cHomo.Length - 1
            cFar.Append(cHomo(intk))
            If chkAA = True Then cTwo.Append(chkCharAA(intk))
        Next
        strHomoPlus = cFar.ToString
        If chkAA = True Then strHomoAAPlus = cTwo.ToString

    End Sub

    ''' <summary>
    ''' Called at the end of Construct, when strConst, strHomo and strHomoAA share one length. Fills
    ''' spaces in the genomic line from the cDNA line, finds long gaps in the cDNA line, and slides
    ''' bases at a gap's left edge to its right edge when a better-scoring "gt" window starts just
    ''' to the left.
    ''' </summary>
    Private Sub Adjuster()
        Dim strFirst() As Char = strHomo.ToCharArray
        Dim strSecond() As Char = strConst.ToCharArray
        Dim strFourth() As Char
        Dim chkAA As Boolean
        Dim chkSpaces As New Collection
        Dim intk As Integer
        Dim Max As Integer
        Dim chkBool As Boolean = True
        Dim chkBoolT As Boolean = True
        Dim Point1 As System.Drawing.Point
        Dim Point2 As System.Drawing.Point

        If strHomoAA <> "" Then
            strFourth = strHomoAA.ToCharArray
            chkAA = True
        Else
            strFourth = " ".ToCharArray
        End If
        ' intk starts at 0, so the search begins at index 1 and index 0 is never copied. Each
        ' space in the genomic line takes the cDNA character in the same column, so cDNA that
        ' overhangs the genomic sequence still appears on the genomic line.
        Do
            intk = strConst.IndexOf(" "c, intk + 1)
            If intk <> -1 Then
                strSecond(intk) = strFirst(intk)
            End If
        Loop Until intk = -1 Or intk >= strConst.Length - 1
        strConst = New String(strSecond)
        ' Same gap scan as AdjusterPlus: a run of more than 30 spaces after the first base,
        ' recorded as X (first space) and Y (first base after the run).
        For intk = 0 To strFirst.Length - 1

            If strFirst(intk) <> " "c And chkBool = True Then
                chkBool = False
            ElseIf strFirst(intk) = " "c And chkBoolT = True And chkBool = False Then
                Point1.X = intk
                chkBoolT = False
            ElseIf strFirst(intk) <> " "c And chkBoolT = False And chkBool = False Then
                chkBoolT = True
                Point1.Y = intk
                If Point1.X > 0 And Point1.Y - Point1.X > 30 Then
                    chkSpaces.Add(Point1, chkSpaces.Count.ToString)
                    Point1 = Nothing
                End If
            End If
        Next

        For intk = 0 To chkSpaces.Count - 1
            Point1 = chkSpaces.Item(intk.ToString)
            Point2 = Point1 ' A gap whose window is not scored is not shifted.
            ' Only gaps with at least 11 columns on each side are scored. ISITGTAAGT scores
            ' six-base genomic windows that start from X+1 back to X-6. The strict > keeps the
            ' first best window, and a score of 0, as for "gtcccc", never beats the starting Max
            ' of 0.
            If Point1.X > 10 And Point1.Y < strFirst.Length - 11 Then
                Max = 0
                Point2.X = Point1.X
                For j As Integer = Point1.X + 1 To Point1.X - 6 Step -1
                    Dim OutValue As Integer = ISITGTAAGT(strConst.Substring(j, 6))
                    If OutValue > Max Then
                        Point2.X = j
                        Max = OutValue
                    End If
                Next
                Max = 0
                Point2.Y = Point1.Y
            End If
            ' Only a best window to the left moves anything. changeA works out to Y - X, the gap
            ' width, so each character from the window start up to X-1 moves that far right and
            ' its old cell is blanked. For example, X=200, Y=260 and a window at 197 move columns
            ' 197-199 to 257-259.
            If (Point2.X - Point1.X) < 0 Then

                For j As Integer = 0 To Point1.X - Point2.X - 1
                    Dim changeA As Integer = Point1.Y - Point2.X - (Point1.X - Point2.X)
                    strFirst(Point2.X + j + changeA) = strFirst(Point2.X + j)
                    strFirst(Point2.X + j) = " "c
                    If chkAA = True Then
                        strFourth(Point2.X + j + changeA) = strFourth(Point2.X + j)
                        strFourth(Point2.X + j) = " "c
                    End If

                Next
            End If
        Next
        strHomo = New String(strFirst)
        If chkAA = True Then strHomoAA = New String(strFourth)
    End Sub

    ''' <summary>
    ''' Scores a six-base window. It returns -1 if the window is shorter than six or does not start
    ''' with "gt"; otherwise it gives one point for each of positions 2 to 5 that matches "a", "a",
    ''' "g", "t". So "gtaagt" scores 4 and "gtcagt" scores 3. An exception yields 0.
    ''' </summary>
    Private Shared Function ISITGTAAGT(ByVal seq As String) As Integer
        Try
            seq = seq.ToLower
            If seq.Length < 6 Then
                Return -1
            ElseIf seq.Substring(0, 2) <> "gt" Then
                Return -1
            Else
                If seq.Chars(2) = "a" Then ISITGTAAGT += 1
                If seq.Chars(3) = "a" Then ISITGTAAGT += 1
                If seq.Chars(4) = "g" Then ISITGTAAGT += 1
                If seq.Chars(5) = "t" Then ISITGTAAGT += 1
            End If
        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Returns -1 unless positions 4-5 are "ag" (and -1 below six bases). Each of the first three
    ''' tests adds 1 if its own position is "t" or if position 2 is "c", so a "c" at position 2
    ''' alone adds 3; a "c" at position 3 adds 1 more. "tttcag" scores 4 and "ttttag" scores 3.
    ''' </summary>
    Private Shared Function ISITTTTCAG(ByVal seq As String) As Integer

        Try
            seq = seq.ToLower
            If seq.Length < 6 Then
                Return -1
            ElseIf seq.Substring(4, 2) <> "ag" Then
                Return -1
            Else
                If seq.Chars(0) = "t" Or seq.Chars(2) = "c" Then ISITTTTCAG += 1
                If seq.Chars(1) = "t" Or seq.Chars(2) = "c" Then ISITTTTCAG += 1
                If seq.Chars(2) = "t" Or seq.Chars(2) = "c" Then ISITTTTCAG += 1
                If seq.Chars(3) = "c" Then ISITTTTCAG += 1
            End If
        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Runs Construct, then slices the aligned strings into 60-column blocks. Each block has a
    ''' ruler, the genomic line tagged "~", the cDNA line tagged "#" only if that block holds a
    ''' non-space, and the amino-acid line when it is not blank. FindIntrons uses the tags to
    ''' shorten long stretches; the tags are then stripped and the text is cached in OutPutText.
    ''' </summary>
    Private Sub GenerateOutput()
        Dim IntJump As Integer = 60
        Dim IntOne As Integer
        Dim lnLeft As String = ""
        Dim lnR As String = ""
        Dim lnChar As String = ""
        Dim lnR1 As String = ""
        Dim strHomoAASect As String = ""
        Dim linehomology As String = ""
        Dim lnCrLf As String = vbCrLf
        Dim strHomo2 As String = ""
        Dim strIntrons As String = ""
        Dim lnStanAll As New System.Text.StringBuilder

        'Put the prevous Gene alignment into one string
        Call Construct()

        If chkSpace = True Then lnChar = lnCrLf
        ' Each pass covers 60 columns starting at IntOne (1, 61, 121, ...). The ruler is 12
        ' spaces, then IntOne left-aligned in 30 columns, then IntOne + 59 right-aligned in the
        ' next 30. For IntOne 61, "61" starts at column 13 and "120" ends at column 72.
        For IntOne = 1 To Len(strConst) Step IntJump

            'Create a left side string containing the position of the first character on that line 
            lnLeft = Space(12) & Strings.Left(IntOne & Space(30), 30) & Strings.Right(Space(IntJump - 30) & (IntOne + (IntJump - 1)), (IntJump - 30)) & lnCrLf

            lnR = vbNullString
            strHomoAASect = vbNullString

            'create a string which references the base and extract the next n longest gene alignment
            lnR1 = " #           "
            strHomo2 = Mid(strHomo, IntOne, IntJump)
            If Trim(strHomo2) <> vbNullString Then
                lnR = lnR & lnR1 & strHomo2 & lnCrLf
                If strHomoAA <> vbNullString Then
                    linehomology = Mid(strHomoAA, IntOne, IntJump)
                    If linehomology <> Space(IntJump) Then
                        strHomoAASect = lnR1 & linehomology & lnCrLf
                    End If
                End If
            End If

            ' The " ~" and " #" prefixes are 13 characters long and drop to 12 once the tag is
            ' stripped, so each block's sequence sits in columns 13 to 72 under the ruler.
            lnStanAll.Append((lnLeft & " ~           " & Mid(strConst, IntOne, IntJump) & lnCrLf & lnR & strHomoAASect & lnChar))
        Next

        strIntrons = FindIntrons(lnStanAll.ToString)

        strIntrons = strIntrons.Replace("~", "")
        strIntrons = strIntrons.Replace("#", "")
        OutPutText = strIntrons
    End Sub

    ''' <summary>
    ''' Shortens the tagged text. It keeps 909 characters before the first "#" and at most 826 after
    ''' the last. Wherever two "#" tags lie more than 2000 characters apart, it keeps 826 characters
    ''' after the earlier tag and resumes 907 before the later one, with a Gap line between them.
    ''' Text whose first "#" comes after the last "~" is returned unchanged.
    ''' </summary>
    Public Shared Function FindIntrons(ByVal inputSeq As String) As String

        Dim seqLineLength As Integer = 826
        Dim intOne As Integer
        Dim intLastChar As Integer

        ' intLastChar is still 0, so the start argument is -1 and the whole string is searched for
        ' the last "~".
        intLastChar = InStrRev(inputSeq, "~", intLastChar - 1, CompareMethod.Text) 'find the last site of sequence
        If InStr(1, inputSeq, "#", CompareMethod.Text) > intLastChar Then Return inputSeq

        ' With no "#" at all this is 0; nothing is cut in front, and the tail cut below then keeps
        ' only the first 826 characters.
        intLastChar = InStr(1, inputSeq, "#", CompareMethod.Text)

        ' The 1-based position minus 910, used as a 0-based start, leaves 909 characters before
        ' the first "#".
        If intLastChar > 910 Then inputSeq = inputSeq.Substring(intLastChar - 910)
        intLastChar = InStrRev(inputSeq, "#", -1, CompareMethod.Text)
        ' The 1-based position of the last "#" plus 826, used as a length, keeps exactly 826
        ' characters after that tag.
        If inputSeq.Length - intLastChar > seqLineLength Then inputSeq = inputSeq.Substring(0, intLastChar + seqLineLength)

        intOne = 1

        Do
            Dim strg1 As String = Nothing
            intLastChar = intOne
            intOne = InStr(intLastChar + 1, inputSeq, "#", CompareMethod.Text)
            If intOne = 0 Then Exit Do
            ' Tags more than 2000 characters apart mean a long run of blocks with no cDNA line.
            ' The text is cut 826 characters after the earlier tag and resumes 907 characters
            ' before the later one.
            If intOne - intLastChar > 2000 Then
                strg1 = inputSeq.Substring(0, intLastChar + seqLineLength)
                Dim strg2 As String = inputSeq.Substring(intOne - (910 - 2))
                inputSeq = strg1 & vbCrLf & vbCrLf & "                                     ***** Gap *****" & vbCrLf & strg2
                ' The search restarts past the short inserted Gap text, inside strg2 and still
                ' ahead of the tag that ended the gap.
                intOne = intLastChar + 900
            End If
        Loop While intOne <> 0

        Return RTrim(inputSeq)
    End Function

    ''' <summary>
    ''' Builds strConst (genomic), strHomo (cDNA) and strHomoAA (amino acids, in step with the
    ''' cDNA), pads them to one length, then calls Adjuster. An exception abandons the build and
    ''' leaves the three strings as they were.
    ''' </summary>
    Private Sub Construct()
        Dim chksame As Boolean
        Dim KeyString As String = ""
        Try
            ' Each pass moves any exon whose StartGene is below the previous exon's to just after
            ' that exon, using Add's After key. Passes repeat until one moves nothing, which
            ' leaves the store in ascending StartGene order. Counter restarts at 0 on each pass.
            Do
                chksame = False
                Dim Counter As Integer = 0
                For Each ExonNamed As clsExonStore In colClsExonStore
                    With ExonNamed
                        If .StartGene < Counter Then
                            colClsExonStore.Remove(.clsKey)
                            colClsExonStore.Add(ExonNamed, .clsKey, KeyString)
                            chksame = True
                        End If
                        Counter = .StartGene
                        KeyString = .clsKey
                    End With

                Next
            Loop Until chksame = False

            Dim Exon As clsExonStore
            Dim data() As String                                                'all data from each exon 
            Dim hmmString As String
            Dim StrBase As New System.Text.StringBuilder
            Dim StrBaseA As New System.Text.StringBuilder
            Dim sbConst As New System.Text.StringBuilder
            Dim cT As String = ThisGene 'Initial Characters
            Dim cT2 As String = ThisORF
            Dim cT3H As String = strHomologyAA
            Dim cT3 As String = ""
            Dim cT4 As String
            Dim cT5 As String
            Dim pointint As Integer
            Dim pointIntORF As Integer
            Dim intend As Integer

            For Each Exon In colClsExonStore
                data = Exon.OutInfo
                hmmString = data(1)
                ' Takes the exon's sequence from OutInfo(1) and drops leading characters until the
                ' rest occurs in the genomic text not yet used. An empty remainder is found at
                ' index 0, so the loop always ends. The cDNA offset is taken from the same
                ' shortened string.
                Do
                    pointIntORF = cT2.IndexOf(hmmString)
                    pointint = cT.IndexOf(hmmString)
                    If pointint = -1 Then hmmString = hmmString.Substring(1)
                Loop Until pointint <> -1
                ' cT4 and cT5 are the genomic and cDNA text up to the end of this match, and the
                ' same cDNA offset cuts the amino-acid string. Consuming these prefixes means the
                ' next exon is searched only downstream.
                cT4 = cT.Substring(0, pointint + hmmString.Length)
                cT5 = cT2.Substring(0, pointIntORF + hmmString.Length)
                If strHomologyAA <> "" Then
                    cT3 = cT3H.Substring(0, pointIntORF + hmmString.Length)
                End If
                cT = cT.Substring(pointint + hmmString.Length)
                cT2 = cT2.Substring(pointIntORF + hmmString.Length)
                If strHomologyAA <> "" Then
                    cT3H = cT3H.Substring(pointIntORF + hmmString.Length)
                End If

                ' The shorter piece is padded on the left so both pieces end on the matched bases
                ' in the same column. For example, a 120-base genomic piece against a 25-base cDNA
                ' piece gives the cDNA 95 leading spaces, which show as a gap in the cDNA line.
                If cT4.Length > cT5.Length Then
                    If strHomologyAA <> "" Then cT3 = Space(cT4.Length - cT5.Length) & cT3
                    cT5 = Space(cT4.Length - cT5.Length) & cT5
                ElseIf cT5.Length > cT4.Length Then
                    cT4 = Space(cT5.Length - cT4.Length) & cT4
                End If
                sbConst.Append(cT4)
                StrBase.Append(cT5)
                If strHomologyAA <> "" Then StrBaseA.Append(cT3)
            Next
            ' Text left after the last exon is appended unpadded. All lines are then right-padded
            ' to the longest one, so Adjuster can index them column for column.
            sbConst.Append(cT)
            StrBase.Append(cT2)
            If strHomologyAA <> "" Then StrBaseA.Append(cT3H)
            strConst = sbConst.ToString
            strHomo = StrBase.ToString
            If strHomologyAA <> "" Then strHomoAA = StrBaseA.ToString
            intend = strConst.Length
            If strHomo.Length > intend Then intend = strHomo.Length
            If strHomologyAA <> "" Then
                If strHomoAA.Length > intend Then
                    intend = strHomoAA.Length
                End If
            End If
            strConst = strConst & Space(intend - strConst.Length)
            strHomo = strHomo & Space(intend - strHomo.Length)
            If strHomologyAA <> "" Then
                strHomoAA = strHomoAA & Space(intend - strHomoAA.Length)
            End If

            Adjuster()


        Catch ex As Exception
            'No Exons found
        End Try

    End Sub

    ''' <summary>
    ''' Grows a match that starts at cDNA position lnglop. The probe starts at 10 bases and jumps to
    ''' 30 once found, then grows by 10 (by 1 near the cDNA end) while it still occurs in the
    ''' genome; after the first miss it shrinks by 1 until it occurs again. A 47-base match goes 10,
    ''' 30, 40, 50, 49, 48, 47 and is stored at length 47. Returns the cDNA position just after the
    ''' match.
    ''' </summary>
    Private Function Extended(ByRef lnglop As Integer) As Integer
        Dim blncPos As Boolean
        Dim lngPos As Integer
        Dim blncAttempt As Boolean
        Dim lngLength As Integer = 10
        Dim lngPos2 As Integer
        Dim lngEnd As Integer = ThisORF.Length


        blncDNA = False
        blncAttempt = False
        Do While lnglop + lngLength <= lngEnd
            ' InStr here is 1-based and case-insensitive; lngPos is the first genomic occurrence,
            ' so a repeated sequence is placed at its earliest copy.
            lngPos = InStr(1, ThisGene, Mid(ThisORF, lnglop, lngLength), CompareMethod.Text)
            If lngPos = 0 And blncAttempt = True Then
                lngLength = lngLength - 1
                blncPos = True
            ElseIf lngPos <> 0 And blncAttempt = False Then
                lngLength = lngLength + 20
                blncAttempt = True
            Else
                If lngPos <> 0 And blncPos Then
                    blncAttempt = False
                    blncPos = False
                    lngPos2 = lngPos
                    ' The match is recorded twice: in clsExonFinder through StoreExon and in the
                    ' strExon/strSplice strings through ExonSpliceArray.
                    clsExonFind.StoreExon(lnglop, lngPos2, lngLength)
                    ExonSpliceArray(lnglop, lngPos2, lngLength)
                    Extended = lnglop + lngLength
                    Exit Function
                Else
                    If lnglop + lngLength + 10 >= lngEnd Then
                        lngLength = lngLength + 1
                    Else
                        lngLength = lngLength + 10
                    End If
                    blncAttempt = True
                End If
            End If
        Loop

        ' Control reaches here only when the probe has run past the cDNA end. The current length
        ' and the last search's genomic position are stored, and blncDNA tells ExonFinder to stop.
        lngPos2 = lngPos
        clsExonFind.StoreExon(lnglop, lngPos2, lngLength) 'Call up the class to determine the differences
        ExonSpliceArray(lnglop, lngPos2, lngLength)
        blncDNA = True
        Extended = lnglop + lngLength
    End Function

    ''' <summary>
    ''' These hold the previous call's genomic start, length and splice; the next ExonSpliceArray
    ''' call reads them to choose between a new entry and a merge.
    ''' </summary>
    Private lngExonSplice As Integer
    Private lngPrevExonLen As Integer
    Private lngPrevExonStart As Integer

    ''' <summary>
    ''' Appends "*start:end:MTrue" entries to strExon (genomic positions, end = start + length) and
    ''' ":" plus the cDNA position of each new entry to strSplice. A merge rewrites the last entry's
    ''' end: "*100:150:MTrue" followed by start 170 and length 40 becomes "*100:210:MTrue". A
    ''' blnLast call adds only the closing cDNA position.
    ''' </summary>
    Private Sub ExonSpliceArray(ByRef lngSplice As Integer, ByRef lngExonStart As Integer, ByRef lngExonLen As Integer, Optional ByRef blnLast As Boolean = False)
        Try
            If lngSplice <> 1 Or lngExonStart <> 1 Or lngExonLen <> 1 Then
                ' The first exon starts an entry. A new entry starts only when this exon begins at
                ' least 30 genomic bases after the previous one ends. Closer hits are folded into
                ' the same entry.
                If (strExon = "" Or (lngPrevExonStart + lngPrevExonLen) <= (lngExonStart - 30)) And Not blnLast Then
                    strExon = strExon & "*" & CStr(lngExonStart) & ":" & CStr(lngExonStart + lngExonLen) & ":" & "MTrue"
                    strSplice = strSplice & ":" & CStr(lngSplice)
                ElseIf blnLast = True Then
                    strSplice = strSplice & ":" & CStr(lngSplice)
                ElseIf lngPrevExonStart > 0 And InStr(strExon, ":") > 0 Then
                    Dim lngLastBit As Integer
                    ' Drops the trailing ":MTrue" and then everything after the last remaining
                    ' ":", then writes back the new end and ":MTrue".
                    strExon = Strings.Left(strExon, InStrRev(strExon, ":") - 1)
                    lngLastBit = InStrRev(strExon, ":")
                    strExon = Strings.Left(strExon, lngLastBit) & CStr(lngExonStart + lngExonLen) & ":" & CStr("MTrue")
                End If
            End If
            lngPrevExonStart = lngExonStart
            lngPrevExonLen = lngExonLen
            lngExonSplice = lngSplice
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Slides a 15-base probe along the cDNA one position at a time until it gets a genomic hit,
    ''' passes that position to Extended, and continues from the position Extended returns, so
    ''' matches never overlap in the cDNA. The final blnLast call appends the cDNA length to
    ''' strSplice.
    ''' </summary>
    Private Sub ExonFinder()
        Dim lngPos As Integer
        Dim lngLop As Integer = 1

        Do While lngLop < Len(ThisORF) - 15 Or blncDNA
            lngPos = InStr(1, ThisGene, Mid(ThisORF, lngLop, 15), CompareMethod.Text)
            If lngPos = 0 Then
                lngLop = lngLop + 1
            Else
                lngLop = Extended(lngLop)
                If blncDNA Then Exit Do
            End If
        Loop

        ExonSpliceArray(Len(ThisORF), 0, 0, True)

    End Sub

    ''' <summary>
    ''' Draws on a new bitmap and puts it into PictureBox1 only on success. Returns the default
    ''' False when the form is minimized or a sequence is empty, and False after a message when
    ''' strExon is empty; any exception also returns False.
    ''' </summary>
    Private Function DrawExons() As Boolean
        Dim Bmp As Bitmap
        Dim grFa As Graphics
        Dim PicWidth As Integer = PictureBox1.Width
        Dim PicHeight As Integer = PictureBox1.Height
        If Me.WindowState = FormWindowState.Minimized Then Exit Function
        If ThisGene = "" Or ThisORF = "" Then
            Exit Function
        End If

        Bmp = New Bitmap(PicWidth, PicHeight, PixelFormat.Format32bppArgb)
        grFa = Graphics.FromImage(Bmp)
        Dim data() As String
        Dim data2() As String
        Dim SpliceData() As String
        Dim SplicePosition As Integer
        grFa.Clear(Color.White)
        Try
            Dim outstring As String
            If strExon = "" Then
                MsgBox("No alignment could be found, try to align the cDNA sequence to the inverted genomic sequence.", MsgBoxStyle.Information, "No alignment")
                Return False
            Else
                Dim lngGenLen As Integer
                Dim lngCDNALen As Integer
                lngGenLen = ThisGene.Length
                lngCDNALen = ThisORF.Length

                'gets the multiplier for the position in the gene
                Dim GeneScale As Single = CSng((PicWidth - 40) / lngGenLen)
                Dim cDNAScale As Single = CSng((PicWidth - 40) / lngCDNALen)

                'Draws the bounds of the primary Frame from which the majority of exons are found
                If pOrflimits.X <> 0 Or pOrflimits.Y <> 0 Then
                    grFa.FillRectangle(Brushes.PaleGreen, 20 + (pOrflimits.X * cDNAScale), 10, (pOrflimits.Y - pOrflimits.X) * cDNAScale, 10)
                    grFa.DrawRectangle(Pens.Black, 20 + (pOrflimits.X * cDNAScale), 10, (pOrflimits.Y - pOrflimits.X) * cDNAScale, 10)
                End If

                ' Only the first strSplice value is used. The later top-line points are rebuilt as
                ' that value plus a running sum of each entry's genomic span.
                Dim lstring As String = strSplice.Substring(1)
                'Gets the exon positions in the gene sequence.
                outstring = strExon.Substring(1)
                'cleaves off the initial exon number and the intial splice number
                outstring = outstring.Replace(":MTrue", "")
                Dim BeforeSpliceNo As Integer
                data = outstring.Split("*"c)
                SpliceData = lstring.Split(":"c)
                Dim Beforesplice As String = SpliceData(0)
                BeforeSpliceNo = SpliceData(0)
                Dim ExonIndex As Integer
                'If the positions in the cDNA sequence and Genomic sequence match then the two sequences line up perfectly.
                For Each outstring In data
                    data2 = outstring.Split(":"c)
                    If CInt(data2(1)) - CInt(data2(0)) < 0 Then
                        MsgBox("Sequences from around " & BeforeSpliceNo.ToString & "bp in the cDNA sequence seem to align in the wrong order compared to the remaining sequence.", MsgBoxStyle.Information, "Exon alignment error")
                    Else
                        BeforeSpliceNo = BeforeSpliceNo + (CInt(data2(1)) - CInt(data2(0)))
                    End If
                    Beforesplice = Beforesplice & ":" & BeforeSpliceNo.ToString
                Next
                SpliceData = Beforesplice.Split(":"c)
                'gimzo at last we have a picture
                'Draws the base line
                grFa.DrawLine(Pens.Black, 20, 20, PicWidth - 20, 20)
                grFa.DrawLine(Pens.Black, 20, PicHeight - 20, PicWidth - 20, PicHeight - 20)
                data2 = data(ExonIndex).Split(":"c)

                'Draws the trapeziums
                Dim myData(3) As Point

                ' myData(3) is the top-left and myData(0) the top-right corner on the cDNA line;
                ' myData(2) is the bottom-left and myData(1) the bottom-right corner on the
                ' genomic line, so the order 0-1-2-3 runs around the trapezium. Each pass closes
                ' one trapezium and starts the next at the previous top-right point.
                myData(3) = New Point((20 + (CInt(SpliceData(SplicePosition)) * cDNAScale)), 20)
                myData(2) = New Point((20 + (CInt(data2(0)) * GeneScale)), PicHeight - 20)
                ' SpliceData holds one more value than there are entries, so the loop draws all
                ' but the last entry (it runs once for two entries), and the lines after the loop
                ' draw the last one.
                Do While SplicePosition < SpliceData.GetUpperBound(0) - 1
                    SplicePosition += 1
                    myData(1) = New Point((20 + (CInt(data2(1)) * GeneScale)), PicHeight - 20)
                    myData(0) = New Point((20 + (CInt(SpliceData(SplicePosition)) * cDNAScale)), 20)
                    ExonIndex += 1
                    grFa.FillPolygon(Brushes.PowderBlue, myData)
                    grFa.DrawPolygon(Pens.Black, myData)
                    data2 = data(ExonIndex).Split(":"c)
                    myData(2) = New Point((20 + (CInt(data2(0)) * GeneScale)), PicHeight - 20)
                    myData(3) = myData(0)
                Loop
                SplicePosition += 1
                myData(1) = New Point((20 + (CInt(data2(1)) * GeneScale)), PicHeight - 20)
                myData(0) = New Point((20 + (CInt(SpliceData(SplicePosition)) * cDNAScale)), 20)
                grFa.FillPolygon(Brushes.PowderBlue, myData)
                grFa.DrawPolygon(Pens.Black, myData)

                ' The old image is disposed before it is replaced. Finally then leaves Bmp alone,
                ' because the picture box now holds it.
                If PictureBox1.Image IsNot Nothing Then PictureBox1.Image.Dispose()
                PictureBox1.Image = Bmp
                Return True
            End If
        Catch ex As Exception
            Return False
        Finally
            grFa.Dispose()
            If PictureBox1.Image IsNot Bmp Then Bmp.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The text is generated once and cached in OutPutText, and later clicks reuse it.
    ''' </summary>
    Private Sub btnText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnText.Click
        If OutPutText = "" Then GenerateOutput()
        Try

            Dim frmShowText As New ViewText
            frmShowText.TextData(OutPutText)
            frmShowText.Show()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub btnDone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDone.Click
        ' Done closes with Cancel, which differs from the Abort used when drawing fails.
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ExonViewer_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Load finds the exons; a Resize before that has nothing to draw yet.
        If strExon <> "" Then Call DrawExons()
    End Sub

    Private Sub PictureBox1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        If e.Button = MouseButtons.Right Then
            Dim strName As String
            ' A right-click saves the current picture as a BMP; an empty name or "Cancel" from
            ' FileString means no file is saved.
            strName = FileAccessClass.FileString(FileAccessClass.FileJob.SaveAs, "Enter name of file", "Image file (*.bmp)|*.bmp")
            If strName = "" Or strName = "Cancel" Then
                Exit Sub
            Else
                Try
                    PictureBox1.Image.Save(strName, ImageFormat.Bmp)
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                End Try

            End If
        End If
    End Sub
    'This bit is now obselete but I may want to use it in the future.
    Private Sub GetExonPositions()
        ' Walks strHomo from its first base letter (nucleotide letters plus IUPAC ambiguity
        ' codes), using 1-based X values. The 31st space in a run ends an exon, with Y set to the
        ' last base's 1-based position, and the walk jumps to the next base letter. The final exon
        ' takes Y = intEnd, the 0-based index of its last base.
        Dim Bases() As Char = {"a"c, "c"c, "g"c, "t"c, "n"c, "r"c, "y"c, "w"c, "s"c, "m"c, "k"c}
        Dim intStart As Integer          'exon start position
        Dim intEnd As Integer            'End position of gaps between exons
        Dim intk As Integer
        Dim ExonPoint As System.Drawing.Point
        colExons = New Collection
        intk = strHomo.IndexOfAny(Bases)
        ExonPoint.X = intk + 1
        For intk = intk To strHomo.Length - 1
            If strHomo.Chars(intk) = " " Then
                If intStart = 30 Then
                    ExonPoint.Y = intk - 30
                    colExons.Add(ExonPoint, colExons.Count.ToString)
                    ExonPoint = Nothing
                    intk = strHomo.IndexOfAny(Bases, intk)
                    ExonPoint.X = intk + 1
                    If intk = -1 Then Exit For
                End If
                intStart += 1
            Else
                intEnd = intk
                intStart = 0
            End If
        Next
        If intk <> -1 Then
            ExonPoint.Y = intEnd
            colExons.Add(ExonPoint, colExons.Count.ToString)
        End If
    End Sub

End Class
