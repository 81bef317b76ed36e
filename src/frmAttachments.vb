' Shows the blobs stored under one virtual directory and lets the user attach, download and open,
' copy, paste and delete them. Every storage call builds a connection string from the plugin's
' BlobSASURL setting and passes the first nine characters of the app serial number. Upload and
' list calls also pass VirtualDir, so oPI and VirtualDir must be set before the form loads.
' Attach, paste, drop and delete each end by calling RefreshBlobList without a message, which
' rebuilds the owner-drawn list box from storage. A single status label shows info or error text,
' and a one-shot five-second timer hides it.
Imports J2Azure, J2, J2Base, J2Resources
Imports J2.J2Graphics

Public Class frmAttachments
    Inherits myBaseForm

    ''' <summary>
    ''' Trace category used by every Trace.WriteLine in this form, so its errors can be filtered
    ''' together.
    ''' </summary>
    Friend Const K_ThisPluginTraceCategory As String = "J2 Az Attachments PI"

    ''' <summary>
    ''' Bindable pass-through to lblHeader.Text; the property keeps no value of its own.
    ''' </summary>
    <System.ComponentModel.Bindable(True)>
    Public Property HeaderText As String
        Get
            Return Me.lblHeader.Text
        End Get
        Set(value As String)
            Me.lblHeader.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Read by every storage call; if it is still Nothing when the form loads, RefreshBlobList
    ''' throws inside its Try and the error is shown in the status label.
    ''' </summary>
    Public Property oPI As TransactionAttachmentsPlugin = Nothing
    Public Property AppSerial As String = ""
    ''' <summary>
    ''' Passed as the directory argument to the list and upload calls, and read once by DirLevel.
    ''' </summary>
    Public Property VirtualDir As String = ""

    Private Sub btnDone_Click(sender As Object, e As EventArgs) Handles btnDone.Click
        Me.Close()
    End Sub

    Private Sub frmAttachments_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Drop support is enabled and wired when the form loads, and the first list load shows its
        ' "loaded" message.
        Me.AllowDrop = True
        AddHandler Me.DragEnter, AddressOf DragEnterHandler
        AddHandler Me.DragLeave, AddressOf DragLeaveHandler
        AddHandler Me.DragDrop, AddressOf DragDropHandler
        Me.RefreshBlobList()
    End Sub

    Private Sub DragEnterHandler(sender As Object, e As DragEventArgs)
        ' Copy is offered for Explorer file drops or for data in a format named "DragContext";
        ' with None the cursor shows no-drop and DragDrop is not raised.
        If e.Data.GetDataPresent(DataFormats.FileDrop) OrElse e.Data.GetDataPresent("DragContext") Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub DragLeaveHandler(sender As Object, e As EventArgs)
        ' DragLeave is declared with plain EventArgs, so the effect is reset only when the
        ' arguments really are DragEventArgs.
        Dim DragArgs As DragEventArgs = TryCast(e, DragEventArgs)
        If DragArgs IsNot Nothing Then DragArgs.Effect = DragDropEffects.None
    End Sub


    Private Sub bpRefresh_Click(sender As Object, e As EventArgs) Handles bpRefresh.Click
        Me.RefreshBlobList()
    End Sub


    ''' <summary>
    ''' -1 means not yet computed; DirLevel fills it on first read and later changes to VirtualDir
    ''' are not reflected.
    ''' </summary>
    Private _DirLevel As Integer = -1
    Private ReadOnly Property DirLevel As Integer
        Get
            If _DirLevel < 0 Then
                _DirLevel = New Uri(Me.VirtualDir.EnsureStartsWith("//")).Segments.Count + 1
            End If
            Return _DirLevel
        End Get
    End Property

    ''' <summary>
    ''' Keyed by lower-cased file extension, plus the key "folder" for the folder icon; extensions
    ''' keep their leading dot, so the two kinds of keys cannot collide.
    ''' </summary>
    Private _IconCache As New Dictionary(Of String, Icon)
    Private Sub lbBlobItems_DrawItem(sender As Object, e As DrawItemEventArgs) Handles lbBlobItems.DrawItem
        ' Index is -1 when there is no item to paint; only the focus rectangle is drawn then.
        If e.Index >= 0 Then
            ' Ensure that the rendering looks good using antialiasing and cleartype
            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
            e.Graphics.CompositingQuality = Drawing2D.CompositingQuality.HighQuality

            e.DrawBackground()

            Dim ItemText As String = ""
            Dim ItemIcon As Icon = Nothing
            ' Items are only ever added by RefreshBlobList, so every entry is a clsAzureBlobFile.
            Dim oBlob As clsAzureBlobFile = Me.lbBlobItems.Items(e.Index)
            Select Case oBlob.BlobFileType
                Case clsAzureBlobFile.enumBlobFileType.FILE
                    ' The FileInfo is used only for its extension; a name without an extension
                    ' gives an empty key, so all such files share one cached icon.
                    Dim FI As System.IO.FileInfo = oBlob.Name.ToFileInfo
                    ItemText = oBlob.Name

                    'Get Icon for file
                    If Not _IconCache.ContainsKey(FI.Extension.ToLowerInvariant()) Then
                        ItemIcon = FI.Extension.GetIcon()
                        _IconCache.Add(FI.Extension.ToLowerInvariant(), ItemIcon)
                    Else
                        ItemIcon = _IconCache(FI.Extension.ToLowerInvariant())
                    End If

                Case clsAzureBlobFile.enumBlobFileType.FOLDER
                    ItemText = oBlob.Name

                    'Get folder icon
                    Const FolderKey As String = "Folder"
                    If Not _IconCache.ContainsKey(FolderKey.ToLowerInvariant()) Then
                        ItemIcon = GetFolderIcon()
                        _IconCache.Add(FolderKey.ToLowerInvariant(), ItemIcon)
                    Else
                        ItemIcon = _IconCache(FolderKey.ToLowerInvariant())
                    End If

                Case Else
                    ' Any other blob type throws from inside the paint handler.
                    Throw New NotImplementedException($"Blob File of type {[Enum].GetName(GetType(clsAzureBlobFile.enumBlobFileType), oBlob.BlobFileType)} is not yet implem,emnted in method {Reflection.MethodBase.GetCurrentMethod().Name}.")

            End Select

            ' get the item text brush
            Dim itemTextBrush As Brush = New SolidBrush(Me.ForeColor())

            ' Offset the x position of the text to account for the icon
            Dim itemTextOffsetX As Integer = 32

            ' Set the line alignment to be vertically centered
            Dim stringFormat As New StringFormat With {
                .LineAlignment = StringAlignment.Center
                }

            ' Print the text with the new font to graphic
            e.Graphics.DrawString(ItemText, Me.Font(), itemTextBrush, New RectangleF(e.Bounds.X + itemTextOffsetX, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height), stringFormat)
            ' Brush and format are created per item, so they are disposed as soon as the text is
            ' drawn.
            itemTextBrush.Dispose()
            stringFormat.Dispose()

            ' outline each rectangle
            Using oPath As Drawing2D.GraphicsPath = Me.GetPath(e)
                ' Outlines the item with the rounded rectangle built by GetPath, drawn over the
                ' background and text.
                e.Graphics.DrawPath(System.Drawing.Pens.Black, oPath)
            End Using

            ' draw the icon to the left of the text
            Try
                ' Draw the icon 
                If ItemIcon IsNot Nothing Then
                    ' The icon is drawn at its own size at the item's top-left; the 32-pixel text
                    ' offset and the 32-pixel item height leave room for a 32x32 icon, and any
                    ' drawing failure just leaves the icon out.
                    e.Graphics.DrawIcon(ItemIcon, e.Bounds.Location.X, e.Bounds.Location.Y)
                End If

            Catch ex As Exception
                'do nothing. Just don't draw the icon
            End Try
        End If

        ' Draw the focus rectangle on top of everything
        e.DrawFocusRectangle()

    End Sub

    ''' <summary>
    ''' Builds a rounded rectangle from four 10x10 corner arcs joined by CloseAllFigures. Bounds
    ''' X=0, Y=64, Width=200, Height=32 give endX=189 and endY=85, so the right and bottom arcs end
    ''' at 199 and 95, one pixel inside the bounds, and the outline is not clipped.
    ''' </summary>
    Private Function GetPath(e As System.Windows.Forms.DrawItemEventArgs) As System.Drawing.Drawing2D.GraphicsPath

        Dim offset As Integer = 10
        Dim diameter As Integer = 10
        Dim x As Integer = e.Bounds.X
        Dim endX As Integer = e.Bounds.X + e.Bounds.Width - (offset + 1)
        Dim y As Integer = e.Bounds.Y
        Dim endY As Integer = e.Bounds.Y + e.Bounds.Height - (diameter + 1)

        ' Set up path
        Dim path As New System.Drawing.Drawing2D.GraphicsPath()

        ' Draw top left
        path.AddArc(x, y, offset, diameter, 180, 90)

        ' Draw top right
        path.AddArc(endX, y, offset, diameter, 270, 90)

        ' Draw bottom right
        path.AddArc(endX, endY, offset, diameter, 360, 90)

        ' Draw bottom left
        path.AddArc(x, endY, offset, diameter, 90, 90)
        path.CloseAllFigures()

        Return path
    End Function

    Private Sub lbBlobItems_MeasureItem(sender As Object, e As MeasureItemEventArgs) Handles lbBlobItems.MeasureItem
        ' Every row gets the same 32-pixel height, matching the icon size and text offset used in
        ' DrawItem.
        e.ItemHeight = 32
    End Sub

    ''' <summary>
    ''' A right click first selects the row under the cursor because Copy and Download act on
    ''' SelectedItem.
    ''' </summary>
    Private Sub lbBlobItems_MouseUp(sender As Object, e As MouseEventArgs) Handles lbBlobItems.MouseUp
        'show rightclick context menu
        If e.Button = MouseButtons.Right Then
            ' A new menu is built on each right click, so the items always match the current
            ' selection and clipboard.
            Dim cms As New ContextMenuStrip
            Dim index As Integer = lbBlobItems.IndexFromPoint(e.X, e.Y)
            ' IndexFromPoint returns -1 over empty space; then only Paste and Attach are offered
            ' and the selection is left unchanged.
            If index >= 0 AndAlso index <= lbBlobItems.Items.Count - 1 Then
                lbBlobItems.SelectedIndex = index
                cms.Items.Add(New ToolStripMenuItem("Copy", ModuleLibrary.GetResourceImage(J2Resources.enumImages.img_bg01_Copy, New Size(16, 16)).TintImageToAppTheme(), AddressOf CopyAttachment))
            End If
            ' Paste is offered only when the clipboard holds a file drop list, the only format
            ' PasteAttachment uploads.
            If Clipboard.GetDataObject.GetDataPresent(DataFormats.FileDrop) Then
                cms.Items.Add(New ToolStripMenuItem("Paste", ModuleLibrary.GetResourceImage(enumImages.img_bg01_Paste, New Size(16, 16)).TintImageToAppTheme(), AddressOf PasteAttachment))
            End If
            cms.Items.Add(New ToolStripMenuItem("Attach", ModuleLibrary.GetResourceImage(enumImages.img_Paperclip1, New Size(16, 16)).TintImageToAppTheme(), AddressOf AttachFile))
            If index >= 0 AndAlso index <= lbBlobItems.Items.Count - 1 Then
                If cms.Items.Count > 0 Then cms.Items.Add(New ToolStripSeparator())
                cms.Items.Add(New ToolStripMenuItem("Download and Open", ModuleLibrary.GetResourceImage(enumImages.img_bg02_Download, New Size(16, 16)).TintImageToAppTheme(), AddressOf DownloadAndOpenBlob))
                ' The row index is stored in Tag, and DeleteBlob reads it back from the clicked
                ' menu item.
                cms.Items.Add(New ToolStripMenuItem("Delete", ModuleLibrary.GetResourceImage(enumImages.img_bg01_Delete, New Size(16, 16)), AddressOf DeleteBlob) With {.Tag = index})
            End If

            ' Disposed after the clicked item's handler has started, as each right click builds a new menu.
            AddHandler cms.Closed, Sub() cms.BeginInvoke(New MethodInvoker(AddressOf cms.Dispose))
            ' Control.MousePosition is in screen coordinates, which is what ContextMenuStrip.Show
            ' expects.
            cms.Show(Control.MousePosition)

        End If
    End Sub

    ''' <summary>
    ''' A System.Timers.Timer raises Elapsed on a thread-pool thread, which is why ClearMessage
    ''' reaches the label through Invoke.
    ''' </summary>
    Private WithEvents _ResetMessageTimer As New Timers.Timer(5000) 'New Timer with 5 sec interval
    Private Sub ClearMessage() Handles _ResetMessageTimer.Elapsed
        Try
            _ResetMessageTimer.Stop()
            ' Invoke runs the change on the label's UI thread; failures, for example after the
            ' form is closed, are swallowed so the timer thread never throws.
            lblMessage.Invoke(Sub() lblMessage.Visible = False)
        Catch ex As Exception
            ' do nothing
        End Try

    End Sub
    ''' <summary>
    ''' One-shot timer; stopping before starting restarts the countdown, so the newest message
    ''' always stays visible for the full five seconds.
    ''' </summary>
    Private Sub ResetMessageTimer()
        _ResetMessageTimer.AutoReset = False      ' True= To repeat the timer events
        _ResetMessageTimer.Interval = 5000        ' Time in milliseconds between timer events, Set timer for 5 seconds
        _ResetMessageTimer.Stop()
        _ResetMessageTimer.Start()
    End Sub
    ''' <summary>
    ''' Touches the label directly, so it must run on the UI thread; the Async Subs calling it
    ''' resume there after each Await.
    ''' </summary>
    Private Sub SetMessage(strMessage As String)
        lblMessage.BackColor = Color.Transparent
        lblMessage.ForeColor = Color.Blue
        lblMessage.Text = strMessage
        lblMessage.Visible = True
        ResetMessageTimer()
    End Sub
    Private Sub SetError(strErrorMessage As String)
        lblMessage.BackColor = Color.Red
        lblMessage.ForeColor = Color.White
        lblMessage.Text = strErrorMessage
        lblMessage.Visible = True
        ResetMessageTimer()
    End Sub

    ''' <summary>
    ''' Files are uploaded one at a time and a message is shown after each one; a failure skips the
    ''' remaining files, and Finally still refreshes so the list shows what did reach storage.
    ''' </summary>
    Private Async Sub DragDropHandler(sender As Object, e As DragEventArgs)
        Try
            If e.Data.GetDataPresent(DataFormats.FileDrop, False) Then
                Dim strFilenames() As String = e.Data.GetData(DataFormats.FileDrop)
                For Each strFilename In strFilenames
                    Dim oFI As New System.IO.FileInfo(strFilename)
                    If oFI.Exists Then
                        Await AzUploadFileAsync(AzSASUrlGetConnectionString(Me.oPI._Settings.BlobSASURL), Project_Public.oApp.AppIntegrity.AppSerialNo.Left(9), Me.VirtualDir, oFI)
                        Me.SetMessage("File attached")
                    End If
                Next
            End If
        Catch ex As Exception
            Trace.WriteLine($"Error in '{GetCurrentMethodInfo().Item1}': " & ex.Message, K_ThisPluginTraceCategory)
            Me.SetError(ex.Message)
        Finally
            Me.RefreshBlobList(False)
        End Try

    End Sub

    ''' <summary>
    ''' Also handles double-click on the list. The WIP indicator is set before the selection check;
    ''' Exit Sub inside the Try still runs Finally, so it is always cleared.
    ''' </summary>
    Private Async Sub DownloadAndOpenBlob(sender As Object, e As EventArgs) Handles lbBlobItems.DoubleClick
        Try
            Project_Public.oApp.WIP("Download attachment ...") = True
            If Me.lbBlobItems.SelectedItem Is Nothing Then Exit Sub
            ' Downloads into the app Temp folder, and the file is opened only if the download
            ' returned a file that exists.
            Dim Result As System.IO.FileInfo = Await DownloadSelectedBlob(Project_Public.oApp.AppFilesAndFolders.Folder(clsAppFilesAndFoldersNoApp.enumAppFolder.Temp))
            If Result IsNot Nothing Then
                If Result.Exists Then
                    ' Open the downloaded file using the default application
                    Dim psi As New ProcessStartInfo With {
                                        .FileName = Result.FullName,
                                        .UseShellExecute = True,
                                        .Verb = "open"
                                        }
                    ' UseShellExecute with the "open" verb lets the shell pick the application
                    ' registered for the file type.
                    Process.Start(psi)
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine($"Error in '{GetCurrentMethodInfo().Item1}' function: " & ex.GetFullErrorMessage(), K_ThisPluginTraceCategory)
            Me.SetError(ex.Message)
        Finally
            Project_Public.oApp.WIP("") = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when nothing is selected or the download fails; on failure it has already
    ''' shown the error, so callers only need to check for Nothing.
    ''' </summary>
    Private Async Function DownloadSelectedBlob(oFolder As System.IO.DirectoryInfo) As Task(Of System.IO.FileInfo)
        Try
            If Me.lbBlobItems.SelectedItem Is Nothing Then Return Nothing
            Dim oBlob As clsAzureBlobFile = Me.lbBlobItems.SelectedItem
            ' FileInfo.Name keeps only the last segment of the blob name, so "dir/sub/report.pdf"
            ' is saved as oFolder\report.pdf.
            Dim oDLFile As New System.IO.FileInfo(oBlob.oBlob.Name)
            Dim oFile As System.IO.FileInfo = oFolder.CombineFile(oDLFile.Name)
            Dim DownloadResult As System.IO.FileInfo = Await AzDownloadFileAsync(AzSASUrlGetConnectionString(Me.oPI._Settings.BlobSASURL), Project_Public.oApp.AppIntegrity.AppSerialNo.Left(9), oBlob, oFile)
            Me.SetMessage("Blob downloaded")
            Return DownloadResult
        Catch ex As Exception
            Trace.WriteLine($"Error in '{GetCurrentMethodInfo().Item1}' function: " & ex.GetFullErrorMessage(), K_ThisPluginTraceCategory)
            Me.SetError(ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Public Async Sub, so callers cannot await it. Callers in their Finally blocks just start the
    ''' refresh, and the old list stays on screen until the new result arrives.
    ''' </summary>
    Public Async Sub RefreshBlobList(Optional DisplayMessage As Boolean = True)
        Try
            Dim Result As List(Of clsAzureBlobFile) = Await AzListBlobs(AzSASUrlGetConnectionString(oPI._Settings.BlobSASURL), Project_Public.oApp.AppIntegrity.AppSerialNo.Left(9), Me.VirtualDir)
            ' The list is cleared only after the listing succeeds; on failure the previous entries
            ' stay visible beside the error.
            Me.lbBlobItems.Items.Clear()
            For Each oBlobFile In Result
                Me.lbBlobItems.Items.Add(oBlobFile)
            Next
            If DisplayMessage Then Me.SetMessage("Blob list loaded.")
        Catch ex As Exception
            Trace.WriteLine($"Error in '{GetCurrentMethodInfo().Item1}' function: " & ex.Message, K_ThisPluginTraceCategory)
            Me.SetError(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Paths that no longer exist are skipped without a message; one message follows all uploads,
    ''' and a failure stops the rest.
    ''' </summary>
    Private Async Sub AttachFile(sender As Object, e As EventArgs)
        Dim strFilename As String
        Try
            'Open file selection dialog
            Using oDialog As New OpenFileDialog() With {.Multiselect = True}
                If oDialog.ShowDialog() = DialogResult.OK Then
                    For Each strFilename In oDialog.FileNames
                        Dim oFI As New System.IO.FileInfo(strFilename)
                        If oFI.Exists Then
                            Await AzUploadFileAsync(AzSASUrlGetConnectionString(Me.oPI._Settings.BlobSASURL), Project_Public.oApp.AppIntegrity.AppSerialNo.Left(9), Me.VirtualDir, oFI)
                        End If
                    Next
                    Me.SetMessage("File(s) attached.")
                End If
            End Using
        Catch ex As Exception
            Trace.WriteLine($"Error in '{GetCurrentMethodInfo().Item1}' function: " & ex.Message, K_ThisPluginTraceCategory)
            Me.SetError(ex.Message)
        Finally
            Me.RefreshBlobList(False)
        End Try

    End Sub

    Private Async Sub CopyAttachment(Sender As Object, e As EventArgs)
        Try
            ' Each copy downloads into a new unique subfolder, so copying two blobs with the same
            ' name does not overwrite a file that an earlier copy left on the clipboard.
            Dim oFolder As System.IO.DirectoryInfo = Project_Public.oApp.AppFilesAndFolders.Folder(clsAppFilesAndFoldersNoApp.enumAppFolder.TempClipboard).GetUniqueSubDir()
            Dim oFI As System.IO.FileInfo = Await DownloadSelectedBlob(oFolder)
            If oFI Is Nothing Then Exit Sub ' DownloadSelectedBlob has shown its error.
            ' The clipboard refers to the downloaded file by path, so the file has to stay on disk
            ' for a later paste elsewhere.
            Clipboard.SetFileDropList(New Specialized.StringCollection From {oFI.FullName})
            Me.SetMessage("Blob copied to clipboard")
        Catch ex As Exception
            Trace.WriteLine($"Error in '{GetCurrentMethodInfo().Item1}' function: " & ex.Message, K_ThisPluginTraceCategory)
            Me.SetError(ex.Message)
        End Try
    End Sub

    Private Async Sub PasteAttachment(Sender As Object, e As EventArgs)
        Try
            ' The clipboard is read again because it may have changed since the menu was built;
            ' without a file drop list nothing is uploaded, but Finally still refreshes.
            Dim DataObject As IDataObject = Clipboard.GetDataObject
            If DataObject.GetDataPresent(DataFormats.FileDrop) Then
                Dim strFilenames() As String = DataObject.GetData(DataFormats.FileDrop)
                For Each strFilename In strFilenames
                    Dim oFI As New System.IO.FileInfo(strFilename)
                    If oFI.Exists Then
                        Await AzUploadFileAsync(AzSASUrlGetConnectionString(Me.oPI._Settings.BlobSASURL), Project_Public.oApp.AppIntegrity.AppSerialNo.Left(9), Me.VirtualDir, oFI)
                    End If
                Next
                Me.SetMessage("File(s) attached.")
            End If
        Catch ex As Exception
            Trace.WriteLine($"Error in '{GetCurrentMethodInfo().Item1}' function: " & ex.Message, K_ThisPluginTraceCategory)
            Me.SetError(ex.Message)
        Finally
            Me.RefreshBlobList(False)
        End Try
    End Sub

    ''' <summary>
    ''' Sender is the Delete menu item, whose Tag holds the row index captured when the menu was
    ''' built. The row is removed locally after the delete, and Finally reloads the list from
    ''' storage anyway.
    ''' </summary>
    Private Async Sub DeleteBlob(Sender As Object, e As EventArgs)
        Try
            If J2.J2Dialogue.modDialogues.YesNo("Are you sure to delete this attachment?") = DialogResult.Yes Then
                Await AzDeleteBlobAsync(AzSASUrlGetConnectionString(Me.oPI._Settings.BlobSASURL), Project_Public.oApp.AppIntegrity.AppSerialNo.Left(9), Me.lbBlobItems.Items(Sender.Tag))
                Me.lbBlobItems.Items.RemoveAt(Sender.Tag)
                Me.SetMessage("Blob deleted.")
            End If
        Catch ex As Exception
            Trace.WriteLine($"Error in '{GetCurrentMethodInfo().Item1}' function: " & ex.Message, K_ThisPluginTraceCategory)
            Me.SetError(ex.Message)
        Finally
            Me.RefreshBlobList(False)
        End Try
    End Sub


End Class
