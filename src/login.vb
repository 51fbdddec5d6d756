''' <summary>
''' Signs the user in against a remote login service and records the result in the shared module
''' fields authd, username, password and hash. When the form is shown, check_login reads saved
''' credentials from loginXMLFile through storeXML and, if both are present, sends the same request
''' that Button1_Click sends for typed credentials. A reply of exactly "FAIL" means rejection, and
''' any other reply counts as success and is kept as hash, after which the index form opens and this
''' form closes. The state helpers disable both text boxes and both buttons during a request and
''' re-enable them when it fails.
''' </summary>
Public Class login

    Private Sub set_contact_state() 'set to contact state
        TextBox1.Enabled = False
        TextBox2.Enabled = False
        Button1.Enabled = False
        Button2.Enabled = False
        ' DoEvents lets pending messages run, so the disabled controls are repainted before the
        ' blocking web request starts.
        Application.DoEvents()
        ToolStripStatusLabel1.Text = "Contacting www.belmevan.com..."
    End Sub
    Private Sub set_loading_state() 'set to loading state
        TextBox1.Enabled = False
        TextBox2.Enabled = False
        Button1.Enabled = False
        Button2.Enabled = False
        Application.DoEvents()
        ToolStripStatusLabel1.Text = "Signing in..."
    End Sub
    Private Sub set_idle_state() 'set to idle state
        TextBox1.Enabled = True
        TextBox2.Enabled = True
        Button1.Enabled = True
        Button2.Enabled = True
        Application.DoEvents()
        ToolStripStatusLabel1.Text = "Powered by BelmeVan.com"
    End Sub

    ''' <summary>
    ''' Writes source to path, replacing any existing file, and returns "True" or "False" as text. A
    ''' write error is shown in a message box instead of being thrown, and Button1_Click ignores the
    ''' returned value.
    ''' </summary>
    Private Function saveXML(ByVal source As String, ByVal path As String) As String

        Dim prevState As Boolean = True

        Try
            Dim objWriter As New System.IO.StreamWriter(path)
            objWriter.Write(source)
            objWriter.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            prevState = False
        End Try

        Return CStr(prevState)

    End Function
    ''' <summary>
    ''' Here doc is a file path, not XML text, because the string constructor of XmlTextReader takes
    ''' a file name or URL. For each login element it reads the text of the next uname and pword
    ''' elements into the shared username and password.
    ''' </summary>
    Private Sub storeXML(ByVal doc As String)
        Dim xTR As New System.Xml.XmlTextReader(doc)
        Try
            ' With XmlResolver set to Nothing, the reader does not fetch external DTDs or entities
            ' named in the file.
            xTR.XmlResolver = Nothing
            Do While xTR.Read()
                If xTR.NodeType = Xml.XmlNodeType.Element And xTR.Name = "login" Then
                    xTR.ReadToFollowing("uname")
                    username = xTR.ReadString
                    xTR.ReadToFollowing("pword")
                    password = xTR.ReadString
                End If
            Loop
        Catch ex As Exception
            ' A parse error is reported, but any values already read stay in username and
            ' password, so check_login still goes on with them.
            MsgBox(ex.ToString, MsgBoxStyle.Critical, "XML Read Error")
        End Try
        ' Close comes after the Try so the file is released even when reading fails.
        xTR.Close()
    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        'Button1 = login
        If TextBox1.Text <> "" And TextBox2.Text <> "" Then
            'call database info
            Dim htm_result As String
            Try
                set_contact_state()
                Dim myWebRequest As System.Net.WebRequest
                Dim myWebResponse As System.Net.WebResponse
                Dim myResponseStream As System.IO.Stream
                Dim myStreamReader As System.IO.StreamReader
                ' EscapeDataString percent-escapes both fields, so characters such as & or spaces
                ' in a username or password cannot break the query string. check_login builds the
                ' same URL.
                myWebRequest = System.Net.WebRequest.Create("http://www.belmevan.com/apps/login2.php?uid=" + Uri.EscapeDataString(TextBox1.Text) + "&pwd=" + Uri.EscapeDataString(TextBox2.Text))
                myWebResponse = myWebRequest.GetResponse()
                myResponseStream = myWebResponse.GetResponseStream()
                ' The reply is read in full as ASCII. The comparison with "FAIL" is exact and
                ' case-sensitive, so any other body, including an empty one, is treated as a
                ' successful login.
                myStreamReader = New System.IO.StreamReader(myResponseStream, System.Text.Encoding.ASCII)
                htm_result = myStreamReader.ReadToEnd()
                myWebResponse.Close()
                If htm_result = "FAIL" Then
                    'login failed
                    authd = False
                    TextBox1.Focus()
                    MsgBox("Invalid combination of username and password.", MsgBoxStyle.Exclamation, "Input Error")
                    set_idle_state()
                Else
                    'login successful
                    authd = True
                    username = TextBox1.Text
                    password = TextBox2.Text
                    hash = htm_result
                    Dim generatedXML As String = ""
                    generatedXML = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbNewLine
                    generatedXML += "<login>" & vbNewLine
                    ' SecurityElement.Escape turns <, >, &, quotes and apostrophes into entities,
                    ' so the saved file stays well-formed and storeXML reads back the original
                    ' text.
                    generatedXML += vbTab + "<uname>" + System.Security.SecurityElement.Escape(username) + "</uname>" & vbNewLine
                    generatedXML += vbTab + "<pword>" + System.Security.SecurityElement.Escape(password) + "</pword>" & vbNewLine
                    generatedXML += "</login>" & vbNewLine
                    ' check_login reads this file on the next launch to sign in without typing.
                    saveXML(generatedXML, loginXMLFile)
                    ' Controls stay disabled while index opens and this form closes.
                    set_loading_state()
                    index.Show()
                    Me.Close()
                End If
            Catch exception As System.Exception
                authd = False
                MsgBox("Sorry, could not connect to www.belmevan.com." & vbNewLine & "Check your connection and try again later.", MsgBoxStyle.Exclamation, "Connection Error")
                set_idle_state()
            End Try
        Else
            TextBox1.Focus()
            MsgBox("Please type a valid username and password.", MsgBoxStyle.Exclamation, "Authorization Error")
        End If

    End Sub

    Private Sub Button2_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Label6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        acctreg = True
        register.Show()
        Me.Close()
    End Sub

    Private Sub check_login()
        ' If no saved file exists, no request is sent and the form waits with focus in the
        ' username box.
        If My.Computer.FileSystem.FileExists(loginXMLFile) = False Then
            Me.Focus()
            TextBox1.Focus()
        Else
            set_contact_state()
            ' The values storeXML loads are copied into the boxes, so the user can correct them if
            ' the automatic sign-in is rejected.
            storeXML(loginXMLFile)
            TextBox1.Text = username
            TextBox2.Text = password
            ' Unlike Button1_Click, a success here does not rewrite the login file, because the
            ' credentials came from it.
            If username <> "" And password <> "" Then
                Dim htm_result As String
                Try
                    set_contact_state()
                    Dim myWebRequest As System.Net.WebRequest
                    Dim myWebResponse As System.Net.WebResponse
                    Dim myResponseStream As System.IO.Stream
                    Dim myStreamReader As System.IO.StreamReader
                    myWebRequest = System.Net.WebRequest.Create("http://www.belmevan.com/apps/login2.php?uid=" + Uri.EscapeDataString(username) + "&pwd=" + Uri.EscapeDataString(password))
                    myWebResponse = myWebRequest.GetResponse()
                    myResponseStream = myWebResponse.GetResponseStream()
                    myStreamReader = New System.IO.StreamReader(myResponseStream, System.Text.Encoding.ASCII)
                    htm_result = myStreamReader.ReadToEnd()
                    myWebResponse.Close()
                    If htm_result = "FAIL" Then
                        'login failed
                        authd = False
                        TextBox1.Focus()
                        MsgBox("Invalid combination of username and password.", MsgBoxStyle.Exclamation, "Input Error")
                        set_idle_state()
                    Else
                        'login successful
                        authd = True
                        hash = htm_result
                        set_loading_state()
                        index.Show()
                        Me.Close()
                    End If
                Catch exception As System.Exception
                    authd = False
                    MsgBox("Sorry, could not connect to www.belmevan.com." & vbNewLine & "Check your connection and try again later.", MsgBoxStyle.Exclamation, "Connection Error")
                    set_idle_state()
                End Try
            Else
                TextBox1.Focus()
                MsgBox("Please type a valid username and password.", MsgBoxStyle.Exclamation, "Authorization Error")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shown fires after the form is first displayed, so the window is visible before check_login
    ''' disables its controls and blocks on the request.
    ''' </summary>
    Private Sub login_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        check_login()
    End Sub

End Class
