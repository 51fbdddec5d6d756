''' <summary>
''' Registers an account by sending the typed username and password to the site's register page and
''' reading the whole reply as ASCII text. Button1_Click drives the flow. set_contact_state locks
''' the form before the blocking request, and set_idle_state unlocks it when the site refuses the
''' account or the request throws. On success the login form is shown and this one closes, which is
''' also what Button2 does.
''' </summary>
Public Class register

    ''' <summary>
    ''' DoEvents lets the disabled controls repaint before the synchronous request in Button1_Click
    ''' holds the UI thread.
    ''' </summary>
    Private Sub set_contact_state() 'set to contact state
        TextBox1.Enabled = False
        TextBox2.Enabled = False
        Button1.Enabled = False
        Button2.Enabled = False
        Application.DoEvents()
        ToolStripStatusLabel1.Text = "Contacting www.belmevan.com..."
    End Sub
    Private Sub set_idle_state() 'set to idle state
        TextBox1.Enabled = True
        TextBox2.Enabled = True
        Button1.Enabled = True
        Button2.Enabled = True
        Application.DoEvents()
        ToolStripStatusLabel1.Text = "Powered by BelmeVan.com"
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        'Button1 = register
        If TextBox1.Text <> "" And TextBox2.Text <> "" Then
            'ask for a new account
            Dim htm_result As String
            Try
                set_contact_state()
                Dim myWebRequest As System.Net.WebRequest
                Dim myWebResponse As System.Net.WebResponse
                Dim myResponseStream As System.IO.Stream
                Dim myStreamReader As System.IO.StreamReader
                ' EscapeDataString keeps spaces, & and = in the fields from breaking the query; a
                ' password "pa55 word" is sent as pa55%20word.
                myWebRequest = System.Net.WebRequest.Create("http://www.belmevan.com/apps/register.php?uid=" + Uri.EscapeDataString(TextBox1.Text) + "&pwd=" + Uri.EscapeDataString(TextBox2.Text))
                myWebResponse = myWebRequest.GetResponse()
                myResponseStream = myWebResponse.GetResponseStream()
                myStreamReader = New System.IO.StreamReader(myResponseStream, System.Text.Encoding.ASCII)
                htm_result = myStreamReader.ReadToEnd()
                myWebResponse.Close()
                ' Only the exact body FAIL counts as a refusal; any other reply, even an empty
                ' one, is taken as success.
                If htm_result = "FAIL" Then
                    'registration failed
                    TextBox1.Focus()
                    MsgBox("Sorry, this account could not be registered." & vbNewLine & "Please choose another username.", MsgBoxStyle.Exclamation, "Registration Error")
                    set_idle_state()
                Else
                    'registration successful
                    MsgBox("Your account has been registered. You can log in now.", MsgBoxStyle.Information, "Registration Complete")
                    login.Show()
                    Me.Close()
                End If
            Catch exception As System.Exception
                ' Any exception in the request ends up here, such as a failed name lookup or an
                ' HTTP error status that GetResponse raises as a WebException.
                MsgBox("Sorry, could not connect to www.belmevan.com." & vbNewLine & "Check your connection and try again later.", MsgBoxStyle.Exclamation, "Connection Error")
                set_idle_state()
            End Try
        Else
            TextBox1.Focus()
            MsgBox("Please type a valid username and password.", MsgBoxStyle.Exclamation, "Authorization Error")
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        'Button2 = cancel, back to the sign-in window
        login.Show()
        Me.Close()
    End Sub

End Class
