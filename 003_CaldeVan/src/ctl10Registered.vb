Imports System
Imports System.CodeDom
Imports System.ComponentModel
Imports System.Drawing
Imports System.Web.Mail
Imports System.Timers
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.Xml
Imports System.IO
Imports System.Data.SqlClient

''' <summary>
''' Wizard page that checks the registration key entered earlier in the wizard, records the result
''' in the XML registration file through PublicMethods, and shows the outcome with the wizard's
''' buttons cut down to OK or Previous.
''' </summary>
Friend Class ctl10Registered

#Region "Code added by class"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Function SaveData() As Collection
        Return New Collection
    End Function

    Function Valid() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The parent must be a frmWizard or the CType cast throws; only the OK button (cmdAccept) is
    ''' left showing.
    ''' </summary>
    Sub ctl10Registered_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '-- Remove any navigation buttons
        With CType(Me.Parent, frmWizard)
            .cmdNext.Visible = False
            .cmdPrevious.Visible = False
            .cmdAccept.Visible = True
            .cmdAccept.Enabled = True
            .cmdAccept.Text = "OK"
            .cmdCancel.Visible = False
        End With
    End Sub

    ''' <summary>
    ''' Sets Me.Parent first so the frmWizard casts below work. A key passes if it equals the
    ''' encoded PC id, or if its processed form equals "T" plus the encoded PC id. In both cases the
    ''' stored RegistrationKey must differ from that "T" value, so the same trial key cannot be
    ''' accepted twice.
    ''' </summary>
    Function CheckRegistrationId(ByVal parent As Control) As Boolean
        Me.Parent = parent
        Dim strTestKey As String
        Dim strName As String = ""

        strTestKey = gobjDataColl.txtRegBox
        '-- Check if they have mixed in the name
        If strTestKey.IndexOf("-") > 0 Then
            strName = strTestKey.Substring(strTestKey.IndexOf("-") + 1, strTestKey.Length - (strTestKey.IndexOf("-") + 1))
            strTestKey = strTestKey.Substring(0, strTestKey.IndexOf("-"))
        End If
        Dim strTempCorrectKeyString As String = strTestKey

        ' For example, "T321" becomes "T123", which is compared with strTempKey below.
        strTempCorrectKeyString = ProcessTempKey(strTempCorrectKeyString)

        Dim _objPublicMethods As New PublicMethods
        Dim strTempKey As String = "T" & _objPublicMethods.EnCode(gobjDataColl.txtPCID)

        Dim strReadXMLFile As String = ""

        ' If the file is missing, strReadXMLFile stays empty, so the "not already used" part of
        ' the key check holds.
        If File.Exists(gstrXMLFileLocation) Then
            strReadXMLFile = _objPublicMethods.ReadXMLFile(XMLRowNumber.RegistrationKey)
        End If

        '-- check for the keys
        If (_objPublicMethods.EnCode(gobjDataColl.txtPCID) = strTestKey Or strTempKey = strTempCorrectKeyString) AndAlso strReadXMLFile <> strTempKey Then

            '-- create the xml file
            If Not File.Exists(gstrXMLFileLocation) Then
                _objPublicMethods.CreateXMLRegistrationFile()
            End If

            ' InStr finds a "T" anywhere in the key, not only at the start, so any such key takes
            ' the trial branch.
            If InStr(strTestKey, "T") > 0 Then
                '-- Write the lblRegistered
                lblRegistered.Text = "Thank you your TRIAL period has been extended"
                lblName.Visible = False
                lblNameTitle.Visible = False
                txtRegistered.Visible = False

                '-- set the key
                _objPublicMethods.WriteXMLFile(XMLRowNumber.IsRegistered, "Temp")
                ' The processed key is stored so the check above rejects it next time.
                _objPublicMethods.WriteXMLFile(XMLRowNumber.RegistrationKey, strTempCorrectKeyString)

                '-- if are already in trial, add to what they have
                If _objPublicMethods.ReadXMLFile(XMLRowNumber.UsesLeft) <> "" Then
                    ' Only an existing count is extended, for example 3 uses left becomes 18; an
                    ' empty field is left alone, and CInt throws if the stored text is not
                    ' numeric.
                    _objPublicMethods.WriteXMLFile(XMLRowNumber.UsesLeft, (CInt(_objPublicMethods.ReadXMLFile(XMLRowNumber.UsesLeft)) + 15).ToString)
                End If

                '-- if are already in trial, days will exist, therefore add 7 days to it
                If _objPublicMethods.ReadXMLFile(XMLRowNumber.DaysLeft) <> "" Then
                    ' DaysLeft holds an end date rather than a count, so the stored date is moved
                    ' 7 days later; an empty field is left unchanged.
                    _objPublicMethods.WriteXMLFile(XMLRowNumber.DaysLeft, (DateAdd(DateInterval.Day, 7, Convert.ToDateTime(_objPublicMethods.ReadXMLFile(XMLRowNumber.DaysLeft)))).ToString)
                End If

            Else
                _objPublicMethods.WriteXMLFile(XMLRowNumber.RegisteredTo, strName)
                _objPublicMethods.WriteXMLFile(XMLRowNumber.IsRegistered, "true")
                lblRegistered.Text = "Thank you for registering your product"
                Registration.strIsRegistered = "Registered"
                ' The name is read back from the file rather than taken from strName, and
                ' "Unknown" is shown when it is empty.
                lblName.Text = _objPublicMethods.ReadXMLFile(XMLRowNumber.RegisteredTo)
                If lblName.Text.Length = 0 Then
                    lblName.Text = "Unknown"
                End If
            End If
            With CType(Me.Parent, frmWizard)
                .cmdNext.Visible = False
                .cmdNext.Enabled = False
                .cmdPrevious.Visible = False
                .cmdPrevious.Enabled = False
                .cmdAccept.Visible = True
                .cmdAccept.Enabled = True
                .cmdAccept.Text = "OK"
                .cmdCancel.Visible = False
            End With

        Else
            lblRegistered.Text = "INVALID KEY"
            lblName.Visible = False
            lblNameTitle.Visible = False
            txtRegistered.Visible = False

            ' Previous is enabled so the user can go back and enter another key; Next stays
            ' hidden.
            With CType(Me.Parent, frmWizard)
                .cmdNext.Visible = False
                .cmdNext.Enabled = False
                .cmdNext.Text = "Register"
                .cmdPrevious.Visible = True
                .cmdPrevious.Enabled = True
                .cmdPrevious.Text = "< Previous"
            End With

        End If
        Me.Refresh()
    End Function

    ''' <summary>
    ''' Drops the first character, reverses the rest and adds a leading "T". For example, "TABC"
    ''' becomes "ABC", then "CBA", then "TCBA". Input of length 0 or 1 returns "".
    ''' </summary>
    Function ProcessTempKey(ByVal strTempKeyString As String) As String
        Dim strCharArray() As String ' Declare an array as String in a VB
        Dim intIndex As Integer         ' Declare a loop-control variable as Integer
        Dim strTempProcessedKey As String

        If strTempKeyString.Length <= 1 Then
            Return ""
        End If

        strTempKeyString = strTempKeyString.Substring(1, strTempKeyString.Length - 1)

        ReDim strCharArray(strTempKeyString.Length - 1)

        '-- set each char to a number in an array
        For intIndex = 0 To strTempKeyString.Length - 1
            strCharArray(intIndex) = strTempKeyString.Chars(intIndex).ToString
        Next intIndex

        '-- reverse the order of the chars to form a new string
        For intIndex = 0 To UBound(strCharArray)
            ' strTempProcessedKey starts as Nothing, which VB string concatenation treats as
            ' empty, so the first character is appended without error.
            strTempProcessedKey += strCharArray(UBound(strCharArray) - intIndex)
        Next intIndex
        strTempProcessedKey = "T" & strTempProcessedKey
        Return strTempProcessedKey
    End Function
End Class
