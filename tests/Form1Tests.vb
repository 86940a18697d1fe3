Imports System.Reflection
Imports Xunit

Public Class Form1Tests

    Private Shared Sub SetWindows(version As String, productType As String, suiteMask As String, serverR2 As String)
        Environment.SetEnvironmentVariable("WINDOWS_VERSION", version)
        Environment.SetEnvironmentVariable("WINDOWS_PRODUCT_TYPE", productType)
        Environment.SetEnvironmentVariable("WINDOWS_SUITE_MASK", suiteMask)
        Environment.SetEnvironmentVariable("WINDOWS_SERVERR2", serverR2)
    End Sub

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
            Dim detect = GetType(Form1).GetMethod("GetOSPlatVerType", BindingFlags.Instance Or BindingFlags.NonPublic)
            Assert.Equal(expected, detect.Invoke(form, Nothing))
        End Using
    End Sub

End Class
