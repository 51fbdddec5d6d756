Imports System.IO
Imports System.Net

Public Class SignInTests
    Inherits ProgramTest

    <Fact>
    Public Sub RegisterMakesAnAccountAndGoesBackToSignIn()
        ' The random eight-character suffix gives a name that no earlier run has registered.
        Dim name As String = "new" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim f As login = ShowLogin()
        ' Label6_Click is a private handler, so it is called by reflection to act as the
        ' registration link.
        GetType(login).GetMethod("Label6_Click", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {f, EventArgs.Empty})
        Pump()
        Assert.True(Module1.acctreg)
        ' This is the default register instance, the same one the program shows.
        Dim reg As register = Global.zalmenia.My.MyProject.Forms.register
        Assert.True(reg.Visible)
        Assert.True(f.IsDisposed)
        reg.TextBox1.Text = name
        reg.TextBox2.Text = "secret"
        Assert.Equal({"Your account has been registered. You can log in now."}, Answer(AddressOf reg.Button1.PerformClick))
        Assert.True(reg.IsDisposed)
        Assert.True(Global.zalmenia.My.MyProject.Forms.login.Visible)
        Using client As New WebClient
            ' Signing in with the new name and password through the site must not answer "FAIL".
            Assert.NotEqual("FAIL", client.DownloadString("http://www.belmevan.com/apps/login2.php?uid=" & name & "&pwd=secret"))
        End Using
    End Sub

    <Fact>
    Public Sub RegisterRefusesATakenNameAndCancelGoesBack()
        ' The account for User has to exist, so registering that name again is refused.
        EnsureAccount()
        Dim reg As register = Global.zalmenia.My.MyProject.Forms.register
        reg.Show()
        reg.TextBox1.Text = User
        reg.TextBox2.Text = "other"
        Assert.Equal({"Sorry, this account could not be registered." & vbCrLf & "Please choose another username."}, Answer(AddressOf reg.Button1.PerformClick))
        Assert.True(reg.Visible And reg.Button1.Enabled)
        reg.Button2.PerformClick()
        Pump()
        Assert.True(reg.IsDisposed)
        Assert.True(Global.zalmenia.My.MyProject.Forms.login.Visible)
    End Sub

    <Fact>
    Public Sub SignInKeepsTheTokenWritesLoginXmlAndOpensTheMainWindow()
        Dim main As index = SignIn()
        Assert.True(main.Visible)
        Assert.True(Module1.authd)
        Assert.Equal(User, Module1.username)
        ' The token kept after sign-in is 32 lowercase hexadecimal characters.
        Assert.Matches("^[0-9a-f]{32}$", Module1.hash)
        Assert.Contains("<uname>" & User & "</uname>", File.ReadAllText(Module1.loginXMLFile))
        ' login.xml keeps the user name and the password in plain elements, and the next start
        ' reads them.
        Assert.Contains("<pword>" & Password & "</pword>", File.ReadAllText(Module1.loginXMLFile))
        Assert.False(Application.OpenForms.OfType(Of login)().Any())
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefusedAndTheWindowStays()
        EnsureAccount()
        Dim f As login = ShowLogin("wrong")
        Assert.Equal({"Invalid combination of username and password."}, Answer(AddressOf f.Button1.PerformClick))
        Assert.False(Module1.authd)
        Assert.True(f.Visible And f.TextBox1.Enabled)
        ' A refused sign-in writes no login.xml.
        Assert.False(File.Exists(Module1.loginXMLFile))
    End Sub

    <Fact>
    Public Sub EmptyFieldsSendNothing()
        ' Any request would fail with the could-not-connect message, so getting the empty-field
        ' message instead shows that nothing was sent.
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", 9) 'nothing listens: a request would say it could not connect
        Dim f As login = ShowLogin()
        f.TextBox2.Text = ""
        Assert.Equal({"Please type a valid username and password."}, Answer(AddressOf f.Button1.PerformClick))
        Dim reg As register = Global.zalmenia.My.MyProject.Forms.register
        reg.Show()
        Assert.Equal({"Please type a valid username and password."}, Answer(AddressOf reg.Button1.PerformClick))
    End Sub

    <Fact>
    Public Sub NextStartSignsInFromLoginXml()
        SignIn().Close()
        Pump()
        ' Clearing authd and hash while login.xml stays in place sets up the same state as a fresh
        ' start.
        Module1.authd = False
        Module1.hash = ""
        Dim f As login = Global.zalmenia.My.MyProject.Forms.login
        ' Showing the login form signs in from login.xml on its own, then disposes the form and
        ' shows index.
        Answer(AddressOf f.Show)
        Assert.True(f.IsDisposed)
        Assert.True(Module1.authd)
        Assert.NotEqual("", Module1.hash)
        Assert.True(Global.zalmenia.My.MyProject.Forms.index.Visible)
    End Sub

    <Fact>
    Public Sub SiteNotReachableSaysSoAndEnablesTheFields()
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", 9)
        Dim f As login = ShowLogin()
        Assert.Equal({"Sorry, could not connect to www.belmevan.com." & vbCrLf & "Check your connection and try again later."}, Answer(AddressOf f.Button1.PerformClick))
        ' After the failed connection every field and button is enabled again.
        Assert.True(f.TextBox1.Enabled And f.TextBox2.Enabled And f.Button1.Enabled And f.Button2.Enabled)
        Dim reg As register = Global.zalmenia.My.MyProject.Forms.register
        reg.Show()
        reg.TextBox1.Text = "someone"
        reg.TextBox2.Text = "secret"
        Assert.Equal({"Sorry, could not connect to www.belmevan.com." & vbCrLf & "Check your connection and try again later."}, Answer(AddressOf reg.Button1.PerformClick))
        Assert.True(reg.Button1.Enabled)
    End Sub

    <Fact>
    Public Sub CancelClosesTheSignInWindow()
        Dim f As login = ShowLogin()
        f.Button2.PerformClick()
        Pump()
        Assert.True(f.IsDisposed)
    End Sub
End Class
