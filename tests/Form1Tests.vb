Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports Xunit

Public Class Form1Tests

    ''' <summary>
    ''' Environment variables are shared by the whole process and inherited by child processes, so
    ''' every test sets all four; passing Nothing removes a variable rather than leaving an earlier
    ''' test's value in place.
    ''' </summary>
    Private Shared Sub SetWindows(version As String, productType As String, suiteMask As String, serverR2 As String)
        Environment.SetEnvironmentVariable("WINDOWS_VERSION", version)
        Environment.SetEnvironmentVariable("WINDOWS_PRODUCT_TYPE", productType)
        Environment.SetEnvironmentVariable("WINDOWS_SUITE_MASK", suiteMask)
        Environment.SetEnvironmentVariable("WINDOWS_SERVERR2", serverR2)
    End Sub

    ''' <summary>
    ''' Each row sets the four variables, with Nothing meaning unset, and gives the name expected
    ''' back. For example, version 5.2.3790 yields "Windows XP" with product type 1 but "Windows
    ''' Server 2003" with type 3, and adding serverR2 "1" yields the R2 name. The 10.0 row expects
    ''' Nothing.
    ''' </summary>
    <Theory>
    <InlineData("4.0.1381", "3", Nothing, Nothing, "Windows NT 4")>
    <InlineData("5.0.2195", "1", Nothing, Nothing, "Windows 2000 Pro")>
    <InlineData("5.0.2195", "3", "0x83", Nothing, "Windows 2000 Datacenter Server")>
    <InlineData("5.0.2195", "2", "0x2", Nothing, "Windows 2000 Advanced Server Domain Controller")>
    <InlineData("5.1.2600", "1", "0x200", Nothing, "Windows XP")>
    <InlineData("5.2.3790", "1", Nothing, Nothing, "Windows XP")>
    <InlineData("5.2.3790", "3", Nothing, "1", "Windows Server 2003 R2")>
    <InlineData("5.2.3790", "3", Nothing, Nothing, "Windows Server 2003")>
    <InlineData("5.2.3790", "2", Nothing, Nothing, "Windows Server 2003 Domain Controller")>
    <InlineData("6.0.6000", Nothing, Nothing, Nothing, "Windows Vista")>
    <InlineData("6.0.6001", "3", Nothing, Nothing, "Windows Longhorn")>
    <InlineData("10.0.19045", "1", Nothing, Nothing, Nothing)>
    Public Sub DetectsTheReportedWindows(version As String, productType As String, suiteMask As String, serverR2 As String, expected As String)
        SetWindows(version, productType, suiteMask, serverR2)
        Using form As New Form1()
            ' The detector is a non-public instance method, so it is reached by reflection; if it
            ' were renamed, GetMethod would return Nothing and Invoke would throw.
            Dim detect = GetType(Form1).GetMethod("GetOSPlatVerType", BindingFlags.Instance Or BindingFlags.NonPublic)
            Assert.Equal(expected, detect.Invoke(form, Nothing))
        End Using
    End Sub

    ''' <summary>
    ''' The launcher runs as a separate mono process, so it reads the variables set here through
    ''' inheritance.
    ''' </summary>
    <Theory>
    <InlineData("6.0.6000", "EUU_Vista.exe", "EUU_XP.exe")>
    <InlineData("5.1.2600", "EUU_XP.exe", "EUU_Vista.exe")>
    Public Sub StartsTheMatchingUpdateUtilityAndEnds(version As String, utility As String, other As String)
        SetWindows(version, Nothing, Nothing, Nothing)
        Dim folder = AppDomain.CurrentDomain.BaseDirectory
        Dim start As New ProcessStartInfo("mono", Path.Combine(folder, "DetectOS.exe"))
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        Using launcher = Process.Start(start)
            ' Reading output asynchronously before waiting keeps a full pipe buffer from stalling
            ' the child and the wait.
            Dim output = launcher.StandardOutput.ReadToEndAsync()
            ' The 30000 ms limit turns a launcher that never exits into a failure instead of a
            ' hung test run.
            Assert.True(launcher.WaitForExit(30000), "the launcher did not end by itself")
            ' Result blocks until the output stream ends, so it holds everything the launcher
            ' printed.
            Assert.Contains(utility & " started", output.Result)
            Assert.DoesNotContain(other, output.Result)
        End Using
    End Sub

    <Fact>
    Public Sub RefusesAnUnsupportedWindowsWithAnErrorBoxThenCloses()
        SetWindows("4.0.1381", Nothing, Nothing, Nothing)
        Dim boxTitle As String = Nothing
        ' The timer stands in for a user dismissing the error box, closing the first open form
        ' that is not the launcher.
        Using form As New Form1(), closer As New Timer()
            Dim osLabel = form.Controls("Label1"), statusLabel = form.Controls("Label2")
            closer.Interval = 200
            AddHandler closer.Tick,
                Sub()
                    For Each open As Form In Application.OpenForms
                        If open IsNot form Then
                            boxTitle = open.Text
                            open.Close()
                            Exit For
                        End If
                    Next
                End Sub
            closer.Start()
            ' The assertions below rely on Show not returning until the error box is dismissed;
            ' the timer's ticks must be handled while that box is open.
            form.Show()
            Assert.Equal("Error!", boxTitle)
            Assert.Equal("Windows NT 4", osLabel.Text)
            Assert.Equal("Error: Unsupported OS", statusLabel.Text)
            ' Closing the box is expected to end the launcher, which leaves the form disposed.
            Assert.True(form.IsDisposed, "the launcher stayed open after the box was dismissed")
        End Using
    End Sub

End Class
