''' <summary>
''' Tests the main window that opens after sign-in: its welcome page and book list, the notice that
''' replaces the page after an invalid keyword, the link from a result to the matrix viewer, and the
''' About and Close menu items. Every test starts from SignIn or SearchLord, which hand back the
''' index form. It then reads the page text through Page and drives the form through Click, Search
''' and Answer. The viewer link is checked twice. Its LinkData must call window.external.openLink
''' with a url carrying the matched chain, the user name and the token in Module1.hash, and clicking
''' it must throw Win32Exception.
''' </summary>
Public Class MainWindowTests
    Inherits ProgramTest

    <Fact>
    Public Sub AfterSignInTheWelcomePageBooksAndTargetShow()
        Dim f As index = SignIn()
        Assert.Contains("Hi, " & User & "!", Page(f))
        Assert.Contains("Getting Started:", Page(f))
        Assert.Equal(35, f.ComboBox1.Items.Count)
        Assert.Contains("malachi", f.ComboBox1.Items.Cast(Of String)())
        Assert.Equal("Book", f.ComboBox2.Text)
        Assert.Equal("Welcome Screen", f.Label4.Text)
    End Sub

    <Fact>
    Public Sub NoticeLinkClosesTheNoticeAndEnablesTheControls()
        Dim f As index = SignIn()
        Search(f, "ab")
        Assert.True(Shows(f, "invalid"))
        Assert.False(Shows(f, "main"))
        Assert.Equal("Invalid Keyword...", f.Label4.Text)
        Assert.False(f.TextBox1.Enabled Or f.PictureBox2.Enabled Or f.ComboBox1.Enabled)
        Assert.DoesNotContain("Hi, " & User, Page(f))
        Click(f, "OK, I will choose a new keyword...")
        Assert.False(Shows(f, "invalid"))
        Assert.True(Shows(f, "main"))
        Assert.Contains("Hi, " & User, Page(f))
        Assert.Equal("Welcome Screen", f.Label4.Text)
        Assert.True(f.TextBox1.Enabled And f.PictureBox2.Enabled And f.ComboBox1.Enabled)
    End Sub

    <Fact>
    Public Sub ViewMatrixLinkOpensTheResultsViewerUrl()
        Dim f As index = SearchLord()
        Dim url As String = "http://www.belmevan.example/apps/viewer.php?grp=LORD&chain=LORD:230:28;&bid=30&u=" & User & "&token=" & Module1.hash
        Assert.Equal("window.external.openLink(""" & url & """);return false;", FindLink(f, "View Matrix").LinkData)
        'openLink hands the url to Process.Start, which Mono cannot open here
        Assert.Throws(Of ComponentModel.Win32Exception)(Sub() Click(f, "View Matrix"))
    End Sub

    <Fact>
    Public Sub DetailsShowsTheProgramsDetailsAndCloseClosesTheWindow()
        Dim f As index = SignIn()
        Dim texts As List(Of String) = Answer(AddressOf f.AboutToolStripMenuItem.PerformClick)
        Assert.Single(texts)
        Assert.StartsWith("Bible Code Software" & vbCrLf & vbCrLf & "Version 3.1", texts(0))
        Assert.Empty(Answer(AddressOf f.CloseToolStripMenuItem.PerformClick))
        Assert.True(f.IsDisposed)
    End Sub
End Class
