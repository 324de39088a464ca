Namespace Updater
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ApplicationUpdaterNotificationBox
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PicCurrent = New System.Windows.Forms.PictureBox
        Me.PicNew = New System.Windows.Forms.PictureBox
        CType(Me.PicCurrent, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PicNew, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PicCurrent
        '
        Me.PicCurrent.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.PicCurrent.Image = My.Resources.Resources.nav_plain_green
        Me.PicCurrent.Location = New System.Drawing.Point(8, 8)
        Me.PicCurrent.Name = "PicCurrent"
        Me.PicCurrent.Size = New System.Drawing.Size(16, 16)
        Me.PicCurrent.TabIndex = 0
        Me.PicCurrent.TabStop = False
        '
        'PicNew
        '
        Me.PicNew.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.PicNew.Image = My.Resources.Resources.nav_plain_green
        Me.PicNew.Location = New System.Drawing.Point(8, 8)
        Me.PicNew.Name = "PicNew"
        Me.PicNew.Size = New System.Drawing.Size(16, 16)
        Me.PicNew.TabIndex = 1
        Me.PicNew.TabStop = False
        '
        'ApplicationUpdaterNotificationBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PicNew)
        Me.Controls.Add(Me.PicCurrent)
        Me.Name = "ApplicationUpdaterNotificationBox"
        Me.Size = New System.Drawing.Size(32, 32)
        CType(Me.PicCurrent, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PicNew, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PicCurrent As System.Windows.Forms.PictureBox
    Friend WithEvents PicNew As System.Windows.Forms.PictureBox

End Class
End Namespace
