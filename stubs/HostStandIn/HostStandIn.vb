' Stand-in for the installer FaktureUpdate.exe and the invoicing program Fakturiranje.exe, whole host
' programs that are not rebuilt here. Copied under either name, it only records that it ran: one line
' in ran.log beside itself, with the file name it ran under and its arguments.
Imports System.IO

Module HostStandIn

    Sub Main(args As String())
        Dim self As String = Reflection.Assembly.GetExecutingAssembly().Location
        File.AppendAllText(Path.Combine(Path.GetDirectoryName(self), "ran.log"),
            (Path.GetFileName(self) & " " & String.Join(" ", args)).Trim() & Environment.NewLine)
    End Sub

End Module
