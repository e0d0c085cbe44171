Partial Class ctl09Paid
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lblWebDesc As System.Windows.Forms.TextBox
    Friend WithEvents TxtRegKey As System.Windows.Forms.TextBox
    Friend WithEvents btnViewForm As System.Windows.Forms.Button
    Friend WithEvents lblEmail As System.Windows.Forms.TextBox
    Friend WithEvents lblFax As System.Windows.Forms.TextBox
    Friend WithEvents lblKey As System.Windows.Forms.Label
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents lblPayment As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblWebDesc = New System.Windows.Forms.TextBox
        Me.TxtRegKey = New System.Windows.Forms.TextBox
        Me.btnViewForm = New System.Windows.Forms.Button
        Me.lblEmail = New System.Windows.Forms.TextBox
        Me.lblFax = New System.Windows.Forms.TextBox
        Me.lblKey = New System.Windows.Forms.Label
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.cmdRegister = New System.Windows.Forms.Button
        Me.lblPayment = New System.Windows.Forms.Label
        Me.cmdOk2 = New System.Windows.Forms.Button
        Me.pnlFax = New System.Windows.Forms.Panel
        Me.pnlWeb = New System.Windows.Forms.Panel
        Me.txtWebOrderSent = New System.Windows.Forms.TextBox
        Me.pnlFax.SuspendLayout()
        Me.pnlWeb.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblWebDesc
        '
        Me.lblWebDesc.AcceptsReturn = True
        Me.lblWebDesc.BackColor = System.Drawing.Color.Yellow
        Me.lblWebDesc.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblWebDesc.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWebDesc.Location = New System.Drawing.Point(0, 128)
        Me.lblWebDesc.Multiline = True
        Me.lblWebDesc.Name = "lblWebDesc"
        Me.lblWebDesc.ReadOnly = True
        Me.lblWebDesc.Size = New System.Drawing.Size(456, 96)
        Me.lblWebDesc.TabIndex = 51
        Me.lblWebDesc.Text = "When the register by web method is chosen then the information will be sent to the" & _
            " web service.  " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "The web service will then connect to a E-Com" & _
            "merce server from ANZ Bank.  " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "The ANZ bank will then validate and withdraw funds f" & _
            "rom the collected credit card details fields.  " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Then return a message to say if it was ac" & _
            "cepeted or rejected back to the web service.  " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "If it is accepted it will generate a unlock" & _
            " key and display it on the screen.  " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "A ""Activate"" button will be shown at the bottom an" & _
            "d they will just simply need to press activate and it will read the text field c" & _
            "ontaining the registration key and register the product also via the web service" & _
            " passing the reg key and other client details to be stored in the CYVETO clients da" & _
            "tabase"
        Me.lblWebDesc.Visible = False
        '
        'TxtRegKey
        '
        Me.TxtRegKey.BackColor = System.Drawing.SystemColors.ScrollBar
        Me.TxtRegKey.Location = New System.Drawing.Point(232, 32)
        Me.TxtRegKey.Name = "TxtRegKey"
        Me.TxtRegKey.Size = New System.Drawing.Size(128, 20)
        Me.TxtRegKey.TabIndex = 48
        Me.TxtRegKey.Text = "4256 2536 8745 4465"
        '
        'btnViewForm
        '
        Me.btnViewForm.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnViewForm.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnViewForm.Location = New System.Drawing.Point(144, 96)
        Me.btnViewForm.Name = "btnViewForm"
        Me.btnViewForm.Size = New System.Drawing.Size(152, 32)
        Me.btnViewForm.TabIndex = 42
        Me.btnViewForm.Text = "View Registration Form"
        '
        'lblEmail
        '
        Me.lblEmail.AcceptsReturn = True
        Me.lblEmail.BackColor = System.Drawing.Color.White
        Me.lblEmail.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblEmail.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmail.Location = New System.Drawing.Point(16, 56)
        Me.lblEmail.Multiline = True
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.ReadOnly = True
        Me.lblEmail.Size = New System.Drawing.Size(440, 48)
        Me.lblEmail.TabIndex = 49
        Me.lblEmail.Text = "Your order form is being sent by email. Once payment is confirmed, you will recie" & _
            "ve a registration code to your email address which must be entered the next time" & _
            " you try and operate the program."
        Me.lblEmail.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.lblEmail.Visible = False
        '
        'lblFax
        '
        Me.lblFax.AcceptsReturn = True
        Me.lblFax.BackColor = System.Drawing.Color.White
        Me.lblFax.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblFax.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFax.Location = New System.Drawing.Point(0, 8)
        Me.lblFax.Multiline = True
        Me.lblFax.Name = "lblFax"
        Me.lblFax.ReadOnly = True
        Me.lblFax.Size = New System.Drawing.Size(440, 72)
        Me.lblFax.TabIndex = 50
        Me.lblFax.Text = "Your order form has been created, please click on the button below to view and pri" & _
            "nt the form out.  Then either Fax it or Post it to the address provided at the b" & _
            "ottom of the form.  Once payment is confirmed, you will recieve a registration c" & _
            "ode which must be entered the next time you try and operate the program."
        Me.lblFax.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblKey
        '
        Me.lblKey.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblKey.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKey.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblKey.Location = New System.Drawing.Point(88, 32)
        Me.lblKey.Name = "lblKey"
        Me.lblKey.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lblKey.Size = New System.Drawing.Size(144, 16)
        Me.lblKey.TabIndex = 47
        Me.lblKey.Text = "CYVETO Registration Key : "
        '
        'cmdRegister
        '
        Me.cmdRegister.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdRegister.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdRegister.Location = New System.Drawing.Point(136, 80)
        Me.cmdRegister.Name = "cmdRegister"
        Me.cmdRegister.Size = New System.Drawing.Size(152, 32)
        Me.cmdRegister.TabIndex = 42
        Me.cmdRegister.Text = "Register"
        '
        'lblPayment
        '
        Me.lblPayment.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblPayment.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPayment.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblPayment.Location = New System.Drawing.Point(120, 0)
        Me.lblPayment.Name = "lblPayment"
        Me.lblPayment.Size = New System.Drawing.Size(216, 16)
        Me.lblPayment.TabIndex = 47
        Me.lblPayment.Text = "Your payment was successful"
        Me.lblPayment.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdOk2
        '
        Me.cmdOk2.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdOk2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdOk2.Location = New System.Drawing.Point(152, 168)
        Me.cmdOk2.Name = "cmdOk2"
        Me.cmdOk2.Size = New System.Drawing.Size(152, 32)
        Me.cmdOk2.TabIndex = 42
        Me.cmdOk2.Text = "&OK"
        Me.cmdOk2.Visible = False
        '
        'pnlFax
        '
        Me.pnlFax.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblFax, Me.btnViewForm})
        Me.pnlFax.Location = New System.Drawing.Point(8, 64)
        Me.pnlFax.Name = "pnlFax"
        Me.pnlFax.Size = New System.Drawing.Size(448, 136)
        Me.pnlFax.TabIndex = 52
        Me.pnlFax.Visible = False
        '
        'pnlWeb
        '
        Me.pnlWeb.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblPayment, Me.lblWebDesc, Me.lblKey, Me.TxtRegKey, Me.cmdRegister})
        Me.pnlWeb.Location = New System.Drawing.Point(16, 88)
        Me.pnlWeb.Name = "pnlWeb"
        Me.pnlWeb.Size = New System.Drawing.Size(448, 232)
        Me.pnlWeb.TabIndex = 53
        Me.pnlWeb.Visible = False
        '
        'txtWebOrderSent
        '
        Me.txtWebOrderSent.AcceptsReturn = True
        Me.txtWebOrderSent.BackColor = System.Drawing.Color.White
        Me.txtWebOrderSent.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtWebOrderSent.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWebOrderSent.Location = New System.Drawing.Point(24, 56)
        Me.txtWebOrderSent.Multiline = True
        Me.txtWebOrderSent.Name = "txtWebOrderSent"
        Me.txtWebOrderSent.ReadOnly = True
        Me.txtWebOrderSent.Size = New System.Drawing.Size(440, 56)
        Me.txtWebOrderSent.TabIndex = 52
        Me.txtWebOrderSent.Text = "Your order has been submitted. Once payment is confirmed, you will recieve a regi" & _
            "stration code to your email address which must be entered the next time you try " & _
            "and operate the program."
        Me.txtWebOrderSent.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtWebOrderSent.Visible = False
        '
        'ctl09Paid
        '
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtWebOrderSent, Me.lblEmail, Me.cmdOk2, Me.pnlFax, Me.pnlWeb})
        Me.Name = "ctl09Paid"
        Me.Size = New System.Drawing.Size(472, 368)
        Me.pnlFax.ResumeLayout(False)
        Me.pnlWeb.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdRegister As System.Windows.Forms.Button
    Friend WithEvents cmdOk2 As System.Windows.Forms.Button
    Friend WithEvents pnlFax As System.Windows.Forms.Panel
    Friend WithEvents pnlWeb As System.Windows.Forms.Panel
    Friend WithEvents txtWebOrderSent As System.Windows.Forms.TextBox

End Class
