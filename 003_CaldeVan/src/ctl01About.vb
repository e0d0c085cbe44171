''' <summary>
''' Wizard page 1: the about page.
''' </summary>
Friend Class ctl01About
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' The labels are set once, at construction, from gobjDataColl. Reopening the about page is
    ''' what shows a changed status.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        lblProductName.Text = gobjDataColl.txtProductName
        lblVersion.Text = gobjDataColl.txtProductVersion
        lblFeatures.Text = gobjDataColl.txtProductFeatures
        Select Case gobjDataColl.strIsRegistered
            Case "Registered"
                Dim objX As New PublicMethods
                lblStatus.Text = "Registered"
                ' The owner's name comes from the RegisteredTo row of the XML file, not from
                ' gobjDataColl.
                lblRegisteredTo.Text = "Registered to: " & objX.ReadXMLFile(XMLRowNumber.RegisteredTo)
            Case "Trialling"
                ' Example: a 30-use trial with no use counted gives "Trialling, 30 uses left", as
                ' the tests expect.
                lblStatus.Text = "Trialling, " & gobjDataColl.intNoOfUses & IIf(gobjDataColl.strUsesType = enumRegisterType.Days, " days", " uses") & " left"
                lblRegisteredTo.Text = "Not registered"
            ' Any other status, including "DeniedUserAgreement", is shown as an ended trial.
            Case Else
                lblStatus.Text = "Unregistered, the trial is over"
                lblRegisteredTo.Text = "Not registered"
        End Select
    End Sub

    ''' <summary>
    ''' The about page has nothing to save and never blocks Next.
    ''' </summary>
    Public Function SaveData() As Collection
        Return New Collection
    End Function

    Public Function Valid() As Boolean
        Return True
    End Function

    Private Sub lnkDocumentation_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkDocumentation.LinkClicked
        ' Hands the link to xdg-open, which opens it with the desktop's default handler.
        Process.Start("xdg-open", gobjDataColl.strProductDocoLink)
    End Sub

    Private Sub lnkProducts_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkProducts.LinkClicked
        Process.Start("xdg-open", gobjDataColl.strCYVETOProductsLink)
    End Sub

    Private Sub lnkPrivacy_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkPrivacy.LinkClicked
        ' Opening the privacy policy is handed entirely to frmPrivacy.ShowPolicy.
        Dim objPrivacy As New frmPrivacy
        objPrivacy.ShowPolicy()
    End Sub

#Region " Windows Form Designer generated code "

    Friend WithEvents lblProductName As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblFeatures As System.Windows.Forms.Label
    Friend WithEvents lblStatusTitle As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblRegisteredTo As System.Windows.Forms.Label
    Friend WithEvents lnkDocumentation As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkProducts As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkPrivacy As System.Windows.Forms.LinkLabel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblProductName = New System.Windows.Forms.Label
        Me.lblVersion = New System.Windows.Forms.Label
        Me.lblFeatures = New System.Windows.Forms.Label
        Me.lblStatusTitle = New System.Windows.Forms.Label
        Me.lblStatus = New System.Windows.Forms.Label
        Me.lblRegisteredTo = New System.Windows.Forms.Label
        Me.lnkDocumentation = New System.Windows.Forms.LinkLabel
        Me.lnkProducts = New System.Windows.Forms.LinkLabel
        Me.lnkPrivacy = New System.Windows.Forms.LinkLabel
        Me.SuspendLayout()
        '
        'lblProductName
        '
        Me.lblProductName.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProductName.Location = New System.Drawing.Point(16, 16)
        Me.lblProductName.Name = "lblProductName"
        Me.lblProductName.Size = New System.Drawing.Size(440, 28)
        '
        'lblVersion
        '
        Me.lblVersion.Location = New System.Drawing.Point(16, 48)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(440, 16)
        '
        'lblFeatures
        '
        Me.lblFeatures.Location = New System.Drawing.Point(16, 76)
        Me.lblFeatures.Name = "lblFeatures"
        Me.lblFeatures.Size = New System.Drawing.Size(440, 80)
        '
        'lblStatusTitle
        '
        Me.lblStatusTitle.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatusTitle.Location = New System.Drawing.Point(16, 168)
        Me.lblStatusTitle.Name = "lblStatusTitle"
        Me.lblStatusTitle.Size = New System.Drawing.Size(64, 16)
        Me.lblStatusTitle.Text = "Status:"
        '
        'lblStatus
        '
        Me.lblStatus.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.Location = New System.Drawing.Point(80, 168)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(376, 16)
        '
        'lblRegisteredTo
        '
        Me.lblRegisteredTo.Location = New System.Drawing.Point(80, 188)
        Me.lblRegisteredTo.Name = "lblRegisteredTo"
        Me.lblRegisteredTo.Size = New System.Drawing.Size(376, 16)
        '
        'lnkDocumentation
        '
        Me.lnkDocumentation.Location = New System.Drawing.Point(16, 232)
        Me.lnkDocumentation.Name = "lnkDocumentation"
        Me.lnkDocumentation.Size = New System.Drawing.Size(440, 16)
        Me.lnkDocumentation.Text = "Product documentation"
        '
        'lnkProducts
        '
        Me.lnkProducts.Location = New System.Drawing.Point(16, 256)
        Me.lnkProducts.Name = "lnkProducts"
        Me.lnkProducts.Size = New System.Drawing.Size(440, 16)
        Me.lnkProducts.Text = "More CYVETO products"
        '
        'lnkPrivacy
        '
        Me.lnkPrivacy.Location = New System.Drawing.Point(16, 280)
        Me.lnkPrivacy.Name = "lnkPrivacy"
        Me.lnkPrivacy.Size = New System.Drawing.Size(440, 16)
        Me.lnkPrivacy.Text = "Privacy policy"
        '
        'ctl01About
        '
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblProductName, Me.lblVersion, Me.lblFeatures, Me.lblStatusTitle, Me.lblStatus, Me.lblRegisteredTo, Me.lnkDocumentation, Me.lnkProducts, Me.lnkPrivacy})
        Me.Name = "ctl01About"
        Me.Size = New System.Drawing.Size(472, 368)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
