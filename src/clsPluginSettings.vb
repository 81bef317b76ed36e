Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' The plug-in's settings. The host keeps them as XML text, and a PropertyGrid edits the public
''' properties.
''' </summary>
Public Class clsPluginSettings
    Public Property Enabled As Boolean
    Public Property SortOrder As Byte
    Public Property AttachmentsInSalesTransactions As Boolean
    Public Property AttachmentsInPurchasesTransactions As Boolean
    ''' <summary>The storage account's SAS URL, from which the connection string is made.</summary>
    Public Property BlobSASURL As String = ""

    Public Shared Function DeserializeFromXML(XML As String) As clsPluginSettings
        Using oReader As New StringReader(XML)
            Return New XmlSerializer(GetType(clsPluginSettings)).Deserialize(oReader)
        End Using
    End Function

    Public Function SerializeToXML() As String
        Using oWriter As New StringWriter()
            Dim oSerializer As New XmlSerializer(GetType(clsPluginSettings))
            oSerializer.Serialize(oWriter, Me)
            Return oWriter.ToString()
        End Using
    End Function
End Class
