''' <summary>
''' The small "please wait" form shown while the privacy page or an order is being worked on.
''' </summary>
Friend Class FormWorking
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region " Windows Form Designer generated code "

    Friend WithEvents lblWorking As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblWorking = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblWorking
        '
        Me.lblWorking.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblWorking.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWorking.Name = "lblWorking"
        Me.lblWorking.Text = "Working, please wait..."
        Me.lblWorking.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'FormWorking
        '
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(280, 72)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblWorking)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FormWorking"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "CYVETO Registration"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
