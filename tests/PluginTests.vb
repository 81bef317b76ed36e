Imports System.ComponentModel
Imports IBSPI
Imports J2BasePI
Imports TELLERIO_DAL
Imports Transaction_Attachments_PI

''' <summary>Jobs 1 to 4: the plug-in as the host uses it.</summary>
Public Class PluginTests
    Inherits TestHost

    ''' <summary>
    ''' OpenWindow stores the blobs under "01/SI_" followed by the DocRef, so Folder.Substring(6)
    ''' drops those six characters and leaves the DocRef. The heading must therefore be the
    ''' transaction code and the reference joined by one space, and the window's folder must be
    ''' Folder itself.
    ''' </summary>
    <Fact>
    Public Sub HandleAttachment_OpensTheTransactionFolderAndListsIt()
        Dim oForm = OpenWindow("invoice.pdf")
        Assert.Equal($"SI {Folder.Substring(6)}", oForm.HeaderText)
        Assert.Equal(Folder, oForm.VirtualDir)
        Assert.Equal({"FILE invoice.pdf"}, Rows(oForm))
    End Sub

    ''' <summary>
    ''' The test expects HandleAttachment with a Nothing TranHead to show an error box rather than
    ''' throw. The Windows Forms timer from WhenDialogShows ticks inside the box's modal loop and
    ''' clicks OK; after that the call must return without any attachments window left open.
    ''' </summary>
    <Fact>
    Public Sub HandleAttachment_ShowsAnErrorAndDoesNotRethrow()
        Dim Shown As Form = Nothing
        WhenDialogShows(Sub(d)
                            Shown = d
                            ClickButton(d, "OK")
                        End Sub)
        oPI.HandleAttachment(Serial, "01", Nothing)
        Assert.NotNull(Shown)
        Assert.Empty(Application.OpenForms.OfType(Of frmAttachments))
    End Sub

    ''' <summary>
    ''' Only the purchases flag is switched off, and the Replace finds it only if settings.xml has
    ''' that element set to true. Sales keeps its true value. The nominal ledger must give False,
    ''' and clsPluginSettings has no flag for that ledger.
    ''' </summary>
    <Fact>
    Public Sub UsePlugin_GivesTheLedgersFlag()
        SettingsXML = SettingsXML.Replace("<AttachmentsInPurchasesTransactions>true", "<AttachmentsInPurchasesTransactions>false")
        Assert.True(oPI.UsePlugin(enumLedger.enumSLLedger))
        Assert.False(oPI.UsePlugin(enumLedger.enumPLLedger))
        Assert.False(oPI.UsePlugin(enumLedger.enumNLLedger))
    End Sub

    ''' <summary>
    ''' Each entry records the action, SettingName and whether the sender is the plug-in itself.
    ''' Exactly one GetSetting and then one SaveSetting, both named "General", are expected. The
    ''' grid handler changes the object it is given and clears Cancel, so the XML that TestHost's
    ''' handler stored must carry SortOrder 7.
    ''' </summary>
    <Fact>
    Public Sub EditSettings_SavesWhatTheGridChanged()
        Dim Names As New List(Of String)
        AddHandler oPI.SettingsAction, Sub(p, e) Names.Add($"{e.SettingAction} {e.SettingName} {p Is oPI}")
        AddHandler oPI.PropertyGridSettings,
            Sub(obj, e)
                CType(obj, clsPluginSettings).SortOrder = 7
                e.Cancel = False
            End Sub
        oPI.EditSettings()
        Assert.Equal({"GetSetting General True", "SaveSetting General True"}, Names)
        Assert.Equal(7, clsPluginSettings.DeserializeFromXML(SettingsXML).SortOrder)
    End Sub

    ''' <summary>
    ''' The grid handler leaves Cancel untouched, and the test expects no save from that. With
    ''' SettingsXML set to Nothing, the second call must neither show the grid nor save, so both
    ''' counts stay where the first call left them.
    ''' </summary>
    <Fact>
    Public Sub EditSettings_SavesNothingWhenCancelledOrNotStored()
        Dim Saves As Integer = 0, Shown As Integer = 0
        AddHandler oPI.SettingsAction, Sub(p, e) If e.SettingAction = PluginSettingsEventArgs.enumSettingAction.SaveSetting Then Saves += 1
        AddHandler oPI.PropertyGridSettings, Sub(obj, e) Shown += 1
        oPI.EditSettings()
        Assert.Equal((1, 0), (Shown, Saves))
        SettingsXML = Nothing
        oPI.EditSettings()
        Assert.Equal((1, 0), (Shown, Saves))
    End Sub

    <Fact>
    Public Sub Identity_ForThePluginList()
        Dim oIBS As IIBSPI = oPI
        Assert.Equal("Transaction Attachments", oIBS.Name)
        Assert.Equal("NORVORA Software Transaction Attachments", oIBS.ToolTipText)
        Assert.Equal(GetType(TransactionAttachmentsPlugin).Assembly.GetName().Version, oIBS.AboutVersion)
        Assert.Equal(File.GetLastWriteTime(oIBS.DLLFile), oIBS.AboutDate)
        Assert.EndsWith("TransactionAttachmentsPI.dll", oIBS.DLLFile)
        Assert.Equal(New Guid("914b4198-c898-496b-82fc-6aa0bc1bdc0e"), oIBS.UID)
        Assert.NotNull(oIBS.Logo)
        Assert.True(oIBS.Enabled)
        Assert.Equal(1, oIBS.SortOrder)
    End Sub

    ''' <summary>
    ''' Reading Enabled while GetSetting answers Nothing must throw. A new plug-in with no
    ''' SettingsAction handler must throw as soon as SortOrder is read. ThrowsAny accepts any
    ''' exception type, so only the messages are checked.
    ''' </summary>
    <Fact>
    Public Sub Settings_ErrorsWhenNotStoredOrNotHandled()
        SettingsXML = Nothing
        Assert.Equal("Could not get Settigns for this Plugin!", Assert.ThrowsAny(Of Exception)(Function() oPI.Enabled).Message)
        Assert.Equal("Event 'SettingsAction' is not handled!", Assert.ThrowsAny(Of Exception)(Function() New TransactionAttachmentsPlugin().SortOrder).Message)
    End Sub
End Class
