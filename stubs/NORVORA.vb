' Stand-in for the host's NORVORA libraries (dialogues, log and assembly helpers), which are not
' to be had: dialogues are real message boxes and errors are written to standard error.
Imports System.Reflection

Namespace NORVORA
    Public Module modAssembly
        <Extension>
        Public Function LastWriteTime(oAssembly As Assembly) As Date
            Return File.GetLastWriteTime(oAssembly.Location)
        End Function

        <Extension>
        Public Function AssemblyVersion(oAssembly As Assembly) As Version
            Return oAssembly.GetName().Version
        End Function
    End Module
End Namespace

Namespace NORVORA.J2Dialogue
    Public Module modDialogues
        Public Enum DialogueIcon
            [Error]
        End Enum

        Public Function ErrorMsg(Message As String, Optional Title As String = "", Optional Owner As IWin32Window = Nothing, Optional Icon As DialogueIcon = DialogueIcon.Error) As DialogResult
            Return MessageBox.Show(Owner, Message, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Function
    End Module
End Namespace

Namespace NORVORA.J2Logs
    Public Module modLog
        Public Sub LogError(ex As Exception, Optional Details As String = Nothing, Optional Level As Integer = 0)
            Console.Error.WriteLine($"{Now:s} error (level {Level}): {ex}{If(Details Is Nothing, "", " " & Details)}")
        End Sub
    End Module
End Namespace

Namespace J2.J2Dialogue
    Public Module modDialogues
        Public Function YesNo(Message As String) As DialogResult
            Return MessageBox.Show(Message, "", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        End Function
    End Module
End Namespace
