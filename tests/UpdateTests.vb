Imports System.IO
Imports System.Net

Public Class UpdateTests
    Inherits ProgramTest

    ''' <summary>
    ''' The update is saved beside the program. xUnit makes a new instance for each test, so the
    ''' constructor removes any earlier download first.
    ''' </summary>
    Private ReadOnly updateFile As String = Path.Combine(Application.StartupPath, "dcupdate.exe")

    Public Sub New()
        File.Delete(updateFile)
    End Sub

    'the processes whose command line names the downloaded update
    Private Shared Function UpdateProcesses() As List(Of Integer)
        Dim ret As New List(Of Integer)
        ' Directories in /proc with numeric names are process ids. The current process is skipped,
        ' and an IOException is ignored because a process can exit between listing and reading.
        For Each dir As String In Directory.GetDirectories("/proc")
            Dim pid As Integer
            If Integer.TryParse(Path.GetFileName(dir), pid) AndAlso pid <> Process.GetCurrentProcess().Id Then
                Try
                    If File.ReadAllText(Path.Combine(dir, "cmdline")).Contains("dcupdate.exe") Then ret.Add(pid)
                Catch ex As IOException
                End Try
            End If
        Next
        Return ret
    End Function

    <Fact>
    Public Sub NewerVersionIsDownloadedStartedAndTheWindowCloses()
        Dim f As index = SignIn()
        Dim texts As List(Of String) = Answer(AddressOf f.UpdateToolStripMenuItem.PerformClick, DialogResult.Yes)
        Assert.Equal({"There is a new update available for download. Would" & vbCrLf & "you like to download and install the new update?"}, texts)
        ' The downloaded file must match zalmenia.exe byte for byte.
        Assert.Equal(File.ReadAllBytes(Path.Combine(Application.StartupPath, "zalmenia.exe")), File.ReadAllBytes(updateFile))
        Assert.True(f.IsDisposed)
        Dim started As List(Of Integer) = UpdateProcesses()
        ' The started processes are killed before the assertion, so a failure does not leave them
        ' running.
        For Each pid As Integer In started
            Process.GetProcessById(pid).Kill()
        Next
        Assert.NotEmpty(started)
    End Sub

    <Fact>
    Public Sub FailedDownloadSaysSo()
        Using site As New Site(311, "missing.exe")
            WebRequest.DefaultWebProxy = site.Proxy
            Dim f As index = SignIn()
            Dim texts As List(Of String) = Answer(AddressOf f.UpdateToolStripMenuItem.PerformClick, DialogResult.Yes)
            ' The update prompt comes first, so the error is the last text.
            Assert.Equal("Sorry, there was an error while downloading updates.", texts.Last())
            Assert.Empty(UpdateProcesses())
        End Using
    End Sub

    <Fact>
    Public Sub SameVersionHasNoNewUpdates()
        Using site As New Site(310)
            WebRequest.DefaultWebProxy = site.Proxy
            Dim f As index = SignIn()
            Assert.Equal({"Sorry, there are no new updates at this time."}, Answer(AddressOf f.UpdateToolStripMenuItem.PerformClick))
            ' When no newer version is offered, nothing is downloaded.
            Assert.False(File.Exists(updateFile))
        End Using
    End Sub

    <Fact>
    Public Sub SiteDownCouldNotConnect()
        Dim f As index = SignIn()
        ' The proxy is changed only after sign-in, so the sign-in still works and only the update
        ' check fails.
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", 9)
        Assert.Equal({"Sorry, could not connect to www.belmevan.example."}, Answer(AddressOf f.UpdateToolStripMenuItem.PerformClick))
    End Sub
End Class
