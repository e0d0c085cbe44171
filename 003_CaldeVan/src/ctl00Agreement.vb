''' <summary>
''' Wizard page 0: the trial notice and the licence agreement.
''' </summary>
Friend Class ctl00Agreement
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Fills the page from gobjDataColl when it is constructed, so the registration status must
    ''' already be set before the page is created.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        lblTitle.Text = gobjDataColl.txtProductName & " " & gobjDataColl.txtProductVersion
        ' Example: a Days trial with 12 left reads "You have 12 days left."
        Dim strUnits As String = IIf(gobjDataColl.strUsesType = enumRegisterType.Days, "days", "uses")
        Select Case gobjDataColl.strIsRegistered
            Case "Registered"
                lblNotice.Text = "This copy of " & gobjDataColl.txtProductName & " is registered."
            Case "Trialling"
                lblNotice.Text = "This is a trial copy of " & gobjDataColl.txtProductName & ". You have " & gobjDataColl.intNoOfUses & " " & strUnits & " left."
            ' Covers any status other than the two above, such as "Unregistered" or
            ' "DeniedUserAgreement".
            Case Else
                lblNotice.Text = "The trial of " & gobjDataColl.txtProductName & " is over. Please register to go on using it."
                lblNotice.ForeColor = Color.DarkRed
        End Select
        ' Replaces every "[product]" placeholder in the designer text with the product name.
        txtAgreement.Text = Replace(txtAgreement.Text, "[product]", gobjDataColl.txtProductName)
    End Sub

    ''' <summary>
    ''' The page keeps no values and never blocks Next.
    ''' </summary>
    Public Function SaveData() As Collection
        Return New Collection
    End Function

    Public Function Valid() As Boolean
        Return True
    End Function

#Region " Windows Form Designer generated code "

    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblNotice As System.Windows.Forms.Label
    Friend WithEvents lblAgreement As System.Windows.Forms.Label
    Friend WithEvents txtAgreement As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblTitle = New System.Windows.Forms.Label
        Me.lblNotice = New System.Windows.Forms.Label
        Me.lblAgreement = New System.Windows.Forms.Label
        Me.txtAgreement = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(8, 8)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(456, 24)
        '
        'lblNotice
        '
        Me.lblNotice.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNotice.Location = New System.Drawing.Point(8, 40)
        Me.lblNotice.Name = "lblNotice"
        Me.lblNotice.Size = New System.Drawing.Size(456, 36)
        '
        'lblAgreement
        '
        Me.lblAgreement.Location = New System.Drawing.Point(8, 80)
        Me.lblAgreement.Name = "lblAgreement"
        Me.lblAgreement.Size = New System.Drawing.Size(456, 16)
        Me.lblAgreement.Text = "Please read the licence agreement. Accept it to go on, or register your copy."
        '
        'txtAgreement
        '
        Me.txtAgreement.BackColor = System.Drawing.Color.White
        Me.txtAgreement.Location = New System.Drawing.Point(8, 100)
        Me.txtAgreement.Multiline = True
        Me.txtAgreement.Name = "txtAgreement"
        Me.txtAgreement.ReadOnly = True
        Me.txtAgreement.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtAgreement.Size = New System.Drawing.Size(456, 260)
        Me.txtAgreement.TabStop = False
        Me.txtAgreement.Text = "LICENCE AGREEMENT" & ControlChars.CrLf & ControlChars.CrLf & _
            "[product] is licensed, not sold. By accepting this agreement you may install and use " & _
            "[product] on one computer. The trial copy may be used for the trial period only; after " & _
            "it, a registration key is needed to go on using it." & ControlChars.CrLf & ControlChars.CrLf & _
            "You may not copy, sell, rent or lend [product], nor take it apart, except as the law " & _
            "allows. [product] is supplied as it is, without warranty of any kind; its maker is not " & _
            "liable for any loss arising from its use." & ControlChars.CrLf & ControlChars.CrLf & _
            "If you do not accept this agreement, choose Decline and [product] will close."
        '
        'ctl00Agreement
        '
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblTitle, Me.lblNotice, Me.lblAgreement, Me.txtAgreement})
        Me.Name = "ctl00Agreement"
        Me.Size = New System.Drawing.Size(472, 368)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
