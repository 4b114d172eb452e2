''' <summary>
''' Runs Starter2010.exe the way a user starts it, from a folder of its own, with HKLM kept under
''' $MONO_REGISTRY_PATH and HKCU under $HOME/.mono/registry in a temporary folder. The boxes are
''' answered with xdotool on the X display.
''' </summary>
Public Class Form1Tests
    Implements IDisposable
    ''' <summary>
    ''' Every file the test creates lives under this random temp folder: the app copy, HOME and the
    ''' machine registry. Dispose can therefore remove everything with one recursive delete, and
    ''' xUnit builds a fresh instance for each test.
    ''' </summary>
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly app As String = Path.Combine(root, "app")
    Private ReadOnly bin As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' Set when xdotool finds a window matching the title, so tests that expect a message box can
    ''' assert that one appeared.
    ''' </summary>
    Private asked As Boolean

    Public Sub New()
        Directory.CreateDirectory(app)
        File.Copy(Path.Combine(bin, "Starter2010.exe"), Path.Combine(app, "Starter2010.exe"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(root, True)
    End Sub

    Private Function Mono(exe As String, args As String, Optional answer As String = Nothing, Optional title As String = ".") As String
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & args)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.EnvironmentVariables("HOME") = Path.Combine(root, "home")
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.Combine(root, "machine")
        Dim p As Process = Process.Start(info)
        ' Reading stdout asynchronously before the polling loop keeps the child from blocking on a
        ' full pipe while the loop waits.
        Dim output = p.StandardOutput.ReadToEndAsync()
        Dim giveUp = Date.Now.AddSeconds(60)
        ' The loop polls every 500 ms until the process exits or 60 seconds pass, and it is
        ' skipped entirely when there is no answer to send. The default title "." is an xdotool
        ' regex that matches any named window.
        Do Until p.WaitForExit(500) OrElse answer Is Nothing OrElse Date.Now > giveUp
            ' xdotool exits with 0 only when the search finds a window, so the key is sent again
            ' on each poll while the box stays open.
            If Xdotool("search --name """ & title & """") Then
                asked = True
                Xdotool("key " & answer)
            End If
        Loop
        ' This caps the wait at 60 seconds even when no answer is given, so a hung process fails
        ' the test instead of blocking.
        Assert.True(p.WaitForExit(60000))
        Return output.Result
    End Function

    Private Shared Function Xdotool(args As String) As Boolean
        Dim info As New ProcessStartInfo("xdotool", args)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Dim p As Process = Process.Start(info)
        ' Draining stdout before WaitForExit stops xdotool from stalling on a full pipe.
        p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return p.ExitCode = 0
    End Function

    Private Sub Register(version As String)
        Mono(Path.Combine(bin, "MSAccess.exe"), "/register " & version)
    End Sub

    Private Function Start(Optional answer As String = Nothing, Optional title As String = ".") As String
        Return Mono(Path.Combine(app, "Starter2010.exe"), "", answer, title)
    End Function

    Private Function TrustedLocations(version As String) As String()
        ' For example, version "14" maps to the folder "14.0" under HOME's CurrentUser hive. A
        ' missing folder yields an empty array, so Assert.Empty passes whether the key was never
        ' created or was removed afterwards.
        Dim locations = Path.Combine(root, "home", ".mono", "registry", "CurrentUser", "software", "microsoft", "office", version & ".0", "access", "security", "trusted locations")
        If Not Directory.Exists(locations) Then Return New String() {}
        Return Directory.GetDirectories(locations)
    End Function

    <Fact>
    Public Sub LaunchesAccessOnTheMdeInATrustedFolderAndRemovesTheKeyAfter()
        Register("14")
        File.WriteAllText(Path.Combine(app, "Starter2010.mde"), "")

        Dim output = Start()

        Assert.Contains("Access opens " & Path.Combine(app, "Starter2010.mde"), output)
        Assert.Contains(app & " is a trusted location", output)
        Assert.Empty(TrustedLocations("14"))
    End Sub

    <Fact>
    Public Sub OnlyANewerAccessAsksYesToExitNoToLaunchIt()
        Register("16")
        File.WriteAllText(Path.Combine(app, "Starter2010.mde"), "")

        ' Return presses the box's default button, which this test expects to exit without
        ' launching, while "n" picks No and launches.
        Assert.DoesNotContain("Access opens", Start("Return"))
        Dim output = Start("n")

        Assert.Contains(app & " is a trusted location", output)
        Assert.Empty(TrustedLocations("16"))
    End Sub

    <Fact>
    Public Sub NoAccessShowsTheNotInstalledBoxAndLaunchesNothing()
        File.WriteAllText(Path.Combine(app, "Starter2010.mde"), "")

        ' Nothing is registered here, so the starter should find no Access at all.
        Dim output = Start("Return", "not installed")

        Assert.True(asked)
        Assert.DoesNotContain("Access opens", output)
    End Sub

    <Fact>
    Public Sub MissingMdeShowsTheMissingFileBoxAndMakesNoKey()
        Register("14")

        ' No .mde is written, which is what triggers the missing-file box.
        Dim output = Start("Return", "Installation error")

        Assert.True(asked)
        Assert.DoesNotContain("Access opens", output)
        Assert.Empty(TrustedLocations("14"))
    End Sub
End Class
