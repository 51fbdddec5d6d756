Imports System.IO

''' <summary>
''' Covers searching a book for a keyword and what follows: the result page, the notices for too
''' many, invalid or unusable keywords, searching within results, undo and redo, saving and opening
''' sessions, the unsaved-changes prompt and the skin choice. Results are checked through
''' Module1.current_items, which holds entries of the form WORD:n:m; with a "-" after each result
''' set.
''' </summary>
Public Class SearchTests
    Inherits ProgramTest

    <Fact>
    Public Sub NewSearchListsEachMatchAndKeepsItInTheHistory()
        Dim f As index = SearchLord()
        Assert.Equal("LORD" & vbLf & "Found in Nahum at 230:28." & vbLf &
                     "l by no means clear the guilty; the LORD, in the whirlwind and in the storm ..." & vbLf & "View Matrix", Page(f))
        Assert.Equal("Results for LORD", f.Label4.Text)
        Assert.True(f.ComboBox2.Enabled)
        ' A new search puts the same string in current_items and in the history slot at oldIndex,
        ' and that slot is what undo and redo move between.
        Assert.Equal("LORD:230:28;-", Module1.current_items)
        Assert.Equal("LORD:230:28;-", Module1.old_items(Module1.oldIndex))
        ' changeState marks the results as unsaved; SaveAsAndOpenGiveBackTheSession shows Save As
        ' clearing it.
        Assert.True(Module1.changeState)
    End Sub

    <Fact>
    Public Sub TenMatchesGiveTheRandomNotice()
        Dim f As index = SignIn()
        f.ComboBox1.SelectedItem = "nahum"
        Search(f, "the")
        Assert.True(Shows(f, "random"))
        Assert.False(Shows(f, "main"))
        Assert.Equal("Before You Proceed...", f.Label4.Text)
        ' Each match ends in "-", so ten matches split into eleven pieces with an empty last one,
        ' and Length - 1 gives 10.
        Assert.Equal(10, Module1.current_items.Split("-"c).Length - 1)
    End Sub

    <Fact>
    Public Sub KeywordInNoBookIsNotFound()
        Dim f As index = SignIn()
        f.ComboBox1.SelectedIndex = 0
        Search(f, "quartz")
        Assert.Contains("We're sorry, the keyword QUARTZ was not found.", Page(f))
        Assert.Equal("Done", f.ToolStripStatusLabel1.Text)
        ' A keyword that is not found leaves current_items empty rather than keeping an earlier
        ' result.
        Assert.Equal("", Module1.current_items)
    End Sub

    <Fact>
    Public Sub InvalidKeywordsGiveTheInvalidNotice()
        Dim f As index = SignIn()
        ' The cases are an empty keyword, two letters, a digit and a space. The OK link after each
        ' notice enables the controls again, so the next Search can type into TextBox1.
        For Each keyword As String In {"", "ab", "abc1", "ab c"}
            Search(f, keyword)
            Assert.True(Shows(f, "invalid"), keyword)
            Assert.False(f.TextBox1.Enabled)
            Click(f, "OK, I will choose a new keyword...")
        Next
    End Sub

    <Fact>
    Public Sub SearchWithinResultsTestsEachKeyword()
        Dim f As index = SearchLord()
        ' Picks the second search target, so the keywords below are searched within the LORD
        ' result set instead of the book.
        f.ComboBox2.SelectedIndex = 1
        ' Each tuple holds a keyword, the notice it must show and that notice's title. "lord"
        ' repeats the keyword already in the set.
        For Each c In {Tuple.Create("lord", "twins", "Duplicate Record..."), Tuple.Create("sea", "reject", "Statistically Unacceptable..."),
                       Tuple.Create("about", "missing", "Sorry, not found...")}
            Search(f, c.Item1)
            Assert.True(Shows(f, c.Item2), c.Item1)
            Assert.Equal(c.Item3, f.Label4.Text)
            Click(f, "OK, ")
            ' Dismissing a refused keyword with its OK link leaves the result set exactly as it
            ' was.
            Assert.Equal("LORD:230:28;-", Module1.current_items)
        Next
        Search(f, "god")
        Assert.True(Shows(f, "found"))
        Assert.Equal("Congratulations!!", f.Label4.Text)
        Click(f, "OK, show me the results...")
        Assert.Equal("Results for LORD+GOD", f.Label4.Text)
        ' The accepted keyword is appended to the same set before its "-", so LORD:230:28;-
        ' becomes LORD:230:28;GOD:248:56;-.
        Assert.Equal("LORD:230:28;GOD:248:56;-", Module1.current_items)
        Assert.StartsWith("LORD+GOD" & vbLf & "Found in Nahum starting at 230:28.", Page(f))
    End Sub

    <Fact>
    Public Sub UndoAndRedoMoveBetweenTheResultSets()
        Dim f As index = SearchLord()
        f.ComboBox2.SelectedIndex = 1
        Search(f, "god")
        Assert.True(f.UndoToolStripMenuItem.Enabled)
        Assert.False(f.RedoToolStripMenuItem.Enabled)
        f.UndoToolStripMenuItem.PerformClick()
        Assert.Equal("LORD:230:28;-", Module1.current_items)
        Assert.StartsWith("LORD" & vbLf & "Found in Nahum starting at 230:28.", Page(f))
        ' Only one earlier set exists, so after one undo Undo is disabled and Redo takes its
        ' place.
        Assert.False(f.UndoToolStripMenuItem.Enabled)
        Assert.True(f.RedoToolStripMenuItem.Enabled)
        f.RedoToolStripMenuItem.PerformClick()
        Assert.Equal("LORD:230:28;GOD:248:56;-", Module1.current_items)
        Assert.StartsWith("LORD+GOD" & vbLf, Page(f))
        Assert.True(f.UndoToolStripMenuItem.Enabled)
        Assert.False(f.RedoToolStripMenuItem.Enabled)
    End Sub

    <Fact>
    Public Sub SaveAsAndOpenGiveBackTheSession()
        Dim f As index = SearchLord()
        Dim file As String = TempFile("session", ".xml")
        ChooseFile(f.SaveFileDialog1, file, AddressOf f.SaveAsToolStripMenuItem.PerformClick)
        ' The saved file is XMLHeader, then current_items, then XMLMiddle, the book's name and
        ' XMLFooter, with nothing else around them.
        Assert.Equal(Module1.XMLHeader & "LORD:230:28;-" & Module1.XMLMiddle & "nahum" & Module1.XMLFooter, IO.File.ReadAllText(file))
        Assert.Equal("Saved", f.ToolStripStatusLabel1.Text)
        Assert.False(Module1.changeState)
        f.ComboBox1.SelectedItem = "genesis"
        ' A different book and search come in between, so Open has to bring back the book and the
        ' results from the file.
        Search(f, "day")
        ChooseFile(f.OpenFileDialog1, file, AddressOf f.OpenToolStripMenuItem.PerformClick)
        Assert.Equal("nahum", f.ComboBox1.SelectedItem)
        Assert.Equal("Results", f.ComboBox2.Text)
        Assert.StartsWith("LORD" & vbLf & "Found in Nahum starting at 230:28.", Page(f))
    End Sub

    <Fact>
    Public Sub OpenRefusesASessionWithoutBook()
        Dim f As index = SignIn()
        Dim file As String = TempFile("session", ".xml")
        ' This file has no XMLMiddle and no book name, and Open must refuse it with a single
        ' message and keep the welcome page.
        IO.File.WriteAllText(file, Module1.XMLHeader & "LORD:230:28;-</item></session>")
        Dim texts As List(Of String) = Answer(Sub() ChooseFile(f.OpenFileDialog1, file, AddressOf f.OpenToolStripMenuItem.PerformClick))
        Assert.Equal({"The file you selected is not compatible with this software or is corrupt."}, texts)
        Assert.Contains("Hi, " & User, Page(f))
    End Sub

    <Fact>
    Public Sub OpenShowsMarkupInTheSessionAsText()
        Dim f As index = SignIn()
        Dim file As String = TempFile("session", ".xml")
        ' The keyword is written as XML entities, so the session holds the text "<b>LORD</b>".
        IO.File.WriteAllText(file, Module1.XMLHeader & "&lt;b&gt;LORD&lt;/b&gt;:230:28;-" & Module1.XMLMiddle & "nahum" & Module1.XMLFooter)
        Quietly(Sub() ChooseFile(f.OpenFileDialog1, file, AddressOf f.OpenToolStripMenuItem.PerformClick))
        Assert.StartsWith("<b>LORD</b>" & vbLf & "Found in Nahum starting at 230:28.", Page(f))
        ' In the viewer link the same text is percent-encoded, and the brackets and slash become
        ' %3C, %3E and %2F.
        Assert.Contains("?grp=%3Cb%3ELORD%3C%2Fb%3E&", CStr(FindLink(f, "View Matrix").LinkData))
        Search(f, "god")
        Click(f, "OK, show me the results...")
        ' Markup from an opened session stays literal text when a later keyword is joined to it
        ' with "+".
        Assert.StartsWith("<b>LORD</b>+GOD" & vbLf, Page(f))
    End Sub

    <Fact>
    Public Sub ClosingWithUnsavedResultsAsksToSave()
        Dim f As index = SearchLord()
        'a search after a save is unsaved again
        ChooseFile(f.SaveFileDialog1, TempFile("session", ".xml"), AddressOf f.SaveAsToolStripMenuItem.PerformClick)
        Search(f, "lord")
        ' The prompt comes up once, and answering Cancel does not stop the window from closing.
        Assert.Equal({"Would you like to save changes?"}, Answer(AddressOf f.Close, DialogResult.Cancel))
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
    Public Sub DisplayChangesTheSkinAndTheNextStartShowsIt()
        Dim f As index = SignIn()
        Dim skin As String = TempFile("skin", ".png")
        ' Copying the default skin to a temporary path makes the chosen file differ from the
        ' default one.
        IO.File.Copy(Path.Combine(Application.StartupPath, "skins", "default.png"), skin)
        ChooseFile(f.OpenFileDialog2, skin, AddressOf f.DisplayToolStripMenuItem.PerformClick)
        Assert.Equal(skin, f.PictureBox1.ImageLocation)
        ' The choice is kept in skin.xml beside the program, and after Close and Pump a fresh
        ' SignIn must load the same image.
        Assert.Contains("<skin>" & skin & "</skin>", IO.File.ReadAllText(Path.Combine(Application.StartupPath, "skin.xml")))
        f.Close()
        Pump()
        Assert.Equal(skin, SignIn().PictureBox1.ImageLocation)
    End Sub
End Class
