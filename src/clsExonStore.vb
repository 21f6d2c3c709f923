''' <summary>
''' Holds the data for one exon. InInfo sets every stored field in one call. OutInfo returns the
''' fields as ten strings in a fixed index order for consumers that read by position. The read-only
''' properties return single numeric fields and the key, while Lastend is a separate value that
''' InInfo never touches.
''' </summary>
Friend Class clsExonStore

#Region " Stored info "

    Private thisorfseq As String 'cDNA sequence
    Private strAAseq As String 'translated Sequence
    Private lngStartGenomic As Integer
    Private lngStartcDNA As Integer
    Private lngExoncDNA As Integer
    Private intNos As Integer
    Private strKey As String 'Collection key
    Private strExcess As String
    Private strExcessAA As String
    Private blnAAPresent As Boolean

#End Region

#Region " Variables "

    ''' <summary>
    ''' Read and written only through Lastend. InInfo and OutInfo neither set nor return it.
    ''' </summary>
    Private iLastEnd As Integer
    Private iNextStart As Integer

#End Region

    ''' <summary>
    ''' The parameters are ByRef but are only read, so the caller's variables are not changed. Note
    ''' that the AA gap text comes before the DNA gap text here.
    ''' </summary>
    Public Sub InInfo( _
   ByRef AAseq As String, _
   ByRef cDNAseq As String, _
   ByRef StartGenomic As Integer, _
   ByRef StartcDNA As Integer, _
   ByRef ExoncDNA As Integer, _
   ByRef Nos As Integer, _
   ByRef Key As String, _
   ByRef ExcessAA As String, _
   ByRef ExcessDNA As String, _
   ByRef AAPresent As Boolean)

        strAAseq = AAseq

        thisorfseq = cDNAseq

        lngStartGenomic = StartGenomic

        lngStartcDNA = StartcDNA

        lngExoncDNA = ExoncDNA

        intNos = Nos

        strKey = Key

        strExcess = ExcessDNA
        strExcessAA = ExcessAA

        blnAAPresent = AAPresent

    End Sub
    Public Property Lastend() As Integer
        Get

            Lastend = iLastEnd

        End Get
        Set(ByVal Value As Integer)

            iLastEnd = Value

        End Set
    End Property
    ''' <summary>
    ''' Returns the same field as ExoncDNA, which is the exon length in cDNA bases.
    ''' </summary>
    Public ReadOnly Property Length() As Integer
        Get
            Length = lngExoncDNA
        End Get
    End Property
    Public ReadOnly Property ExoncDNA() As Integer
        Get
            ExoncDNA = lngExoncDNA
        End Get
    End Property
    Public Function OutInfo() As String()

        ' Bounds 0 to 9 give ten slots.
        Dim strTemp(9) As String


        ' Consumers index by position: 0 is AA, 1 is cDNA, 2 is genomic start, 3 is cDNA start, 4
        ' is length, 5 is Nos, 6 is the key, 7 is DNA gap, 8 is AA gap and 9 is AA flag.
        strTemp(0) = strAAseq

        strTemp(1) = thisorfseq

        strTemp(2) = lngStartGenomic.ToString

        strTemp(3) = lngStartcDNA.ToString

        strTemp(4) = lngExoncDNA.ToString

        strTemp(5) = intNos.ToString

        strTemp(6) = strKey

        strTemp(7) = strExcess
        strTemp(8) = strExcessAA

        ' Boolean.ToString yields "True" or "False".
        strTemp(9) = blnAAPresent.ToString

        OutInfo = strTemp

    End Function

    Public ReadOnly Property StartGene() As Integer
        Get
            StartGene = lngStartGenomic
        End Get
    End Property
    Public ReadOnly Property StartcDNA() As Integer
        Get
            StartcDNA = lngStartcDNA
        End Get
    End Property
    Public ReadOnly Property clsKey() As String
        Get
            clsKey = strKey
        End Get
    End Property


End Class
