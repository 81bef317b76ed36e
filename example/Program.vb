' Example host: does the part of the host accounting program, which is not to be had. It keeps
' the plug-in's settings as XML in settings.xml beside this program and edits them in a PropertyGrid.
'   ExampleHost settings                    edits the settings
'   ExampleHost LEDGER CoNo TranCode DocRef opens the attachments of one transaction
'                                           (LEDGER: SL sales, PL purchases, NL nominal)
Imports System.ComponentModel
Imports System.IO
Imports J2BasePI
Imports TELLERIO_DAL
Imports Transaction_Attachments_PI

Module Program
    Const K_AppSerial As String = "j2demo001-0001"
    ReadOnly SettingsFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "settings.xml")

    Sub Main(args As String())
        J2Base.Project_Public.oApp.AppIntegrity.AppSerialNo = K_AppSerial
        Dim oPI As New TransactionAttachmentsPlugin()
        AddHandler oPI.SettingsAction, AddressOf SettingsAction
        AddHandler oPI.PropertyGridSettings, AddressOf PropertyGridSettings
        If args.Length = 1 AndAlso args(0) = "settings" Then
            oPI.EditSettings()
        ElseIf args.Length = 4 Then
            Dim Ledger As enumLedger = [Enum].Parse(GetType(enumLedger), $"enum{args(0)}Ledger", True)
            If oPI.UsePlugin(Ledger) Then
                oPI.HandleAttachment(K_AppSerial, args(1), New TranHead With {.THTranCode = args(2), .THDocRef = args(3)})
                If Application.OpenForms.Count > 0 Then Application.Run(Application.OpenForms(0))
            Else
                Console.WriteLine($"Attachments are not used for the {args(0)} ledger.")
            End If
        Else
            Console.WriteLine("Usage: ExampleHost settings | ExampleHost SL|PL|NL CoNo TranCode DocRef")
        End If
    End Sub

    Sub SettingsAction(Plugin As iJ2BasePI, e As PluginSettingsEventArgs)
        If e.SettingAction = PluginSettingsEventArgs.enumSettingAction.GetSetting Then
            e.SettingValue = If(File.Exists(SettingsFile), File.ReadAllText(SettingsFile), Nothing)
        Else
            File.WriteAllText(SettingsFile, e.SettingValue)
        End If
    End Sub

    Sub PropertyGridSettings(obj As Object, e As CancelEventArgs)
        Using oForm As New Form With {.Text = "Transaction Attachments settings", .Width = 600, .Height = 350}
            Dim btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
            oForm.Controls.Add(New PropertyGrid With {.SelectedObject = obj, .Dock = DockStyle.Fill})
            oForm.Controls.Add(btnOK)
            oForm.AcceptButton = btnOK
            e.Cancel = oForm.ShowDialog() <> DialogResult.OK
        End Using
    End Sub
End Module
