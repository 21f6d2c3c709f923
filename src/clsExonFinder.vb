''' <summary>
''' Splits a cDNA sequence into exon records and appends them to a collection supplied by the
''' caller. The caller sets the cDNA text through cDNAseq, then calls StoreExon once per exon in
''' cDNA order. Each call cuts the exon's text from the cDNA, along with any gap text left since the
''' previous exon. It then fills a new clsExonStore with this text and adds it to the shared
''' collection. lngLastCDNAStop carries the end of the last stored exon from one call to the next.
''' </summary>
Friend Class clsExonFinder


    Private strAA As String
    Private thisorf As String
    Private strExpandedcDNA As String
    Private lngGeneLength As Integer
    Private lngStartGene As Integer
    Private lngStartcDNA As Integer
    Private lngExonLength As Integer
    Private clsAnExon As clsExonStore
    ''' <summary>
    ''' One past the cDNA end of the last stored exon, or zero until the first exon is stored. Gap
    ''' text is cut from here.
    ''' </summary>
    Private lngLastCDNAStop As Integer

    ''' <summary>
    ''' The caller's own collection, so exons added here are visible to the caller.
    ''' </summary>
    Private colClsExonStore As Collection

    Public WriteOnly Property GenomicLength() As Integer
        Set(ByVal Value As Integer)
            lngGeneLength = Value
            If strExpandedcDNA = Nothing Then
                strExpandedcDNA = Space(lngGeneLength)
            End If
        End Set
    End Property

    Public WriteOnly Property cDNAseq() As String
        Set(ByVal Value As String)
            thisorf = Value
        End Set
    End Property

    Sub New(ByRef ExonStore As Collection)
        colClsExonStore = ExonStore
    End Sub

    Public Sub StoreExon( _
     ByRef ExonStartcDNA As Integer, _
     ByRef ExonStartGene As Integer, _
     ByRef Exonlength As Integer _
     )




        Dim AAPresent As Boolean
        Dim strAAtmp As String = ""
        Dim strNotAAtmp As String = ""
        Dim strNotAAcDNAtmp As String = ""
        Dim strAAcDNAtmp As String = ""
        Dim strcDNAtmp As String
        Dim lngTmpLngth As Integer

        Try
            lngStartcDNA = ExonStartcDNA
            lngStartGene = ExonStartGene
            lngExonLength = Exonlength

            ' A zero genomic start skips the exon and leaves lngLastCDNAStop unchanged, so the
            ' next gap is measured from the last exon that was stored.
            If lngStartGene = 0 Then Exit Sub

            If strAA <> Nothing Then AAPresent = True


            clsAnExon = New clsExonStore
            ' Mid is 1-based and throws when the start is below 1. A length running past the end
            ' returns a shorter string.
            strcDNAtmp = Mid(thisorf, lngStartcDNA, lngExonLength)
            If AAPresent = True Then
                strAAtmp = Mid(strAA, lngStartcDNA, lngExonLength)
            End If


            ' For example, an exon at 1 with length 10 sets the stop to 11. A next exon starting
            ' at 15 takes the gap Mid(thisorf, 11, 4), which is positions 11 to 14.
            If lngLastCDNAStop < lngStartcDNA Then
                If lngLastCDNAStop <> Nothing Then
                    strNotAAcDNAtmp = Mid(thisorf, lngLastCDNAStop, lngStartcDNA - lngLastCDNAStop)
                    If AAPresent = True Then
                        strNotAAtmp = Mid(strAA, lngLastCDNAStop, lngStartcDNA - lngLastCDNAStop)

                    End If
                End If
            End If
            With colClsExonStore
                clsAnExon.InInfo(strAAtmp, strcDNAtmp, lngStartGene, lngStartcDNA, lngExonLength, 1, .Count, strNotAAtmp, strNotAAcDNAtmp, AAPresent)
                ' The second argument of Add is the key string, which is the count before adding.
                ' A duplicate key throws, and the empty Catch discards the error, so that exon is
                ' not stored.
                .Add(clsAnExon, .Count)
            End With
            clsAnExon = Nothing

            lngLastCDNAStop = lngStartcDNA + lngExonLength

        Catch ex As Exception

        End Try

    End Sub

End Class
