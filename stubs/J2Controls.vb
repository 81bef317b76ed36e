' Stand-in for the host's J2 controls, image library (J2Resources) and graphics helpers
' (J2.J2Graphics), which are not to be had: plain Windows Forms controls with the properties
' that the designer sets, and blank placeholder images and icons drawn here.
Imports System.ComponentModel
Imports J2.J2Graphics

Namespace J2
    Public Class myBaseForm
        Inherits Form
        Public Enum enumFormSecurityLevel
            Off
        End Enum
        Public Property SecurityLevel As enumFormSecurityLevel
        Public Property UserLevel As User.UserLevelFlag
    End Class

    Public Class User
        <Flags>
        Public Enum UserLevelFlag
            None = 0
        End Enum
    End Class

    Public Class myCommonButton
        Inherits Button
        Public Enum enumCommonButtons
            OK
        End Enum
        Private _CommonButtonText As enumCommonButtons
        Public Property CommonButtonText As enumCommonButtons
            Get
                Return _CommonButtonText
            End Get
            Set(value As enumCommonButtons)
                _CommonButtonText = value
                Me.Text = value.ToString()
            End Set
        End Property
    End Class

    Public Class myListBox
        Inherits ListBox
        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub
    End Class

    Public Class myLabel
        Inherits Label
    End Class

    Public Class myPictureButton
        Inherits PictureBox
        Private _ImageResource As J2Resources.enumImages
        Private _ImageResourceSize As New Size(16, 16)
        Public Property OnlyNonTransparentAreasAreClickable As Boolean
        Public Property ShadowSize As Size

        Public Property ImageResource As J2Resources.enumImages
            Get
                Return _ImageResource
            End Get
            Set(value As J2Resources.enumImages)
                _ImageResource = value
                Me.Image = J2Resources.GetResourceImage(value, _ImageResourceSize)
            End Set
        End Property

        Public Property ImageResourceSize As Size
            Get
                Return _ImageResourceSize
            End Get
            Set(value As Size)
                _ImageResourceSize = value
                Me.Image = J2Resources.GetResourceImage(_ImageResource, value)
            End Set
        End Property
    End Class
End Namespace

Namespace J2Resources
    Public Enum enumImages
        img_bg01_Copy
        img_bg01_Paste
        img_bg01_Delete
        img_bg02_Download
        img_bg02_Refresh
        img_Paperclip1
    End Enum

    Public Module ModuleLibrary
        ''' <summary>The host's image library is not here: a blank outlined square of the asked size.</summary>
        Public Function GetResourceImage(Image As enumImages, Size As Size) As Image
            Return DrawPlaceholder(Size, Color.Transparent, "")
        End Function
    End Module
End Namespace

Namespace J2.J2Graphics
    Public Module modGraphics
        ''' <summary>The host's themes are not here, so the image is kept as it is.</summary>
        <Extension>
        Public Function TintImageToAppTheme(oImage As Image) As Image
            Return oImage
        End Function

        ''' <summary>The system's icons for file types are not here: a page that names the extension.</summary>
        <Extension>
        Public Function GetIcon(Extension As String) As Icon
            Return Icon.FromHandle(DrawPlaceholder(New Size(32, 32), Color.White, Extension.TrimStart("."c)).GetHicon())
        End Function

        Public Function GetFolderIcon() As Icon
            Return Icon.FromHandle(DrawPlaceholder(New Size(32, 32), Color.Khaki, "").GetHicon())
        End Function

        Friend Function DrawPlaceholder(Size As Size, Fill As Color, Text As String) As Bitmap
            Dim oBitmap As New Bitmap(Size.Width, Size.Height)
            Using g As Graphics = Graphics.FromImage(oBitmap), oFont As New Font(FontFamily.GenericSansSerif, 7)
                g.Clear(Fill)
                g.DrawRectangle(Pens.Gray, 0, 0, Size.Width - 1, Size.Height - 1)
                g.DrawString(Text, oFont, Brushes.Black, 2, Size.Height \ 3)
            End Using
            Return oBitmap
        End Function
    End Module
End Namespace
