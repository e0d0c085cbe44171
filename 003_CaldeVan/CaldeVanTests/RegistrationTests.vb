Imports Microsoft.Win32

''' <summary>
''' The trial check, the wizard and the about page, each test on a fresh copy of the shipped
''' trial file in a temporary folder, with its own hidden file and registry subkey.
''' </summary>
<TestFixture()> _
Public Class RegistrationTests

    ''' <summary>
    ''' Each test gets its own temporary folder. Its name is also used as the registry subkey, so no
    ''' test sees another's hidden file or registry data, and TearDown removes both.
    ''' </summary>
    Private mstrFolder As String
    Private mobjReg As Registration
    ''' <summary>
    ''' Reads and writes rows of whichever trial file gstrXMLFileLocation points to when it is
    ''' called.
    ''' </summary>
    Private mobjX As New PublicMethods
    ' Closes the modal dialogs the code opens, after handing each to mactAnswer.
    Private WithEvents mtmrDialogs As New Timer With {.Interval = 100}
    ''' <summary>
    ''' A test sets this before the call that opens a dialog. The tick handler runs it on each modal
    ''' form and then closes the form if it is still open. When it is Nothing, the dialog is just
    ''' closed.
    ''' </summary>
    Private mactAnswer As Action(Of Form)
    ''' <summary>
    ''' Holds the title of each modal form seen on a tick, in order. Tests use it to check which
    ''' message boxes appeared.
    ''' </summary>
    Private mlstDialogs As New List(Of String)

    <SetUp()> _
    Public Sub SetUp()
        ' The "N" format gives the GUID as plain hex digits with no dashes, so the name is unique
        ' and also works as a registry key name.
        mstrFolder = Path.Combine(Path.GetTempPath, "CaldeVanTests" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(mstrFolder)
        ' All three storage locations must be redirected before the Registration is created and
        ' Init runs, so that nothing touches the real program's files or registry key.
        gstrXMLFileLocation = Path.Combine(mstrFolder, "CYVETODetails.xml")
        File.Copy(Path.Combine(TestContext.CurrentContext.TestDirectory, "CYVETODetails.xml"), gstrXMLFileLocation)
        gstrHiddenFileLocation = Path.Combine(mstrFolder, "hidden.dat")
        gstrRegistryLocation = "Software\" & Path.GetFileName(mstrFolder)
        ' Resets the globals a previous test may have changed.
        gobjDataColl = New DataCollection
        gbolIncreasedUsersUses = False
        mobjReg = New Registration()
        Init()
        mactAnswer = Nothing
        mlstDialogs.Clear()
        ' The timer's Tick runs in the UI message loop, which a modal dialog keeps running, so it
        ' can answer dialogs that block the test's own call.
        mtmrDialogs.Start()
    End Sub

    <TearDown()> _
    Public Sub TearDown()
        ' Stopped first so no tick acts on forms while they are being closed.
        mtmrDialogs.Stop()
        ' The list is copied because closing a form changes Application.OpenForms while it is
        ' being walked. This also closes wizards that tests opened with Show.
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList
            frm.Close()
        Next
        ' With False, nothing is thrown when a test never created the subkey.
        Registry.CurrentUser.DeleteSubKeyTree(gstrRegistryLocation, False)
        Directory.Delete(mstrFolder, True)
    End Sub

    Private Sub mtmrDialogs_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mtmrDialogs.Tick
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList
            If frm.Modal Then
                mlstDialogs.Add(frm.Text)
                If mactAnswer IsNot Nothing Then mactAnswer(frm)
                ' The answer, such as an Accept click, may already have closed the form, so it is
                ' closed only if it is still visible.
                If frm.Visible Then frm.Close()
            End If
        Next
    End Sub

    ' Init starts the check afresh, as a new start of the program does.
    Private Sub Init()
        ' A trial of 30 uses. A check that counts a use brings the count from 30 to 29, as the
        ' tests assert.
        mobjReg.Init(enumRegisterType.Uses, 30, "CaldeVanTest", "1.0", "Audits code.", "http://127.0.0.1/doc", "http://127.0.0.1/products")
    End Sub

    Private Function Status(ByVal silent As Boolean) As String
        ' IsRegistered returns the status encrypted; it is decrypted here so tests can compare
        ' plain words such as "Trialling".
        Return mobjReg.Decrypt(mobjReg.IsRegistered(silent), New Byte(31) {})
    End Function

    Private Function UsesLeft() As Integer
        ' CInt throws if the stored value is not a whole number.
        Return CInt(mobjX.ReadXMLFile(XMLRowNumber.UsesLeft))
    End Function

    Private Function ShownPage(Of T As Control)(ByVal frmWiz As frmWizard) As T
        ' Returns Nothing when the wizard is not showing a page of that type, which lets tests
        ' check which page is current.
        Return frmWiz.Controls.OfType(Of T).SingleOrDefault
    End Function

#Region " Status check and about page "

    <Test()> _
    Public Sub FreshTrialAnswersTriallingAndCountsOneUse()
        mactAnswer = Sub(frm) CType(frm, frmWizard).cmdAccept.PerformClick()
        Assert.AreEqual("Trialling", Status(False))
        Assert.AreEqual(29, UsesLeft)
    End Sub

    <Test()> _
    Public Sub AboutPageOpensOnPage1WithTheStatus()
        Dim strStatus As String = Nothing
        ' The status is read from the about page while it is open. The count staying at 30 shows
        ' that ShowAbout counts no use.
        mactAnswer = Sub(frm) strStatus = ShownPage(Of ctl01About)(frm).lblStatus.Text
        mobjReg.ShowAbout()
        Assert.AreEqual("Trialling, 30 uses left", strStatus)
        Assert.AreEqual(30, UsesLeft)
    End Sub

#End Region

#Region " The rules "

    <Test()> _
    Public Sub NoTrialFileGivesUnregistered()
        File.Delete(gstrXMLFileLocation)
        Assert.AreEqual("Unregistered", Status(True))
        Assert.That(mlstDialogs, Has.Some.Contains("Setup Error"))
    End Sub

    <Test()> _
    Public Sub NoUsesLeftGivesUnregistered()
        ' The first check counts one use. The file is then set to 0, and Init rereads everything
        ' as a fresh program start would.
        Status(True)
        mobjX.WriteXMLFile(XMLRowNumber.UsesLeft, "0")
        Init()
        Assert.AreEqual("Unregistered", Status(True))
        Assert.AreEqual(0, UsesLeft)
    End Sub

    <Test()> _
    Public Sub TrialFileEditedToMoreUsesExtendsNothing()
        Status(True)
        Dim dsTrial As New DataSet
        dsTrial.ReadXml(gstrXMLFileLocation)
        ' The value must be encrypted like the stored ones. Column index UsesLeft is the same
        ' position as the XML row order.
        dsTrial.Tables(0).Rows(0)(XMLRowNumber.UsesLeft) = mobjX.Encrypt("100")
        dsTrial.WriteXml(gstrXMLFileLocation)
        Init()
        Assert.AreEqual("Trialling", Status(True))
        ' 28 is the earlier 29 less this check's use, so the 100 written into the file is not
        ' taken up.
        Assert.AreEqual(28, UsesLeft)
    End Sub

    <Test()> _
    Public Sub DecliningGivesDeniedUserAgreementAndTheUseBack()
        mactAnswer = Sub(frm) CType(frm, frmWizard).cmdCancel.PerformClick()
        Assert.AreEqual("DeniedUserAgreement", Status(False))
        Assert.AreEqual(30, UsesLeft)
    End Sub

    <Test()> _
    Public Sub WrongKeyShowsInvalidKeyAndLeavesTheStatus()
        Status(True)
        Dim frmWiz As New frmWizard
        frmWiz.Show()
        frmWiz.ShowPage(2)
        ' Valid checks the key box only when optKey is checked. Without this, Next would take the
        ' buy path instead.
        ShownPage(Of ctl02Register)(frmWiz).optKey.Checked = True
        ShownPage(Of ctl02Register)(frmWiz).txtRegBox.Text = "T12345678-Someone"
        frmWiz.cmdNext.PerformClick()
        ' A rejected key still moves the wizard on, to the registered page, which shows this text.
        ' The status and the 29 uses from the first check stay as they were.
        Assert.AreEqual("INVALID KEY", ShownPage(Of ctl10Registered)(frmWiz).lblRegistered.Text)
        Assert.AreEqual("Trialling", Status(True))
        Assert.AreEqual(29, UsesLeft)
    End Sub

    <Test()> _
    Public Sub WebOrderEndsBackOnPage7()
        Status(True)
        Dim frmWiz As New frmWizard
        frmWiz.Show()
        frmWiz.ShowPage(7)
        ShownPage(Of ctl07Order)(frmWiz).cboPaymentType.Text = "Cheque"
        frmWiz.cmdNext.PerformClick()
        Assert.AreEqual("Web (Recommended)", gobjDataColl.cboRegisterBy)
        Assert.That(mlstDialogs, Has.Member("Error"))
        ' The wizard stays on the order page after the error instead of moving on.
        Assert.IsNotNull(ShownPage(Of ctl07Order)(frmWiz))
    End Sub

    <Test()> _
    Public Sub TraceOutputAfterInitGoesToTheLog()
        Trace.WriteLine("Traced after Init")
        ' Depends on SetUp's Init having sent Trace output to CaldeVan.log in the test folder.
        Assert.That(File.ReadAllText(Path.Combine(mstrFolder, "CaldeVan.log")), Does.Contain("Traced after Init"))
    End Sub

    <Test()> _
    Public Sub EncryptAndDecryptRoundTrip()
        Assert.AreEqual("Trialling", mobjReg.Decrypt(mobjX.Encrypt("Trialling"), New Byte(31) {}))
        Assert.AreNotEqual("Trialling", mobjX.Encrypt("Trialling"))
    End Sub

    <Test()> _
    Public Sub ValidationRejectsWhatItChecksFor()
        ' Each assertion is one rejected case: no "@", a non-digit in the card number, a card
        ' number too short, month 13, a leading character, and last month's date. The last
        ' assertion shows that CheckFilled returns True, meaning empty, for text that is only
        ' spaces.
        Assert.IsFalse(ValidEmail("someone.example.com"))
        Assert.IsFalse(ValidCCCardNumber("4111 1111 1111 11x1"))
        Assert.IsFalse(ValidCCCardNumber("4111 1111"))
        Assert.IsFalse(ValidMMYYDate("13/99"))
        Assert.IsFalse(ValidMMYYDate("12/00"))
        Assert.IsFalse(ValidMMYYDate("x12/99"))
        Assert.IsFalse(ValidMMYYDate(Format(Date.Now.AddMonths(-1), "MM/yy")))
        Assert.IsTrue(CheckFilled(New TextBox With {.Text = " "}, New ErrorProvider))
    End Sub

#End Region

End Class
