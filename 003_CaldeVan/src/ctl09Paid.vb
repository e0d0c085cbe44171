' A wizard page for the payment step. On load it shows only the section that matches the
' registration method stored in gobjDataColl.cboRegisterBy: the web notice, the email instructions
' or the fax panel. The register button copies the typed key into gobjDataColl before the wizard
' moves to page 10.
Option Strict Off
Option Explicit On 
Imports Microsoft.Win32
Imports System.IO
Imports CaldeVan.StartUpTip
Imports System.Data.SQLClient
Imports System.Data.Sql
Imports System.xml
Imports System.xml.Serialization

Partial Friend Class ctl09Paid
	Inherits System.Windows.Forms.UserControl

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

	Public blnNext As Boolean = False
	Public blnPrevious As Boolean = False
	Public blnLater As Boolean = False

	Public Function SaveData() As Collection

		SaveData = New Collection

	End Function
	Public Function Valid() As Boolean

		Valid = False

	End Function


	'-----------------------------------------------------------------
	Private Sub ctl09Paid_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

		' This is an exact string match against the combo text, so any other value leaves all
		' three sections hidden.
		If gobjDataColl.cboRegisterBy = "Web (Recommended)" Then

			txtWebOrderSent.Visible = True

			' DirectCast throws if this control is not hosted directly on a frmWizard.
			DirectCast(Me.Parent, frmWizard).cmdAccept.Text = "&OK"
			DirectCast(Me.Parent, frmWizard).cmdCancel.Visible = False

		ElseIf gobjDataColl.cboRegisterBy = "Email" Then

			lblEmail.Visible = True
			' Once the order has been submitted, the label keeps its designer text.
			If Not gobjDataColl.bolSubmittedOrder Then
				lblEmail.Text = "Please attach your order form to an email and send to info@vendor.example. Once payment is confirmed, you will receive a registration code to your email address which must be entered the next time you try and operate the program." & vbCrLf & vbCrLf & "Your order details are stored at " & gOrderFormSaveFileName
			End If

		ElseIf gobjDataColl.cboRegisterBy = "Fax or Post" Then

			pnlFax.Visible = True

		End If

	End Sub


	Private Sub cmdActivate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRegister.Click

		' The key is stored before the page switch so page 10 can read it.
		gobjDataColl.txtRegBox = TxtRegKey.Text
		DirectCast(Me.Parent, frmWizard).ShowPage(10)

	End Sub

	Private Sub btnViewForm_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnViewForm.Click

		If File.Exists(gOrderFormSaveFileName) Then
			' The path is wrapped in quotes so paths containing spaces stay one argument.
			System.Diagnostics.Process.Start("xdg-open", """" & gOrderFormSaveFileName & """")
		Else
			MessageBox.Show("Could not find the file at " & gOrderFormSaveFileName, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
		End If

	End Sub

	Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOk2.Click

        ' The wizard is hidden, not closed or disposed.
        DirectCast(Me.Parent, frmWizard).Hide()

	End Sub
End Class
