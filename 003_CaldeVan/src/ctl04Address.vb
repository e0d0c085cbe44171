''' <summary>
''' Wizard page 4: the buyer's addresses and feedback for the order.
''' </summary>
Friend Class ctl04Address
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The wizard's shared PageValues helper collects the values of every field created by
    ''' AddField.
    ''' </summary>
    Public Function SaveData() As Collection
        Return frmWizard.PageValues(Me)
    End Function

    Public Function Valid() As Boolean
        ' Or evaluates all four checks, so every empty required field is marked at once. The
        ' postal address fields are optional and are not checked.
        Return Not (CheckFilled(txtStreet, errValid) Or CheckFilled(txtSuburb, errValid) Or CheckFilled(txtPostCode, errValid) Or CheckFilled(txtCountry, errValid))
    End Function

#Region " Windows Form Designer generated code "

    Friend WithEvents lblBusiness As System.Windows.Forms.Label
    Friend WithEvents lblPostal As System.Windows.Forms.Label
    ''' <summary>
    ''' Only the required fields and the comments box are kept in fields. The rest are reached only
    ''' through the page's Controls, after AddField creates them.
    ''' </summary>
    Friend WithEvents txtStreet As System.Windows.Forms.TextBox
    Friend WithEvents txtSuburb As System.Windows.Forms.TextBox
    Friend WithEvents txtPostCode As System.Windows.Forms.TextBox
    Friend WithEvents txtCountry As System.Windows.Forms.TextBox
    Friend WithEvents txtComments As System.Windows.Forms.TextBox
    Friend WithEvents chkNoEmail As System.Windows.Forms.CheckBox
    Friend WithEvents chkNoPost As System.Windows.Forms.CheckBox
    Friend WithEvents chkNoFax As System.Windows.Forms.CheckBox
    Friend WithEvents errValid As System.Windows.Forms.ErrorProvider
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblBusiness = New System.Windows.Forms.Label
        Me.lblPostal = New System.Windows.Forms.Label
        Me.chkNoEmail = New System.Windows.Forms.CheckBox
        Me.chkNoPost = New System.Windows.Forms.CheckBox
        Me.chkNoFax = New System.Windows.Forms.CheckBox
        Me.errValid = New System.Windows.Forms.ErrorProvider
        Me.SuspendLayout()
        '
        'lblBusiness
        '
        Me.lblBusiness.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBusiness.Location = New System.Drawing.Point(8, 8)
        Me.lblBusiness.Name = "lblBusiness"
        Me.lblBusiness.Size = New System.Drawing.Size(224, 16)
        Me.lblBusiness.Text = "Business/home address (*)"
        '
        'lblPostal
        '
        Me.lblPostal.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPostal.Location = New System.Drawing.Point(236, 8)
        Me.lblPostal.Name = "lblPostal"
        Me.lblPostal.Size = New System.Drawing.Size(224, 16)
        Me.lblPostal.Text = "Postal address (if different)"
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblBusiness, Me.lblPostal})
        '
        'Fields
        '
        Me.txtStreet = frmWizard.AddField(Me, "txtStreet", "Street: *", 8, 28, 120)
        Me.txtSuburb = frmWizard.AddField(Me, "txtSuburb", "Suburb: *", 8, 54, 120)
        frmWizard.AddField(Me, "txtState", "State:", 8, 80, 120)
        Me.txtPostCode = frmWizard.AddField(Me, "txtPostCode", "Postcode: *", 8, 106, 120)
        Me.txtCountry = frmWizard.AddField(Me, "txtCountry", "Country: *", 8, 132, 120)
        frmWizard.AddField(Me, "txtStreet2", "Street:", 236, 28, 120)
        frmWizard.AddField(Me, "txtSuburb2", "Suburb:", 236, 54, 120)
        frmWizard.AddField(Me, "txtState2", "State:", 236, 80, 120)
        frmWizard.AddField(Me, "txtPostcode2", "Postcode:", 236, 106, 120)
        frmWizard.AddField(Me, "txtCountry2", "Country:", 236, 132, 120)
        frmWizard.AddField(Me, "txtFindUs", "Found us by:", 8, 172, 344)
        frmWizard.AddField(Me, "txtSearchEngine", "Search engine:", 8, 198, 344)
        Me.txtComments = frmWizard.AddField(Me, "txtComments", "Comments:", 8, 224, 344)
        Me.txtComments.Multiline = True
        Me.txtComments.Height = 80
        '
        'chkNoEmail
        '
        Me.chkNoEmail.Location = New System.Drawing.Point(8, 316)
        Me.chkNoEmail.Name = "chkNoEmail"
        Me.chkNoEmail.Size = New System.Drawing.Size(148, 20)
        Me.chkNoEmail.Text = "Never email me news"
        '
        'chkNoPost
        '
        Me.chkNoPost.Location = New System.Drawing.Point(160, 316)
        Me.chkNoPost.Name = "chkNoPost"
        Me.chkNoPost.Size = New System.Drawing.Size(148, 20)
        Me.chkNoPost.Text = "Never post me news"
        '
        'chkNoFax
        '
        Me.chkNoFax.Location = New System.Drawing.Point(312, 316)
        Me.chkNoFax.Name = "chkNoFax"
        Me.chkNoFax.Size = New System.Drawing.Size(148, 20)
        Me.chkNoFax.Text = "Never fax me news"
        '
        'ctl04Address
        '
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.chkNoEmail, Me.chkNoPost, Me.chkNoFax})
        Me.Name = "ctl04Address"
        Me.Size = New System.Drawing.Size(472, 368)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
