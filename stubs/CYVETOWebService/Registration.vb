' Stand-in for the vendor's registration and ordering web service (the "CYVETOWebService"
' web reference, a SOAP proxy generated from its WSDL). Only the members ctl08Working uses are
' here. The service is not reachable, so every call refuses: it throws, and the code's own
' error paths run.
Namespace CYVETOWebService

    Friend Class Registration
        Public Url As String
        Public Credentials As System.Net.ICredentials

        Private Function Refuse() As Exception
            Return New System.Net.WebException("The registration web service at " & Url & " cannot be reached.", System.Net.WebExceptionStatus.ConnectFailure)
        End Function

        Public Function ClientUpdate(ByVal ClientContactID As Integer, ByVal Contact As clsContactFullDetails, ByRef ErrorChanged As Boolean) As Integer
            Throw Refuse()
        End Function

        Public Function ProdRegistrationSelect(ByVal ProductName As String) As DataSet
            Throw Refuse()
        End Function

        Public Function ProdRegistrationPrice(ByVal ProductName As String, ByVal CurrencyID As String, ByVal IncludeTax As Boolean) As Decimal
            Throw Refuse()
        End Function

        Public Function ClientSubmitOrder(ByVal ClientContactID As Integer, ByVal Products As DataSet, ByVal Price As Decimal, ByVal Tax As Decimal, ByVal Notes As String) As Integer
            Throw Refuse()
        End Function

        Public Function ClientOrderConfirmationEmail(ByVal Products As DataSet, ByVal Tax As Decimal, ByVal Price As Decimal, ByVal OrderID As Integer, ByVal PaymentType As String, ByVal FirstName As String, ByVal Email As String) As Boolean
            Throw Refuse()
        End Function
    End Class

    Friend Class clsContactFullDetails
        Public FirstName, Surname, CoName, Industry, Email, Password, Position As String
        Public Address, Suburb, State, Postcode, Country As String
        Public PAddress, PSuburb, PState, PPostcode, PCountry As String
        Public PhoneW, FaxW, PhoneH, FaxH, PhoneOther, WWW As String
        Public ReferredBy, SearchEngine, Note, CurrencyID As String
        Public OffMailingEmail, OffMailingPostal, OffMailingFax As Boolean
        Public Concurrency As Integer
    End Class

End Namespace
