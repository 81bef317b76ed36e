' Stand-in for the host program's plug-in interfaces (IBSPI, J2BasePI) and its data layer
' (TELLERIO_DAL), which are not to be had: only the members that the plug-in uses.
Imports System.ComponentModel

Namespace J2BasePI
    Public Interface iJ2BasePI
        Event PropertyGridSettings(obj As Object, e As CancelEventArgs)
        ''' <summary>The host answers GetSetting by filling SettingValue, and stores it on SaveSetting.</summary>
        Event SettingsAction(Plugin As iJ2BasePI, e As PluginSettingsEventArgs)
        Property enuSettingsType As App_Library.enumPluginSettingsType
        Sub PluginInitialized()
    End Interface

    Public Class PluginSettingsEventArgs
        Inherits EventArgs
        Public Enum enumSettingAction
            GetSetting
            SaveSetting
        End Enum
        Public Property SettingAction As enumSettingAction
        Public Property Plugin As iJ2BasePI
        Public Property SettingName As String
        Public Property SettingValue As String
    End Class

    Public Module App_Library
        Public Enum enumPluginSettingsType
            GENERAL
        End Enum
    End Module
End Namespace

Namespace IBSPI
    Public Interface IIBSPI
        Inherits J2BasePI.iJ2BasePI
        ReadOnly Property Name As String
        ReadOnly Property SortOrder As Byte
        ReadOnly Property Enabled As Boolean
        ReadOnly Property AboutAuthor As String
        ReadOnly Property AboutCopyright As String
        ReadOnly Property AboutDescription As String
        ReadOnly Property AboutFullName As String
        ReadOnly Property AboutDate As Date
        ReadOnly Property AboutVersion As Version
        ReadOnly Property DLLFile As String
        ReadOnly Property ContextMenuStrip As ContextMenuStrip
        ReadOnly Property ToolTipText As String
        ReadOnly Property UID As Guid
        ReadOnly Property Logo As Image
    End Interface

    Public Interface iTransactionAttachments
        Property GetSuffixName As String
        Sub HandleAttachment(AppSerial As String, CoNo As String, oTranHead As TELLERIO_DAL.TranHead)
        Function UsePlugin(Ledger As TELLERIO_DAL.enumLedger) As Boolean
    End Interface
End Namespace

Namespace TELLERIO_DAL
    Public Enum enumLedger
        enumSLLedger
        enumPLLedger
        enumNLLedger
    End Enum

    Public Class TranHead
        Public Property THTranCode As String
        Public Property THDocRef As String

        ''' <summary>The transaction's heading: its code and document reference.</summary>
        Public Function ToString3() As String
            Return $"{THTranCode} {THDocRef}"
        End Function
    End Class
End Namespace
