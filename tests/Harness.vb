Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection

'A site stand-in process (stubs/site) on a free port of 127.0.0.1.
Friend Class Site
    Implements IDisposable

    Public ReadOnly Port As Integer
    Private ReadOnly process As Process

    Public Sub New(newest As Integer, Optional download As String = "zalmenia.exe")
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim dir As String = Application.StartupPath
        process = Process.Start(New ProcessStartInfo("mono", String.Join(" ", Path.Combine(dir, "site.exe"), Port,
            Path.Combine(Path.GetTempPath(), "zalmenia-tests-accounts-" & Port & ".txt"), newest, Path.Combine(dir, download))) With {.UseShellExecute = False})
        For tries = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", Port)
                    Exit For
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public ReadOnly Property Proxy As IWebProxy
        Get
            Return New WebProxy("127.0.0.1", Port)
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        process.Kill()
        process.WaitForExit()
    End Sub
End Class

'What every test of the program shares: a fresh start of the program's state, the sign-in, the dialogs.
Public MustInherit Class ProgramTest
    Implements IDisposable

    Friend Shared MainSite As Site
    Protected Const User As String = "tester"
    Protected Const Password As String = "pa55 word"

    Protected Sub New()
        WebRequest.DefaultWebProxy = MainSite.Proxy
        File.Delete(Module1.loginXMLFile)
        File.Delete(Path.Combine(Application.StartupPath, "skin.xml"))
        Module1.changeState = False
        Module1.saveState = False
        Module1.current_items = ""
        Module1.current_book = ""
    End Sub

    'closes every window the test left open, answering what they ask with Cancel
    Public Sub Dispose() Implements IDisposable.Dispose
        Answer(Sub()
                   For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                       f.Close()
                   Next
               End Sub, DialogResult.Cancel)
    End Sub

    Protected Shared Sub Pump()
        For i = 1 To 10
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Next
    End Sub

    'runs action; each message box it shows is answered in turn (the last answer repeats); returns their texts
    Protected Shared Function Answer(action As Action, ParamArray answers() As DialogResult) As List(Of String)
        Dim texts As New List(Of String)
        Dim seen As New HashSet(Of Form)
        Dim field As FieldInfo = GetType(MessageBox).GetNestedType("MessageBoxForm", BindingFlags.NonPublic).GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                           If f.GetType() Is field.DeclaringType AndAlso f.Visible AndAlso seen.Add(f) Then
                                               texts.Add(CStr(field.GetValue(f)))
                                               f.DialogResult = If(answers.Length = 0, DialogResult.OK, answers(Math.Min(texts.Count, answers.Length) - 1))
                                           End If
                                       Next
                                   End Sub
            timer.Start()
            action()
            Pump()
        End Using
        Return texts
    End Function

    'runs action, which is to show no message box
    Protected Shared Sub Quietly(action As Action)
        Dim texts As List(Of String) = Answer(action)
        If texts.Count > 0 Then Throw New Xunit.Sdk.XunitException("unexpected message box: " & texts(0))
    End Sub

    'runs action; the file dialog it opens gets the file name and its OK button
    Protected Shared Sub ChooseFile(dialog As FileDialog, fileName As String, action As Action)
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       If Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Visible AndAlso f.Text = dialog.Title) Then
                                           timer.Stop()
                                           CType(GetType(FileDialog).GetField("fileNameComboBox", flags).GetValue(dialog), ComboBox).Text = fileName
                                           CType(GetType(FileDialog).GetField("openSaveButton", flags).GetValue(dialog), Button).PerformClick()
                                       End If
                                   End Sub
            timer.Start()
            action()
            Pump()
        End Using
    End Sub

    'makes the test account at the site stand-in, as the registration dialog does
    Protected Shared Sub EnsureAccount()
        Using client As New WebClient
            client.DownloadString("http://www.belmevan.com/apps/register.php?uid=" & Uri.EscapeDataString(User) & "&pwd=" & Uri.EscapeDataString(Password))
        End Using
    End Sub

    'the sign-in window as the program starts it, with the test account typed in
    Protected Shared Function ShowLogin(Optional password As String = Password) As login
        Dim f As login = Global.zalmenia.My.MyProject.Forms.login
        f.Show()
        Pump()
        f.TextBox1.Text = User
        f.TextBox2.Text = password
        Return f
    End Function

    'signs in through the sign-in window; the main window it opens
    Protected Shared Function SignIn() As index
        EnsureAccount()
        Quietly(AddressOf ShowLogin().Button1.PerformClick)
        Return Global.zalmenia.My.MyProject.Forms.index
    End Function

    'the main window after a new search for LORD in Nahum, found once: at letter 230, skip 28
    Protected Shared Function SearchLord() As index
        Dim f As index = SignIn()
        f.ComboBox1.SelectedItem = "nahum"
        Search(f, "lord")
        Return f
    End Function

    'the text the main window's browser shows
    Protected Shared Function Page(f As index) As String
        Return String.Join(vbLf, f.WebBrowser1.Controls(0).Controls.Cast(Of Control)().Select(Function(c) c.Text))
    End Function

    'the link of the main window's page whose text starts with text
    Protected Shared Function FindLink(f As index, text As String) As LinkLabel.Link
        For Each label As LinkLabel In f.WebBrowser1.Controls(0).Controls
            For Each link As LinkLabel.Link In label.Links
                If label.Text.Substring(link.Start).StartsWith(text) Then Return link
            Next
        Next
        Return Nothing
    End Function

    'clicks a link of the main window's page
    Protected Shared Sub Click(f As index, text As String)
        Dim link As LinkLabel.Link = FindLink(f, text)
        Dim label As LinkLabel = f.WebBrowser1.Controls(0).Controls.Cast(Of LinkLabel)().First(Function(l) l.Links.Contains(link))
        Try
            GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(label, {New LinkLabelLinkClickedEventArgs(link)})
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Sub

    'types a keyword into the main window and clicks its search button
    Protected Shared Sub Search(f As index, keyword As String)
        f.TextBox1.Text = keyword
        Quietly(Sub() GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f.PictureBox2, {EventArgs.Empty}))
    End Sub

    'a new file name in the temporary folder
    Protected Shared Function TempFile(name As String, extension As String) As String
        Return Path.Combine(Path.GetTempPath(), name & "-" & Guid.NewGuid().ToString("N") & extension)
    End Function

    Protected Shared Function Shows(f As index, id As String) As Boolean
        Return Not f.WebBrowser1.Document.GetElementById(id).Style.Contains("display:none")
    End Function
End Class
