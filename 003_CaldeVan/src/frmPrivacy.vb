''' <summary>
''' Shows the privacy policy by refreshing a local Privacy.htm beside the running assembly and
''' opening it with xdg-open. ShowPolicy shows a FormWorking window, then uses a DNS lookup of the
''' CaldeVan.PrivacyHost setting as a connection check. It downloads the policy page, trims it to
''' the marked section and rewrites the file. A socket failure silently falls back to any existing
''' copy, while other errors are reported in a message box.
''' </summary>
Friend Class frmPrivacy

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        Me.Hide()
    End Sub

    Public Sub ShowPolicy()
        Dim strFile As String = System.Reflection.Assembly.GetExecutingAssembly.Location
        strFile = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(strFile), "Privacy.htm")
        Dim frm As New FormWorking


        frm.Show()
        frm.Refresh()


        Try
            Dim hostinfo As System.Net.IPHostEntry
            ' A SocketException here skips the download and keeps whatever Privacy.htm already
            ' exists.
            hostinfo = System.Net.Dns.GetHostByAddress(System.Configuration.ConfigurationManager.AppSettings("CaldeVan.PrivacyHost"))


            Dim wc As New System.Net.WebClient
            Dim bytRet() As Byte
            bytRet = wc.DownloadData("https://www.vendor.example/company/privacy.aspx")

            Dim utf As New System.Text.UTF8Encoding()
            Dim html As String
            html = utf.GetString(bytRet)
            Dim intStart, intEnd As Integer
            intStart = html.IndexOf("<!-- Start of privacy policy. Don't Delete this -->")
            ' Math.Max makes the search begin at 0 when the start marker is missing and IndexOf
            ' returns -1.
            intEnd = html.IndexOf("<!-- End of privacy policy. Don't Delete this -->", Math.Max(intStart, 0))
            ' The kept text includes the start marker but excludes the end marker; otherwise the
            ' whole page is written.
            If intStart > 0 And intEnd > intStart Then
                html = html.Substring(intStart, intEnd - intStart)
            End If

            Try
                Dim sw As New System.IO.StreamWriter(strFile)
                sw.Write("<font face='arial' size='2'>")
                sw.Write(html)
                sw.Write("</font>")
                sw.Close()
            Catch ex As Exception
                MessageBox.Show("Could not save the current privacy page" & _
                    vbCrLf & vbCrLf & ex.Message, "CYVETO Registration", _
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' After opening the online page, execution still continues and may open the local
                ' copy.
                System.Diagnostics.Process.Start("xdg-open", "http://www.vendor.example/company/privacy.aspx")
            End Try
        Catch SocketEx As System.Net.Sockets.SocketException
            'no connection - use the local copy
        Catch ex As Exception
            MessageBox.Show("There was an error downloading a new version of the Privacy policy" & _
                vbCrLf & vbCrLf & ex.Message, "CYVETO Registation", _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        If System.IO.File.Exists(strFile) Then
            ' Quoted so paths with spaces work; the file may be an older copy if the download
            ' failed.
            System.Diagnostics.Process.Start("xdg-open", """" & strFile & """")
        Else
            MessageBox.Show("Cannot locate the Privacy.htm file and you are not connected to the internet", _
                "CYVETO Registration", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        ' Closed only after the viewer launches or the warning is dismissed.
        frm.Close()
    End Sub
End Class
