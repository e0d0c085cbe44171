''' <summary>
''' Wizard page 7: how the order is sent and how it is paid.
''' </summary>
Friend Class ctl07Order
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Index 0 in each list puts payment at "Please Select", which Valid rejects. Moving
    ''' cboPaymentType from no choice to index 0 also raises SelectedIndexChanged, so the card boxes
    ''' start disabled and the details box enabled.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        cboRegisterBy.SelectedIndex = 0
        cboPaymentType.SelectedIndex = 0
        cboCurrency.SelectedIndex = 0
    End Sub

    Public Function SaveData() As Collection
        ' cmdNext_Click copies each returned control into the DataCollection field of the same
        ' name. The text boxes and combo boxes here must therefore keep names that exist as fields
        ' there.
        Return frmWizard.PageValues(Me)
    End Function

    Public Function Valid() As Boolean
        ' Old marks are cleared first. Index 0 ("Please Select") and -1 (no choice) both fail at
        ' once. For cards, all three checks run without stopping, so every bad field is marked in
        ' one pass. The last two checks can only turn bolError to True.
        Dim bolError As Boolean = False
        errValid.SetError(cboPaymentType, "")
        errValid.SetError(txtCardNo, "")
        errValid.SetError(txtExpiryDate, "")
        If cboPaymentType.SelectedIndex <= 0 Then
            errValid.SetError(cboPaymentType, "Please select how you will pay.")
            Return False
        End If
        If Not IsCard() Then Return True

        bolError = CheckFilled(TxtCardName, errValid)
        If Not ValidCCCardNumber(txtCardNo.Text) Then
            errValid.SetError(txtCardNo, "Please enter a valid card number.")
            bolError = True
        End If
        If Not ValidMMYYDate(txtExpiryDate.Text) Then
            errValid.SetError(txtExpiryDate, "Please enter the expiry date as MM/YY.")
            bolError = True
        End If
        Return Not bolError
    End Function

    ' Cheque and direct debit are paid by the details given; the rest are cards.
    Private Function IsCard() As Boolean
        ' Visa, at index 3, gives True; Cheque, at index 1, gives False.
        Return cboPaymentType.SelectedIndex > 2
    End Function

    Private Sub cboPaymentType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboPaymentType.SelectedIndexChanged
        ' Each change keeps only the boxes for the chosen kind of payment enabled.
        TxtCardName.Enabled = IsCard()
        txtCardNo.Enabled = IsCard()
        txtExpiryDate.Enabled = IsCard()
        txtPaymentDetails.Enabled = Not IsCard()
    End Sub

#Region " Windows Form Designer generated code "

    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblRegisterBy As System.Windows.Forms.Label
    Friend WithEvents cboRegisterBy As System.Windows.Forms.ComboBox
    Friend WithEvents lblCurrency As System.Windows.Forms.Label
    Friend WithEvents cboCurrency As System.Windows.Forms.ComboBox
    Friend WithEvents lblPaymentType As System.Windows.Forms.Label
    Friend WithEvents cboPaymentType As System.Windows.Forms.ComboBox
    Friend WithEvents TxtCardName As System.Windows.Forms.TextBox
    Friend WithEvents txtCardNo As System.Windows.Forms.TextBox
    Friend WithEvents txtExpiryDate As System.Windows.Forms.TextBox
    Friend WithEvents txtPaymentDetails As System.Windows.Forms.TextBox
    Friend WithEvents errValid As System.Windows.Forms.ErrorProvider
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblTitle = New System.Windows.Forms.Label
        Me.lblRegisterBy = New System.Windows.Forms.Label
        Me.cboRegisterBy = New System.Windows.Forms.ComboBox
        Me.lblCurrency = New System.Windows.Forms.Label
        Me.cboCurrency = New System.Windows.Forms.ComboBox
        Me.lblPaymentType = New System.Windows.Forms.Label
        Me.cboPaymentType = New System.Windows.Forms.ComboBox
        Me.errValid = New System.Windows.Forms.ErrorProvider
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(8, 8)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(456, 24)
        Me.lblTitle.Text = "Your order"
        '
        'lblRegisterBy
        '
        Me.lblRegisterBy.Location = New System.Drawing.Point(8, 51)
        Me.lblRegisterBy.Name = "lblRegisterBy"
        Me.lblRegisterBy.Size = New System.Drawing.Size(96, 16)
        Me.lblRegisterBy.Text = "Order by:"
        '
        'cboRegisterBy
        '
        Me.cboRegisterBy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRegisterBy.Items.AddRange(New Object() {"Web (Recommended)", "Email", "Fax or Post"})
        Me.cboRegisterBy.Location = New System.Drawing.Point(104, 48)
        Me.cboRegisterBy.Name = "cboRegisterBy"
        Me.cboRegisterBy.Size = New System.Drawing.Size(160, 21)
        '
        'lblCurrency
        '
        Me.lblCurrency.Location = New System.Drawing.Point(296, 51)
        Me.lblCurrency.Name = "lblCurrency"
        Me.lblCurrency.Size = New System.Drawing.Size(64, 16)
        Me.lblCurrency.Text = "Currency:"
        '
        'cboCurrency
        '
        Me.cboCurrency.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCurrency.Items.AddRange(New Object() {"USD", "AUD", "EUR", "GBP"})
        Me.cboCurrency.Location = New System.Drawing.Point(360, 48)
        Me.cboCurrency.Name = "cboCurrency"
        Me.cboCurrency.Size = New System.Drawing.Size(80, 21)
        '
        'lblPaymentType
        '
        Me.lblPaymentType.Location = New System.Drawing.Point(8, 91)
        Me.lblPaymentType.Name = "lblPaymentType"
        Me.lblPaymentType.Size = New System.Drawing.Size(96, 16)
        Me.lblPaymentType.Text = "Payment:"
        '
        'cboPaymentType
        '
        Me.cboPaymentType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPaymentType.Items.AddRange(New Object() {"Please Select", "Cheque", "Direct Debit (EFT)", "Visa", "MasterCard", "American Express"})
        Me.cboPaymentType.Location = New System.Drawing.Point(104, 88)
        Me.cboPaymentType.Name = "cboPaymentType"
        Me.cboPaymentType.Size = New System.Drawing.Size(160, 21)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblTitle, Me.lblRegisterBy, Me.cboRegisterBy, Me.lblCurrency, Me.cboCurrency, Me.lblPaymentType, Me.cboPaymentType})
        '
        'Fields
        '
        Me.TxtCardName = frmWizard.AddField(Me, "TxtCardName", "Name on card:", 8, 128, 240)
        Me.txtCardNo = frmWizard.AddField(Me, "txtCardNo", "Card number:", 8, 156, 240)
        Me.txtExpiryDate = frmWizard.AddField(Me, "txtExpiryDate", "Expiry (MM/YY):", 8, 184, 56)
        Me.txtPaymentDetails = frmWizard.AddField(Me, "txtPaymentDetails", "Other details:", 8, 224, 344)
        Me.txtPaymentDetails.Multiline = True
        Me.txtPaymentDetails.Height = 96
        '
        'ctl07Order
        '
        Me.BackColor = System.Drawing.Color.White
        Me.Name = "ctl07Order"
        Me.Size = New System.Drawing.Size(472, 368)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
