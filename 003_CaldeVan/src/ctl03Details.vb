''' <summary>
''' Wizard page 3: the buyer's name, company and contact details for the order.
''' </summary>
Friend Class ctl03Details
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The values are gathered by the wizard's shared PageValues helper.
    ''' </summary>
    Public Function SaveData() As Collection
        Return frmWizard.PageValues(Me)
    End Function

    Public Function Valid() As Boolean
        ' Or, not OrElse, so both name boxes are always checked and each empty one is marked at
        ' the same time.
        Dim bolError As Boolean = CheckFilled(txtFirstName, errValid) Or CheckFilled(txtLastName, errValid)
        ' An empty email is marked by CheckFilled. Only non-empty text is then checked for format,
        ' on its trimmed value.
        If CheckFilled(txtEmail, errValid) Then
            bolError = True
        ElseIf Not ValidEmail(txtEmail.Text.Trim) Then
            errValid.SetError(txtEmail, "Please enter a valid email address.")
            bolError = True
        End If
        Return Not bolError
    End Function

#Region " Windows Form Designer generated code "

    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents txtFirstName As System.Windows.Forms.TextBox
    Friend WithEvents txtLastName As System.Windows.Forms.TextBox
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
    Friend WithEvents errValid As System.Windows.Forms.ErrorProvider
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblTitle = New System.Windows.Forms.Label
        Me.errValid = New System.Windows.Forms.ErrorProvider
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(8, 8)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(456, 24)
        Me.lblTitle.Text = "Your details (* must be filled)"
        Me.Controls.Add(Me.lblTitle)
        '
        'Fields
        '
        Me.txtFirstName = frmWizard.AddField(Me, "txtFirstName", "First name: *", 8, 48, 120)
        Me.txtLastName = frmWizard.AddField(Me, "txtLastName", "Last name: *", 8, 76, 120)
        frmWizard.AddField(Me, "txtCompanyName", "Company:", 8, 104, 120)
        frmWizard.AddField(Me, "txtPosition", "Position:", 8, 132, 120)
        frmWizard.AddField(Me, "txtIndustry", "Industry:", 8, 160, 120)
        Me.txtEmail = frmWizard.AddField(Me, "txtEmail", "Email: *", 8, 200, 344)
        frmWizard.AddField(Me, "txtwww", "Web site:", 8, 228, 344)
        frmWizard.AddField(Me, "txtPhoneWork", "Phone (work):", 236, 48, 120)
        frmWizard.AddField(Me, "txtPhoneHome", "Phone (home):", 236, 76, 120)
        frmWizard.AddField(Me, "txtMobile", "Mobile:", 236, 104, 120)
        frmWizard.AddField(Me, "txtFaxWork", "Fax (work):", 236, 132, 120)
        frmWizard.AddField(Me, "txtFaxHome", "Fax (home):", 236, 160, 120)
        '
        'ctl03Details
        '
        Me.BackColor = System.Drawing.Color.White
        Me.Name = "ctl03Details"
        Me.Size = New System.Drawing.Size(472, 368)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
