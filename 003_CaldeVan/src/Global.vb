' Tracks whether a product is registered or still in its trial and returns that state encrypted.
' Init stores the product details and trial limits in the shared gobjDataColl object and opens an
' append-mode debug log beside the XML data file. IsRegistered, ShowWizard and ShowAbout throw
' until Init has set a product name. They share the Shared strIsRegistered value and compute it on
' first use through SetIsRegistered, which relies on the PublicMethods helper and on NoOfUnits for
' remaining days or uses. A private helper rewrites a generated web service reference file so its
' public classes become Friend.
Imports System.Security.Cryptography
Imports System.Management
Imports System.IO
Imports System.Reflection
Imports System.Web.HttpUtility
Imports System.Web

''' <summary>
''' Selects how the trial is measured: Uses reads a remaining-use count from the data file, Days
''' counts days until a date read from it.
''' </summary>
Public Enum enumRegisterType
    Uses = 0
    Days = 1
End Enum

#Region "Registration"

Public Class Registration

#Region "Global Variables"

    ''' <summary>
    ''' Shared by every instance, so one instance's result is seen by all; an empty value means it
    ''' is not yet computed. Values set in this class are "Registered", "Trialling", "Unregistered"
    ''' and "DeniedUserAgreement".
    ''' </summary>
    Friend Shared strIsRegistered As String
    Private XMLFileLocation As String = ""

#End Region 'End Global Variables Region

#Region "Constructor and Initialise"

    'Constructor

    Public Sub New()
        'do nothing
    End Sub


    Public Sub New(ByVal RegisterType As enumRegisterType, ByVal intNoOfTrialUses As Integer, ByVal strProductName As String, ByVal strProductVersion As String, ByVal strProductFeatures As String, ByVal strProductDocoLink As String, ByVal strCYVETOProductsLink As String)
        Init(RegisterType, intNoOfTrialUses, strProductName, strProductVersion, strProductFeatures, strProductDocoLink, strCYVETOProductsLink)
    End Sub

    ''' <summary>
    ''' Must run before IsRegistered, ShowWizard or ShowAbout, which test the product name stored
    ''' here. Calling it again clears strIsRegistered, so the next query recomputes the state.
    ''' </summary>
    Public Sub Init(ByVal RegisterType As enumRegisterType, ByVal intNoOfTrialUses As Integer, ByVal strProductName As String, ByVal strProductVersion As String, ByVal strProductFeatures As String, ByVal strProductDocoLink As String, ByVal strCYVETOProductsLink As String)
        'Setting up Logging File (fs is the FileStream)
        Dim fs As FileStream
        Try
            ' Append mode keeps earlier entries. If the file cannot be opened, the exception is
            ' swallowed and Init goes on without logging.
            fs = New FileStream(Path.GetDirectoryName(gstrXMLFileLocation) & "\CaldeVan.log", FileMode.Append)
            ' Create a new text writer using the output stream, and add it to
            ' the trace listeners.
            Dim myTextListener As New TextWriterTraceListener(fs)
            Debug.Listeners.Add(myTextListener)

            'Write output to the log file.
            Debug.AutoFlush = True

            ' The switch level comes from configuration if present; the line is written only when
            ' that level is Info or higher.
            Dim ts As New TraceSwitch("myTraceSwitch", "Will get value from config file if it exists")
            Trace.WriteLineIf(ts.TraceInfo, "Created a new instance of the CYVETORegistration dll: " & Now.ToString)
        Catch ex As Exception
            'The log file is open. This happens when multiple programs try to access it, just continue program as normal
            If Not fs Is Nothing Then fs.Close()
        End Try

        If XMLFileLocation = "" Then XMLFileLocation = gstrXMLFileLocation

        ' Ensure that the strProductVersion is not in the wrong format
        If strProductVersion.ToLower.IndexOf("version") < 0 Then
            ' The test ignores case, so "2.1" becomes "Version 2.1" while "version 2.1" is kept
            ' unchanged.
            strProductVersion = "Version " & strProductVersion
        End If
        gobjDataColl.intNoOfTrialUses = intNoOfTrialUses
        gobjDataColl.txtProductName = strProductName
        gobjDataColl.txtProductVersion = strProductVersion
        gobjDataColl.txtProductFeatures = strProductFeatures
        gobjDataColl.strUsesType = RegisterType
        gobjDataColl.strProductDocoLink = strProductDocoLink
        gobjDataColl.strCYVETOProductsLink = strCYVETOProductsLink
        strIsRegistered = ""
        ' Stores this instance in the shared gfrmEncrypt global; it is assigned again before each
        ' wizard dialog opens.
        gfrmEncrypt = Me
    End Sub

#End Region 'End Constructor and Init Region

#Region "Public Shared Methods"

    ''' <summary>
    ''' The first evaluation passes True, which in Uses mode consumes one trial use. For example, on
    ''' a trial with 5 uses left, the first call leaves 4, shows the wizard, then recomputes without
    ''' consuming another use. The silent flag skips both the wizard and the DeniedUserAgreement
    ''' override.
    ''' </summary>
    Public Function IsRegistered(ByVal silent As Boolean) As String
        If gobjDataColl.txtProductName.Length = 0 Then Throw New Exception("Please run Init function first")
        Dim objX As New PublicMethods
        If strIsRegistered.Length = 0 Then Call SetIsRegistered(True)
        If strIsRegistered = "Registered" Then
            gbolIncreasedUsersUses = False
        ElseIf strIsRegistered = "Trialling" Then
            If Not silent Then ShowWizard()
            ' Recomputes the state after the wizard closes, without consuming a use.
            Call SetIsRegistered(False)
        ElseIf strIsRegistered = "Unregistered" Then
            If Not silent Then ShowWizard()
            Call SetIsRegistered(False)
        End If
        If Not silent Then
            ' Only the not-silent path can turn the result into DeniedUserAgreement; the
            ' Registered branch clears this flag first.
            If gbolIncreasedUsersUses Then
                strIsRegistered = "DeniedUserAgreement"
            End If
        End If
        Return objX.Encrypt(strIsRegistered)
    End Function

    Public Function IsRegistered() As String
        Return IsRegistered(False)
    End Function

    ''' <summary>
    ''' Shows page 0 in registration mode. If the state is not yet known, it is computed here and
    ''' consumes a use. After the dialog closes, an unaccepted agreement overrides the state.
    ''' </summary>
    Public Sub ShowWizard()
        If gobjDataColl.txtProductName.Length = 0 Then Throw New Exception("Please run Init function first")
        If strIsRegistered.Length = 0 Then Call SetIsRegistered(True)
        gobjDataColl.bolAboutScreen = False
        gobjDataColl.strIsRegistered = strIsRegistered
        Dim objFrmWizard As New frmWizard
        gfrmEncrypt = Me
        objFrmWizard.ShowPage(0)
        objFrmWizard.ShowDialog()
        If Not gbolUserAcceptedAgreement Then strIsRegistered = "DeniedUserAgreement"
    End Sub

    ''' <summary>
    ''' Shows page 1 in About mode. Any first evaluation here passes False, so no use is consumed.
    ''' </summary>
    Public Sub ShowAbout()
        If gobjDataColl.txtProductName.Length = 0 Then Throw New Exception("Please run Init function first")
        If strIsRegistered.Length = 0 Then Call SetIsRegistered(False)
        gobjDataColl.bolAboutScreen = True
        gobjDataColl.strIsRegistered = strIsRegistered
        Dim objFrmWizard As New frmWizard
        gfrmEncrypt = Me
        objFrmWizard.ShowPage(1)
        objFrmWizard.ShowDialog()
    End Sub

    Public Function Decrypt(ByVal DeCptText As String, ByVal Key() As Byte) As String
        Dim objX As New PublicMethods
        Return objX.Decrypt(DeCptText, Key)
    End Function

    ''' <summary>
    ''' Days mode ignores bolDecreaseUses and returns the days from now to the stored date. Uses
    ''' mode may decrement first and then reads the stored count. Both modes mark the state
    ''' Trialling and copy the count into gobjDataColl.intNoOfUses.
    ''' </summary>
    Private Function NoOfUnits(ByVal bolDecreaseUses As Boolean) As Integer
        Dim intUsesLeft As Integer
        Dim objX As New PublicMethods
        If gobjDataColl.strUsesType = enumRegisterType.Days Then
            ' A stored date ten days ahead gives 10; once the date has passed, the result is
            ' negative.
            intUsesLeft = Convert.ToInt32(DateDiff(DateInterval.Day, Date.Now, CDate(objX.ReadXMLFile(XMLRowNumber.DaysLeft))))
            strIsRegistered = "Trialling"
        Else
            If bolDecreaseUses Then
                ' The decrement runs before the read, so the returned count already reflects this
                ' run.
                Call objX.DecrementNoOfUses()
                gbolIncreasedUsersUses = False
            End If
            intUsesLeft = Convert.ToInt32(objX.ReadXMLFile(XMLRowNumber.UsesLeft).ToString)
            strIsRegistered = "Trialling"
        End If
        gobjDataColl.intNoOfUses = intUsesLeft
        Return intUsesLeft
    End Function

    Private Function NoOfUnits() As Integer
        Return NoOfUnits(False)
    End Function

    ''' <summary>
    ''' Checks run in order: required files missing gives Unregistered, a passing registration check
    ''' gives Registered, and otherwise remaining units decide. Zero or fewer gives Unregistered;
    ''' more lets NoOfUnits set Trialling.
    ''' </summary>
    Private Sub SetIsRegistered(ByVal bolDecreaseUses As Boolean)
        Dim objX As New PublicMethods
        Dim intUsesLeft As Integer

        If objX.IsRequiredFilesExisting Then
            If Not objX.RegisteredCheck Then
                intUsesLeft = objX.UsesRemaining(gobjDataColl.strUsesType)
                If intUsesLeft <= 0 Then
                    strIsRegistered = "Unregistered"
                Else
                    intUsesLeft = NoOfUnits(bolDecreaseUses)
                End If
            Else
                strIsRegistered = "Registered"
            End If

        Else
            strIsRegistered = "Unregistered"
        End If
    End Sub

#End Region 'End Public Shared Method Region

#Region "Web References"

    ''' <summary>
    ''' Looks one and then two folders above the calling assembly. If both files exist, the
    ''' two-level path wins because it is checked last.
    ''' </summary>
    Private Sub zzUpdateWebServiceReferenceFile()
        Dim asmCall As [Assembly] = [Assembly].GetCallingAssembly
        Dim strFile As String = ""

        'examine path to see if its in development or deployment (release) folder structure
        Dim strReferenceFile As String = Path.GetDirectoryName(asmCall.Location) & "\..\Web References\CYVETOWebService\Reference.vb"
        If IO.File.Exists(strReferenceFile) Then
            strFile = strReferenceFile
        End If

        ' Allow for both the Exe and the vs.NET Dev Environment folder structure
        strReferenceFile = Path.GetDirectoryName(asmCall.Location) & "\..\..\Web References\CYVETOWebService\Reference.vb"
        If IO.File.Exists(strReferenceFile) Then
            strFile = strReferenceFile
        End If

        If strFile.Length > 0 Then

            Dim strTempReferenceFile As String = Path.GetDirectoryName(strFile) & "\zzReference.vb"


            Try
                ' Need to copy and delete in order to remove "readonly" attribute after MS "compile from WSDL" sets it.
                System.IO.File.Delete(strTempReferenceFile)
                ' Moving the file to a temporary name lets a new file be written under the
                ' original name.
                System.IO.File.Move(strFile, strTempReferenceFile)

                ' Open stream to zzReference.vb to be processed
                Dim objReadStream As New IO.StreamReader(System.IO.File.OpenRead(strTempReferenceFile))

                Dim strLine As String

                ' Open stream to Reference.VB to save changes to.
                Dim objWriteStream As New IO.StreamWriter(System.IO.File.OpenWrite(strFile))

                With objWriteStream
                    Do
                        strLine = objReadStream.ReadLine
                        If Not strLine Is Nothing Then
                            ' This is a plain text replace on every line, so matching text inside
                            ' comments or strings changes too.
                            .WriteLine(strLine.Replace("Public Class ", "Friend Class "))
                        End If
                    Loop Until strLine Is Nothing
                End With

                'Clean-up process to close streams and remove the zzReference file
                objReadStream.Close()
                objWriteStream.Close()
                System.IO.File.Delete(strTempReferenceFile)

            Catch E As Exception
                ' Failures are shown to the user rather than thrown to the caller.
                MessageBox.Show(E.Message)
            End Try

        End If

    End Sub


#End Region

End Class
#End Region
