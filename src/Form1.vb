Imports System.IO
Imports System.Net
Imports System.Diagnostics

''' <summary>
''' Form that checks a remote text file for a newer version, downloads the installer on a background
''' worker, runs it silently and then restarts the main program. The text of btnprovjeri selects
''' which step its next click performs.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Folder holding the installed program and its installer. It is set in Form1_Load and used by
    ''' the download and every launch.
    ''' </summary>
    Private strPath As String
    ''' <summary>
    ''' Filled from the registry in Form1_Load, but PROVIJERA overwrites it with this assembly's own
    ''' version before comparing.
    ''' </summary>
    Private strVerzijaStara As String


    ''' <summary>
    ''' Returns True only when the server version is newer. In every other case, including a
    ''' failure, it keeps the default False.
    ''' </summary>
    Private Function PROVIJERA() As Boolean

        Try
            Dim responseStream As System.IO.Stream = Nothing
            btnprovjeri.Enabled = False
            lbOpis.Text = "Kontaktiram poslužitelj ..."
            progres.Value = 0
            ' The check advances the bar only once, so with Maximum 2 it peaks at half before
            ' being reset.
            progres.Maximum = 2

            Dim request As WebRequest = WebRequest.Create(New Uri("http://www.invoice-updates.example/Instalacije/Verzija.txt"))
            request.Timeout = 30000

            responseStream = request.GetResponse().GetResponseStream()
            Dim sr As StreamReader = New StreamReader(responseStream)
            Dim verCurrentVersion As Version
            Dim strLastVersion As String

            ' Only the first line of the response is used as the version string.
            strLastVersion = sr.ReadLine()
            sr.Close()

            Application.DoEvents()
            lbOpis.Text = "Provjeravam verziju ..."

            progres.Value += 1

            ' Version parsing throws on an empty, missing or malformed line. The Catch block then
            ' shows the message and leaves the button disabled.
            Dim verLastVersion As Version = New Version(strLastVersion)

            strVerzijaStara = My.Application.Info.Version.ToString

            verCurrentVersion = New Version(strVerzijaStara)

            If verLastVersion > verCurrentVersion Then
                MsgBox("Nadogradnja za aplikaciju je pronađena na poslužitelju", MsgBoxStyle.Information)
                ' This text does not match either named Case in btnprovjeri_Click, so the next
                ' click falls to Case Else and starts the download.
                btnprovjeri.Text = "Instaliraj nadogradnju"
                LinkLabel1.Visible = True
                btnprovjeri.Enabled = True
                PROVIJERA = True
            Else
                MsgBox("Nadogradnja za aplikaciju nije pronađena na poslužitelju", MsgBoxStyle.Information)
            End If

            lbOpis.Text = String.Empty
            progres.Value = 0

        Catch ex As Exception
            progres.Value = 0
            lbOpis.Text = String.Empty
            MsgBox(ex.Message)
            btnprovjeri.Enabled = False
        End Try

    End Function

    Private Sub btnprovjeri_Click(sender As Object, e As EventArgs) Handles btnprovjeri.Click

        ' The button's caption is its state: check, continue after the main program has been
        ' closed, or download.
        Select Case btnprovjeri.Text

            Case "Provjeri nadogradnju"

                PROVIJERA()

            Case "Nastavi nadogradnju"

                lbOpis.Text = "Instaliram nadogradnju ..."
                progres.Value = 0
                progres.Maximum = 2

                ' Same install sequence as the worker's UI callback. It is reached when the
                ' earlier run found the main program still open, and this path does not check for
                ' it again.
                Dim pro As New Process
                With pro
                    .StartInfo.FileName = strPath & "\FaktureUpdate.exe"
                    .StartInfo.Arguments = "/VERYSILENT"
                    .Start()
                End With

                progres.Value += 1

                ' Polls the installer process while pumping messages, so the form stays responsive
                ' until the installer exits.
                While Not pro.HasExited
                    Application.DoEvents()
                End While

                progres.Value += 1

                MessageBox.Show("Nadogradnja je uspješno završena.", "Nadogradnja", MessageBoxButtons.OK, MessageBoxIcon.Information)

                pro = New Process
                With pro
                    .StartInfo.FileName = strPath & "\Fakturiranje.exe"
                    .Start()
                End With

                Me.Close()

            ' Reached after PROVIJERA or Form1_Shown sets the install caption. lbDoci is cleared
            ' before the worker starts writing percentages into it.
            Case Else
                btnprovjeri.Enabled = False
                lbDoci.Text = String.Empty
                BackgroundWorker1.RunWorkerAsync()

        End Select

    End Sub

    ''' <summary>
    ''' Percentage of the bar filled. For example, Value 13500 with Maximum 27000 gives 13500 / 270
    ''' = 50.
    ''' </summary>
    Private Function IzracunPosto() As Double
        Return progres.Value / (progres.Maximum / 100)
    End Function

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click

        Try
            ' Requests cancellation only. DoWork never reads CancellationPending, so the form
            ' closes without waiting for the download.
            If BackgroundWorker1.IsBusy Then BackgroundWorker1.CancelAsync()
        Catch ex As Exception

        End Try
        Me.Close()

    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Try
            Process.Start("http://www.invoice-updates.example/Razvoj.htm")
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Turns off the cross-thread check for controls. The worker still marshals its updates
        ' through Me.Invoke.
        Control.CheckForIllegalCrossThreadCalls = False

        ' Looks under the native registry view first, then under Wow6432Node. If neither exists,
        ' it falls back to this executable's own folder.
        Dim objRversion As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Drabera\Fakturiranje\Path", "Path", Nothing)
        If objRversion IsNot Nothing Then
            strPath = objRversion.ToString

            objRversion = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Drabera\Fakturiranje\Version", "Version", Nothing)
            ' This assumes that a Path value also means a Version value exists. If it does not,
            ' ToString on Nothing throws here.
            strVerzijaStara = objRversion.ToString

        Else
            objRversion = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Drabera\Fakturiranje\Path", "Path", Nothing)
            If objRversion IsNot Nothing Then
                strPath = objRversion.ToString

                objRversion = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Drabera\Fakturiranje\Version", "Version", Nothing)
                ' In this branch the dots are removed from the version text, unlike the branch
                ' above.
                strVerzijaStara = objRversion.ToString.Replace(".", String.Empty)

            Else
                ' CodeBase is a URI string. The path is taken as the text starting two characters
                ' after its first colon.
                Dim strCurentPath As String = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase)
                Dim indx As Integer = strCurentPath.IndexOf(":")
                strPath = strCurentPath.Substring(indx + 2)
            End If

        End If

    End Sub

    Private Sub Form1_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' With exactly one argument, "1" starts the download immediately and "0" does nothing. Any
        ' other count or value leaves the form waiting for the user.
        If My.Application.CommandLineArgs.Count = 1 Then
            Dim strParam As String = My.Application.CommandLineArgs(0)
            Select Case strParam
                Case "0"
                Case "1"
                    btnprovjeri.Text = "Instaliraj nadogradnju"
                    Application.DoEvents()
                    ' PerformClick with the install caption runs Case Else, which starts
                    ' BackgroundWorker1.
                    btnprovjeri.PerformClick()
            End Select
        End If
    End Sub

    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim response As WebResponse = Nothing
        Dim responseStream As Stream = Nothing
        Dim streamlocal As FileStream = Nothing
        Try
            Dim count As Integer
            Dim buffer As Byte()

            ' Every change of the form is handed to the form's own thread.
            Me.Invoke(New MethodInvoker(Sub() lbOpis.Text = "Preuzimanje nadogradnje ..."))

            Dim request As WebRequest = WebRequest.Create(New Uri("http://www.invoice-updates.example/Instalacije/FaktureUpdate.exe"))
            request.Timeout = 10000

            response = request.GetResponse()
            responseStream = response.GetResponseStream()
            ' FileMode.Create overwrites any installer left from an earlier run.
            streamlocal = New FileStream(strPath & "\FaktureUpdate.exe", FileMode.Create)

            Me.Invoke(New MethodInvoker(Sub()
                progres.Maximum = 27000
                progres.Value = 0
            End Sub))

            ' In Visual Basic the bound is the upper index, so this buffer holds 257 bytes.
            buffer = New Byte(256) {}
            count = responseStream.Read(buffer, 0, buffer.Length)
            Me.Invoke(New MethodInvoker(Sub() progres.Value += 1))

            While count > 0
                streamlocal.Write(buffer, 0, count)
                count = responseStream.Read(buffer, 0, buffer.Length)
                Me.Invoke(New MethodInvoker(Sub()
                    ' Keeps Value below Maximum, which stops the increment from going past the
                    ' bar's limit on long downloads.
                    If progres.Maximum > progres.Value + 1 Then
                        progres.Value += 1
                        lbDoci.Text = Format(IzracunPosto(), "##0.00") & " %"
                    End If
                End Sub))
            End While

            ' The streams must be closed before the installer is launched, or the file could still
            ' be held open for writing.
            streamlocal.Close()
            responseStream.Close()
            response.Close()

            ' Everything from here runs on the UI thread. The worker stays blocked in Invoke until
            ' the installer finishes or the form closes.
            Me.Invoke(New MethodInvoker(Sub()
                Application.DoEvents()

                Dim blnRun As Boolean = True
                Dim blnPoruka As Boolean = False

                ' Any process whose name contains the main program's name blocks installation. The
                ' message is shown once, and the loop exits on the first match.
                For Each p As Process In Process.GetProcesses()
                    If p.ProcessName.Contains("Fakturiranje") Then
                        If blnPoruka = False Then
                            lbOpis.Text = "Za nastavak nadogradnje potrebno je da ugasite program drabeRauriranje !!!"
                            MsgBox("Za nastavak nadogradnje potrebno je da ugasite program drabeRauriranje !!!")
                            blnPoruka = True
                        End If
                        blnRun = False
                        Exit For
                    End If
                Next

                If blnRun = True Then

                    lbOpis.Text = "Instaliram nadogradnju ..."
                    progres.Value = 0
                    progres.Maximum = 2

                    Dim pro As New Process

                    With pro
                        .StartInfo.FileName = strPath & "\FaktureUpdate.exe"
                        .StartInfo.Arguments = "/VERYSILENT"
                        .Start()
                    End With

                    progres.Value += 1

                    While Not pro.HasExited
                        Application.DoEvents()
                    End While

                    progres.Value += 1

                    MessageBox.Show("Nadogradnja je uspješno završena.", "Nadogradnja", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    pro = New Process
                    With pro
                        .StartInfo.FileName = strPath & "\Fakturiranje.exe"
                        .Start()
                    End With

                    Me.Close()

                Else
                    ' The user closes the main program and clicks again. That click runs the
                    ' "Nastavi nadogradnju" case, which starts the downloaded installer.
                    btnprovjeri.Text = "Nastavi nadogradnju"
                    btnprovjeri.Enabled = True
                End If
            End Sub))


        Catch ex As Exception
            ' On failure the button is re-enabled with its current caption, so the same step can
            ' be retried.
            Me.Invoke(New MethodInvoker(Sub()
                progres.Value = 0
                lbOpis.Text = String.Empty
                MsgBox(ex.Message)
                btnprovjeri.Enabled = True
            End Sub))
        Finally
            ' These calls repeat the closes on the success path. On an exception they release
            ' whichever of the objects were already created.
            If streamlocal IsNot Nothing Then streamlocal.Close()
            If responseStream IsNot Nothing Then responseStream.Close()
            If response IsNot Nothing Then response.Close()
        End Try
    End Sub
End Class
