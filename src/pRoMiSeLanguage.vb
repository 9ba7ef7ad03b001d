Imports System.Xml.Linq

Namespace pRoMiSeLanguage

    ''' <summary>
    ''' Reads display texts from an XML file whose Texts elements carry Page, Section and Lang
    ''' attributes and hold numbered Text children. It returns them as TextID and text pairs. The
    ''' file is loaded again on each call.
    ''' </summary>
    Public Class Language_Data
        Public TextID As Integer
        Public LangText As String
    End Class

    Public Class pRoMiSeLanguage
        'The texts of one language in the XML file, picked by page, section and text number; -1 picks any
        Public Shared Function ListLangInfo(ByVal pageID As Integer, ByVal sectionID As Integer, ByVal textID As Integer, ByVal langID As Integer, ByVal fileName As String) As List(Of Language_Data)
            Return (From texts In XDocument.Load(fileName).Root.Elements("Texts")
                    Where Picks(pageID, texts.@Page) AndAlso Picks(sectionID, texts.@Section) AndAlso CInt(texts.@Lang) = langID
                    From t In texts.Elements("Text") Where Picks(textID, t.@No)
                    Select New Language_Data With {.TextID = CInt(t.@No), .LangText = t.Value}).ToList()
        End Function

        Private Shared Function Picks(ByVal wanted As Integer, ByVal value As String) As Boolean
            ' OrElse skips the parse when wanted is -1, so -1 matches any value. A wanted of 3
            ' matches the attribute "3".
            Return wanted = -1 OrElse CInt(value) = wanted
        End Function
    End Class

End Namespace
