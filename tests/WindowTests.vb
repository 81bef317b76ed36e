Imports System.Drawing
Imports System.Reflection
Imports J2Base
Imports J2Base.clsAppFilesAndFoldersNoApp
Imports Transaction_Attachments_PI

''' <summary>Jobs 5 to 13: the attachments window as the plug-in opens it, against Azurite.</summary>
Public Class WindowTests
    Inherits TestHost

    ''' <summary>
    ''' "sub/x.txt" lies one level deeper, so it lists as a FOLDER row named "sub" next to the file.
    ''' Each row is drawn into a 300×32 bitmap through the list's protected OnDrawItem. The pixel at
    ''' (10,10) must be Khaki only for the folder row, the fill the folder placeholder uses; the
    ''' file placeholder is white. A blob stored outside the window must appear after a refresh.
    ''' </summary>
    <Fact>
    Public Sub List_ShowsFilesAndSubFoldersWithIcons_AndRefreshes()
        Dim oForm = OpenWindow("a.txt", "sub/x.txt")
        Assert.Equal({"FILE a.txt", "FOLDER sub"}, Rows(oForm))
        Dim oList = Ctl(Of ListBox)(oForm, "lbBlobItems")
        Using oBitmap As New Bitmap(300, 32), g = Graphics.FromImage(oBitmap)
            For i = 0 To 1
                Dim Args As New DrawItemEventArgs(g, oForm.Font, New Rectangle(0, 0, 300, 32), i, DrawItemState.None)
                oList.GetType().GetMethod("OnDrawItem", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oList, {Args})
                Dim IsFolder As Boolean = oList.Items(i).Name = "sub"
                Assert.Equal(IsFolder, oBitmap.GetPixel(10, 10).ToArgb() = Color.Khaki.ToArgb())
            Next
        End Using
        Container.GetBlobClient(Folder & "/b.txt").Upload(New BinaryData("b"))
        CallHandler(oForm, "bpRefresh_Click")
        WaitFor(Function() Rows(oForm).Length = 3)
        Assert.Equal("Blob list loaded.", Message(oForm))
    End Sub

    ''' <summary>
    ''' The private _Settings object is fetched by reflection, and its SAS signature is spoiled by
    ''' putting X after "&amp;sig=". The test relies on the refresh reading that same object, so
    ''' storage answers 403. The label must turn red and show the code, while the row from the first
    ''' load stays.
    ''' </summary>
    <Fact>
    Public Sub List_FailureShowsTheErrorInRedAndKeepsTheRows()
        Dim oForm = OpenWindow("a.txt")
        Dim Settings As clsPluginSettings = oPI.GetType().GetField("_Settings", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oPI)
        Settings.BlobSASURL = Settings.BlobSASURL.Replace("&sig=", "&sig=X")
        CallHandler(oForm, "bpRefresh_Click")
        WaitFor(Function() Ctl(Of Label)(oForm, "lblError").BackColor = Color.Red)
        Assert.Contains("403", Message(oForm))
        Assert.Equal({"FILE a.txt"}, Rows(oForm))
    End Sub

    <Fact>
    Public Sub DragAndDrop_AttachesEachFile()
        Dim oForm = OpenWindow()
        Dim Files = MakeFiles("a.txt", "b.txt")
        ' Calls Form's protected drag handlers with the given data and returns the Effect they
        ' leave.
        Dim Raise = Function(Name As String, Data As DataObject)
                        Dim e As New DragEventArgs(Data, 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
                        GetType(Form).GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oForm, {e})
                        Return e.Effect
                    End Function
        ' Plain text must be refused, and a file drop must be accepted as a copy.
        Assert.Equal(DragDropEffects.None, Raise("OnDragEnter", New DataObject(DataFormats.Text, "text")))
        Assert.Equal(DragDropEffects.Copy, Raise("OnDragEnter", New DataObject(DataFormats.FileDrop, Files)))
        Raise("OnDragDrop", New DataObject(DataFormats.FileDrop, Files))
        AssertUploaded(oForm, "File attached")
    End Sub

    ''' <summary>Both made files are stored and listed, and the upload's own message shows.</summary>
    Private Sub AssertUploaded(oForm As frmAttachments, ExpectedMessage As String)
        ' The window opens with no rows, so two rows mean both files are listed. StoredNames
        ' sorts, so the upload order does not matter.
        WaitFor(Function() Rows(oForm).Length = 2)
        Assert.Equal({"a.txt", "b.txt"}, StoredNames())
        Assert.Equal(ExpectedMessage, Message(oForm))
    End Sub

    <Fact>
    Public Sub Attach_UploadsEveryFileChosenInTheDialogue()
        Dim oForm = OpenWindow()
        Dim Files = MakeFiles("a.txt", "b.txt")
        WhenDialogShows(Sub(d)
                            ' The editable ComboBox is taken as the file name box. Quoting each
                            ' full path and separating them with spaces asks for several files at
                            ' once.
                            d.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = String.Join(" ", Files.Select(Function(f) $"""{f}"""))
                            ClickButton(d, "Open")
                        End Sub)
        CallHandler(oForm, "AttachFile")
        AssertUploaded(oForm, "File(s) attached.")
    End Sub

    <Fact>
    Public Sub Paste_UploadsTheClipboardsFiles()
        Dim oForm = OpenWindow()
        ' The clipboard holds a file drop of two new files, and both must be uploaded by the
        ' paste.
        Clipboard.SetDataObject(New DataObject(DataFormats.FileDrop, MakeFiles("a.txt", "b.txt")))
        CallHandler(oForm, "PasteAttachment")
        AssertUploaded(oForm, "File(s) attached.")
    End Sub

    <Fact>
    Public Sub Copy_PutsADownloadedFileOnTheClipboard()
        Dim oForm = OpenWindow("a.txt")
        Ctl(Of ListBox)(oForm, "lbBlobItems").SelectedIndex = 0
        CallHandler(oForm, "CopyAttachment")
        WaitFor(Function() Message(oForm) = "Blob copied to clipboard")
        ' The copied file must sit in a sub-folder directly under the TempClipboard folder and
        ' hold the text OpenWindow uploaded.
        Dim Copied As New FileInfo(Clipboard.GetFileDropList()(0))
        Assert.Equal(Project_Public.oApp.AppFilesAndFolders.Folder(enumAppFolder.TempClipboard).FullName, Copied.Directory.Parent.FullName)
        Assert.Equal("content of a.txt", File.ReadAllText(Copied.FullName))
    End Sub

    <Fact>
    Public Sub DownloadAndOpen_DownloadsIntoTheTempFolder()
        Dim oForm = OpenWindow("d.txt")
        Dim Target = Path.Combine(Project_Public.oApp.AppFilesAndFolders.Folder(enumAppFolder.Temp).FullName, "d.txt")
        ' Removes a file from an earlier run, so File.Exists can only turn true after this
        ' download. The wait also needs WIP cleared, so the work has ended.
        File.Delete(Target)
        Ctl(Of ListBox)(oForm, "lbBlobItems").SelectedIndex = 0
        CallHandler(oForm, "DownloadAndOpenBlob")
        WaitFor(Function() File.Exists(Target) AndAlso Not Project_Public.oApp.WIP(""))
        Assert.Equal("content of d.txt", File.ReadAllText(Target))
    End Sub

    <Fact>
    Public Sub DownloadAndOpen_FailedDownloadShowsTheError()
        Dim oForm = OpenWindow("gone.txt")
        ' Deleting the blob after it was listed leaves a row whose download storage answers with
        ' BlobNotFound. WIP must be cleared even on that failure.
        Container.GetBlobClient(Folder & "/gone.txt").Delete()
        Ctl(Of ListBox)(oForm, "lbBlobItems").SelectedIndex = 0
        CallHandler(oForm, "DownloadAndOpenBlob")
        WaitFor(Function() Message(oForm)?.Contains("BlobNotFound"))
        Assert.False(Project_Public.oApp.WIP(""))
    End Sub

    <Theory>
    <InlineData("Yes", 0)>
    <InlineData("No", 1)>
    Public Sub Delete_AsksAndDeletesOnlyOnYes(Answer As String, Left As Integer)
        Dim oForm = OpenWindow("a.txt")
        WhenDialogShows(Sub(d) ClickButton(d, Answer))
        ' The row to delete goes in the sender's Tag, here 0 for the only row.
        CallHandler(oForm, "DeleteBlob", New ToolStripMenuItem With {.Tag = 0})
        Dim Deadline As Date = Now.AddSeconds(2)
        ' After No no message is expected, so the wait ends at the two-second deadline instead.
        ' Left is the number of rows and stored blobs expected afterwards.
        WaitFor(Function() Message(oForm) = "Blob deleted." OrElse (Answer = "No" AndAlso Now > Deadline))
        Assert.Equal(Left, Rows(oForm).Length)
        Assert.Equal(Left, StoredNames().Length)
    End Sub

    <Fact>
    Public Sub Message_HidesAfterFiveSeconds_AndDoneCloses()
        Dim oForm = OpenWindow()
        ' The time is taken after OpenWindow returns, when the load message is already showing. It
        ' must hide between four and seven seconds later, and the Done button must dispose the
        ' window.
        Dim Shown As Date = Now
        WaitFor(Function() Message(oForm) Is Nothing, 10)
        Assert.InRange((Now - Shown).TotalSeconds, 4, 7)
        Ctl(Of Button)(oForm, "btnDone").PerformClick()
        Assert.True(oForm.IsDisposed)
    End Sub
End Class
