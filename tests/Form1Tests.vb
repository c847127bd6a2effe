Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports Microsoft.Win32
Imports Xunit

' Drives Form1 as the program joins it, against the stand-ins of stubs/: the update server on 127.0.0.1,
' reached through the proxy setting, serves the host stand-in as the installer, and the install folder
' that the registry names holds it as Fakturiranje.exe. Message boxes are closed as a user would.
Public Class Form1Tests
    Implements IDisposable

    Private Shared ReadOnly Here As String = AppDomain.CurrentDomain.BaseDirectory
    Private Shared ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "updater-tests")
    Private Shared ReadOnly Served As String = Path.Combine(Root, "server", "Instalacije")
    Private Shared ReadOnly Install As String = Path.Combine(Root, "install")
    ''' <summary>
    ''' Shared initializers run in textual order, so Root is already set when StartServer reads it;
    ''' the server starts once and stays up across all tests in the class.
    ''' </summary>
    Private Shared ReadOnly Proxy As String = StartServer()
    Private ReadOnly messages As New List(Of String)
    ''' <summary>
    ''' A Windows Forms timer ticks only while messages are pumped, which is why Shown and WaitFor
    ''' call Application.DoEvents; a modal message box pumps its own loop, so a box opened by
    ''' PerformClick is still closed and the click returns.
    ''' </summary>
    Private WithEvents closer As New Windows.Forms.Timer With {.Interval = 300, .Enabled = True}

    ''' <summary>
    ''' Port 0 lets the system choose a free port, which is then read back from the bound endpoint;
    ''' setting DefaultWebProxy routes this process's web requests to the server with the full URL
    ''' in the request line.
    ''' </summary>
    Private Shared Function StartServer() As String
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        ' IsBackground keeps the endless Serve loop from holding the test process open after the
        ' tests end.
        Dim server As New Thread(Sub() UpdateServer.UpdateServer.Serve(Path.Combine(Root, "server"), listener)) With {.IsBackground = True}
        server.Start()
        Dim url As String = "http://127.0.0.1:" & CType(listener.LocalEndpoint, IPEndPoint).Port & "/"
        WebRequest.DefaultWebProxy = New WebProxy(url)
        Return url
    End Function

    Public Sub New()
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
        Directory.CreateDirectory(Served)
        Directory.CreateDirectory(Install)
        File.WriteAllText(Path.Combine(Served, "Verzija.txt"), "1.0.0.1")
        ' The same executable is copied under both names, so each line in Install/ran.log shows
        ' which of the two ran; the downloaded installer also lands in Install and logs there.
        File.Copy(Path.Combine(Here, "HostStandIn.exe"), Path.Combine(Served, "FaktureUpdate.exe"))
        File.Copy(Path.Combine(Here, "HostStandIn.exe"), Path.Combine(Install, "Fakturiranje.exe"))
        ' Closed keys are written to disk, where the program run in a process of its own reads them.
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Drabera\Fakturiranje\Path")
            key.SetValue("Path", Install)
        End Using
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Drabera\Fakturiranje\Version")
            key.SetValue("Version", "1.0.0.0")
        End Using
    End Sub

    ''' <summary>
    ''' Deleting the key tree and stopping the timer leaves nothing behind for the next test's
    ''' constructor or for a later tick.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        closer.Dispose()
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Drabera")
    End Sub

    ' Mono's message box keeps its text in the field msgbox_text.
    Private Sub CloseMessageBoxes() Handles closer.Tick
        ' Any open form other than Form1 is treated as a message box; ToArray takes a copy,
        ' because Close changes OpenForms during the loop.
        For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) Not TypeOf f Is Updater.Form1).ToArray()
            messages.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
            box.Close()
        Next
    End Sub

    ''' <summary>
    ''' One DoEvents after Show lets the form's load and first paint run before a test inspects it.
    ''' </summary>
    Private Shared Function Shown() As Updater.Form1
        Dim form As New Updater.Form1
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Private Shared Function Click(form As Form, name As String) As Button
        Dim button As Button = CType(form.Controls(name), Button)
        button.PerformClick()
        Return button
    End Function

    ''' <summary>
    ''' Polls for up to 30 seconds while pumping messages, so background work and the closer timer
    ''' can progress; the final Assert fails the test if the condition never held.
    ''' </summary>
    Private Shared Sub WaitFor(condition As Func(Of Boolean))
        Dim until As Date = Now.AddSeconds(30)
        Do Until condition() OrElse Now > until
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Assert.True(condition())
    End Sub

    ''' <summary>
    ''' An empty array before the log exists lets Length checks poll from the start.
    ''' </summary>
    Private Shared Function Ran() As String()
        Dim log As String = Path.Combine(Install, "ran.log")
        Return If(File.Exists(log), File.ReadAllLines(log), New String() {})
    End Function

    <Fact>
    Public Sub StartShowsTheWindowReadyToCheck()
        Dim form As Updater.Form1 = Shown()
        Assert.Equal("drabeRauriranje 1.0 - Nadogradnja", form.Text)
        Assert.Equal("Provjeri nadogradnju", form.Controls("btnprovjeri").Text)
        form.Close()
    End Sub

    <Theory>
    <InlineData("1.0.0.1", "Instaliraj nadogradnju", "Nadogradnja za aplikaciju je pronađena na poslužitelju")>
    <InlineData("1.0.0.0", "Provjeri nadogradnju", "Nadogradnja za aplikaciju nije pronađena na poslužitelju")>
    <InlineData("1.1", "Instaliraj nadogradnju", "Nadogradnja za aplikaciju je pronađena na poslužitelju")>
    <InlineData(Nothing, "Provjeri nadogradnju", "(404) Not Found")>
    Public Sub CheckComparesTheServersVersionWithTheProgramsOwn(version As String, caption As String, message As String)
        If version Is Nothing Then File.Delete(Path.Combine(Served, "Verzija.txt")) Else File.WriteAllText(Path.Combine(Served, "Verzija.txt"), version)
        Dim form As Updater.Form1 = Shown()
        Dim button As Button = Click(form, "btnprovjeri")
        ' Single requires the check to have shown exactly one message box.
        Assert.Contains(message, messages.Single())
        Assert.Equal(caption, button.Text)
        ' The button stays enabled only when an update was found.
        Assert.Equal(caption = "Instaliraj nadogradnju", button.Enabled)
        form.Close()
    End Sub

    <Fact>
    Public Sub InstallDownloadsAndRunsTheInstallerThenTheProgramAndCloses()
        Dim form As Updater.Form1 = Shown()
        Click(form, "btnprovjeri")
        ' The first click checks and relabels the same button; the second click on it starts the
        ' install.
        Click(form, "btnprovjeri")
        WaitFor(Function() form.IsDisposed AndAlso Ran().Length = 2)
        Assert.Equal(File.ReadAllBytes(Path.Combine(Served, "FaktureUpdate.exe")), File.ReadAllBytes(Path.Combine(Install, "FaktureUpdate.exe")))
        Assert.Equal({"FaktureUpdate.exe /VERYSILENT", "Fakturiranje.exe"}, Ran())
    End Sub

    <Fact>
    Public Sub InstallReportsAFailedDownloadAndCanBeTriedAgain()
        File.Delete(Path.Combine(Served, "FaktureUpdate.exe"))
        Dim form As Updater.Form1 = Shown()
        Click(form, "btnprovjeri")
        Dim button As Button = Click(form, "btnprovjeri")
        ' The download finishes asynchronously, so the test waits for the button to be enabled
        ' again before reading the last message.
        WaitFor(Function() button.Enabled)
        Assert.Contains("(404) Not Found", messages.Last())
        Assert.Empty(Ran())
        form.Close()
    End Sub

    <Fact>
    Public Sub InstallWaitsWhileFakturiranjeRunsThenContinues()
        ' Running a copy of sleep under the name Fakturiranje gives a process with that name for
        ' 60 seconds, which the install is expected to wait on.
        File.Copy("/bin/sleep", Path.Combine(Root, "Fakturiranje"))
        Dim running As Process = Process.Start(Path.Combine(Root, "Fakturiranje"), "60")
        Dim form As Updater.Form1 = Shown()
        Click(form, "btnprovjeri")
        Dim button As Button = Click(form, "btnprovjeri")
        WaitFor(Function() button.Text = "Nastavi nadogradnju" AndAlso button.Enabled)
        Assert.Contains("ugasite program", messages.Last())
        Assert.Empty(Ran())

        running.Kill()
        running.WaitForExit()
        ' Once that process has exited, a third click on the relabelled button resumes the
        ' install.
        Click(form, "btnprovjeri")
        WaitFor(Function() form.IsDisposed AndAlso Ran().Length = 2)
        Assert.Equal({"FaktureUpdate.exe /VERYSILENT", "Fakturiranje.exe"}, Ran())
    End Sub

    <Fact>
    Public Sub CancelCloses()
        Dim form As Updater.Form1 = Shown()
        Click(form, "btnClose")
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub ArgumentOneStartsTheInstallWithoutAClick()
        ' The updater runs in its own process with argument 1. DefaultWebProxy does not reach that
        ' process, so the proxy is passed through http_proxy instead. The process is killed once
        ' the installer has logged, so only that one line is expected.
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(Here, "Updater.exe") & """ 1") With {.UseShellExecute = False}
        start.EnvironmentVariables("http_proxy") = Proxy
        Dim program As Process = Process.Start(start)
        Try
            WaitFor(Function() Ran().Length = 1)
        Finally
            program.Kill()
        End Try
        Assert.Equal({"FaktureUpdate.exe /VERYSILENT"}, Ran())
        Assert.Equal(File.ReadAllBytes(Path.Combine(Served, "FaktureUpdate.exe")), File.ReadAllBytes(Path.Combine(Install, "FaktureUpdate.exe")))
    End Sub

End Class
