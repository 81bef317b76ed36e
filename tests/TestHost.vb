Imports System.Reflection
Imports System.Threading
Imports Azure.Storage.Blobs
Imports Azure.Storage.Blobs.Models
Imports J2Azure
Imports J2BasePI
Imports TELLERIO_DAL
Imports Transaction_Attachments_PI

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Does the host's part as the example host does: keeps the settings XML (at first the example's
''' settings.xml, which points at Azurite) and answers SettingsAction. Closes its windows after each test.
''' </summary>
Public Class TestHost
    Implements IDisposable
    Public Const Serial As String = "j2test001-0001"
    Public Shared ReadOnly Container As New BlobContainerClient("UseDevelopmentStorage=true", Serial.Substring(0, 9))
    Public SettingsXML As String = File.ReadAllText("settings.xml")
    Public ReadOnly oPI As New TransactionAttachmentsPlugin()
    Public Folder As String

    Public Sub New()
        J2Base.Project_Public.oApp.AppIntegrity.AppSerialNo = Serial
        AddHandler oPI.SettingsAction,
            Sub(Plugin, e)
                If e.SettingAction = PluginSettingsEventArgs.enumSettingAction.GetSetting Then e.SettingValue = SettingsXML Else SettingsXML = e.SettingValue
            End Sub
    End Sub

    ''' <summary>Stores the blobs under the folder of a new transaction of company 01, opens its window through the plug-in and waits for the first listing.</summary>
    Public Function OpenWindow(ParamArray BlobNames() As String) As frmAttachments
        Dim DocRef As String = Guid.NewGuid().ToString("N")
        Folder = $"01/SI_{DocRef}"
        Container.CreateIfNotExists()
        For Each Name In BlobNames
            Container.GetBlobClient($"{Folder}/{Name}").Upload(New BinaryData("content of " & Name))
        Next
        Assert.True(oPI.UsePlugin(enumLedger.enumSLLedger))
        oPI.HandleAttachment(Serial, "01", New TranHead With {.THTranCode = "SI", .THDocRef = DocRef})
        Dim oForm As frmAttachments = Application.OpenForms.OfType(Of frmAttachments).Last()
        WaitFor(Function() Message(oForm) = "Blob list loaded.")
        Return oForm
    End Function

    Public Function StoredNames() As String()
        Return Container.GetBlobs(New GetBlobsOptions With {.Prefix = Folder & "/"}).Select(Function(b) b.Name.Substring(Folder.Length + 1)).OrderBy(Function(n) n).ToArray()
    End Function

    Public Shared Function Rows(oForm As frmAttachments) As String()
        Return Ctl(Of ListBox)(oForm, "lbBlobItems").Items.Cast(Of clsAzureBlobFile).Select(Function(b) $"{b.BlobFileType} {b.Name}").OrderBy(Function(n) n).ToArray()
    End Function

    Public Shared Function Message(oForm As frmAttachments) As String
        Dim oLabel = Ctl(Of Label)(oForm, "lblError")
        Return If(oLabel.Visible, oLabel.Text, Nothing)
    End Function

    Public Shared Function Ctl(Of T As Control)(oForm As Form, Name As String) As T
        Return oForm.Controls.Find(Name, True).OfType(Of T).Single()
    End Function

    ''' <summary>Calls one of the window's private handlers, as its menu item or event does.</summary>
    Public Shared Sub CallHandler(oForm As Form, Name As String, Optional Sender As Object = Nothing, Optional e As EventArgs = Nothing)
        oForm.GetType().GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oForm, {Sender, If(e, EventArgs.Empty)})
    End Sub

    ''' <summary>Files made for a test, each holding its own name.</summary>
    Public Shared Function MakeFiles(ParamArray Names() As String) As String()
        Dim oDir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "tatests", Guid.NewGuid().ToString("N")))
        Return Names.Select(Function(n)
                                File.WriteAllText(Path.Combine(oDir.FullName, n), n)
                                Return Path.Combine(oDir.FullName, n)
                            End Function).ToArray()
    End Function

    ''' <summary>Answers the next modal dialogue once it shows.</summary>
    Public Shared Sub WhenDialogShows(Answer As Action(Of Form))
        Dim oTimer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler oTimer.Tick,
            Sub()
                Dim oDialog As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal)
                If oDialog Is Nothing Then Exit Sub
                oTimer.Dispose()
                Answer(oDialog)
            End Sub
        oTimer.Start()
    End Sub

    Public Shared Sub ClickButton(oDialog As Form, Text As String)
        oDialog.Controls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = Text).PerformClick()
    End Sub

    ''' <summary>Runs the message loop until the condition holds; fails after the time-out.</summary>
    Public Shared Sub WaitFor(Condition As Func(Of Boolean), Optional Seconds As Integer = 30)
        Dim Deadline As Date = Now.AddSeconds(Seconds)
        While Not Condition() AndAlso Now < Deadline
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Assert.True(Condition(), "Timed out")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each oForm In Application.OpenForms.OfType(Of frmAttachments).ToList()
            oForm.Dispose()
        Next
    End Sub
End Class
