Imports System.IO
Imports System.Xml

''' <summary>
''' Marks the form visible to COM. Once Form1_Load assigns the form to
''' WebBrowser1.ObjectForScripting, script in the rendered pages can call its public members through
''' window.external, as the message links do with close_message and the result links do with
''' openLink.
''' </summary>
<System.Runtime.InteropServices.ComVisibleAttribute(True)> _
<System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Public Class index

    ''' <summary>
    ''' Prompts only when results have changed since the last successful save (changeState True,
    ''' saveState False). Whatever the answer, the close goes ahead because e.Cancel is never set;
    ''' choosing Cancel only skips saving.
    ''' </summary>
    Private Sub index_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'check state of data
        If changeState = True And saveState = False Then
            'do you want to save changes?
            Dim ans = MsgBox("Would you like to save changes?", MsgBoxStyle.OkCancel, "Bible Code 3.1")
            If ans = MsgBoxResult.Ok Then
                ' The Save As dialog is modal. If the user confirms a file, SaveFileDialog1_FileOk
                ' writes the session before this handler returns and the form closes.
                SaveAsToolStripMenuItem_Click(sender, New EventArgs)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Startup order matters. The book list is filled first because ComboBox1.Items(0) is read
    ''' below, and the welcome page is written before ObjectForScripting is set. The welcome page is
    ''' built on get_html_header, so its hidden message panels already exist if the user's first
    ''' keyword is invalid.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'on startup load bible books
        Dim i = 0, j As New DirectoryInfo(Application.StartupPath & "\books")
        ' Each book file's name, minus its extension, goes into books at the same position as in
        ' ComboBox1, so a combo index doubles as a books index in new_search. For example,
        ' genesis.eng becomes "genesis", the form get_book_id expects. The order is whatever
        ' GetFiles returns.
        For Each fi As System.IO.FileInfo In j.GetFiles("*.eng")
            'get books list
            books(i) = fi.Name.Replace(".eng", "")
            'populate combobox
            ComboBox1.Items.Add(fi.Name.Replace(".eng", ""))
            i += 1
        Next

        'load skin.xml
        If File.Exists(Application.StartupPath & "\skin.xml") Then
            ' skinXML sets PictureBox1 from the skin element that OpenFileDialog2_FileOk saved;
            ' when there is no skin.xml the default image is used.
            Call skinXML(Application.StartupPath & "\skin.xml")
        Else
            'set default image
            PictureBox1.ImageLocation = Application.StartupPath & "\skins\default.png"
        End If

        'create session folder
        If Not My.Computer.FileSystem.DirectoryExists(sessionFolder) Then
            ' The session folder must exist because both session dialogs open in it.
            My.Computer.FileSystem.CreateDirectory(sessionFolder)
        End If

        'set target combobox
        ComboBox1.Text = ComboBox1.Items(0)

        'set combobox2
        ComboBox2.Text = ComboBox2.Items(0)

        'load button1 image
        PictureBox2.Image = My.Resources.Resources.button1

        'navigate browser to blank doc
        WebBrowser1.Navigate("about:blank")

        'write welcome html
        WebBrowser1.Document.Write(get_html_header() & "<div id='main'>" & _
                                   "<p style='margin-bottom:5px;'><span>Hi, " & username & "!" & "</span></p>" & _
                                   "<p><strong>Getting Started:</strong></p>" & _
                                   "<p><span>First, type a single keyword, at least 3 characters in length into the <em>Keyword</em> text " & _
                                   "field above. Please avoid the use of non-alphabetic characters.</span></p>" & _
                                   "<p style='margin-top:5px;'><span>Next, click the <em>Search</em> button to begin...</span></p>" & _
                                   "<p style='margin-top:5px;'><strong>Additional Information:</strong></p>" & _
                                   "<p><span>To learn more about this software, read the official " & _
                                   "<a href='#' onclick='window.open(" & Chr(34) & _
                                   "http://www.belmevan.example/apps/release/dcmanual.pdf" & Chr(34) & ");return false;' style='color:#469FC6;' id='linka' onmouseover='link_swap(" & _
                                   Chr(34) & "linka" & Chr(34) & ",0," & Chr(34) & "#469FC6" & Chr(34) & ")' onmouseout='link_swap(" & _
                                   Chr(34) & "linka" & Chr(34) & ",1," & Chr(34) & "#469FC6" & Chr(34) & ")'>Bible Code 3.1 User Manual</a> and for a more indepth look at the Bible, " & _
                                   "Bible Code, and the world around us, please checkout the <a href='#' onclick='window.open(" & Chr(34) & _
                                   "http://blog.belmevan.example" & Chr(34) & ");return false;' style='color:#469FC6;' id='linkb' onmouseover='link_swap(" & _
                                   Chr(34) & "linkb" & Chr(34) & ",0," & Chr(34) & "#469FC6" & Chr(34) & ")' onmouseout='link_swap(" & _
                                   Chr(34) & "linkb" & Chr(34) & ",1," & Chr(34) & "#469FC6" & Chr(34) & ")'>BelmeVan Blog</a>.</span></p>" & _
                                   "<p style='margin-top:5px;'><span>Sincerely,</span></p>" & _
                                   "<p><span>BELMEVAN</span></p>" & _
                                   "</div></body></html>")

        ' Set after the welcome page is written; from here on, window.external in any page reaches
        ' this form.
        WebBrowser1.ObjectForScripting = Me
    End Sub

    ''' <summary>
    ''' While controls are disabled, toggle_controls shows the greyed button0 image, and the
    ''' cntrlDis test keeps hovering from replacing it.
    ''' </summary>
    Private Sub PictureBox2_MouseEnter1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.MouseEnter
        If Not cntrlDis Then
            'change button hover
            PictureBox2.Image = My.Resources.Resources.button2
        End If
    End Sub

    Private Sub PictureBox2_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.MouseLeave
        If Not cntrlDis Then
            'change button back
            PictureBox2.Image = My.Resources.Resources.button1
        End If
    End Sub

    ''' <summary>
    ''' Moving the picture down one pixel on press and back up on release gives a pressed look.
    ''' MouseUp must undo exactly what MouseDown did or the button drifts.
    ''' </summary>
    Private Sub PictureBox2_MouseDown1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox2.MouseDown
        'create new point
        Dim pnt As Point = Nothing
        'button click
        pnt.X = PictureBox2.Location.X
        pnt.Y = PictureBox2.Location.Y + 1
        PictureBox2.Location = pnt
    End Sub

    Private Sub PictureBox2_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox2.MouseUp
        'create new point
        Dim pnt As Point = Nothing
        'button release
        pnt.X = PictureBox2.Location.X
        pnt.Y = PictureBox2.Location.Y - 1
        PictureBox2.Location = pnt
    End Sub

    ''' <summary>
    ''' Only the "OK" result of validate_keyword counts as valid; its other messages are not shown,
    ''' and the page's invalid panel appears instead. ComboBox2 picks the mode: index 0 starts a
    ''' fresh scan of the books, and any other index narrows the current results with the new
    ''' keyword.
    ''' </summary>
    Private Sub PictureBox2_Click(sender As Object, e As System.EventArgs) Handles PictureBox2.Click
        'validate keyword
        If validate_keyword(TextBox1.Text) = "OK" Then
            If ComboBox2.SelectedIndex = 0 Then 'new search
                new_search()

            Else 'search results
                search_results()

            End If
        Else 'handle invalid keywords
            'save label4 text to variable
            label_4 = Label4.Text
            ' label_4 keeps the label so close_message can restore it when the user dismisses the
            ' panel through its page link. The page must have been built with get_html_header, or
            ' the GetElementById calls find nothing.
            Label4.Text = "Invalid Keyword..."
            'hide twins
            WebBrowser1.Document.GetElementById("twins").Style = "display:none"
            'hide rejection
            WebBrowser1.Document.GetElementById("reject").Style = "display:none"
            'hide randomization
            WebBrowser1.Document.GetElementById("random").Style = "display:none"
            'show invalid
            WebBrowser1.Document.GetElementById("invalid").Style = "display:block;"
            'hide main
            WebBrowser1.Document.GetElementById("main").Style = "display:none"
            'hide missing
            WebBrowser1.Document.GetElementById("missing").Style = "display:none"
            'hide found
            WebBrowser1.Document.GetElementById("found").Style = "display:none"
            'disable controls
            toggle_controls(0)
        End If

    End Sub

    ''' <summary>
    ''' Process.Start hands the address to the system's default handler, and the form is then
    ''' minimized so the opened document is in front.
    ''' </summary>
    Private Sub ManualToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ManualToolStripMenuItem.Click
        Dim url As String = "http://www.belmevan.example/apps/release/dcmanual.pdf"
        System.Diagnostics.Process.Start(url)
        WindowState = FormWindowState.Minimized
    End Sub

    Private Sub AboutToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        Dim msg As String = "Bible Code Software" & vbCrLf & vbCrLf
        msg = msg & "Version 3.1" & vbCrLf & vbCrLf
        msg = msg & "This application is developed and maintained by BelmeVan.example, a" & vbCrLf
        msg = msg & "global community of Bible Code developers and researchers." & vbCrLf & vbCrLf
        msg = msg & "Join us and let’s make history together!" & vbCrLf & vbCrLf
        msg = msg & "Copyright © 2014 BelmeVan" & vbCrLf
        msg = msg & "All rights reserved"
        MsgBox(msg, MsgBoxStyle.Information, "Details - BelmeVan")
    End Sub

    ''' <summary>
    ''' In results mode the refine step always uses current_book, so the book choice is locked;
    ''' going back to new-search mode unlocks it.
    ''' </summary>
    Private Sub ComboBox2_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboBox2.SelectedIndexChanged
        If ComboBox2.SelectedIndex = 1 Then
            'disable combobox1
            ComboBox1.Enabled = False
        Else
            'enable combobox1
            ComboBox1.Enabled = True
        End If
    End Sub

    Private Sub UpdateToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles UpdateToolStripMenuItem.Click
        'check for updates
        check_update()
    End Sub

    Private Sub CloseToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Nothing is loaded here; when the user confirms a file, the dialog's FileOk event runs
    ''' OpenFileDialog1_FileOk.
    ''' </summary>
    Private Sub OpenToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles OpenToolStripMenuItem.Click
        'open session
        With OpenFileDialog1
            .InitialDirectory = sessionFolder
            .Filter = "XML (*.xml)|*.xml"
            .Title = "Open Session"
            .Multiselect = False
            .FileName = ""
            .ShowDialog()
        End With
    End Sub

    ''' <summary>
    ''' Resets the undo history. ReDim old_items(1) leaves two Nothing slots and sets oldIndex to
    ''' -1, so the next saveBKUP stores at index 0. Redo finds the end of the history by the first
    ''' Nothing slot, and this layout keeps one available.
    ''' </summary>
    Public Sub clearHistory()
        current_items = ""
        oldIndex = -1
        ReDim old_items(1)
        UndoToolStripMenuItem.Enabled = False
        RedoToolStripMenuItem.Enabled = False
    End Sub

    ''' <summary>
    ''' Order matters here: the history is cleared before storeXML overwrites current_items and
    ''' current_book, and the incompatible flag that storeXML sets decides whether the session is
    ''' shown.
    ''' </summary>
    Private Sub OpenFileDialog1_FileOk(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        With OpenFileDialog1
            'clear history
            clearHistory()
            storeXML(.FileName)

            If Not incompatible Then 'if compatible
                ' open_write_xml also writes the rendered chain back to current_items and sets
                ' Label4 from the last group's title.
                Dim content As String = open_write_xml(current_items, current_book)
                ' Because the history was just cleared, the loaded chain becomes entry 0, so Undo
                ' has nothing earlier to go back to.
                Call saveBKUP(current_items)
                Call writeHTML(content)
                ToolStripStatusLabel1.Text = "Done"
                'set combobox2 to results
                ComboBox2.SelectedIndex = 1
                'enable combobox2
                ComboBox2.Enabled = True
                'disable combobox1
                ComboBox1.Enabled = False
                'reset textbox1
                TextBox1.Text = ""
                'select combobox1 by current book
                Dim itm As Integer = 0
                ' Matches by item text. If the saved book is not in the list, the selection stays
                ' as it was, while current_book still names the saved book.
                For itm = 0 To ComboBox1.Items.Count - 1
                    If ComboBox1.Items(itm) = current_book Then
                        ComboBox1.SelectedIndex = itm
                        Exit For
                    End If
                Next
            Else 'alert user
                MsgBox("The file you selected is not compatible with this software or is corrupt.", MsgBoxStyle.Exclamation, "XML Read Error")
            End If

        End With
    End Sub

    ''' <summary>
    ''' Shows the dialog only; the write happens in SaveFileDialog1_FileOk.
    ''' </summary>
    Private Sub SaveAsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SaveAsToolStripMenuItem.Click
        'save session as
        With SaveFileDialog1
            .InitialDirectory = sessionFolder
            .Filter = "XML (*.xml)|*.xml"
            .Title = "Save Session As"
            .AddExtension = True
            .DefaultExt = ".xml"
            .FileName = ""
            .ShowDialog()
        End With
    End Sub

    ''' <summary>
    ''' The session file is the fixed XMLHeader, XMLMiddle and XMLFooter pieces with current_items
    ''' and current_book placed between them unchanged. storeXML reads it back by finding the
    ''' session element and then the item and book elements.
    ''' </summary>
    Private Sub SaveFileDialog1_FileOk(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        With SaveFileDialog1
            'validate save
            If saveXML(XMLHeader & current_items & XMLMiddle & current_book & XMLFooter, .FileName) Then
                'success
                ToolStripStatusLabel1.Text = "Saved"
                ' FormClosing checks this pair, so after a successful save no prompt appears until
                ' new results set changeState again.
                changeState = False
                saveState = True
            Else 'fail
                MsgBox("Sorry, we could not save your current session at this time." & vbNewLine & "For assistance, contact support@belmevan.example.", MsgBoxStyle.Exclamation, "Error Saving Session")
            End If
        End With
    End Sub

    Private Sub DisplayToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles DisplayToolStripMenuItem.Click
        'select custom skin
        With OpenFileDialog2
            .InitialDirectory = Application.StartupPath & "\skins"
            .Filter = "Image Files (*.png, *.jpg, *.bmp, *.gif, *.tiff)|*.png;*.jpg;*.bmp;*.gif;*.tiff"
            .Title = "Select Custom Skin"
            .Multiselect = False
            .FileName = ""
            .ShowDialog()
        End With
    End Sub

    ''' <summary>
    ''' The chosen path is shown at once and saved to skin.xml through the XMLHeader2 pieces, so
    ''' skinXML restores it on the next start. A failed write is not reported because saveXML's
    ''' result is not checked here.
    ''' </summary>
    Private Sub OpenFileDialog2_FileOk(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog2.FileOk
        PictureBox1.ImageLocation = OpenFileDialog2.FileName
        Call saveXML(XMLHeader2 & OpenFileDialog2.FileName & XMLMiddle2 & current_book & XMLFooter2, Application.StartupPath & "\skin.xml")
    End Sub

    ''' <summary>
    ''' Reads the whole file into one string. The function has no declared return type, so it
    ''' returns an Object holding that string, and callers rely on it converting to String.
    ''' </summary>
    Public Function store_book(ByVal bookName As String)
        'open book
        Dim objReader As New IO.StreamReader(bookName)
        'dump into string 
        Dim ret As String = objReader.ReadToEnd()
        objReader.Close()
        'return
        Return ret
    End Function

    ''' <summary>
    ''' The update check is a single GET request with the version in the query; only a body of
    ''' exactly "TRUE" means an update is available. Any exception in the request or read lands in
    ''' the first Catch and shows the connection error, leaving new_version False so nothing is
    ''' downloaded.
    ''' </summary>
    Sub check_update()
        'defaults
        Dim ret As String = ""
        Dim new_version As Boolean = False
        Try 'look for update
            Dim WReq As System.Net.WebRequest
            Dim WResp As System.Net.WebResponse
            Dim respStream As System.IO.Stream
            Dim reader As StreamReader
            'check for update
            WReq = System.Net.WebRequest.Create("http://www.belmevan.example/apps/update.php?v=" & version)
            WResp = WReq.GetResponse()
            respStream = WResp.GetResponseStream()
            ' The body is decoded as ASCII and compared exactly, so "true", or "TRUE" followed by
            ' a newline, counts as no update.
            reader = New StreamReader(respStream, System.Text.Encoding.ASCII)
            ret = reader.ReadToEnd()
            WResp.Close()
            If ret = "TRUE" Then
                new_version = True
            Else
                MsgBox("Sorry, there are no new updates at this time.", MsgBoxStyle.Information, "Update Status")
            End If
        Catch
            MsgBox("Sorry, could not connect to www.belmevan.example.", MsgBoxStyle.Exclamation, "Connection Error")
        End Try
        If new_version Then 'ask to download
            Dim download = False
            If MsgBox("There is a new update available for download. Would" & vbCrLf & "you like to download and install the new update?", MsgBoxStyle.YesNo, "New Update") = MsgBoxResult.Yes Then
                'defaults
                Dim URL, FILE As String
                URL = "http://www.belmevan.example/apps/download.php"
                ' The installer is saved next to the executable under a fixed name.
                FILE = Application.StartupPath & "\dcupdate.exe"
                'minimize current window
                Me.WindowState = FormWindowState.Minimized
                Try
                    'do the actual download
                    Dim myWebClient As New Net.WebClient
                    ' download becomes True only if DownloadFile returns without throwing, and
                    ' only then is the file run.
                    myWebClient.DownloadFile(URL, FILE)
                    'check for new version
                    download = True
                Catch
                    MsgBox("Sorry, there was an error while downloading updates.", MsgBoxStyle.Exclamation, "Download Error")
                End Try

                'run installer
                If download Then
                    ' Closing the form after starting the installer fires FormClosing, which can
                    ' still ask to save unsaved results.
                    Process.Start(FILE)
                    'close application
                    Me.Close()
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Returns the name's position in this fixed list, so real books are numbered from 1; for
    ''' example, "exodus" gives 2. The comparison is exact, so a name not spelled as in the list
    ''' gives 0, the same as the blank first slot.
    ''' </summary>
    Public Function get_book_id(ByVal name As String) As Integer
        Dim bookIDs() As String = {"", "genesis", "exodus", "leviticus", "numbers", "deuteronomy", "joshua", "judges", "ruth", "samuel", _
                                        "kings", "chronicles", "ezranehemiah", "esther", "job", "psalms", "proverbs", "ecclesiastes", _
                                        "songofsongs", "isaiah", "jeremiah", "lamentations", "ezekiel", "daniel", "hosea", "joel", "amos", _
                                        "obadiah", "jonah", "micah", "nahum", "habakkuk", "zephaniah", "haggai", "zechariah", "malachi", Nothing}

        ' ret starts at 0, so any name that is not found falls back to the blank slot's number.
        Dim i As Integer = 0, ret As Integer = 0
        For i = 0 To bookIDs.Length - 1
            If bookIDs(i) = name Then
                ret = i
                Exit For
            End If
        Next

        'return
        Return ret

    End Function

    ''' <summary>
    ''' Builds the start of every results page: base style, the link_swap hover script and six
    ''' hidden full-size message panels (twins, random, reject, invalid, missing, found). Callers
    ''' append a div with id main and close body and html. The show/hide code elsewhere looks these
    ''' ids up, so every page written to WebBrowser1 must start with this header.
    ''' </summary>
    Public Function get_html_header() As String
        Dim msg As String = "<html>" & vbCrLf
        msg = msg & "<head>" & vbCrLf
        msg = msg & "<style>" & vbCrLf
        msg = msg & "* { margin:0px;padding:0px;font-family:Arial;font-size:8pt; }" & vbCrLf
        msg = msg & "p { margin-bottom:1px;margin-right:2px; }" & vbCrLf
        msg = msg & "</style>" & vbCrLf
        msg = msg & "<script>" & vbCrLf
        ' Mode 0 (hover) removes the underline and mode 1 (leave) restores it; both set the colour
        ' passed in.
        msg = msg & "function link_swap(id,mode,color) {" & vbCrLf
        msg = msg & "switch(mode) {" & vbCrLf
        msg = msg & "case 0: //over" & vbCrLf
        msg = msg & "document.getElementById(id).style.textDecoration = 'none';" & vbCrLf
        msg = msg & "document.getElementById(id).style.color = color;" & vbCrLf
        ' No line break is added here, so the next case label lands on the same line, which is
        ' still valid script.
        msg = msg & "break;"
        msg = msg & "case 1: //out" & vbCrLf
        msg = msg & "document.getElementById(id).style.textDecoration = 'underline';" & vbCrLf
        msg = msg & "document.getElementById(id).style.color = color;" & vbCrLf
        msg = msg & "break;"
        msg = msg & "}}"
        msg = msg & "</script>" & vbCrLf
        msg = msg & "</head>" & vbCrLf
        msg = msg & "<body>" & vbCrLf

        'add page alerts
        msg = msg & "<div style='width:100%;height:100%;background-color:#FFF;display:none;' id='twins'>The keyword you typed " & _
                    "already exists within your current results. Please select a different keyword for search and try again " & _
                    "later.<p style='margin-top:5px;'><a href='#' onclick='window.external.close_message();return false;' id='lnk0a'" & _
                    " onmouseover='link_swap(" & Chr(34) & "lnk0a" & Chr(34) & ",0," & Chr(34) & "#22b4dd" & Chr(34) & ")' onmouseout='link_swap(" & _
                    Chr(34) & "lnk0a" & Chr(34) & ",1," & Chr(34) & "#22b4dd" & Chr(34) & ")' style='color:#22b4dd;'>OK, I will " & _
                    "choose a new keyword...</a></p></div>"
        msg = msg & "<div style='width:100%;height:100%;background-color:#FFF;display:none;' id='random'>The keyword you typed " & _
                    "has been detected 10 or more times which may suggest that this keyword is producing random results and may " & _
                    "be invalid.<p style='margin-top:5px;'><a href='#' onclick='window.external.close_message();return false;' id='lnk0a'" & _
                    " onmouseover='link_swap(" & Chr(34) & "lnk0a" & Chr(34) & ",0," & Chr(34) & "#22b4dd" & Chr(34) & ")' onmouseout='link_swap(" & _
                    Chr(34) & "lnk0a" & Chr(34) & ",1," & Chr(34) & "#22b4dd" & Chr(34) & ")' style='color:#22b4dd;'>OK, show me the " & _
                    "results...</a></p></div>"
        msg = msg & "<div style='width:100%;height:100%;background-color:#FFF;display:none;' id='reject'>The keyword you typed t-tested " & _
                    "LOW in statistical significance, therefore it was rejected. Please type a different keyword for search and try " & _
                    "again.<p style='margin-top:5px;'><a href='#' onclick='window.external.close_message();return false;' id='lnk0b'" & _
                    " onmouseover='link_swap(" & Chr(34) & "lnk0b" & Chr(34) & ",0," & Chr(34) & "#22b4dd" & Chr(34) & ")' onmouseout='link_swap(" & _
                    Chr(34) & "lnk0b" & Chr(34) & ",1," & Chr(34) & "#22b4dd" & Chr(34) & ")' style='color:#22b4dd;'>OK, I want to try " & _
                    "again...</a></p></div>"
        msg = msg & "<div style='width:100%;height:100%;background-color:#FFF;display:none;' id='invalid'>The keyword you typed " & _
                    "was invalid. All keywords must be at least 3 or more characters in length and they must not contain numbers, " & _
                    "spaces, or special characters. Please input a valid keyword." & _
                    "<p style='margin-top:5px;'><a href='#' onclick='window.external.close_message();return false;' id='lnk0b'" & _
                    " onmouseover='link_swap(" & Chr(34) & "lnk0b" & Chr(34) & ",0," & Chr(34) & "#22b4dd" & Chr(34) & ")' onmouseout='link_swap(" & _
                    Chr(34) & "lnk0b" & Chr(34) & ",1," & Chr(34) & "#22b4dd" & Chr(34) & ")' style='color:#22b4dd;'>OK, I will " & _
                    "choose a new keyword...</a></p></div>"
        msg = msg & "<div style='width:100%;height:100%;background-color:#FFF;display:none;' id='missing'>The keyword you typed " & _
                    "was not found within your results. Please input a different keyword.<p style='margin-top:5px;'>" & _
                    "<a href='#' onclick='window.external.close_message();return false;' id='lnk0b'" & _
                    " onmouseover='link_swap(" & Chr(34) & "lnk0b" & Chr(34) & ",0," & Chr(34) & "#22b4dd" & Chr(34) & ")' onmouseout='link_swap(" & _
                    Chr(34) & "lnk0b" & Chr(34) & ",1," & Chr(34) & "#22b4dd" & Chr(34) & ")' style='color:#22b4dd;'>" & _
                    "OK, I will choose a new keyword...</a></p></div>"
        msg = msg & "<div style='width:100%;height:100%;background-color:#FFF;display:none;' id='found'>The keyword you typed " & _
                    "was found and t-tested HIGH in statistical significance!<p style='margin-top:5px;'>" & _
                    "<a href='#' onclick='window.external.close_message();return false;' id='lnk0a'" & _
                    " onmouseover='link_swap(" & Chr(34) & "lnk0a" & Chr(34) & ",0," & Chr(34) & "#22b4dd" & Chr(34) & ")' onmouseout='link_swap(" & _
                    Chr(34) & "lnk0a" & Chr(34) & ",1," & Chr(34) & "#22b4dd" & Chr(34) & ")' style='color:#22b4dd;'>" & _
                    "OK, show me the results...</a></p></div>"
        Return msg
    End Function

    ''' <summary>
    ''' Called from result links in the page through window.external. The form is minimized first,
    ''' then Process.Start opens the address with the default handler.
    ''' </summary>
    Public Sub openLink(ByVal link As String)
        'open specified link
        WindowState = FormWindowState.Minimized
        System.Diagnostics.Process.Start(link)
    End Sub

    ''' <summary>
    ''' Renders a stored chain as results HTML. A chain is a list of groups, each ending with "-";
    ''' each group is a list of items, each ending with ";"; each item is word:start:skip. For
    ''' "ABC:10:3;DEF:20:4;-", splitting on "-" gives the group and an empty tail, hence the Length
    ''' - 2 bounds here and below. Used for loaded sessions and for undo and redo.
    ''' </summary>
    Public Function open_write_xml(ByVal chain As String, ByVal book As String) As String
        'ready html
        Dim i = 0, ret = "", temp() As String, ST() As String, EL() As String, MTH() As String, e As Integer = 0, url As String
        'load topics, starts, and els into separate arrays
        ST = combine(chain, 1)
        EL = combine(chain, 2)
        MTH = combine(chain, 0)
        Dim v1 As Integer = 0, v2 As Integer = 0
        'split matches
        temp = chain.Split("-")
        ' Produces one block of output per group; e numbers the blocks so each link gets its own
        ' id.
        For i = 0 To temp.Length - 2
            Dim group = "", txt = ""
            'split topic
            Dim tmp() As String = temp(i).Split(";")
            'loop through topic and glue togather
            For j = 0 To tmp.Length - 2
                ' tmp2 holds the word, start and skip; txt rebuilds the group in chain form for
                ' the viewer link.
                Dim tmp2() As String = tmp(j).Split(":")
                'write group keywords one by one
                group = group & tmp2(0) & "+"
                'grab result
                txt = txt & tmp2(0) & ":" & tmp2(1) & ":" & tmp2(2) & ";"
                If j = 0 Then
                    ' The group's first item supplies the start and skip that are displayed, and
                    ' the position sampled from the book text. The string parts convert
                    ' implicitly, so a non-numeric part throws here.
                    v1 = tmp2(1)
                    v2 = tmp2(2)
                End If
            Next

            'remove last +
            group = group.Substring(0, group.Length - 1)
            'format result
            Dim first = ""
            ' combine always returns at least one element, so this holds whenever the chain has at
            ' most one group.
            If ST.Length <= 1 Then
                first = " starting"
            End If

            'format title
            Dim td As String = ""
            ' The test measures the title without its last character. A 22-character group gives
            ' 21, which is over 20, so td becomes its first 20 characters plus "..."; a
            ' 21-character group gives 20 and is shown whole.
            If group.Substring(0, group.Length - 1).Length > 20 Then
                td = group.Substring(0, group.Length - 1)
                td = td.Substring(0, 20) & "..."
            Else
                td = group
            End If

            'update label4 text
            Label4.Text = "Results for " & td

            'limit size
            If Label4.Text.Length > 32 Then
                ' Label4 is rewritten for every group, so after the loop it shows the last group's
                ' title, cut to 32 characters plus "...".
                Label4.Text = Label4.Text.Substring(0, 32) & "..."
            End If

            'sample
            Dim smpl As String = sample(v1, store_book(Application.StartupPath & "\books\jps\" & book & ".eng"))
            'prepare link
            url = "http://www.belmevan.example/apps/viewer.php?grp=" & Uri.EscapeDataString(group) & _
              "&chain=" & Uri.EscapeDataString(txt) & "&bid=" & get_book_id(book) & "&u=" & username & "&token=" & hash

            'write to browser
            ret = ret & "<div style='margin-bottom:10px;'>" & vbCrLf '- main wrapper
            'output group
            ret = ret & "<p><span style='color:#000000;font-weight:bold;'>" & Net.WebUtility.HtmlEncode(td) & "</span></p>" & vbCrLf

            'output metadata
            ret = ret & "<p><span style='color:#666666;'>Found in " & mfu(book) & first & " at " & v1 & ":" & v2 & ".</span></p>" & vbCrLf

            'output result
            ret = ret & "<p><span style='color:#000000;'><b>" & smpl.Substring(0, 1) & "</b>" & smpl.Substring(1, smpl.Length - 1) & " <strong>...</strong></span></p>" & vbCrLf

            'output link
            ret = ret & "<p><a style='color:#22b4dd;text-decoartion:underline;' title='" & Net.WebUtility.HtmlEncode(group) & "' href='#' onclick='window.external.openLink(" & Chr(34) & url & Chr(34) & ");return false;' id='lnk_" & e & _
              "' onmouseover='link_swap(" & Chr(34) & "lnk_" & e & Chr(34) & ",0," & Chr(34) & "#22b4dd" & Chr(34) & ")' onmouseout='link_swap(" & Chr(34) & "lnk_" & e & Chr(34) & ",1," & Chr(34) & "#22b4dd" & Chr(34) & ")'>" & "View Matrix</a></p>" & vbCrLf
            ret = ret & "</div>" & vbCrLf '- end main wrapper

            ' e only grows, so the ids run lnk_0, lnk_1 and so on in output order.
            e += 1
        Next
        ' Keeps current_items equal to what is displayed, since saving and the history work from
        ' it.
        current_items = chain
        ' Wrapped in the shared header so the message panels exist in the new page.
        Return get_html_header() & "<div id='main'>" & ret & "</div></body></html>"

    End Function

    ''' <summary>
    ''' Looks for the keyword as an equally spaced letter sequence. From each position i holding its
    ''' first letter, for each skip y from 2 to 1500, letter x must sit at i + y * x. With "ABC", i
    ''' = 5 and y = 3, positions 8 and 11 must hold B and C. Each hit adds "ABC:5:3;-", the chain
    ''' form of a one-item group. Characters compare exactly, so case matters; callers pass the
    ''' keyword in upper case.
    ''' </summary>
    Public Function search(ByVal keyword As String, ByVal book As String) As String
        Dim i = 0, ret = "", xml As String = "", size As Integer = 0, x As Integer = 0, y As Integer = 0, skip As Boolean = False, count As Integer = 0
        xml = store_book(book)
        'get length
        size = xml.Length - 1
        For i = 0 To size
            If xml(i) = keyword(0) Then
                For y = 2 To 1500
                    Dim match = True
                    For x = 1 To keyword.Length - 1
                        'get real index
                        Dim index = i + y * x
                        ' A sequence that would run past the end of the text is no match for that
                        ' skip. Later skips only reach further, but the loop still tries them.
                        If index <= xml.Length - 1 Then
                            If Not xml(index) = keyword(x) Then
                                match = False
                                Exit For
                            End If
                        Else
                            match = False
                        End If
                    Next
                    'create match string
                    If match Then
                        ' count runs from 0 to 9 before each add, so at most ten matches are kept.
                        ' An eleventh match sets skip, which ends both the skip loop and the
                        ' position loop.
                        If count <= 9 Then
                            'add match
                            ret = ret & keyword & ":" & i & ":" & y & ";-"
                            count += 1
                        Else
                            skip = True
                            Exit For
                        End If
                    End If
                Next
            End If
            'check for skip
            If skip Then
                Exit For
            End If
        Next

        'check for array
        If count = 0 Then
            ' Callers test for this sentinel, not for an empty string.
            ret = "NOMATCH"
        End If

        'return
        Return ret
    End Function

    ''' <summary>
    ''' Scans books from the one selected in ComboBox1 onward and stops at the first book where
    ''' search finds anything, so results always come from one book. That book becomes current_book
    ''' and is selected in ComboBox1. The history is cleared first, so the new results become its
    ''' first entry.
    ''' </summary>
    Public Sub new_search()
        'defaults
        Dim repeats As Integer = 0, comps As Integer = 0, i = 0, old As String = "", translated = ""
        Dim t As Integer = 0

        'dump html
        translated = get_html_header() & "<div id='main'>"
        ' old keeps only the header and the opening main div, for the not-found page.
        old = translated

        'clear session
        clearHistory()

        Label4.Text = "Searching for " & TextBox1.Text.ToUpper & "..."
        ' books and ComboBox1 share indexes, so SelectedIndex is the starting book.
        For i = ComboBox1.SelectedIndex To books.Length - 2
            'allow labels to update
            Application.DoEvents()
            'update progress
            ToolStripStatusLabel1.Text = "Scanning the book of " & mfu(books(i)) & "..."
            'setup variables
            Dim str As String = search(TextBox1.Text.ToUpper, Application.StartupPath & "\books\" & books(i) & ".eng")
            ' search puts one item in each group, so the inner loops run once per match; for
            ' "ABC:5:3;-" the group splits on ";" into the item and an empty tail.
            If Not str = "NOMATCH" Then 'check for a match
                'get match groups
                Dim r = str.Split("-")
                For j = 0 To r.Length - 2
                    'get elements
                    Dim e = r(j).Split(";")
                    ' es holds the word, start and skip of one match; r(j) is that match in chain
                    ' form and is passed whole as the link's chain parameter.
                    For t = 0 To e.Length - 2
                        'get element properties
                        Dim es = e(t).Split(":")
                        'sample
                        Dim smpl As String = sample(es(1), store_book(Application.StartupPath & _
                                                                      "\books\jps\" & books(i) & ".eng"))

                        'build url
                        Dim url As String = "http://www.belmevan.example/apps/viewer.php?grp=" & es(0) & _
                          "&chain=" & r(j) & "&bid=" & get_book_id(books(i)) & "&u=" & _
                          username & "&token=" & hash
                        'write to output
                        translated = translated & "<div style='margin-bottom:10px;'>" & vbCrLf '- main wrapper
                        'output group
                        translated = translated & "<p><span style='color:#000000;font-weight:bold;'>" & es(0) & "</span></p>" & vbCrLf
                        'output metadata
                        translated = translated & "<p><span style='color:#666666;'>Found in " & mfu(books(i)) & _
                            " at " & es(1) & ":" & es(2) & ".</span></p>" & vbCrLf
                        'output result
                        translated = translated & "<p><span style='color:#000000;'><b>" & smpl.Substring(0, 1) & "</b>" & _
                            smpl.Substring(1, smpl.Length - 1) & " <strong>...</strong></span></p>" & vbCrLf
                        'output link
                        translated = translated & "<p><a style='color:#22b4dd;text-decoartion:underline;' title='" & es(0) & _
                        "' href='#' onclick='window.external.openLink(" & Chr(34) & url & Chr(34) & ");return false;' id='lnk_" & comps & _
                        "' onmouseover='link_swap(" & Chr(34) & "lnk_" & comps & Chr(34) & ",0," & Chr(34) & "#22b4dd" & Chr(34) & _
                        ")' onmouseout='link_swap(" & Chr(34) & "lnk_" & comps & Chr(34) & ",1," & Chr(34) & "#22b4dd" & Chr(34) & _
                        ")'>" & "View Matrix</a></p>" & vbCrLf
                        translated = translated & "</div>" & vbCrLf '- end main wrapper
                        ' comps counts every rendered match across groups. It gives each link a
                        ' distinct id and decides below whether the "random" notice appears.
                        comps = comps + 1
                    Next
                Next
                ' Incremented once, just before the loop exits, so repeats is 0 or 1.
                repeats += 1
                'add to current items
                current_items = current_items & str
                'set current book
                current_book = books(i)
                'set combobox1 book index
                ComboBox1.SelectedIndex = i
                'exit loop
                Exit For
            End If
        Next

        'finalize html
        translated = translated & "</div></body>" & vbCrLf
        translated = translated & "</html>"

        'write html to browser
        If repeats >= 1 Then

            ' writeHTML waits for a blank page before writing, so the panels are present for the
            ' toggling below.
            writeHTML(translated)
            ' Stored as history entry 0, since the history was cleared at the start.
            saveBKUP(current_items)
            'enable combobox2
            ComboBox2.Enabled = True
            'set changeState value
            changeState = True
            ' Marks the new results as unsaved so FormClosing prompts.
            saveState = False

        Else
            'clear browser
            clearBrowser()
            ' The failure text is written onto the header-only page, so the message panels still
            ' exist if the next keyword is invalid.
            WebBrowser1.Document.Write(old & "<p><span>We're sorry, the keyword " & TextBox1.Text.ToUpper & _
                                      " was not found.</span></p></body></html>")
        End If
        ' Set even when nothing was found; if the notice below is shown, this is the text label_4
        ' saves.
        Label4.Text = "Results for " & TextBox1.Text.ToUpper
        ToolStripStatusLabel1.Text = "Done"
        'notify user of first 10
        If comps >= 10 Then
            'save label4 text to variable
            label_4 = Label4.Text
            ' Reached when ten or more matches were shown, the most search keeps for one book. The
            ' results stay in the hidden main div until the user dismisses the notice.
            Label4.Text = "Before You Proceed..."
            'hide twins
            WebBrowser1.Document.GetElementById("twins").Style = "display:none"
            'hide rejection
            WebBrowser1.Document.GetElementById("reject").Style = "display:none"
            'display randomization
            WebBrowser1.Document.GetElementById("random").Style = "display:block;"
            'hide invalid
            WebBrowser1.Document.GetElementById("invalid").Style = "display:none"
            'hide main
            WebBrowser1.Document.GetElementById("main").Style = "display:none"
            'hide missing
            WebBrowser1.Document.GetElementById("missing").Style = "display:none"
            'hide found
            WebBrowser1.Document.GetElementById("found").Style = "display:none"
            'disable controls
            toggle_controls(0)
        End If
    End Sub

    ''' <summary>
    ''' Mode 0 locks every input and shows the disabled button image; any other value unlocks them.
    ''' On unlock, ComboBox1 comes back only in new-search mode and ComboBox2 only when there are
    ''' current results, matching the rules used elsewhere rather than enabling everything.
    ''' </summary>
    Public Sub toggle_controls(ByVal mode As Integer)
        If mode = 0 Then
            'disable
            ComboBox1.Enabled = False
            ComboBox2.Enabled = False
            TextBox1.Enabled = False
            PictureBox2.Enabled = False
            PictureBox2.Image = My.Resources.Resources.button0
            cntrlDis = True
        Else
            'enable
            If ComboBox2.SelectedIndex = 0 Then
                ComboBox1.Enabled = True
            End If
            If Not current_items = "" Then
                ComboBox2.Enabled = True
            End If
            TextBox1.Enabled = True
            PictureBox2.Enabled = True
            PictureBox2.Image = My.Resources.Resources.button1
            cntrlDis = False
        End If
    End Sub

    ''' <summary>
    ''' Reached from the panel links through window.external. Every path that shows a panel also
    ''' calls toggle_controls(0), so this is how the controls come back.
    ''' </summary>
    Public Sub close_message()
        'when user clicks button
        'restore label4 text from variable
        Label4.Text = label_4
        'hide twins
        WebBrowser1.Document.GetElementById("twins").Style = "display:none"
        'hide rejection
        WebBrowser1.Document.GetElementById("reject").Style = "display:none"
        'hide randomization
        WebBrowser1.Document.GetElementById("random").Style = "display:none"
        'hide invalid
        WebBrowser1.Document.GetElementById("invalid").Style = "display:none"
        'show main
        WebBrowser1.Document.GetElementById("main").Style = "display:block;"
        'hide missing
        WebBrowser1.Document.GetElementById("missing").Style = "display:none"
        'hide found
        WebBrowser1.Document.GetElementById("found").Style = "display:none"
        'enable controls
        toggle_controls(1)
    End Sub

    ''' <summary>
    ''' Writes the text to path in one go, replacing any existing file, and reports False on any
    ''' exception. The Boolean is returned through a String return type, so callers get "True" or
    ''' "False", which the If converts back.
    ''' </summary>
    Public Function saveXML(ByVal source As String, ByVal path As String) As String
        Dim ret As Boolean = True
        Try
            Dim outFile As New StreamWriter(path)
            outFile.Write(source)
            outFile.Close()
        Catch e As Exception
            ret = False
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' XmlResolver is set to Nothing so external resources named in the file are not fetched. After
    ''' each session element, reading moves to the next item element and then the next book element
    ''' and takes their text; with several session elements, the last one read wins.
    ''' </summary>
    Public Sub storeXML(ByVal doc As String)
        Try
            ' Load our XML document from File
            Dim reader As XmlTextReader = New XmlTextReader(doc)
            reader.XmlResolver = Nothing

            Do While (reader.Read())
                If (reader.NodeType = XmlNodeType.Element And reader.Name = "session") Then
                    'get current items
                    reader.ReadToFollowing("item")
                    current_items = reader.ReadString()

                    'get current book
                    reader.ReadToFollowing("book")
                    current_book = reader.ReadString()

                End If
            Loop
            ' Compatibility is judged only by a non-empty book; the items text is not checked.
            If current_book = "" Then
                incompatible = True
            Else
                incompatible = False
            End If
            ' Done with the XML Reader
            reader.Close()

        Catch ex As Exception
            ' Catch errors and display a message
            MsgBox(ex.ToString, MsgBoxStyle.Critical, "XML Read Error")
            ' Any read or parse error also marks the file incompatible, after the exception text
            ' is shown.
            incompatible = True

        End Try
    End Sub

    ''' <summary>
    ''' Uses the same reading pattern as storeXML: after a display element, the text of the next
    ''' skin element becomes the background image path. On an error the message is shown and the
    ''' image is left as it was.
    ''' </summary>
    Public Sub skinXML(ByVal doc As String)
        Try
            ' Load our XML document from File
            Dim reader As XmlTextReader = New XmlTextReader(doc)
            reader.XmlResolver = Nothing

            Do While (reader.Read())
                If (reader.NodeType = XmlNodeType.Element And reader.Name = "display") Then
                    'get currently set skin
                    reader.ReadToFollowing("skin")
                    PictureBox1.ImageLocation = reader.ReadString()
                End If
            Loop
            ' Done with the XML Reader
            reader.Close()

        Catch ex As Exception
            ' Catch errors and display a message
            MsgBox(ex.ToString, MsgBoxStyle.Critical, "XML Read Error")

        End Try
    End Sub

    ''' <summary>
    ''' Navigation is asynchronous, so messages are pumped until the blank page finishes loading.
    ''' Only then is Document the fresh, empty page that writeHTML writes into.
    ''' </summary>
    Public Sub clearBrowser()
        'clear webbrowser
        WebBrowser1.Navigate("about:blank")
        While WebBrowser1.ReadyState <> WebBrowserReadyState.Complete
            Application.DoEvents()
        End While

    End Sub

    ''' <summary>
    ''' Every rendered page goes through here, so the old page and its panels are replaced as a
    ''' whole.
    ''' </summary>
    Public Sub writeHTML(ByVal source As String)
        'clear browser
        clearBrowser()
        'write html
        WebBrowser1.Document.Write(source)
    End Sub

    ''' <summary>
    ''' Upper-cases only the first character, so "genesis" becomes "Genesis". The value must be at
    ''' least one character long or Substring throws.
    ''' </summary>
    Public Function mfu(ByVal val As String) As String
        Dim upper As String = val.Substring(0, 1).ToUpper
        Return upper & val.Substring(1)
    End Function

    ''' <summary>
    ''' For each group in a chain, joins the property at position index of all its items with ":": 0
    ''' gives words, 1 starts and 2 skips. For "ABC:10:3;DEF:20:4;-GHI:5:2;-" and index 1 the result
    ''' is {"10:20", "5"}. The arrays for the three indexes line up group by group, which
    ''' search_results and format_result rely on.
    ''' </summary>
    Public Function combine(ByVal chain As String, ByVal index As Integer) As Array
        Dim i = 0, x = 0, y = 0, markers() As String, chain_item() As String
        ' An empty chain leaves this single element unset, so callers get a one-element array
        ' rather than an empty one.
        ReDim chain_item(0) 'initialize array
        'split matched blocks
        markers = chain.Split("-")
        For i = 0 To markers.Length - 2
            Dim content = ""
            'split match group into topic and result
            Dim markerSet() As String = markers(i).Split(";")
            For x = 0 To markerSet.Length - 2
                'split result into single word match properties
                Dim props() As String = markerSet(x).Split(":")
                'create new index with broken property
                content = content & props(index) & ":"
            Next x

            'add to chain item array
            ReDim Preserve chain_item(y)
            ' Drops the trailing ":" added after the last item.
            chain_item(y) = content.Substring(0, content.Length - 1)
            y = y + 1
        Next i
        Return chain_item
    End Function

    ''' <summary>
    ''' Returns False when needle equals any ":"-separated word in any entry; for example, "DEF"
    ''' against {"ABC:DEF"} gives False. Called with the word lists from combine, it tells whether a
    ''' keyword is already part of the current results.
    ''' </summary>
    Public Function is_unique(ByVal needle As String, ByVal haystack() As String) As Boolean
        Dim i = 0, k As Integer = 0, ret As Boolean = True
        For i = 0 To haystack.Length - 1
            Dim markerSet() As String = haystack(i).Split(":")
            For k = 0 To markerSet.Length - 1
                If needle = markerSet(k) Then
                    ret = False
                    Exit For
                End If
            Next k
            If Not ret Then
                Exit For
            End If
        Next i
        Return ret
    End Function

    ''' <summary>
    ''' Pushes a chain onto the history. The array grows by two on each push: after clearHistory it
    ''' has two slots, the first push makes four and stores at 0, and the second makes six and
    ''' stores at 1. getNothingIndex uses the trailing Nothing slots to find the end. Empty chains
    ''' are ignored, so an empty entry never marks the end early.
    ''' </summary>
    Public Sub saveBKUP(ByVal chain As String)
        'do not save blank chains
        If Not chain = "" Then
            'resize old_items array
            ReDim Preserve old_items(old_items.Length + 1)
            oldIndex += 1
            old_items(oldIndex) = chain
        End If
    End Sub

    ''' <summary>
    ''' Narrows the current results with a new keyword through three gates. The keyword must not
    ''' already be a word in the results, and it must pass is_significant for current_book. Then
    ''' each group is kept only if the keyword appears as a letter sequence starting within the span
    ''' of that group's first word. Kept groups gain the new item and replace current_items; groups
    ''' without a match drop out.
    ''' </summary>
    Public Sub search_results()
        'defaults
        Dim repeats As Boolean = False, total As String = get_html_header() & "<div id='main'>", output = "", keyword As String = TextBox1.Text.ToUpper
        ' Despite the names, keywords holds each group's start positions, els its skips and topics
        ' its words, one entry per group in the same order.
        Dim keywords() As String = combine(current_items, 1), els() As String = combine(current_items, 2), topics() As String = combine(current_items, 0), book As String = current_book
        'clear temp variable
        output = ""
        If is_unique(keyword, topics) Then
            ' The significance check reads the plain book file, the same file scanned below.
            If is_significant(Application.StartupPath & "\books\" & book & ".eng", keyword) Then
                ' i indexes the three combine arrays together, so group i's starts, skips and
                ' words come from the same position.
                For i = 0 To keywords.Length - 1
                    Dim temp = keywords(i).Split(":")
                    'store first matched index
                    Dim index As Integer = temp(0)
                    'load book
                    Dim objReader As StreamReader = File.OpenText(Application.StartupPath & "\books\" & book & ".eng")
                    'bypass flag
                    Dim bypass As Boolean = False
                    'set quess word to key word
                    Dim guess As String = keyword
                    'dump to string and truncate for faster processing
                    Dim book_content As String = objReader.ReadToEnd
                    objReader.Close()
                    ' content begins at the group's first start, so key is an offset from it, and
                    ' index + key is the absolute position recorded.
                    Dim content As String = book_content.Substring(index)
                    Application.DoEvents()
                    'update progress
                    ToolStripStatusLabel1.Text = "Scanning results, please wait..."
                    ' cmp numbers links across all groups, so ids stay distinct in the page.
                    Dim key = 0, cmp As Integer = 0   'create int tracker, track elements
                    ' key walks the text from the group's start, looking for the keyword's first
                    ' letter.
                    For key = 0 To content.Length - 1
                        'create char variables for comparison
                        Dim a As Char = content.Substring(key, 1), b As Char = guess.Substring(0, 1)
                        'check for possible match
                        If a = b Then
                            'setup scan correction variable
                            Dim el = 0
                            'try each skip distance
                            For el = 2 To 1500
                                'set shadow current key
                                Dim sk = 1
                                'create current char variable
                                Dim chars As String = guess.Substring(0, 1), match As Boolean = True
                                'shadow for loop
                                For sk = 1 To guess.Length
                                    'check for index out of range
                                    Dim tloc As Integer = key + el * sk
                                    'shadow repeated char check
                                    Try
                                        'run the check
                                        If Not content.Substring(tloc, 1) = guess.Substring(sk, 1) Then
                                            'cancel
                                            match = False
                                            'exit sub for loop
                                            Exit For
                                        End If
                                    Catch
                                        ' The last pass always ends here, because sk reaches
                                        ' guess.Length and guess.Substring(sk, 1) throws. It also
                                        ' ends here early if tloc runs past the text. chars only
                                        ' grows on passes that compared cleanly, so the later test
                                        ' chars = guess separates a full match from one cut short
                                        ' by the end of the text.
                                        Exit For
                                    End Try
                                    'build current word
                                    chars = chars & guess.Substring(sk, 1)
                                    ' Pumping messages for each letter keeps the form responsive
                                    ' during the long scan.
                                    Application.DoEvents()
                                Next
                                'split marker set into topic - cross-search
                                Dim markerSet() As String = topics(i).Split(":")
                                'split els
                                Dim xels() As String = els(i).Split(":") 'get els
                                'check for possible valid result
                                If index + key <= index + (markerSet(0).Length - 1) * CInt(xels(0)) Then
                                    'check for valid word match
                                    If match = True And chars = guess Then
                                        'format group
                                        Dim group_formatted_title As String = format_group(topics(i) & ":" & TextBox1.Text.ToUpper)
                                        ' group_formatted keeps the full "ABC+DEF+NEW" title for
                                        ' the link tooltip, while group_formatted_title is
                                        ' shortened below for display. format_group turns the
                                        ' group's words plus the keyword, joined by ":", into that
                                        ' "+" form.
                                        Dim group_formatted As String = group_formatted_title
                                        'format single result
                                        Dim group_item = format_result(topics(i), keywords(i), els(i)) & _
                                                  TextBox1.Text.ToUpper & ":" & index + key & ":" & el & ";-"
                                        'get sample
                                        Dim sp As String = sample(index, store_book(Application.StartupPath & _
                                                                                    "\books\jps\" & book & ".eng"))
                                        'build url
                                        Dim url As String = "http://www.belmevan.example/apps/viewer.php?grp=" & _
                                              Uri.EscapeDataString(group_formatted_title) & _
                                              "&chain=" & Uri.EscapeDataString(group_item.Replace("-", "")) & "&bid=" & _
                                              get_book_id(book) & "&u=" & username & "&token=" & hash
                                        'output title
                                        If group_formatted_title.Length > 20 Then
                                            ' Titles longer than 20 characters show their first 20
                                            ' plus "...".
                                            group_formatted_title = group_formatted_title.Substring(0, 20) & "..."
                                        End If
                                        'write to output
                                        total = total & "<div style='margin-bottom:10px;'>" & vbCrLf '- main wrapper
                                        'output group
                                        total = total & "<p><span style='color:#000000;font-weight:bold;'>" & Net.WebUtility.HtmlEncode(group_formatted_title) & "</span></p>" & vbCrLf
                                        'output metadata
                                        total = total & "<p><span style='color:#666666;'>Found in " & mfu(book) & _
                                            " starting at " & temp(0) & ":" & xels(0) & ".</span></p>" & vbCrLf
                                        'output result
                                        total = total & "<p><span style='color:#000000;'><b>" & _
                                            sp.Substring(0, 1) & "</b>" & _
                                                                 sp.Substring(1, sp.Length - 1) & " <strong>...</strong></span></p>" & vbCrLf
                                        'output link
                                        total = total & "<p><a style='color:#22b4dd;text-decoartion:underline;' title='" & _
                                                                                  Net.WebUtility.HtmlEncode(group_formatted) & _
                                          "' href='#' onclick='window.external.openLink(" & Chr(34) & url & Chr(34) & _
                                                                                  ");return false;' id='lnk_" & cmp & _
                                          "' onmouseover='link_swap(" & Chr(34) & "lnk_" & cmp & _
                                                                                  Chr(34) & ",0," & Chr(34) & "#22b4dd" & _
                                          Chr(34) & ")' onmouseout='link_swap(" & Chr(34) & "lnk_" & cmp & _
                                                                                  Chr(34) & ",1," & Chr(34) & "#22b4dd" & _
                                          Chr(34) & ")'>" & "View Matrix</a></p>" & vbCrLf
                                        total = total & "</div>" & vbCrLf '- end main wrapper
                                        cmp = cmp + 1
                                        ' group_item is the group's existing items rebuilt by
                                        ' format_result, plus the new word:position:skip item and
                                        ' the "-" group end, so output stays in chain form.
                                        output = output & group_item
                                        repeats = True
                                        'exit loops
                                        bypass = True
                                        ' Only the first match per group is kept; bypass then also
                                        ' ends the scan of this group's text.
                                        Exit For
                                    End If
                                Else
                                    'reached end of file
                                    bypass = True
                                    ' Reached once key passes the span of the group's first word,
                                    ' which is (word length - 1) times its skip from the group's
                                    ' start; for "ABC" with skip 3 that is offsets 0 to 6. The
                                    ' span test does not depend on el, so the group's scan ends
                                    ' here.
                                    Exit For
                                End If
                            Next
                        End If
                        'check for bypass
                        If bypass Then
                            'set changeState boolean
                            If repeats Then changeState = True : saveState = False
                            ' Exiting here ends the text scan for the current group and moves on
                            ' to the next group.
                            Exit For
                        End If
                    Next
                Next

                'finalize html
                total = total & "</div></body>" & vbCrLf
                total = total & "</html>"
                'write html to browser
                If repeats Then
                    'reset current items
                    current_items = output
                    'save current items
                    Call saveBKUP(current_items)

                    ' The new page replaces the old one before any panel is toggled, because the
                    ' panels are looked up in whichever page is loaded.
                    writeHTML(total)
                    ' The label keeps the running list of keywords, cut to 32 characters plus
                    ' "...".
                    Label4.Text = Label4.Text & "+" & TextBox1.Text.ToUpper
                    If Label4.Text.Length > 32 Then
                        Label4.Text = Label4.Text.Substring(0, 32) & "..."
                    End If
                    'save label4 text to variable
                    label_4 = Label4.Text
                    ' label_4 now holds the results title, so close_message puts it back when the
                    ' found panel is dismissed.
                    Label4.Text = "Congratulations!!"
                    'hide twins
                    WebBrowser1.Document.GetElementById("twins").Style = "display:none"
                    'hide rejection
                    WebBrowser1.Document.GetElementById("reject").Style = "display:none"
                    'hide randomization
                    WebBrowser1.Document.GetElementById("random").Style = "display:none"
                    'hide invalid
                    WebBrowser1.Document.GetElementById("invalid").Style = "display:none"
                    'hide main
                    WebBrowser1.Document.GetElementById("main").Style = "display:none"
                    'hide missing
                    WebBrowser1.Document.GetElementById("missing").Style = "display:none"
                    'show found
                    WebBrowser1.Document.GetElementById("found").Style = "display:block;"
                    'go back enabled
                    UndoToolStripMenuItem.Enabled = True
                    'disable go forward
                    RedoToolStripMenuItem.Enabled = False
                    'disable controls
                    toggle_controls(0)
                Else
                    'save label4 text to variable
                    label_4 = Label4.Text
                    ' Nothing was rewritten: current_items and the page keep the previous results,
                    ' and the missing panel is shown over them.
                    Label4.Text = "Sorry, not found..."
                    'hide twins
                    WebBrowser1.Document.GetElementById("twins").Style = "display:none"
                    'hide rejection
                    WebBrowser1.Document.GetElementById("reject").Style = "display:none"
                    'hide randomization
                    WebBrowser1.Document.GetElementById("random").Style = "display:none"
                    'hide invalid
                    WebBrowser1.Document.GetElementById("invalid").Style = "display:none"
                    'hide main
                    WebBrowser1.Document.GetElementById("main").Style = "display:none"
                    'show missing
                    WebBrowser1.Document.GetElementById("missing").Style = "display:block;"
                    'hide found
                    WebBrowser1.Document.GetElementById("found").Style = "display:none"
                    'disable controls
                    toggle_controls(0)
                End If
            Else
                'save label4 text to variable
                label_4 = Label4.Text
                ' Reached when significance_test rated the keyword LOW.
                Label4.Text = "Statistically Unacceptable..."
                'hide twins
                WebBrowser1.Document.GetElementById("twins").Style = "display:none"
                'show rejection
                WebBrowser1.Document.GetElementById("reject").Style = "display:block;"
                'hide randomization
                WebBrowser1.Document.GetElementById("random").Style = "display:none"
                'hide invalid
                WebBrowser1.Document.GetElementById("invalid").Style = "display:none"
                'hide main
                WebBrowser1.Document.GetElementById("main").Style = "display:none"
                'hide missing
                WebBrowser1.Document.GetElementById("missing").Style = "display:none"
                'hide found
                WebBrowser1.Document.GetElementById("found").Style = "display:none"
                'disable controls
                toggle_controls(0)
            End If
        Else
            'save label4 text to variable
            label_4 = Label4.Text
            ' Reached when the keyword already appears among the current group words.
            Label4.Text = "Duplicate Record..."
            'show twins
            WebBrowser1.Document.GetElementById("twins").Style = "display:block;"
            'hide rejection
            WebBrowser1.Document.GetElementById("reject").Style = "display:none"
            'hide randomization
            WebBrowser1.Document.GetElementById("random").Style = "display:none"
            'hide invalid
            WebBrowser1.Document.GetElementById("invalid").Style = "display:none"
            'hide main
            WebBrowser1.Document.GetElementById("main").Style = "display:none"
            'hide missing
            WebBrowser1.Document.GetElementById("missing").Style = "display:none"
            'hide found
            WebBrowser1.Document.GetElementById("found").Style = "display:none"
            'disable controls
            toggle_controls(0)
        End If
        ' Set on every path, including the rejections above.
        ToolStripStatusLabel1.Text = "Done"
    End Sub

    ''' <summary>
    ''' Maps a position counted in letters only to the matching position in text that also holds
    ''' other characters. While walking the text, nlMockIndex counts the non-letters seen so far,
    ''' and the first i equal to index plus that count is returned. For "AB CD" and index 2, the
    ''' space moves the target to 3, which holds C.
    ''' </summary>
    Private Function getRealIndex(ByVal index As Integer, ByVal content As String) As Integer
        Dim i = 0, size As Integer = content.Length, nlMockIndex As Integer = 0, c As Char
        For i = 0 To size
            c = content(i)
            If Not Char.IsLetter(c) Then
                nlMockIndex += 1
            End If
            If i = index + nlMockIndex Then
                Return index + nlMockIndex
            End If
        Next
        Return 1
    End Function

    ''' <summary>
    ''' Returns 76 characters, positions 0 to 75, of the given text starting at the adjusted
    ''' position; at least that many must follow it or indexing throws. Callers pass the text of the
    ''' book's jps copy and bold the sample's first character.
    ''' </summary>
    Public Function sample(ByVal index As Integer, ByVal book As String) As String
        Dim sp As String = ""
        Dim i As Integer = 0
        'adjust index
        Dim nladjust As Integer = getRealIndex(index, book)
        For i = 0 To 75 'sample size
            'build sample
            sp &= book(i + nladjust)
        Next
        Return sp
    End Function

    ''' <summary>
    ''' Zips three ":"-separated lists back into chain items, the reverse of combine for one group:
    ''' ("ABC:DEF", "10:20", "3:4") gives "ABC:10:3;DEF:20:4;". The words decide the count, so the
    ''' other two lists need at least as many entries.
    ''' </summary>
    Public Function format_result(ByVal topic As String, ByVal index As String, ByVal els As String) As String
        Dim i = 0, ret = ""
        Dim tops() As String = topic.Split(":")
        Dim idx() As String = index.Split(":")
        Dim elemnt() As String = els.Split(":")
        For i = 0 To tops.Length - 1
            ret = ret & tops(i) & ":" & idx(i) & ":" & _
                                        elemnt(i) & ";"
        Next
        'return
        Return ret
    End Function

    ''' <summary>
    ''' Replaces each ":" separator with "+", so "ABC:DEF:NEW" becomes "ABC+DEF+NEW".
    ''' </summary>
    Public Function format_group(ByVal chain As String) As String
        'format group
        Dim i = 0, ret = ""
        Dim markerSet() As String = chain.Split(":")
        For i = 0 To markerSet.Length - 1
            ret = ret & markerSet(i) & "+"
        Next
        Return ret.Substring(0, ret.Length - 1)
    End Function

    ''' <summary>
    ''' Returns "OK" or the message for the first rule that fails: empty, shorter than 3, containing
    ''' a digit, containing whitespace. Other non-letter characters, such as punctuation, pass. For
    ''' "AB1C" the digit rule answers.
    ''' </summary>
    Public Function validate_keyword(ByVal keyword As String) As String
        Dim ret As String = "OK"
        If keyword = "" Then
            'cancel if no keyword specified
            Return "Please input a keyword."
        End If
        If keyword.Length < 3 Then
            'keyword must be at least 3 chars or more in length
            Return "Sorry, your keyword is too short."
        End If
        'allow only alpha characters
        Dim objAlphaPattern As New System.Text.RegularExpressions.Regex("[0-9]")
        Dim matchAlpha As System.Text.RegularExpressions.Match = objAlphaPattern.Match(keyword)
        If matchAlpha.Success Then
            Return "Please exclude all numeric characters."
        End If
        'check for spaces
        Dim objSpacePattern As New System.Text.RegularExpressions.Regex("\s")
        Dim matchSpace As System.Text.RegularExpressions.Match = objSpacePattern.Match(keyword)
        If matchSpace.Success Then
            Return "Please remove all spaces between characters."
        End If
        'return
        Return ret
    End Function

    ''' <summary>
    ''' Only a LOW rating rejects. A keyword whose length and book have no record in mean.xml, which
    ''' leaves "N/A", still passes, as does a failed read. The rating is looked up against
    ''' current_book.
    ''' </summary>
    Public Function is_significant(ByVal book As String, ByVal word As String) As Boolean
        'defaults
        Dim content As String = store_book(book) 'get book contents in string
        Dim sum_total As Integer = block_sumTotal(word, content) 'get sum total of letters
        Dim block_length As Integer = content.Length + 3 'get block length
        Dim pval As Double = statistics(sum_total, block_length, word.Length) 'run t-test
        'check that pval is significant
        If significance_test(word, pval, current_book) = "LOW" Then 'check for low pval
            Return False 'LOW
        End If
        Return True 'HIGH/MID
    End Function

    ''' <summary>
    ''' Because z1 is the reciprocal of z4, z1 raised to z3 / z equals e to the power of minus z3,
    ''' which is 1 / z2 = 1 / (block_length * word_size - sumTotal). For sumTotal 100, block_length
    ''' 1000 and word_size 3, that is 1 / 2900, about 0.000345. With sumTotal 0, z4 is infinite, the
    ''' exponent becomes 0, and Math.Pow(0, 0) gives 1.
    ''' </summary>
    Public Function statistics(ByVal sumTotal As Integer, ByVal block_length As Integer, ByVal word_size As Integer) As Double
        'calculate significance
        Dim z, z1, z2, z3, z4 As Double
        z1 = sumTotal / block_length
        z2 = (block_length * word_size) - sumTotal
        z3 = Math.Log(z2)
        z4 = block_length / sumTotal
        z = Math.Log(z4)
        'return
        Return Math.Pow(z1, z3 / z)
    End Function

    ''' <summary>
    ''' For every character of the needle, counts how often it occurs in the haystack and adds up
    ''' the counts, so a repeated letter is counted once per occurrence in the needle: "ABA" in
    ''' "AAB" gives 2 + 1 + 2 = 5. The outer If treats a non-zero length as True.
    ''' </summary>
    Public Function block_sumTotal(ByVal needle As String, ByVal haystack As String) As Integer
        'calculate sum total of same letters
        If haystack.Length Then
            Dim i As Integer = 0, j As Integer = 0, sumTotal As Integer = 0
            For i = 0 To needle.Length - 1
                For j = 0 To haystack.Length - 1
                    'assign vars to temp data
                    Dim a_temp As String = needle.Substring(i, 1), b_temp As String = haystack.Substring(j, 1)
                    'check for equivalence
                    If a_temp = b_temp Then
                        sumTotal += 1
                    End If
                Next
            Next
            'return
            Return sumTotal
        Else
            'return
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Reads the group records in mean.xml (name, mean, size and tcnt) and rates pval by the first
    ''' record whose size equals the keyword length and whose name matches the book, ignoring case.
    ''' The threshold is significance_level divided by tcnt. A pval equal to the mean and below the
    ''' threshold fits no branch and stays "N/A", as does a keyword with no matching record.
    ''' </summary>
    Public Function significance_test(ByVal keyword As String, ByVal pval As Double, ByVal book As String) As String
        'check for significance
        Dim ret As String = "N/A"
        Try
            Dim reader As XmlTextReader = New XmlTextReader(Application.StartupPath & "\mean.xml")
            reader.XmlResolver = Nothing
            Do While (reader.Read())
                If (reader.NodeType = XmlNodeType.Element And reader.Name = "group") Then
                    'get book name
                    reader.ReadToFollowing("name")
                    Dim bok As String = reader.ReadString()
                    'get book mean
                    reader.ReadToFollowing("mean")
                    ' The text converts implicitly to Double. A malformed number throws and lands
                    ' in the Catch, which shows the error and returns the rating reached so far.
                    Dim mu As Double = reader.ReadString()
                    'get book word size
                    reader.ReadToFollowing("size")
                    Dim size As String = reader.ReadString()
                    reader.ReadToFollowing("tcnt")
                    Dim tcnt As String = reader.ReadString()
                    'calculate significance_test level
                    Dim sig_level As Double = significance_level / tcnt
                    'run significance_test tests
                    If keyword.Length = size And book.ToUpper = bok.ToUpper Then
                        If pval < mu And pval < sig_level Then
                            ret = "HIGH"
                        ElseIf pval <= mu And pval >= sig_level Then
                            ret = "MID"
                        End If

                        ' Checked after the HIGH and MID branches, so a pval above the mean always
                        ' ends as LOW.
                        If pval > mu Then
                            ret = "LOW"
                        End If

                        ' The first matching record wins; later records are not read.
                        Exit Do

                    End If

                End If
            Loop
            reader.Close()
        Catch ex As Exception
            'show error
            MsgBox(ex.ToString, MsgBoxStyle.Critical, "XML Read Error")
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Steps back one history entry and redraws it with open_write_xml, which also sets
    ''' current_items to that entry. current_book is not changed, so every entry is drawn against
    ''' the current book. Redo is enabled afterwards in every case.
    ''' </summary>
    Private Sub UndoToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles UndoToolStripMenuItem.Click
        'go back
        If Not oldIndex = 0 Then
            oldIndex += -1
            current_items = old_items(oldIndex)

            'save to current results
            Dim nhtml As String = open_write_xml(current_items, current_book)
            'write html
            Call writeHTML(nhtml)
        End If

        ' Entry 0 is the oldest, so Undo is disabled once it is reached.
        If oldIndex = 0 Then
            'disable back
            UndoToolStripMenuItem.Enabled = False
        End If
        'enable next
        RedoToolStripMenuItem.Enabled = True
    End Sub

    ''' <summary>
    ''' Returns the first empty slot in the history, which marks its end because saveBKUP never
    ''' stores an empty chain. VB string equality treats Nothing and "" alike. With two stored
    ''' entries in a six-slot array this gives 2; with no empty slot it gives 0.
    ''' </summary>
    Public Function getNothingIndex(ByVal items() As String) As Integer
        Dim ret = 0
        For i = 0 To items.Length - 1
            If items(i) = vbNullString Then
                ret = i
                Exit For
            End If
        Next
        Return ret
    End Function

    ''' <summary>
    ''' nth - 1 is the last stored entry. Redo advances and redraws until oldIndex reaches it, then
    ''' disables itself. Undo is enabled afterwards in every case.
    ''' </summary>
    Private Sub RedoToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles RedoToolStripMenuItem.Click
        'go forward
        'get first empty index
        Dim nth As Integer = getNothingIndex(old_items)
        If Not oldIndex = nth - 1 Then
            oldIndex += 1
            current_items = old_items(oldIndex)

            'save to current results
            Dim nhtml As String = open_write_xml(current_items, current_book)
            'write html
            Call writeHTML(nhtml)
        End If

        If oldIndex = nth - 1 Then
            'disable forward
            RedoToolStripMenuItem.Enabled = False
        End If
        'enable back
        UndoToolStripMenuItem.Enabled = True
    End Sub
End Class
