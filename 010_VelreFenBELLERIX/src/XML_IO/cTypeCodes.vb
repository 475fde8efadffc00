Namespace XML_IO

    ''' <summary>
    ''' Element and attribute names shared by the result writer (cXMLResultWriter) and the
    ''' readers (cResultDB, cSingleResult). The value attribute "V", the type attribute "T", the
    ''' elements "A" and "R" and the plain type codes (s, i, l, f, d, and S for text) are literals in the callers.
    ''' </summary>
    Public Class cTypeCodes

        ''' <summary>Name of the document's root element.</summary>
        Public Const RootNodeName As String = "Results"
        ''' <summary>Element written by ExtendDescription.</summary>
        Public Const DescriptionExtensionID As String = "X"
        ''' <summary>ID attribute of extensions, atoms and results.</summary>
        Public Const ItemNameID As String = "ID"
        ''' <summary>Attribute holding the element count of array results ("n" or "n.m").</summary>
        Public Const TypeDimensionsID As String = "D"
        ''' <summary>Type code ("T" value) of statistics results.</summary>
        Public Const TypeCodeStatistics As String = "ST"

        Public Sub New()
        End Sub

    End Class

End Namespace
