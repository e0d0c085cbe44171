Partial Class frmPrivacy
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents webPrivacy As System.Windows.Forms.RichTextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmPrivacy))
        Me.cmdExit = New System.Windows.Forms.Button
        Me.webPrivacy = New System.Windows.Forms.RichTextBox
        Me.SuspendLayout()
        '
        'cmdExit
        '
        Me.cmdExit.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.cmdExit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdExit.Location = New System.Drawing.Point(576, 424)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(80, 23)
        Me.cmdExit.TabIndex = 0
        Me.cmdExit.Text = "Close"
        '
        'webPrivacy
        '
        Me.webPrivacy.Location = New System.Drawing.Point(8, 8)
        Me.webPrivacy.Name = "webPrivacy"
        Me.webPrivacy.Size = New System.Drawing.Size(648, 408)
        Me.webPrivacy.TabIndex = 1
        Me.webPrivacy.Text = ""
        '
        'frmPrivacy
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(664, 454)
        Me.Controls.Add(Me.webPrivacy)
        Me.Controls.Add(Me.cmdExit)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmPrivacy"
        Me.Text = "CYVETO Registration"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
