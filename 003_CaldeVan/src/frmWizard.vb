''' <summary>
''' The registration wizard. It holds one page at a time, placed on the form itself (the pages
''' cast their Parent to frmWizard), with the navigation buttons below it.
''' </summary>
Friend Class frmWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The index of the page shown; it stays -1 until the first ShowPage. cmdNext_Click and
    ''' cmdPrevious_Click route by this index.
    ''' </summary>
    Private mintPage As Integer = -1
    ' The page shown. Every page has Valid() and SaveData(), called late-bound.
    Private mobjPage As Object
    ''' <summary>
    ''' Eleven slots, for indexes 0 to 10. A page held here keeps its typed text when the user comes
    ''' back to it. ShowPage fills only indexes 0–4 and 7–10.
    ''' </summary>
    Private mctlPages(10) As Control

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Registration keys and order forms are tied to this machine.
        If gobjDataColl.txtPCID Is Nothing Then gobjDataColl.txtPCID = Environment.MachineName
        ' Only cmdAccept_Click sets this True, so closing the wizard any other way leaves it
        ' False.
        gbolUserAcceptedAgreement = False
        Me.Text = gobjDataColl.txtProductName & " Registration"
    End Sub

#Region " Pages "

    ''' <summary>
    ''' The current page is taken off the form first. A cached page is reused unless the index is 8
    ''' or more; those pages are built new on every visit. After that the button captions are set,
    ''' and the page is attached.
    ''' </summary>
    Public Sub ShowPage(ByVal index As Integer)
        Dim ctlPage As Control = mctlPages(index)
        If Not mobjPage Is Nothing Then Me.Controls.Remove(mobjPage)

        ' The order and result pages start afresh each time; the others keep what was typed.
        If ctlPage Is Nothing OrElse index >= 8 Then
            Select Case index
                Case 0 : ctlPage = New ctl00Agreement
                Case 1 : ctlPage = New ctl01About
                Case 2 : ctlPage = New ctl02Register
                Case 3 : ctlPage = New ctl03Details
                Case 4 : ctlPage = New ctl04Address
                Case 7 : ctlPage = New ctl07Order
                Case 8 : ctlPage = New ctl08Working
                Case 9 : ctlPage = New ctl09Paid
                Case 10 : ctlPage = New ctl10Registered
            End Select
            mctlPages(index) = ctlPage
        End If
        mintPage = index
        mobjPage = ctlPage

        ' An empty text hides Next. So on pages 0 and 1 a registered user gets only Accept/OK or
        ' Decline.
        Dim strRegister As String = IIf(gobjDataColl.strIsRegistered = "Registered", "", "&Register >")
        Select Case index
            Case 0 : SetButtons("", strRegister, "I &Accept", "&Decline")
            Case 1 : SetButtons("", strRegister, "&OK", "")
            ' Next becomes the Order button. cmdNext_Click moves from page 7 to page 8.
            Case 7 : SetButtons("< &Previous", "&Order >", "", "&Cancel")
            ' All four captions are empty, so SetButtons hides every button while page 8 is shown.
            Case 8 : SetButtons("", "", "", "")
            Case 9 : SetButtons("", "", "&Finish", "&Cancel")
            Case 10 : SetButtons("", "", "&OK", "")
            Case Else : SetButtons("< &Previous", "&Next >", "", "&Cancel")
        End Select

        ctlPage.Location = New Point(0, 0)
        ' Pages 8 and 10 are not parented here. They are handed the form through their own methods
        ' instead.
        Select Case index
            Case 8 : CType(ctlPage, ctl08Working).RefreshForm(Me)
            Case 10 : CType(ctlPage, ctl10Registered).CheckRegistrationId(Me)
            Case Else : ctlPage.Parent = Me
        End Select
    End Sub

    ' An empty text hides the button.
    Private Sub SetButtons(ByVal strPrevious As String, ByVal strNext As String, ByVal strAccept As String, ByVal strCancel As String)
        Dim intIndex As Integer
        ' The two arrays line up by position: Previous, Next, Accept, Cancel. A button is shown
        ' and enabled only when its text has at least one character. For example, page 1 passes
        ' ("", strRegister, "&OK", ""), so Previous and Cancel disappear.
        Dim cmdButtons() As Button = {cmdPrevious, cmdNext, cmdAccept, cmdCancel}
        Dim strTexts() As String = {strPrevious, strNext, strAccept, strCancel}
        For intIndex = 0 To 3
            cmdButtons(intIndex).Visible = strTexts(intIndex).Length > 0
            cmdButtons(intIndex).Enabled = strTexts(intIndex).Length > 0
            cmdButtons(intIndex).Text = strTexts(intIndex)
        Next
    End Sub

    ''' <summary>
    ''' Adds a caption and a text box to a page. The text box is named after the DataCollection
    ''' field its value goes to.
    ''' </summary>
    Friend Shared Function AddField(ByVal ctlPage As Control, ByVal strName As String, ByVal strCaption As String, ByVal intLeft As Integer, ByVal intTop As Integer, Optional ByVal intWidth As Integer = 128) As TextBox
        ' The caption sits 3 pixels lower than the box so their text lines up, and the box starts
        ' 96 pixels to its right. For example, ctl07Order's card number field at (8, 156) with
        ' width 240 gives a label at (8, 159) and a 240×20 box at (104, 156).
        Dim lblCaption As New Label
        lblCaption.Text = strCaption
        lblCaption.Location = New Point(intLeft, intTop + 3)
        lblCaption.Size = New Size(96, 16)
        Dim txtField As New TextBox
        txtField.Name = strName
        txtField.Location = New Point(intLeft + 96, intTop)
        txtField.Size = New Size(intWidth, 20)
        ctlPage.Controls.Add(lblCaption)
        ctlPage.Controls.Add(txtField)
        Return txtField
    End Function

    ''' <summary>
    ''' The entry controls of a page, for its SaveData. Their names are DataCollection fields.
    ''' </summary>
    Friend Shared Function PageValues(ByVal ctlPage As Control) As Collection
        Dim mcolValues As New Collection
        Dim ctl As Control
        ' Only direct children of the page are scanned. Anything inside a nested container is not
        ' returned.
        For Each ctl In ctlPage.Controls
            If TypeOf ctl Is TextBox OrElse TypeOf ctl Is ComboBox OrElse TypeOf ctl Is CheckBox Then mcolValues.Add(ctl)
        Next
        Return mcolValues
    End Function

#End Region

#Region " Buttons "

    Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        ' An invalid page stays on screen with its error marks. GetField looks up a public field
        ' of DataCollection by the control's name. If no such field exists it returns Nothing and
        ' SetValue fails. A combo box saves its shown text, for example "Visa".
        If Not mobjPage.Valid() Then Exit Sub

        ' The values of the page's controls go to the DataCollection fields of the same names.
        Dim ctl As Control
        For Each ctl In mobjPage.SaveData()
            If TypeOf ctl Is CheckBox Then
                GetType(DataCollection).GetField(ctl.Name).SetValue(gobjDataColl, CType(ctl, CheckBox).Checked)
            Else
                GetType(DataCollection).GetField(ctl.Name).SetValue(gobjDataColl, ctl.Text)
            End If
        Next

        Select Case mintPage
            Case 0, 1 : ShowPage(2)
            ' On page 2, choosing optKey jumps straight to page 10; otherwise the user goes to the
            ' details on page 3.
            Case 2 : ShowPage(IIf(CType(mobjPage, ctl02Register).optKey.Checked, 10, 3))
            Case 3 : ShowPage(4)
            ' Page 4 goes straight to the order page 7.
            Case 4 : ShowPage(7)
            Case 7 : ShowPage(8)
        End Select
    End Sub

    Private Sub cmdPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click
        Select Case mintPage
            ' Going back from page 2 returns to the About page or the agreement page, depending on
            ' bolAboutScreen.
            Case 2 : ShowPage(IIf(gobjDataColl.bolAboutScreen, 1, 0))
            ' The key page 10 also goes back to page 2.
            Case 3, 10 : ShowPage(2)
            Case 4 : ShowPage(3)
            Case 7 : ShowPage(4)
        End Select
    End Sub

    ''' <summary>
    ''' This is the only place that sets the acceptance flag. The form then closes at once.
    ''' </summary>
    Private Sub cmdAccept_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAccept.Click
        gbolUserAcceptedAgreement = True
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Declining the agreement gives back the use this start counted.
        If mintPage = 0 AndAlso Not gbolIncreasedUsersUses Then
            If gobjDataColl.strIsRegistered = "Trialling" AndAlso gobjDataColl.strUsesType = enumRegisterType.Uses Then
                Dim objX As New PublicMethods
                objX.IncrementNoOfUses()
            End If
            ' The flag is set even when no use was counted back, so the check is done at most
            ' once.
            gbolIncreasedUsersUses = True
        End If
        Me.Close()
    End Sub

#End Region

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' lblLine is a 2-pixel sunken rule at y = 370. It sits below the 368-pixel-high page area and
    ''' above the buttons at y = 380.
    ''' </summary>
    Friend WithEvents lblLine As System.Windows.Forms.Label
    Friend WithEvents cmdPrevious As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents cmdAccept As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblLine = New System.Windows.Forms.Label
        Me.cmdPrevious = New System.Windows.Forms.Button
        Me.cmdNext = New System.Windows.Forms.Button
        Me.cmdAccept = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblLine
        '
        Me.lblLine.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblLine.Location = New System.Drawing.Point(0, 370)
        Me.lblLine.Name = "lblLine"
        Me.lblLine.Size = New System.Drawing.Size(472, 2)
        '
        'cmdPrevious
        '
        Me.cmdPrevious.Location = New System.Drawing.Point(112, 380)
        Me.cmdPrevious.Name = "cmdPrevious"
        Me.cmdPrevious.Size = New System.Drawing.Size(84, 24)
        Me.cmdPrevious.TabIndex = 1
        '
        'cmdNext
        '
        Me.cmdNext.Location = New System.Drawing.Point(200, 380)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(84, 24)
        Me.cmdNext.TabIndex = 2
        '
        'cmdAccept
        '
        Me.cmdAccept.Location = New System.Drawing.Point(288, 380)
        Me.cmdAccept.Name = "cmdAccept"
        Me.cmdAccept.Size = New System.Drawing.Size(84, 24)
        Me.cmdAccept.TabIndex = 3
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(376, 380)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(84, 24)
        Me.cmdCancel.TabIndex = 4
        '
        'frmWizard
        '
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(472, 412)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblLine, Me.cmdPrevious, Me.cmdNext, Me.cmdAccept, Me.cmdCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWizard"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
