<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAttachments
    Inherits J2.myBaseForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnDone = New J2.myCommonButton()
        Me.lbBlobItems = New J2.myListBox(Me.components)
        Me.bpRefresh = New J2.myPictureButton()
        Me.lblHeader = New J2.myLabel()
        Me.lblMessage = New J2.myLabel()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 215.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.btnDone, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.lbBlobItems, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.bpRefresh, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.lblHeader, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblMessage, 0, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(800, 450)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'btnDone
        '
        Me.btnDone.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDone.AutoSize = True
        Me.btnDone.CommonButtonText = J2.myCommonButton.enumCommonButtons.OK
        Me.btnDone.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnDone.Location = New System.Drawing.Point(743, 421)
        Me.btnDone.Name = "btnDone"
        Me.btnDone.Size = New System.Drawing.Size(54, 26)
        Me.btnDone.TabIndex = 1
        Me.btnDone.UseVisualStyleBackColor = True
        '
        'lbBlobItems
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.lbBlobItems, 2)
        Me.lbBlobItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbBlobItems.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.lbBlobItems.FormattingEnabled = True
        Me.lbBlobItems.Location = New System.Drawing.Point(3, 19)
        Me.lbBlobItems.Name = "lbBlobItems"
        Me.lbBlobItems.Size = New System.Drawing.Size(794, 383)
        Me.lbBlobItems.TabIndex = 2
        '
        'bpRefresh
        '
        Me.bpRefresh.AutoSize = True
        Me.bpRefresh.ImageResource = J2Resources.enumImages.img_bg02_Refresh
        Me.bpRefresh.ImageResourceSize = New System.Drawing.Size(20, 20)
        Me.bpRefresh.Location = New System.Drawing.Point(3, 421)
        Me.bpRefresh.Name = "bpRefresh"
        Me.bpRefresh.OnlyNonTransparentAreasAreClickable = False
        Me.bpRefresh.ShadowSize = New System.Drawing.Size(1, 2)
        Me.bpRefresh.Size = New System.Drawing.Size(22, 24)
        Me.bpRefresh.TabIndex = 3
        '
        'lblHeader
        '
        Me.lblHeader.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.lblHeader, 2)
        Me.lblHeader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeader.Location = New System.Drawing.Point(3, 0)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(794, 16)
        Me.lblHeader.TabIndex = 4
        Me.lblHeader.Text = "MyLabel1"
        Me.lblHeader.UseMnemonic = False
        '
        'lblMessage
        '
        Me.lblMessage.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.lblMessage, 2)
        Me.lblMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMessage.Location = New System.Drawing.Point(3, 405)
        Me.lblMessage.Name = "lblError"
        Me.lblMessage.Size = New System.Drawing.Size(794, 13)
        Me.lblMessage.TabIndex = 5
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmAttachments
        '
        Me.AcceptButton = Me.btnDone
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAttachments"
        Me.SecurityLevel = J2.myBaseForm.enumFormSecurityLevel.Off
        Me.Text = "Attachments"
        Me.UserLevel = CType(15, J2.User.UserLevelFlag)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents btnDone As J2.myCommonButton
    Friend WithEvents lbBlobItems As J2.myListBox
    Friend WithEvents bpRefresh As J2.myPictureButton
    Friend WithEvents lblHeader As J2.myLabel
    Friend WithEvents lblMessage As J2.myLabel
End Class
