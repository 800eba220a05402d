Imports System



Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " VARIABLES "
    ''' <summary>
    ''' Button7_Click acts only while this holds "Idle", so it works as a guard that lets the login
    ''' request start once.
    ''' </summary>
    Public WebStatus As String = "Idle"
    ''' <summary>
    ''' Holds the latest progress text, which is copied into TextBox2 for display.
    ''' </summary>
    Public Status As String
#End Region

#Region " CONTROLS "
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Button7 As System.Windows.Forms.Button
#End Region

#Region "NAVIGATE!"

    Private Sub Navigate(ByVal address As String)
        ' Empty input and "about:blank" are ignored, so no navigation happens for them.
        If String.IsNullOrEmpty(address) Then Return
        If address.Equals("about:blank") Then Return
        If Not address.StartsWith("http://") And _
         Not address.StartsWith("https://") Then
            address = "http://" + address
        End If
        Try
            WebBrowser1.Navigate(New Uri(address))
        Catch e As System.UriFormatException
            ' A malformed address makes the Uri constructor throw, and the request is then
            ' silently dropped.
            Return
        End Try
    End Sub

#End Region

#Region " BUTTONS "

    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        If e.KeyCode = Keys.Enter Then
            Navigate(TextBox1.Text)
        End If
    End Sub

    Private Sub webBrowser1_Navigated(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatedEventArgs) Handles WebBrowser1.Navigated
        ' Shows the address actually reached, so redirects replace what was typed.
        TextBox1.Text = WebBrowser1.Url.ToString()
    End Sub

    ''' <summary>
    ''' Logout clicks the page element "userLogin_btnLogout" only when a document is loaded and that
    ''' element exists. Otherwise nothing happens.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        '' Logout
        If WebBrowser1.Document IsNot Nothing AndAlso WebBrowser1.Document.All.Item("userLogin_btnLogout") IsNot Nothing Then
            WebBrowser1.Document.All.Item("userLogin_btnLogout").InvokeMember("click")
        End If
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        ' Runs only while WebStatus is "Idle"; switching it to "Photon" and disabling the button
        ' keep the login page from being requested a second time.
        If WebStatus = "Idle" Then
            WebStatus = "Photon"
            ' Uses TextBox1 as the login address, which the Navigated handler may already have
            ' overwritten with the reached URL.
            Navigate(TextBox1.Text)
            Status = "Loginseite angefordert"
            TextBox2.Text = Status
            Button7.Enabled = False
        End If
    End Sub

#End Region

End Class
