''' <summary>
''' A wizard page that submits the registration held in the shared gobjDataColl by one of three
''' routes, chosen by the exact text of cboRegisterBy. RefreshForm is the entry point. "Email"
''' builds an XML document, saves it through SaveUserFile and sends it as an SMTP attachment. "Fax
''' or Post" builds a printable HTML form in the strHTMLFile field and saves it. "Web (Recommended)"
''' calls RegisterUser and then LodgeOrder against the registration web service, which must run in
''' that order because the order is lodged under the client ID that RegisterUser may assign.
''' Failures on the web route return the wizard to page 7; every other outcome hides the navigation
''' buttons and moves to page 9.
''' </summary>
Friend Class ctl08Working

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Set to True only by CreateXMLFile, when the SMTP send throws and the user is sent to email
    ''' the file by hand.
    ''' </summary>
    Private EmailError As Boolean = False
    ''' <summary>
    ''' A field rather than a local, so its text lasts for the life of this control. CreateHTMLFile
    ''' appends to it, and CreateXMLFile reads it as the HTML body of the registration email.
    ''' </summary>
    Private strHTMLFile As New System.Text.StringBuilder

#Region " Validation and Data Retrieval Methods "
    ''' <summary>
    ''' Builds and returns a new, empty Collection, so this page adds no values when the main form
    ''' gathers data from each page.
    ''' </summary>
    Public Function SaveData() As Collection
        'This function must be present as it is called by the 
        'Main Form when cycling through the wizard pages.
        Dim mcolValues As New Collection

        Return mcolValues

    End Function

    'This function is called by the Main Form when cycling 
    'through the wizard pages.  Make sure that any validation
    'required before the user can proceed is in this method

    Public Function Valid() As Boolean
        ' No condition is checked, so this page never stops the user from moving on.
        Return True
    End Function



#End Region

    ''' <summary>
    ''' Nothing runs on load; all of this page's work happens in RefreshForm.
    ''' </summary>
    Private Sub ctl08Working_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    ''' <summary>
    ''' Parent must be set first, because every later CType(Parent, frmWizard) depends on it; a
    ''' parent that is not a frmWizard makes those casts throw InvalidCastException.
    ''' </summary>
    Public Sub RefreshForm(ByVal parent As Control)
        Me.Parent = parent
        ' Reset before branching so that only the Email route can report a submitted order; the
        ' Fax or Post route and the Web route both leave this False.
        gobjDataColl.bolSubmittedOrder = False

        ' A value that matches none of the three strings submits nothing and drops straight
        ' through to hiding the buttons and showing page 9.
        Select Case gobjDataColl.cboRegisterBy
            Case "Email"
                ' CreateXMLFile returns True only when the SMTP send completed without an
                ' exception.
                gobjDataColl.bolSubmittedOrder = CreateXMLFile()
            Case "Fax or Post"
                ' Returns no status, so the submitted flag stays False on this route even when the
                ' file is saved.
                CreateHTMLFile()
            ' RegisterUser must succeed before LodgeOrder runs, since the order is submitted under
            ' gobjDataColl.txtClientContactID, which RegisterUser fills in for a new client.
            Case "Web (Recommended)"
                'Update the client's details
                If RegisterUser() Then
                    'Register the order
                    If LodgeOrder() Then
                        'Leave as is.
                    Else
                        ' Exit Sub skips the button hiding below, so the user can still move
                        ' around the wizard after being sent back to page 7.
                        MessageBox.Show("The order was not successful." & vbCrLf & vbCrLf & "Please contact CYVETO on info@registration.example to complete your order manually.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        CType(Parent, frmWizard).ShowPage(7)
                        Exit Sub
                    End If
                Else
                    ' Same recovery as a failed order: the message is shown, page 7 is displayed,
                    ' and the navigation buttons are left as they were.
                    MessageBox.Show("There was an error updating your details on our servers." & vbCrLf & "Please try again later. If the problem persists please email info@registration.example and we will process your order manually.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    CType(Parent, frmWizard).ShowPage(7)
                    Exit Sub
                End If
        End Select
        ' Reached only when the chosen route did not exit early; hiding and disabling both buttons
        ' stops the user from navigating away from the final page.
        With CType(Parent, frmWizard)
            .cmdNext.Visible = False
            .cmdNext.Enabled = False
            .cmdNext.Text = "Next >"
            .cmdPrevious.Visible = False
            .cmdPrevious.Enabled = False
            .cmdPrevious.Text = "Previous >"
        End With
        ' Shown on every path that reaches this point, whether or not the order was actually
        ' submitted.
        CType(Parent, frmWizard).ShowPage(9)

    End Sub
    ''' <summary>
    ''' Copies every profile field into a clsContactFullDetails and sends it through ClientUpdate. A
    ''' client with ID 0 is created and gets its new ID stored back. An existing client succeeds
    ''' only when ClientUpdate returns 1 and ErrorChanged is True afterwards. If ClientUpdate
    ''' returns anything other than 1, no Return runs, so the function ends with False. Any
    ''' exception inside the Try is traced and also gives False.
    ''' </summary>
    Private Function RegisterUser() As Boolean
        ' Built the same way as in LodgeOrder; the proxy presents these credentials on each call
        ' through objReg.
        Dim objcredential As New System.Net.NetworkCredential("YOUR_USERNAME", "YOUR_PASSWORD", "YOUR_DOMAIN")
        Dim objLib As New PublicMethods
        Dim objReg As New CYVETOWebService.Registration
        Dim objCon As CYVETOWebService.clsContactFullDetails
        Dim ErrorChanged As Boolean
        ' The endpoint comes from PublicMethods.WebserviceURL, overriding whatever URL the
        ' generated proxy was built with.
        objReg.Url = objLib.WebserviceURL
        objReg.Credentials = objcredential
        objCon = New CYVETOWebService.clsContactFullDetails
        ' These copies run before the Try, so an exception raised while reading a field here, such
        ' as calling ToString on Nothing, is not caught by this method and passes to RefreshForm.
        objCon.FirstName = gobjDataColl.txtFirstName.ToString
        objCon.Surname = gobjDataColl.txtLastName.ToString
        objCon.CoName = gobjDataColl.txtCompanyName.ToString
        objCon.Industry = gobjDataColl.txtIndustry.ToString
        objCon.Email = gobjDataColl.txtEmail.ToString
        objCon.Password = gobjDataColl.TxtPassword.ToString
        objCon.Position = gobjDataColl.txtPosition.ToString
        objCon.Address = gobjDataColl.txtStreet.ToString
        objCon.Suburb = gobjDataColl.txtSuburb.ToString
        objCon.State = gobjDataColl.txtState.ToString
        objCon.Postcode = gobjDataColl.txtPostCode.ToString
        objCon.Country = gobjDataColl.txtCountry.ToString
        objCon.PAddress = gobjDataColl.txtStreet2.ToString
        objCon.PSuburb = gobjDataColl.txtSuburb2.ToString
        objCon.PState = gobjDataColl.txtState2.ToString
        objCon.PPostcode = gobjDataColl.txtPostcode2.ToString
        objCon.PCountry = gobjDataColl.txtCountry2.ToString
        objCon.PhoneW = gobjDataColl.txtPhoneWork.ToString
        objCon.FaxW = gobjDataColl.txtFaxWork.ToString
        objCon.PhoneH = gobjDataColl.txtPhoneHome.ToString
        objCon.FaxH = gobjDataColl.txtFaxHome.ToString
        objCon.PhoneOther = gobjDataColl.txtMobile.ToString
        objCon.WWW = gobjDataColl.txtwww.ToString
        objCon.ReferredBy = gobjDataColl.txtFindUs.ToString
        objCon.SearchEngine = gobjDataColl.txtSearchEngine.ToString
        objCon.Note = gobjDataColl.txtComments.ToString
        ' The mailing opt-out flags, currency and concurrency value are assigned as they are,
        ' without the ToString calls used for the text fields.
        objCon.OffMailingEmail = gobjDataColl.chkNoEmail
        objCon.OffMailingPostal = gobjDataColl.chkNoPost
        objCon.OffMailingFax = gobjDataColl.chkNoFax
        objCon.CurrencyID = gobjDataColl.cboCurrency
        ' The concurrency value goes to the server along with the details; when an update is
        ' refused, the message shown says the details changed since login.
        objCon.Concurrency = gobjDataColl.txtConcurrency
        Try
            ' A non-numeric ID makes CDbl throw, which the Catch turns into False. An ID of 0 is
            ' treated as a client with no account yet.
            If gobjDataColl.txtClientContactID.ToString = "" Or CDbl(gobjDataColl.txtClientContactID.ToString) = 0 Then
                ' The value ClientUpdate returns is kept as the client's ID in the shared data,
                ' which is the ID LodgeOrder later uses to submit the order. This branch reports
                ' success without checking that value.
                gobjDataColl.txtClientContactID = objReg.ClientUpdate(0, objCon, False)
                Return True
            ElseIf objReg.ClientUpdate(gobjDataColl.txtClientContactID, objCon, ErrorChanged) = 1 Then
                If ErrorChanged = True Then
                    Return True
                Else
                    MessageBox.Show("Unable to update your details. Your details have changed since you have logged in." & vbCrLf & "Please try again", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
            End If
        Catch ex As Exception
            ' The switch reads its level from the application config when one is present; the line
            ' is written only when that level includes errors.
            Dim mySwitch As New TraceSwitch("myTraceSwitch", "Will get value from config file if it exists")
            Trace.WriteLineIf(mySwitch.TraceError, "Error occured in ctl08Working.RegisterUser at " & Now.ToString & ": " & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Builds a note string from the payment fields, fetches the product DataSet and its price from
    ''' the service, sets the tax rate, and submits the order. It returns True only when no call
    ''' threw and the service returned an order ID above 0. A confirmation email is then attempted,
    ''' but its outcome never changes the result.
    ''' </summary>
    Private Function LodgeOrder() As Boolean
        'decTax holds the tax (GST) rate of the transaction.
        Dim decTax, decRawPrice As Decimal
        Dim tblProducts As DataSet
        Dim intOrderID As Integer = 0
        Dim strOrderNotes As String = ""
        ' Each part is closed with " | ", giving for example "Computer ID: A | Payment Method B |
        ' Name on Credit Card: C | Credit Card Number: D | Expiration Date: E".
        strOrderNotes = strOrderNotes & "Computer ID: " & gobjDataColl.txtPCID & " | "
        strOrderNotes = strOrderNotes & "Payment Method " & gobjDataColl.cboPaymentType & " | "
        strOrderNotes = strOrderNotes & "Name on Credit Card: " & gobjDataColl.TxtCardName & " | "
        strOrderNotes = strOrderNotes & "Credit Card Number: " & gobjDataColl.txtCardNo & " | "
        strOrderNotes = strOrderNotes & "Expiration Date: " & gobjDataColl.txtExpiryDate
        ' Comments are appended only when longer than one character, so a single-character comment
        ' is left out. Example: comments "Hi" add "|Notes: Hi" directly after the expiry date.
        If gobjDataColl.txtComments.Length > 1 Then
            strOrderNotes = strOrderNotes & "|"
            strOrderNotes = strOrderNotes & "Notes: " & gobjDataColl.txtComments
        End If
        'Declare the Publicly used objects.
        Dim objLib As New PublicMethods
        Dim objReg As New CYVETOWebService.Registration
        Dim objcredential As New System.Net.NetworkCredential("YOUR_USERNAME", "YOUR_PASSWORD", "YOUR_DOMAIN")
        objReg.Url = objLib.WebserviceURL
        objReg.Credentials = objcredential

        ' Assigning to the function name sets the pending return value and serves as a success
        ' flag; the Catch below clears it if any service call throws.
        LodgeOrder = True

        Try
            'SELECT PRODUCT
            tblProducts = objReg.ProdRegistrationSelect(gobjDataColl.txtProductName)
            'PRICE
            decRawPrice = objReg.ProdRegistrationPrice(gobjDataColl.txtProductName, gobjDataColl.cboCurrency, False)
            'GST
            If gobjDataColl.cboCurrency = "AUD" Then
                ' Tax is set only for AUD. Any other currency leaves decTax at Decimal's default
                ' of 0. Example: "AUD" sends 0.1, "USD" sends 0.
                decTax = CDec(0.1)
            End If
            ' If this call or an earlier one throws, intOrderID keeps its starting value of 0,
            ' which also fails the check below.
            intOrderID = objReg.ClientSubmitOrder(gobjDataColl.txtClientContactID, tblProducts, decRawPrice, decTax, strOrderNotes)
        Catch ex As Exception
            LodgeOrder = False
        End Try
        ' Both tests must pass. A call that returns 0 or a negative ID without throwing still
        ' gives False.
        If LodgeOrder = True And intOrderID > 0 Then

            Try
                'After the data has been saved, mail the customer a confirmation email.
                Dim bolEmailSent As Boolean = False
                ' bolEmailSent is not checked afterwards, and any exception is swallowed, so True
                ' is returned whether or not the email went out.
                bolEmailSent = objReg.ClientOrderConfirmationEmail(tblProducts, decTax, decRawPrice, intOrderID, CStr(gobjDataColl.cboPaymentType.ToString), gobjDataColl.txtFirstName, gobjDataColl.txtEmail)

            Catch ex As Exception
                'Even though this failed the data entered will be saved, 
                'the user should still be processed
            End Try
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Appends a printable, table-based registration form to strHTMLFile, section by section, and
    ''' saves the result to the desktop through SaveUserFile. The saved path, or "" if the user
    ''' cancels the fallback dialog, is stored in gOrderFormSaveFileName.
    ''' </summary>
    Private Sub CreateHTMLFile()
        ' Appends to the existing buffer rather than starting a new one.
        strHTMLFile.Append("<html><head><title>CYVETO Registration Details</title></head><body onload=""window.print;""><center>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<font face='arial' size='5'>CYVETO REGISTRATION FORM</font>")
        strHTMLFile.Append(System.Environment.NewLine)

        'Product Information
        Dim strDate As String
        Dim strProdName As String = gobjDataColl.txtProductName
        Dim strProdVersion As String = gobjDataColl.txtProductVersion
        Dim strCurrClientEmail As String = gobjDataColl.txtCurrClientEmail
        Dim strNewClientEmail As String = gobjDataColl.txtNewClientEmail
        Dim strIsExisting As String
        Dim strClientEmail As String

        strHTMLFile.Append("<br><br><font face='arial' size='3'>" & strProdName & "</font>" & _
                        "<br><font face='arial' size='3'>" & strProdVersion & "</font>")

        strHTMLFile.Append("<br><br><br>")
        strHTMLFile.Append(System.Environment.NewLine)

        'Order Information
        strHTMLFile.Append("<table width='80%' border='0'>")
        strHTMLFile.Append("<tr><td colspan='4'><font face='arial' size='3'><b>Order Information</b></font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        ' A new-client email takes priority. A non-empty new email gives "No"; otherwise a
        ' non-empty current email gives "Yes". When both are empty, strIsExisting stays Nothing,
        ' which concatenates as an empty cell.
        If strNewClientEmail <> "" Then
            strIsExisting = "No"
        ElseIf strCurrClientEmail <> "" Then
            strIsExisting = "Yes"
        End If
        strHTMLFile.Append("<tr><td><font face='arial' size='1'><b>Existing Client:</b></font></td><td><font face='arial' size='2'>" & _
                            strIsExisting & "</font></td>")
        strHTMLFile.Append("<td>&nbsp;</td><td>&nbsp;</td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        ' Follows the same priority as above, so the email printed always belongs to the same case
        ' as the Existing Client answer.
        If strNewClientEmail <> "" Then
            strClientEmail = strNewClientEmail
        Else
            strClientEmail = strCurrClientEmail
        End If
        strHTMLFile.Append("<tr><td><font face='arial' size='1'><b>Client Email:</b></font></td><td><font face='arial' size='2'>" & strClientEmail & "</font></td>")
        strHTMLFile.Append("<td><font face='arial' size='1'><b>Client Password:</b></font></td><td><font face='arial' size='2'>" & gobjDataColl.TxtPassword & "</font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<tr><td colspan='4'><br><hr><br></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)


        'User Profile Information
        strHTMLFile.Append("<tr><td colspan='4'><font face='arial' size='3'><b>User Profile Information</b></font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        ' The table has four columns, 15/35/15/35 percent wide. Each row holds up to two label and
        ' value pairs, and the widths set on this first row apply to the rows below.
        strHTMLFile.Append("<tr><td width='15%'><font face='arial' size='1'><b>First Name:</b></font></td><td width='35%'><font face='arial' size='2'>" & gobjDataColl.txtFirstName & "</font></td>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<td width='15%'><font face='arial' size='1'><b>Position:</b></font></td><td width='35%'><font face='arial' size='2'>" & gobjDataColl.txtPosition & "</font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<tr><td><font face='arial' size='1'><b>Surname:</b></font></td><td><font face='arial' size='2'>" & gobjDataColl.txtLastName & "</font></td>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<td><font face='arial' size='1'><b>Industry:</b></font></td><td><font face='arial' size='2'>" & gobjDataColl.txtIndustry & "</font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<tr><td><font face='arial' size='1'><b>Company:</b></font></td><td><font face='arial' size='2'>" & gobjDataColl.txtCompanyName & "</font></td>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<td></td><td></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<tr><td colspan='4'><font face='arial' size='2'><b>Business/Home Address</b></font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        ' The business or home address uses the unsuffixed fields; the postal address section
        ' below uses the fields ending in 2, matching the mapping in RegisterUser.
        strHTMLFile.Append("<tr><td><font face='arial' size='1'><b>Street:</b></font></td><td><font face='arial' size='2'>" & gobjDataColl.txtStreet & "</font></td>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<td><font face='arial' size='1'><b>Suburb:</b></font></td><td><font face='arial' size='2'>" & gobjDataColl.txtSuburb & "</font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<tr><td><font face='arial' size='1'><b>Postcode:</b></font></td><td><font face='arial' size='2'>" & gobjDataColl.txtPostCode & "</font></td>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<td><font face='arial' size='1'><b>State:</b></font></td><td><font face='arial' size='2'>" & gobjDataColl.txtState & "</font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<tr><td><font face='arial' size='1'><b>Country:</b></font></td><td><font face='arial' size='2'>" & gobjDataColl.txtCountry & "</font></td>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<td><font face='arial' size='1'><b>&nbsp;</b></font></td><td><font face='arial' size='2'>&nbsp;</font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<tr><td colspan='4'><font face='arial' size='2'><b>Postal Address</b></font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<tr><td><font face='arial' size='1'><b>Street:</b></font></td><td><font face='arial' size='2'>" & gobjDataColl.txtStreet2 & "</font></td>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<td><font face='arial' size='1'><b>Suburb:</b></font></td><td><font face='arial' size='2'>" & gobjDataColl.txtSuburb2 & "&nbsp;</font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<tr><td><font face='arial' size='1'><b>Postcode:</b></font></td><td><font face='arial' size='2'>" & gobjDataColl.txtPostcode2 & "</font></td>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<td><font face='arial' size='1'><b>State:</b></font></td><td><font face='arial' size='2'>" & gobjDataColl.txtState2 & "</font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<tr><td><font face='arial' size='1'><b>Country:</b></font></td><td colspan='3'><font face='arial' size='2'>" & gobjDataColl.txtCountry2 & "</font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<tr><td colspan='4'><br></td></tr>")
        strHTMLFile.Append("<tr><td><font face='arial' size='1'><b>Telephone (h):</b></font></td><td><font face='arial' size='2'>" & gobjDataColl.txtPhoneHome & "</font></td>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<td><font face='arial' size='1'><b>Telephone (w):</b></font></td><td><font face='arial' size='2'>" & gobjDataColl.txtPhoneWork & "</font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<tr><td><font face='arial' size='1'><b>Fax (h):</b></font></td><td><font face='arial' size='2'>" & gobjDataColl.txtFaxHome & "</font></td>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<td><font face='arial' size='1'><b>Fax (w):</b></font></td><td><font face='arial' size='2'>" & gobjDataColl.txtFaxWork & "</font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<tr><td><font face='arial' size='1'><b>Mobile/Other:</b></font></td><td><font face='arial' size='2'>" & gobjDataColl.txtMobile & "</font></td>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<td><font face='arial' size='1'><b>www:</b></font></td><td><font face='arial' size='2'>" & gobjDataColl.txtwww & "</font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<tr><td><font face='arial' size='1'><b>&nbsp;</b></font></td><td><font face='arial' size='2'>&nbsp;</font></td>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<td><font face='arial' size='1'><b>Email:</b></font></td><td><font face='arial' size='2'>" & gobjDataColl.txtEmail & "</font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)

        'FeedBack Information
        strHTMLFile.Append("<tr><td colspan='4'><font face='arial' size='3'><b>Feedback</b></font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        ' The Feedback rows give the value cell colspan 2; the colspan attribute on the font tag
        ' does not affect the layout.
        strHTMLFile.Append("<tr><td><font face='arial' size='1' colspan='2'><b>How did you find us?</b></font></td><td colspan='2'><font face='arial' size='2'>" & gobjDataColl.txtFindUs & "</font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)

        strHTMLFile.Append("<tr><td><font face='arial' size='1' colspan='2'><b>Which internet search engine do you prefer?</b></font></td><td colspan='2'><font face='arial' size='2'>" & gobjDataColl.txtSearchEngine & "</font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<tr><td><font face='arial' size='1' colspan='2'><b>Questions and Comments please?</b></font></td><td colspan='2'><font face='arial' size='2'>" & gobjDataColl.txtComments & "</font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<tr><td><font face='arial' size='1' colspan='2'><b>Never Email information from CYVETO?</b></font></td><td colspan='2'><font face='arial' size='2'>" & gobjDataColl.chkNoEmail & "</font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<tr><td><font face='arial' size='1' colspan='2'><b>Never Post information from CYVETO?</b></font></td><td colspan='2'><font face='arial' size='2'>" & gobjDataColl.chkNoPost & "</font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<tr><td><font face='arial' size='1' colspan='2'><b>Never Fax information from CYVETO?</b></font></td><td colspan='2'><font face='arial' size='2'>" & gobjDataColl.chkNoFax & "</font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<tr><td colspan='4'><br><hr><br></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)

        'Payment Options
        strHTMLFile.Append("<tr><td colspan='4'><font face='arial' size='3'><b>Payment Options</b></font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<tr><td><font face='arial' size='1'><b>Payment Method:</b></font></td><td colspan='3'><font face='arial' size='2'>" & gobjDataColl.cboPaymentType & "</font></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)

        ' Card rows are printed for every payment type except these three. Example: "Cheque",
        ' "Direct Debit (EFT)" or the unselected "Please Select" print the free-text Payment
        ' Details instead, and any other type prints card name, number and expiry.
        If gobjDataColl.cboPaymentType <> "Cheque" And _
           gobjDataColl.cboPaymentType <> "Direct Debit (EFT)" And _
           gobjDataColl.cboPaymentType <> "Please Select" Then

            strHTMLFile.Append("<tr><td><font face='arial' size='1'><b>Card Name:</b></font></td><td><font face='arial' size='2'>" & gobjDataColl.TxtCardName & "</font></td>")
            strHTMLFile.Append(System.Environment.NewLine)
            strHTMLFile.Append("<td><font face='arial' size='1'><b>Card Number:</b></font></td><td><font face='arial' size='2'>" & gobjDataColl.txtCardNo & "</font></td></tr>")
            strHTMLFile.Append(System.Environment.NewLine)
            strHTMLFile.Append("<tr><td><font face='arial' size='1'><b>Expiry Date:</b></font></td><td colspan='3'><font face='arial' size='2'>" & gobjDataColl.txtExpiryDate & "</font></td></tr>")
            strHTMLFile.Append(System.Environment.NewLine)

        Else

            ' Newlines in the details are replaced with <br> so multi-line text keeps its line
            ' breaks when shown as HTML.
            strHTMLFile.Append("<tr><td valign='top'><font face='arial' size='1'><b>Payment Details:</b></font></td><td colspan='3'><font face='arial' size='2'>" & Replace(gobjDataColl.txtPaymentDetails, ControlChars.NewLine, "<br>") & "</font></td></tr>")
            strHTMLFile.Append(System.Environment.NewLine)
        End If
        strHTMLFile.Append("<tr><td colspan='4'><br><hr><br></td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)

        ' A fixed block telling the reader where to fax, post or email the printed form.
        Dim strFooterHTML As String = "<font face='arial' size='3'><b>Fax To:</b></font><br>" & _
        "<font face='arial' size='2'>Example Company Inc. +1 555 0100 " & _
        "<br><br><font face='arial' size='3'><b>Send To:</b></font><br>" & _
        "<font face='arial' size='2'>Example Company Inc. " & _
        "<br> 1 Sample Street <br>Sampletown 0000 <br>EXAMPLE COUNTRY " & _
        "</font><br><br>" & _
        "<font face='arial' size='3'><b>Email To:</b></font><br>" & _
        "<font face='arial' size='2'>info@registration.example</font>"

        strHTMLFile.Append("<tr><td colspan='4'><br>" & strFooterHTML & "</td></tr>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("<tr><td colspan='3'><font face='arial' size='2'>&nbsp;</font></td>")
        ' The bottom-right cell of the last row carries the computer ID, so the returned form can
        ' be matched to the machine it came from.
        strHTMLFile.Append("<td valign='bottom' align='right'><font face='arial' size='1'>" & gobjDataColl.txtPCID & "<br>" & strDate & "</font></td>")
        strHTMLFile.Append(System.Environment.NewLine)
        strHTMLFile.Append("</tr></table>")
        strHTMLFile.Append("</center></body></html>")

        ' Warns the user before saving, because a failed desktop write will open a save dialog.
        MsgBox("This application will attempt to save a datafile to your desktop.  If this attempt fails you will be prompted to save the file in a location you desire.", MsgBoxStyle.Information)
        ' Holds the full path written, or "" when the fallback dialog is cancelled.
        gOrderFormSaveFileName = SaveUserFile(strHTMLFile.ToString, "CYVETORegistrationClientDetails.htm", System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory))
    End Sub
    ''' <summary>
    ''' Builds the registration as an XML string by concatenation, in a fixed element order, and
    ''' returns a new string on each call. CreateXMLFile calls it twice, once for the saved file and
    ''' once for the fallback mailto body.
    ''' </summary>
    Private Function CreateXMLString() As String
        Dim strXML As New System.Text.StringBuilder

        ' The declaration says utf-8, which matches the default encoding of the StreamWriter that
        ' SaveUserFile uses to write this text.
        strXML.Append("<?xml version='1.0' encoding='utf-8' ?>" & System.Environment.NewLine)
        strXML.Append("<ClientDetails>" & System.Environment.NewLine)

        strXML.Append("<ProductName>" & gobjDataColl.txtProductName & "</ProductName>" & System.Environment.NewLine)
        strXML.Append("<ProductVersion>" & gobjDataColl.txtProductVersion & "</ProductVersion>" & System.Environment.NewLine)
        strXML.Append("<PCID>" & gobjDataColl.txtPCID & "</PCID>" & System.Environment.NewLine)

        strXML.Append("<UserInformation>" & System.Environment.NewLine)
        strXML.Append("<General>" & System.Environment.NewLine)
        strXML.Append("<FirstName>" & gobjDataColl.txtFirstName & "</FirstName>" & System.Environment.NewLine)
        strXML.Append("<Surname>" & gobjDataColl.txtLastName & "</Surname>" & System.Environment.NewLine)
        strXML.Append("<Company>" & gobjDataColl.txtCompanyName & "</Company>" & System.Environment.NewLine)
        strXML.Append("<Position>" & gobjDataColl.txtPosition & "</Position>" & System.Environment.NewLine)
        strXML.Append("<Industry>" & gobjDataColl.txtIndustry & "</Industry>" & System.Environment.NewLine)
        strXML.Append("<Password>" & gobjDataColl.TxtPassword & "</Password>" & System.Environment.NewLine)
        strXML.Append("</General>" & System.Environment.NewLine)

        strXML.Append("<BusinessAddress>" & System.Environment.NewLine)
        strXML.Append("<Street>" & gobjDataColl.txtStreet & "</Street>" & System.Environment.NewLine)
        strXML.Append("<Postcode>" & gobjDataColl.txtPostCode & "</Postcode>" & System.Environment.NewLine)
        strXML.Append("<Country>" & gobjDataColl.txtCountry & "</Country>" & System.Environment.NewLine)
        strXML.Append("<Suburb>" & gobjDataColl.txtSuburb & "</Suburb>" & System.Environment.NewLine)
        strXML.Append("<State>" & gobjDataColl.txtState & "</State>" & System.Environment.NewLine)
        strXML.Append("</BusinessAddress>" & System.Environment.NewLine)


        strXML.Append("<PostalAddress>" & System.Environment.NewLine)
        strXML.Append("<Street>" & gobjDataColl.txtStreet2 & "</Street>" & System.Environment.NewLine)
        strXML.Append("<Postcode>" & gobjDataColl.txtPostcode2 & "</Postcode>" & System.Environment.NewLine)
        strXML.Append("<Country>" & gobjDataColl.txtCountry2 & "</Country>" & System.Environment.NewLine)
        strXML.Append("<Suburb>" & gobjDataColl.txtSuburb2 & "</Suburb>" & System.Environment.NewLine)
        strXML.Append("<State>" & gobjDataColl.txtState2 & "</State>" & System.Environment.NewLine)
        strXML.Append("</PostalAddress>" & System.Environment.NewLine)


        strXML.Append("<ContactDetails>" & System.Environment.NewLine)
        strXML.Append("<TelephoneHome>" & gobjDataColl.txtPhoneHome & "</TelephoneHome>" & System.Environment.NewLine)
        strXML.Append("<TelephoneWork>" & gobjDataColl.txtPhoneWork & "</TelephoneWork>" & System.Environment.NewLine)
        strXML.Append("<FaxHome>" & gobjDataColl.txtFaxHome & "</FaxHome>" & System.Environment.NewLine)
        strXML.Append("<FaxWork>" & gobjDataColl.txtFaxWork & "</FaxWork>" & System.Environment.NewLine)
        strXML.Append("<Mobile>" & gobjDataColl.txtMobile & "</Mobile>" & System.Environment.NewLine)
        strXML.Append("<WWW>" & gobjDataColl.txtwww & "</WWW>" & System.Environment.NewLine)
        strXML.Append("<Email>" & gobjDataColl.txtEmail & "</Email>" & System.Environment.NewLine)
        strXML.Append("</ContactDetails>" & System.Environment.NewLine)
        strXML.Append("</UserInformation>" & System.Environment.NewLine)

        strXML.Append("<FeedBack>" & System.Environment.NewLine)
        strXML.Append("<FindUs>" & gobjDataColl.txtFindUs & "</FindUs>" & System.Environment.NewLine)
        strXML.Append("<SearchEngine>" & gobjDataColl.txtSearchEngine & "</SearchEngine>" & System.Environment.NewLine)
        strXML.Append("<Questions>" & gobjDataColl.txtComments & "</Questions>" & System.Environment.NewLine)
        strXML.Append("<NeverEmail>" & gobjDataColl.chkNoEmail & "</NeverEmail>" & System.Environment.NewLine)
        strXML.Append("<NeverPost>" & gobjDataColl.chkNoPost & "</NeverPost>" & System.Environment.NewLine)
        strXML.Append("<NeverFax>" & gobjDataColl.chkNoFax & "</NeverFax>" & System.Environment.NewLine)
        strXML.Append("</FeedBack>" & System.Environment.NewLine)

        strXML.Append("<PaymentOptions>" & System.Environment.NewLine)
        strXML.Append("<PaymentMethod>" & gobjDataColl.cboPaymentType & "</PaymentMethod>" & System.Environment.NewLine)
        ' Unlike the HTML form, the XML always includes the card fields and the other payment
        ' details, whatever payment method was chosen.
        strXML.Append("<CardName>" & gobjDataColl.TxtCardName & "</CardName>" & System.Environment.NewLine)
        strXML.Append("<CardNumber>" & gobjDataColl.txtCardNo & "</CardNumber>" & System.Environment.NewLine)
        strXML.Append("<CardExpiry>" & gobjDataColl.txtExpiryDate & "</CardExpiry>" & System.Environment.NewLine)
        strXML.Append("<OtherDetails>" & gobjDataColl.txtPaymentDetails & "</OtherDetails>" & System.Environment.NewLine)
        strXML.Append("</PaymentOptions>" & System.Environment.NewLine)
        strXML.Append("</ClientDetails>" & System.Environment.NewLine)
        Return strXML.ToString
    End Function
    ''' <summary>
    ''' Saves the XML to the desktop, or to a location the user picks, then tries to email it. It
    ''' returns True only when the SMTP send succeeds; when sending fails, the user is shown the
    ''' file path and the system mail client is opened.
    ''' </summary>
    Private Function CreateXMLFile() As Boolean
        Dim bolSubmittedOrder As Boolean

        MsgBox("This application will attempt to save a datafile containing your registration details to your desktop and then email it to CYVETO." & ControlChars.NewLine & "If this attempt fails you will be prompted to save the file in a location you desire.", MsgBoxStyle.Information)
        gOrderFormSaveFileName = SaveUserFile(CreateXMLString, "CYVETORegistrationClientDetails.xml", System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory))

        ' RefreshForm calls this method only on the Email route, so on that path this test always
        ' passes. Called any other way, the method only saves the file and returns False.
        If gobjDataColl.cboRegisterBy = "Email" Then
            ' Shown and refreshed before the blocking send so that it paints while the mail goes
            ' out; the Finally hides it on both success and failure.
            Dim objWorkingForm As New FormWorking
            objWorkingForm.Show()
            objWorkingForm.Refresh()
            Dim objMailMessage As New System.Web.Mail.MailMessage()
            objMailMessage.To = "info@registration.example"
            objMailMessage.From = "ProductRegistration@registration.example"
            ' Attaches the file just saved, using the path SaveUserFile returned.
            objMailMessage.Attachments.Add(New System.Web.Mail.MailAttachment(gOrderFormSaveFileName))
            objMailMessage.Subject = "CYVETO Registration Email"
            objMailMessage.BodyFormat = System.Web.Mail.MailFormat.Html
            objMailMessage.Body = strHTMLFile.ToString

            ' One exception variable is shared by all the Catch ex clauses below, which VB allows
            ' when Catch names an existing variable.
            Dim ex As Exception
            Try
                System.Web.Mail.SmtpMail.SmtpServer = "mail.registration.example"
                System.Web.Mail.SmtpMail.Send(objMailMessage)
                Try
                    ' Once the mail has gone, the local copy is removed. A failed delete is
                    ' ignored and does not change the submitted result.
                    System.IO.File.Delete(gOrderFormSaveFileName)
                Catch ex
                End Try
                bolSubmittedOrder = True
            Catch ex
                ' The message includes the saved path so the user can find the file and attach it
                ' by hand.
                MsgBox("The email could not be sent automatically. Please proceed with attaching and emailing the file manually. " & ControlChars.Lf & ControlChars.Cr & _
                       "Please find the file to be attached here " & gOrderFormSaveFileName & ControlChars.Lf & ControlChars.Cr & _
                       ControlChars.Lf & ControlChars.Cr & " By clicking OK your default email application will be launched attach the file and send the email to continue with the registration process")
                Try
                    ' The whole mailto URI is wrapped in quotes so xdg-open receives it as one
                    ' argument, with the XML text as the body. If the launch fails, the error is
                    ' ignored.
                    Process.Start("xdg-open", """mailto:info@registration.example?subject=CYVETO Registration Details&Body=Please send this email so we can process your registration <br> " & CreateXMLString & """")
                Catch ex
                End Try
                EmailError = True
                bolSubmittedOrder = False
            Finally
                ' Runs after either outcome, releasing the message reference and hiding the
                ' working form.
                objMailMessage = Nothing
                objWorkingForm.Hide()
            End Try
        End If
        ' Stays False unless the send succeeded, since the local is only set to True after
        ' SmtpMail.Send returns.
        Return bolSubmittedOrder
    End Function
    ''' <summary>
    ''' Tries to write strContents to strFolder\strFileName and returns that path. On any exception,
    ''' it instead offers a SaveFileDialog filtered by the file's extension. It returns the path the
    ''' user chose, or "" when the dialog is cancelled.
    ''' </summary>
    Private Function SaveUserFile(ByVal strContents As String, ByVal strFileName As String, ByVal strFolder As String) As String

        'Save to the given directory
        Dim fsHTM As System.IO.FileStream
        Dim swHTM As System.IO.StreamWriter
        Try
            ' FileMode.Create overwrites an existing file of the same name, so a repeated
            ' registration replaces the earlier file on the desktop.
            fsHTM = New System.IO.FileStream(System.IO.Path.Combine(strFolder, strFileName), IO.FileMode.Create)
            swHTM = New System.IO.StreamWriter(fsHTM)
            swHTM.Write(strContents)
            ' The writer is closed first so its buffered text is flushed to the stream. Closing
            ' the writer also closes the stream, so the second Close has no further effect.
            swHTM.Close()
            fsHTM.Close()
            Return System.IO.Path.Combine(strFolder, strFileName)
        Catch ex As Exception
            'Ask the user wher they want to save it
            If strFileName.Substring(strFileName.LastIndexOf(".") + 1, 3) = "xml" Then
                SaveFileDialog1.Filter = "XML Files|*.xml"
            Else
                SaveFileDialog1.Filter = "HTML Files|*.htm"
            End If

            SaveFileDialog1.FilterIndex = 0
            ' Pre-fills the dialog with the intended name, so the user only has to pick a folder.
            SaveFileDialog1.FileName = strFileName

            'Start a save file dialog box
            If SaveFileDialog1.ShowDialog = DialogResult.OK Then
                Dim fsFile As System.IO.FileStream
                Dim swFile As System.IO.StreamWriter
                ' OpenFile opens the file the user chose in the dialog, and its stream is written
                ' through a StreamWriter the same way as the desktop attempt.
                fsFile = CType(SaveFileDialog1.OpenFile(), IO.FileStream)
                swFile = New System.IO.StreamWriter(fsFile)
                swFile.Write(strContents)
                swFile.Close()
                fsFile.Close()
                ' The chosen path is returned so that callers store it in gOrderFormSaveFileName,
                ' and CreateXMLFile then attaches the file from this location.
                Return SaveFileDialog1.FileName
            End If
            ' A cancelled dialog returns an empty path instead of throwing, so callers must treat
            ' "" as meaning no file was saved.
            Return ""
        End Try
    End Function
End Class
