Imports System.IO
Imports System.Diagnostics

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartTests
    <Fact>
    Public Sub HostRunsTheCommandsAndRalsaRenEndsWithTheExpiryMessage()
        ' The host built from the stubs runs under mono with the command assembly and the example
        ' drawing. It reads commands from standard input until the input is closed.
        Dim host = Path.Combine(RepoDir, "stubs", "AcadHost", "bin", "Debug", "net48", "AcadHost.exe")
        Dim psi As New ProcessStartInfo("mono", String.Format("""{0}"" ""{1}"" ""{2}""", host, GetType(Commands).Assembly.Location, Example("Beispiel.dwg"))) With {
            .RedirectStandardInput = True, .RedirectStandardOutput = True, .UseShellExecute = False}
        Using p = Process.Start(psi)
            p.StandardInput.WriteLine("RalsaRen_ActivateDebug")
            p.StandardInput.WriteLine("RalsaRen")
            p.StandardInput.Close()
            Dim out = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            ' The host reports two loaded commands and prints the exception that RalsaRen throws.
            Assert.Contains("2 Befehle geladen", out)
            Assert.Contains("Ausnahme in Befehl RalsaRen: Testversion abgelaufen", out)
        End Using
        ' In process too, the debug command turns isDebugON on, yet RalsaRen still throws the
        ' expiry exception.
        Commands.RalsaRen_ActivateDebug()
        Assert.True(Commands.isDebugON)
        Assert.StartsWith("Testversion abgelaufen", Assert.ThrowsAny(Of Exception)(Sub() Commands.RalsaRen()).Message)
    End Sub

    <Fact>
    Public Sub FormOpensWithSettingsAndBringsBackItsPaths()
        Dim form = StartedForm()
        Assert.Equal("TORTERIO", form.Text)
        Assert.Same(TORTERIO.myClasses.AppSettings.getSharedInstance, form.PG_Settings.SelectedObject)
        Dim export = Path.GetTempFileName()
        form.TXT_SheetPath.Text = Example("Dicken.csv")
        form.TXT_ExportPath.Text = export
        form.Close()
        ' Closing disposes the form; the next start builds a new one and restores both paths.
        Assert.True(form.IsDisposed)
        Dim again As F_CarpetToCart = Nothing
        Run(Sub() again = StartForm())
        Assert.NotSame(form, again)
        Assert.Equal(Example("Dicken.csv"), again.TXT_SheetPath.Text)
        Assert.Equal(export, again.TXT_ExportPath.Text)
        ' While a form is open, starting again returns that same form.
        Run(Sub() Assert.Same(again, StartForm()))
        again.Close()
        File.Delete(export)
        Dim third As F_CarpetToCart = Nothing
        Run(Sub() third = StartForm())
        ' With its export file deleted, the export path comes back empty.
        Assert.Equal("", third.TXT_ExportPath.Text)
        third.Close()
    End Sub
End Class
