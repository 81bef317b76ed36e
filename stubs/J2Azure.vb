' Stand-in for the host's J2Azure library, which is not to be had: it hands on to the
' Azure.Storage.Blobs package. The container is the name that the callers pass, and a virtual
' folder is the part of the blob names before their last "/".
Imports Azure.Storage.Blobs
Imports Azure.Storage.Blobs.Models

Namespace J2Azure
    Public Class clsAzureBlobFile
        Public Enum enumBlobFileType
            FILE
            FOLDER
        End Enum
        Public Property BlobFileType As enumBlobFileType
        ''' <summary>The last part of the blob's name, or the sub-folder's name.</summary>
        Public Property Name As String
        ''' <summary>The listed blob; Nothing for a sub-folder.</summary>
        Public Property oBlob As BlobItem
    End Class

    Public Module modAzureBlobs
        ''' <summary>Turns an account's SAS URL (endpoint?sv=...&amp;sig=...) into a connection string.</summary>
        Public Function AzSASUrlGetConnectionString(SASUrl As String) As String
            Dim oUri As New Uri(SASUrl)
            Return $"BlobEndpoint={oUri.GetLeftPart(UriPartial.Path)};SharedAccessSignature={oUri.Query.TrimStart("?"c)}"
        End Function

        ''' <summary>The files and sub-folders directly under the virtual folder; none when the container is missing.</summary>
        Public Function AzListBlobs(ConnectionString As String, Container As String, VirtualDir As String) As Task(Of List(Of clsAzureBlobFile))
            Return Task.Run(
                Function()
                    Dim oContainer As New BlobContainerClient(ConnectionString, Container)
                    Dim Result As New List(Of clsAzureBlobFile)
                    If Not oContainer.Exists().Value Then Return Result
                    For Each oItem As BlobHierarchyItem In oContainer.GetBlobsByHierarchy(New GetBlobsByHierarchyOptions With {.Delimiter = "/", .Prefix = VirtualDir.TrimEnd("/"c) & "/"})
                        If oItem.IsPrefix Then
                            Result.Add(New clsAzureBlobFile With {.BlobFileType = clsAzureBlobFile.enumBlobFileType.FOLDER, .Name = oItem.Prefix.TrimEnd("/"c).Split("/"c).Last()})
                        Else
                            Result.Add(New clsAzureBlobFile With {.BlobFileType = clsAzureBlobFile.enumBlobFileType.FILE, .Name = oItem.Blob.Name.Split("/"c).Last(), .oBlob = oItem.Blob})
                        End If
                    Next
                    Return Result
                End Function)
        End Function

        ''' <summary>Stores the file as VirtualDir/FileName, making the container when it is missing.</summary>
        Public Async Function AzUploadFileAsync(ConnectionString As String, Container As String, VirtualDir As String, oFile As FileInfo) As Task
            Dim oContainer As New BlobContainerClient(ConnectionString, Container)
            Await oContainer.CreateIfNotExistsAsync()
            Await oContainer.GetBlobClient($"{VirtualDir.TrimEnd("/"c)}/{oFile.Name}").UploadAsync(oFile.FullName, overwrite:=True)
        End Function

        ''' <summary>Writes the blob to the file and returns the file.</summary>
        Public Async Function AzDownloadFileAsync(ConnectionString As String, Container As String, oBlobFile As clsAzureBlobFile, oFile As FileInfo) As Task(Of FileInfo)
            Await BlobClientOf(ConnectionString, Container, oBlobFile).DownloadToAsync(oFile.FullName)
            oFile.Refresh()
            Return oFile
        End Function

        Public Async Function AzDeleteBlobAsync(ConnectionString As String, Container As String, oBlobFile As clsAzureBlobFile) As Task
            Await BlobClientOf(ConnectionString, Container, oBlobFile).DeleteAsync()
        End Function

        Private Function BlobClientOf(ConnectionString As String, Container As String, oBlobFile As clsAzureBlobFile) As BlobClient
            Return New BlobContainerClient(ConnectionString, Container).GetBlobClient(oBlobFile.oBlob.Name)
        End Function
    End Module
End Namespace
