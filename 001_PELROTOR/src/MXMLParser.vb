Imports System.Net

''' <summary>
''' Reads an XML document from the web and gives its elements in document order.
''' </summary>
Public Class MXMLParser

    ''' <summary>
    ''' One element of the document: its name and its text.
    ''' </summary>
    Public Class Xmlnode
        Private ReadOnly NOME As String, TEXTO As String

        Public Sub New(ByVal VNOME As String, ByVal VTEXTO As String)
            NOME = VNOME : TEXTO = VTEXTO
        End Sub

        Public Function GetName() As String
            Return NOME
        End Function

        Public Function GetText() As String
            Return TEXTO
        End Function
    End Class

    ''' <summary>
    ''' Fetches URL and gives each element of its XML, in document order.
    ''' </summary>
    Public Function Readhttps(ByVal URL As String) As List(Of Xmlnode)
        Dim DOC As XDocument = XDocument.Parse(New WebClient().DownloadString(URL))
        Return DOC.Descendants().Select(Function(E) New Xmlnode(E.Name.LocalName, E.Value)).ToList()
    End Function

End Class
