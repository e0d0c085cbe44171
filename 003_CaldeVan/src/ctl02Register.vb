''' <summary>
''' Wizard page 2: enter a registration key, or go on to buy one.
''' </summary>
Friend Class ctl02Register
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The computer ID is shown so a key can be made for this computer.
        lblPCID.Text = "Your computer ID is " & gobjDataColl.txtPCID & ". A registration key is made for this computer."
    End Sub

    Public Function SaveData() As Collection
        ' The wizard's shared PageValues helper gathers this page's values.
        Return frmWizard.PageValues(Me)
    End Function

    Public Function Valid() As Boolean
        ' With the buy option chosen, nothing on this page needs checking.
        If Not optKey.Checked Then Return True
        ' CheckFilled returns True when the box is empty and marks it through errValid, hence the
        ' Not.
        Return Not CheckFilled(txtRegBox, errValid)
    End Function

    Private Sub optKey_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optKey.CheckedChanged
        ' The designer starts with the box disabled and optBuy checked, so a key can be typed only
        ' after choosing that option.
        txtRegBox.Enabled = optKey.Checked
    End Sub

#Region " Windows Form Designer generated code "

    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents optKey As System.Windows.Forms.RadioButton
    Friend WithEvents txtRegBox As System.Windows.Forms.TextBox
    Friend WithEvents optBuy As System.Windows.Forms.RadioButton
    Friend WithEvents lblPCID As System.Windows.Forms.Label
    Friend WithEvents errValid As System.Windows.Forms.ErrorProvider
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblTitle = New System.Windows.Forms.Label
        Me.optKey = New System.Windows.Forms.RadioButton
        Me.txtRegBox = New System.Windows.Forms.TextBox
        Me.optBuy = New System.Windows.Forms.RadioButton
        Me.lblPCID = New System.Windows.Forms.Label
        Me.errValid = New System.Windows.Forms.ErrorProvider
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(8, 8)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(456, 24)
        Me.lblTitle.Text = "Register your copy"
        '
        'optKey
        '
        Me.optKey.Location = New System.Drawing.Point(24, 56)
        Me.optKey.Name = "optKey"
        Me.optKey.Size = New System.Drawing.Size(424, 20)
        Me.optKey.Text = "I have a registration key:"
        '
        'txtRegBox
        '
        Me.txtRegBox.Enabled = False
        Me.txtRegBox.Location = New System.Drawing.Point(44, 80)
        Me.txtRegBox.Name = "txtRegBox"
        Me.txtRegBox.Size = New System.Drawing.Size(240, 20)
        '
        'optBuy
        '
        Me.optBuy.Checked = True
        Me.optBuy.Location = New System.Drawing.Point(24, 120)
        Me.optBuy.Name = "optBuy"
        Me.optBuy.Size = New System.Drawing.Size(424, 20)
        Me.optBuy.Text = "I want to buy a licence: enter my details and order"
        '
        'lblPCID
        '
        Me.lblPCID.Location = New System.Drawing.Point(24, 168)
        Me.lblPCID.Name = "lblPCID"
        Me.lblPCID.Size = New System.Drawing.Size(424, 32)
        '
        'ctl02Register
        '
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblTitle, Me.optKey, Me.txtRegBox, Me.optBuy, Me.lblPCID})
        Me.Name = "ctl02Register"
        Me.Size = New System.Drawing.Size(472, 368)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
