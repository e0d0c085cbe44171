Friend Class DataCollection
    '   Product information as supplied by the host
    Public txtPCID As String
    Public txtProductName As String
    Public txtProductVersion As String
    Public txtProductFeatures As String
    '------------------------------------------------------------------------------
    '   Internal database variables to record what has happened with this product
    '------------------------------------------------------------------------------
    Public strIsRegistered As String  ' Denotes whether it has been registered
    Public intNoOfUses As Integer ' Number of Uses left
    Public intNoOfTrialUses As Integer ' Number of Trial uses allowed
    Public strUsesType As enumRegisterType ' Hours or Uses
    Public strProductDocoLink As String ' Default Link to the Product Documentation
    Public strCYVETOProductsLink As String ' Default Link to CYVETO Products
    Public bolAboutScreen As Boolean ' Checks whether the program was started from the About screen
    '------------------------------------------------------------------------------
    '   Local Variables
    '------------------------------------------------------------------------------
    Public cboRegisterBy As String ' Used to record EMAIL or REGKEY
    Public txtRegBox As String ' Reg Key entered by the user
    Public txtNewClientEmail As String
    Public txtCurrClientEmail As String
    Public txtCurrPassword As String
    Public bolLoginError As Boolean
    Public bolConnectionToWebservice As Boolean
    '------------------------------------------------------------------------------
    '   CYVETO Email Variables
    '------------------------------------------------------------------------------
    ' Store a collection of objCYVETODatabase table variables
    Public txtConcurrency As Integer ' Concurrency reading for the objCYVETODatabase table
    Public txtClientContactID As Integer = 0  ' Primary Key for the Client record in the Database
    Public txtFirstName As String = ""
    Public txtLastName As String = ""
    Public txtCompanyName As String = ""
    Public txtPosition As String = ""
    Public txtIndustry As String = ""
    Public TxtPassword As String = ""
    Public TxtReEnter As String = ""
    Public txtStreet As String = ""
    Public txtSuburb As String = ""
    Public txtState As String = ""
    Public txtPostCode As String = ""
    Public txtCountry As String = ""
    Public txtStreet2 As String = ""
    Public txtSuburb2 As String = ""
    Public txtState2 As String = ""
    Public txtPostcode2 As String = ""
    Public txtCountry2 As String = ""
    Public cboCurrency As String = "USD"
    Public txtPhoneWork As String = ""
    Public txtPhoneHome As String = ""
    Public txtMobile As String = ""
    Public txtFaxWork As String = ""
    Public txtFaxHome As String = ""
    Public txtwww As String = ""
    Public txtEmail As String = ""
    Public txtFindUs As String = ""
    Public txtSearchEngine As String = ""
    Public txtComments As String = ""
    Public chkNoEmail As Boolean = False
    Public chkNoPost As Boolean = False
    Public chkNoFax As Boolean = False
    ' Collection of most common variables to email
    Public cboPaymentType As String
    Public TxtCardName As String
    Public txtCardNo As String
    Public txtExpiryDate As String
    Public txtPaymentDetails As String
    Public TxtRegKey As String
    Public dblProductPrice As Double
    Public bolSubmittedOrder As Boolean
End Class
