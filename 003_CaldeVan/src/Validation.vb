Imports System.Text.RegularExpressions
Imports System.Windows.Forms
''' <summary>
''' Collection of Validation Functions
''' </summary>
''' <remarks></remarks>
Friend Module Validation
    ''' <summary>
    ''' Validates the E-mail Address
    ''' </summary>
    ''' <param name="Email"></param>
    ''' <returns>True if valid, False if not</returns>
    ''' <remarks></remarks>
    Public Function ValidEmail(ByVal Email As String) As Boolean
        Return Regex.IsMatch(Email, "^([\w-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([\w-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3})(\]?)$")
    End Function
    ''' <summary>
    ''' Validates the Date in format "MMYY"
    ''' </summary>
    ''' <param name="DateText"></param>
    ''' <returns>True if valid, False if not</returns>
    ''' <remarks></remarks>
    Public Function ValidMMYYDate(ByVal DateText As String) As Boolean
        If Regex.IsMatch(DateText, "^[0-9]{2}/[0-9]{2}$") Then
            ' Compares year and month as "YYMM" strings, so an expiry earlier in the current
            ' year fails.
            If Right(DateText, 2) & Left(DateText, 2) >= Format(Date.Now, "yyMM") Then
                ' The month text is converted to a number here, so "13/99" and "00/99" fail.
                If Left(DateText, 2) >= 1 And Left(DateText, 2) <= 12 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Validates the Credit Card Number
    ''' </summary>
    ''' <param name="CardNumber"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ValidCCCardNumber(ByVal CardNumber As String) As Boolean
        Dim strCardNumber As String
        ' Dashes and spaces are removed first, so "4111-1111 1111-1111" is checked as 16 digits.
        strCardNumber = Replace(CardNumber, "-", "") : strCardNumber = Replace(strCardNumber, " ", "")
        Try
            Dim blTest As Long = Convert.ToInt64(strCardNumber)
            ' Convert.ToInt64 above already rejects letters and an empty string. A number above
            ' Int64.MaxValue also throws and returns False, even within the 20-digit limit.
            If strCardNumber.Length < 13 Or strCardNumber.Length > 20 Then Return False
        Catch
            'if error occurs, then it is not a valid Credit Card Number
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Validates that the fields are not blank
    ''' </summary>
    ''' <param name="TextBoxObject"></param>
    ''' <param name="ErrorProviderObject"></param>
    ''' <returns>Returns true if blank</returns>
    ''' <remarks></remarks>
    Public Function CheckFilled(ByVal TextBoxObject As TextBox, ByVal ErrorProviderObject As ErrorProvider) As Boolean
        ' Returns True when the field is blank, so callers treat True as the error case. Otherwise
        ' the field's earlier error text is cleared.
        If TextBoxObject.Text.Trim = "" Then
            ErrorProviderObject.SetError(TextBoxObject, _
                    "Please enter a value in this field.")
            Return True
        Else
            ErrorProviderObject.SetError(TextBoxObject, "")
            Return False
        End If
    End Function
End Module
