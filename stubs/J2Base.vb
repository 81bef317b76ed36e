' Stand-in for the host's J2Base library, which is not to be had: the application object with
' its serial, work-in-progress flag and folders, and the extension methods that the plug-in calls.
Imports System.Reflection

Namespace J2Base
    Public Module Project_Public
        Public oApp As New clsApp
    End Module

    Public Class clsApp
        Public ReadOnly Property AppIntegrity As New clsAppIntegrity
        Public ReadOnly Property AppFilesAndFolders As New clsAppFilesAndFoldersNoApp
        Private _WIP As Boolean

        ''' <summary>Set while work runs: the wait cursor shows until it is cleared.</summary>
        Public Property WIP(Message As String) As Boolean
            Get
                Return _WIP
            End Get
            Set(value As Boolean)
                _WIP = value
                Cursor.Current = If(value, Cursors.WaitCursor, Cursors.Default)
            End Set
        End Property
    End Class

    Public Class clsAppIntegrity
        Public Property AppSerialNo As String = ""
    End Class

    Public Class clsAppFilesAndFoldersNoApp
        Public Enum enumAppFolder
            Temp
            TempClipboard
        End Enum

        ''' <summary>The application's folder of that kind, under the system's temporary folder, made when missing.</summary>
        Public Function Folder(AppFolder As enumAppFolder) As DirectoryInfo
            Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "J2", AppFolder.ToString()))
        End Function
    End Class

    Public Module modExtensions
        <Extension>
        Public Function Left(Text As String, Length As Integer) As String
            Return Strings.Left(Text, Length)
        End Function

        <Extension>
        Public Function EnsureStartsWith(Text As String, Prefix As String) As String
            Return If(Text.StartsWith(Prefix), Text, Prefix & Text)
        End Function

        <Extension>
        Public Function ToFileInfo(FileName As String) As FileInfo
            Return New FileInfo(FileName)
        End Function

        <Extension>
        Public Function CombineFile(oFolder As DirectoryInfo, FileName As String) As FileInfo
            Return New FileInfo(Path.Combine(oFolder.FullName, FileName))
        End Function

        ''' <summary>Makes a new sub-folder with a unique name.</summary>
        <Extension>
        Public Function GetUniqueSubDir(oFolder As DirectoryInfo) As DirectoryInfo
            Return oFolder.CreateSubdirectory(Guid.NewGuid().ToString("N"))
        End Function

        ''' <summary>The message of the exception and of each inner exception, one a line.</summary>
        <Extension>
        Public Function GetFullErrorMessage(ex As Exception) As String
            Dim Message As String = ex.Message
            While ex.InnerException IsNot Nothing
                ex = ex.InnerException
                Message &= Environment.NewLine & ex.Message
            End While
            Return Message
        End Function

        ''' <summary>The calling method's name and its type's name.</summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetCurrentMethodInfo() As Tuple(Of String, String)
            Dim oMethod As MethodBase = New StackFrame(1).GetMethod()
            Return Tuple.Create(oMethod.Name, oMethod.DeclaringType?.FullName)
        End Function
    End Module
End Namespace
