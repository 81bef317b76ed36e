' Acts as a host-loaded plugin that opens an attachments window for a ledger transaction and
' decides, per ledger, whether attachments are offered. Its configuration comes from the host
' through the SettingsAction event. GetSettings asks once for the "General" setting as XML and
' caches it in _Settings, which UsePlugin, SortOrder and Enabled then read. EditSettings fetches
' the same XML, lets the host edit it through PropertyGridSettings, and sends it back as a save.
' Every settings request needs a SettingsAction handler attached, or an exception is thrown.
Option Explicit On

Imports IBSPI
Imports TELLERIO_DAL
Imports J2BasePI
Imports NORVORA
Imports NORVORA.J2Dialogue.modDialogues
Imports System.Reflection
Imports System.Windows.Forms
Imports System.ComponentModel

Public Class TransactionAttachmentsPlugin
    Implements IIBSPI
    Implements iTransactionAttachments

    Public Event PropertyGridSettings(obj As Object, e As System.ComponentModel.CancelEventArgs) Implements iJ2BasePI.PropertyGridSettings
    Public Event SettingsAction( ByVal Plugin As J2BasePI.iJ2BasePI,  ByVal e As J2BasePI.PluginSettingsEventArgs) Implements J2BasePI.iJ2BasePI.SettingsAction
    Property enuSettingsType As J2BasePI.App_Library.enumPluginSettingsType = J2BasePI.App_Library.enumPluginSettingsType.GENERAL Implements J2BasePI.iJ2BasePI.enuSettingsType
    Property GetSuffixName As String = "" Implements iTransactionAttachments.GetSuffixName
    Dim _ContextMenuStrip As ContextMenuStrip = Nothing
    ''' <summary>
    ''' Cached settings, filled by the first successful GetSettings call and not replaced
    ''' afterwards; EditSettings saves its own deserialized copy without touching this one.
    ''' </summary>
    Friend _Settings As clsPluginSettings = Nothing

    Public Sub HandleAttachment(AppSerial As String, CoNo As String, oTranHead As TranHead) Implements iTransactionAttachments.HandleAttachment
        Try

            ' Groups files by company and transaction, e.g. company "01", code "SI" and reference
            ' "1001" give "01/SI_1001".
            Dim VirtualDir As String = $"{CoNo}/{oTranHead.THTranCode}_{oTranHead.THDocRef}"
            Dim oAtt As New frmAttachments() With {.oPI=Me, .AppSerial=AppSerial, .VirtualDir=VirtualDir, .HeaderText=oTranHead.ToString3}
            ' Shown modeless, so this method returns while the window stays open; the form holds a
            ' reference to this plugin.
            oAtt.Show()

        Catch ex As Exception
            ' Failures are logged and reported to the user here rather than passed on to the
            ' caller.
            NORVORA.J2Logs.modLog.LogError(ex, Nothing, 0)
            ErrorMsg("Errors encountered while Handling Attachments!", "", Nothing, DialogueIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the matching settings flag for the sales and purchase ledgers, and False for any
    ''' other ledger. The local holds the inverse of that flag and is negated on return: with
    ''' AttachmentsInSalesTransactions True, _UsePlugin becomes False and True is returned.
    ''' </summary>
    Public Function UsePlugin(Ledger As enumLedger) As Boolean Implements iTransactionAttachments.UsePlugin
        Dim _UsePlugin As Boolean = True
        ' Can throw if the host supplies no settings, since GetSettings raises an exception in
        ' that case.
        GetSettings()
        Select Case Ledger
            Case enumLedger.enumSLLedger : _UsePlugin = _Settings.AttachmentsInSalesTransactions = False
            Case enumLedger.enumPLLedger : _UsePlugin = _Settings.AttachmentsInPurchasesTransactions = False
            Case Else : _UsePlugin = True
        End Select
        Return Not _UsePlugin
    End Function

    ''' <summary>
    ''' Handlers answer through the same args object, so callers read SettingValue from it after the
    ''' event returns.
    ''' </summary>
    Friend Sub RaiseSettingAction(ByRef e As PluginSettingsEventArgs)
        If SettingsActionEvent IsNot Nothing Then
            RaiseEvent SettingsAction(Me, e)
        Else
            Throw New Exception("Event 'SettingsAction' is not handled!")
        End If
    End Sub
    Sub EditSettings()

        Dim oSettings As clsPluginSettings = Nothing

        Dim oE As New PluginSettingsEventArgs With {
            .SettingAction = J2BasePI.PluginSettingsEventArgs.enumSettingAction.GetSetting,
            .Plugin = Me, .SettingName = "General"
        }

        RaiseSettingAction(oE)

        If oE.SettingValue IsNot Nothing Then
            oSettings = clsPluginSettings.DeserializeFromXML(oE.SettingValue)
            'settings object to handle validating bool properties
            Dim SettingsPG As New CancelEventArgs() With {.Cancel = True}
            ' Cancel starts True, so the edited settings are saved only if a handler explicitly
            ' clears it.
            RaiseEvent PropertyGridSettings(oSettings, SettingsPG)

            If Not SettingsPG.Cancel Then
                oE.SettingValue = oSettings.SerializeToXML
                ' Reuses the same args, now carrying the new XML, to ask the host to store it.
                oE.SettingAction = J2BasePI.PluginSettingsEventArgs.enumSettingAction.SaveSetting
                RaiseSettingAction(oE)
            End If
        End If
    End Sub

    Private ReadOnly Property Name() As String Implements IBSPI.IIBSPI.Name
        Get
            Return "Transaction Attachments"
        End Get
    End Property

    Private Sub PluginInitialized() Implements J2BasePI.iJ2BasePI.PluginInitialized
    End Sub

    Public ReadOnly Property SortOrder As Byte Implements IBSPI.iIBSPI.SortOrder
        Get
            ' Reading this property or Enabled can load settings and so throw when no handler or
            ' no value is available.
            GetSettings()
            Return _Settings.SortOrder
        End Get
    End Property
    Public ReadOnly Property Enabled As Boolean Implements IBSPI.iIBSPI.Enabled
        Get
            GetSettings()
            Return _Settings.Enabled
        End Get
    End Property
    Public ReadOnly Property AboutAuthor() As String Implements IBSPI.IIBSPI.AboutAuthor
        Get
            Return "NORVORA Limited Development Team"
        End Get
    End Property

    Public ReadOnly Property AboutCopyright() As String Implements IBSPI.IIBSPI.AboutCopyright
        Get
            Return "© NORVORA Limited"
        End Get
    End Property

    Public ReadOnly Property AboutDescription() As String Implements IBSPI.IIBSPI.AboutDescription
        Get
            Return "NORVORA Software Transaction Attachments"
        End Get
    End Property

    Public ReadOnly Property AboutFullName() As String Implements IBSPI.IIBSPI.AboutFullName
        Get
            Return "NORVORA Software Transaction Attachments"
        End Get
    End Property

    Public ReadOnly Property AboutDate() As Date Implements IBSPI.IIBSPI.AboutDate
        Get
            Return  System.Reflection.Assembly.GetExecutingAssembly.LastWriteTime 
        End Get
    End Property

    Public ReadOnly Property AboutVersion() As Version Implements IBSPI.IIBSPI.AboutVersion
        Get
            Return  System.Reflection.Assembly.GetExecutingAssembly.AssemblyVersion 
        End Get
    End Property

    Public ReadOnly Property DLLFile() As String Implements IBSPI.IIBSPI.DLLFile
        Get
            Return New System.IO.FileInfo( System.Reflection.Assembly.GetExecutingAssembly.Location).FullName
        End Get
    End Property

    Public ReadOnly Property ContextMenuStrip() As ContextMenuStrip  Implements IBSPI.iIBSPI.ContextMenuStrip
        Get
            Return _ContextMenuStrip
        End Get
    End Property
    Public ReadOnly Property ToolTipText() As String Implements IBSPI.iIBSPI.ToolTipText
        Get
            ' The tooltip shows the same text as AboutDescription.
            Return AboutDescription
        End Get
    End Property
    Public ReadOnly Property UID() As Guid Implements IBSPI.iIBSPI.UID
        Get
            ' Parsed from a fixed literal, so every read returns the same identifier.
            Return Guid.Parse("914b4198-c898-496b-82fc-6aa0bc1bdc0e")
        End Get
    End Property
    Public ReadOnly Property Logo() As Image Implements IBSPI.iIBSPI.Logo
        Get
            Return My.Resources.J2_Azure_Transaction_Attachments
        End Get
    End Property

    Private Sub GetSettings()
        ' Only the first successful call asks the host; later calls reuse the cache.
        If _Settings Is Nothing Then
            Dim oE As New PluginSettingsEventArgs() With {
                .SettingAction = PluginSettingsEventArgs.enumSettingAction.GetSetting,
            .Plugin=Me, .SettingName="General"
            }
            RaiseSettingAction(oE)
            ' A missing value is an error here, whereas EditSettings simply does nothing in that
            ' case.
            If oE.SettingValue Is Nothing Then
                Throw New Exception("Could not get Settigns for this Plugin!")
            End If
            _Settings = clsPluginSettings.DeserializeFromXML(oE.SettingValue)
        End If
    End Sub

End Class
