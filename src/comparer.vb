''' <summary>
''' Supplies equality comparers for LINQ Distinct, dictionaries and hash sets over three record
''' types and over XElement rows. Each Uguale first checks reference identity, then treats a single
''' Nothing side as unequal, then compares only its key members. The matching PrendiCodiceHash
''' combines the hashes of exactly those keys with Xor, so items that Uguale calls equal always get
''' equal hashes. Members outside the keys are ignored, so among equal items Distinct keeps the
''' first one it sees.
''' </summary>
Class comparerA4ChildNodesPattern
    Implements IEqualityComparer(Of A4Library.A4ChildNodesPattern)

    Friend Function Uguale(x As A4Library.A4ChildNodesPattern, y As A4Library.A4ChildNodesPattern) As Boolean Implements System.Collections.Generic.IEqualityComparer(Of A4Library.A4ChildNodesPattern).Equals
        If x Is y Then Return True
        If x Is Nothing OrElse y Is Nothing Then Return False
        ' Two nodes match when both the group id and the parent id match, so the same group under
        ' two parents stays distinct.
        Return x.AssemblyGroupNodeId = y.AssemblyGroupNodeId AndAlso x.ParentNodeId = y.ParentNodeId
    End Function
    Friend Function PrendiCodiceHash(_item As A4Library.A4ChildNodesPattern) As Integer Implements System.Collections.Generic.IEqualityComparer(Of A4Library.A4ChildNodesPattern).GetHashCode
        ' Returns 0 for Nothing to agree with Uguale, where two Nothing values are equal.
        If _item Is Nothing Then Return 0
        Dim key1 As Integer = (_item.AssemblyGroupNodeId).GetHashCode
        Dim key2 As Integer = (_item.ParentNodeId).GetHashCode
        ' Xor makes the hash symmetric: key hashes 6 and 3 give 5 both as (6, 3) and as (3, 6).
        ' Swapped ids therefore collide in the hash, but Uguale still separates them, and equal
        ' key hashes give 0.
        Return key1 Xor key2
    End Function

End Class

Class comparerA4LinkedChildNodesAllLinkingTargetD
    Implements IEqualityComparer(Of A4LinkedChildNodesAllLinkingTargetD)

    Friend Function Uguale(x As A4LinkedChildNodesAllLinkingTargetD, y As A4LinkedChildNodesAllLinkingTargetD) As Boolean Implements System.Collections.Generic.IEqualityComparer(Of A4LinkedChildNodesAllLinkingTargetD).Equals
        If x Is y Then Return True
        If x Is Nothing OrElse y Is Nothing Then Return False
        ' Uses the same key pair as comparerA4ChildNodesPattern, applied to the linked-node type.
        Return x.AssemblyGroupNodeId = y.AssemblyGroupNodeId AndAlso x.ParentNodeId = y.ParentNodeId
    End Function
    Friend Function PrendiCodiceHash(_item As A4LinkedChildNodesAllLinkingTargetD) As Integer Implements System.Collections.Generic.IEqualityComparer(Of A4LinkedChildNodesAllLinkingTargetD).GetHashCode
        If _item Is Nothing Then Return 0
        Dim key1 As Integer = (_item.AssemblyGroupNodeId).GetHashCode
        Dim key2 As Integer = (_item.ParentNodeId).GetHashCode
        Return key1 Xor key2
    End Function

End Class


Class comparerA4GenericArticlesByManufacturer6D
    Implements IEqualityComparer(Of A4GenericArticlesByManufacturer6D)

    Friend Function Uguale(x As A4GenericArticlesByManufacturer6D, y As A4GenericArticlesByManufacturer6D) As Boolean Implements System.Collections.Generic.IEqualityComparer(Of A4GenericArticlesByManufacturer6D).Equals

        If x Is y Then Return True
        If x Is Nothing OrElse y Is Nothing Then Return False
        ' Only GenericArticleId decides equality, so two rows with the same id but different other
        ' fields collapse into one.
        Return x.GenericArticleId = y.GenericArticleId
    End Function
    Friend Function PrendiCodiceHash(_item As A4GenericArticlesByManufacturer6D) As Integer Implements System.Collections.Generic.IEqualityComparer(Of A4GenericArticlesByManufacturer6D).GetHashCode
        If _item Is Nothing Then Return 0
        Return _item.GenericArticleId.GetHashCode
    End Function

End Class


''' <summary>
''' Service-record tag elements are duplicates when all ten attributes match. The rows name their
''' attributes in capitals, as ORDTAG and RIFIDTAGLIANDO are read elsewhere.
''' </summary>
Class comparerXElementFromTagdata
    Implements IEqualityComparer(Of XElement)

    Friend Function Uguale(x As System.Xml.Linq.XElement, y As System.Xml.Linq.XElement) As Boolean Implements System.Collections.Generic.IEqualityComparer(Of System.Xml.Linq.XElement).Equals
        If x Is y Then Return True
        If x Is Nothing OrElse y Is Nothing Then Return False
        ' Attribute names are case-sensitive, so an element that spells them in lower case reads
        ' all ten as Nothing. It then matches any other element whose ten attributes are all
        ' absent or empty.
        Return x.@ORDINE = y.@ORDINE AndAlso
            x.@ORDTAG = y.@ORDTAG AndAlso
            x.@RIFIDVERIFICA = y.@RIFIDVERIFICA AndAlso
            x.@RIFIDCONTROLLO = y.@RIFIDCONTROLLO AndAlso
            x.@RIFIDTAGLIANDO = y.@RIFIDTAGLIANDO AndAlso
            x.@RIFIDDOC = y.@RIFIDDOC AndAlso
            x.@TGGNUMBER = y.@TGGNUMBER AndAlso
            x.@DOCNUMBER = y.@DOCNUMBER AndAlso
            x.@RIFIDMACH = y.@RIFIDMACH AndAlso
            x.@WDBNUMBER = y.@WDBNUMBER
    End Function

    Friend Function PrendiCodiceHash(_item As System.Xml.Linq.XElement) As Integer Implements System.Collections.Generic.IEqualityComparer(Of System.Xml.Linq.XElement).GetHashCode
        If _item Is Nothing Then Return 0
        ' The If fallback is needed because calling GetHashCode on the Nothing returned for an
        ' absent attribute would throw.
        Dim key1 As Integer = If(_item.@ORDINE, "").GetHashCode
        Dim key2 As Integer = If(_item.@ORDTAG, "").GetHashCode
        Dim key3 As Integer = If(_item.@RIFIDVERIFICA, "").GetHashCode
        Dim key4 As Integer = If(_item.@RIFIDCONTROLLO, "").GetHashCode
        Dim key5 As Integer = If(_item.@RIFIDTAGLIANDO, "").GetHashCode
        Dim key6 As Integer = If(_item.@RIFIDDOC, "").GetHashCode
        Dim key7 As Integer = If(_item.@TGGNUMBER, "").GetHashCode
        Dim key8 As Integer = If(_item.@DOCNUMBER, "").GetHashCode
        Dim key9 As Integer = If(_item.@RIFIDMACH, "").GetHashCode
        Dim key10 As Integer = If(_item.@WDBNUMBER, "").GetHashCode
        ' A missing attribute hashes as "", the value that Equals takes it for. Swapping values
        ' between two attributes leaves this hash unchanged; Equals still separates those elements.
        Return key1 Xor
               key2 Xor
               key3 Xor
               key4 Xor
               key5 Xor
               key6 Xor
               key7 Xor
               key8 Xor
               key9 Xor
               key10
    End Function


End Class
