Public Class Form1

    <STAThread()> Public Shared Sub Main()
        Application.Run(Form1)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Application.EnableVisualStyles()
        Application.DoEvents()

        Me.StartPosition = FormStartPosition.CenterScreen

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub btnDetectOS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

#Region "Some important variables/constants/declarations"

#Region "Declare version API"


    <System.Runtime.InteropServices.DllImport("kernel32", EntryPoint:="GetVersion")> _
    Private Shared Function GetVersion() As Integer
        ' Retrieves basic version information for the current OS
    End Function

    <System.Runtime.InteropServices.DllImport("kernel32", EntryPoint:="GetVersionEx")> _
    Private Shared Function GetVersionEx( _
        ByRef lpVersionInformation As OSVERSIONINFOEX) As Integer
        ' Retrieves version information for the current OS
    End Function

    <System.Runtime.InteropServices.DllImport("kernel32", EntryPoint:="GetLastError")> _
    Private Shared Function GetLastError() As Integer
        ' Retrieves the calling thread's last-error code value.
    End Function

    <System.Runtime.InteropServices.DllImport("user32", EntryPoint:="GetSystemMetrics")> _
    Private Shared Function GetSystemMetrics(ByVal nIndex As Integer) As Integer
        ' Retrieves the specified system metric 
    End Function

    <System.Runtime.InteropServices.DllImport("kernel32", EntryPoint:="GetSystemInfo")> _
    Private Shared Function GetSystemInfo( _
        ByRef lpSystemInfo As SYSTEM_INFO) As Integer
        ' Retrieves information about the current system.
    End Function

#End Region

    ''' <summary>
    ''' These are GetSystemMetrics indices. Only SM_SERVERR2 is read in this class.
    ''' </summary>
    Const SM_SERVERR2 As Integer = 89
    Const SM_MEDIACENTER As Integer = 87
    Const SM_TABLETPC As Integer = 86

#Region "Declare version API structs"

    ' Next, we declare three structures to hold the version information. 
    ' The first is the OSVERSIONINFO structure. This is the basic structure.
    Public Structure OSVERSIONINFO
        Public dwOSVersionInfoSize As Integer
        Public dwMajorVersion As Integer
        Public dwMinorVersion As Integer
        Public dwBuildNumber As Integer
        Public dwPlatformID As Integer
        <System.Runtime.InteropServices.MarshalAs( _
            System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=128)> _
        Public szCSDVersion As String
    End Structure

    ' The second structure is the OSVERSIONINFOEX structure. This structure 
    ' builds upon the first by adding version information on the max and min
    ' version of the service pack installed. Also, it supposedly can be used
    ' to find what kind of OS a system is running and what optional features
    ' it supports.
    Public Structure OSVERSIONINFOEX
        ''' <summary>
        ''' Field order and types must follow the native OSVERSIONINFOEX layout, because the
        ''' structure is filled by position. Reordering or retyping a field shifts every field after
        ''' it.
        ''' </summary>
        Public dwOSVersionInfoSize As Integer
        Public dwMajorVersion As Integer
        Public dwMinorVersion As Integer
        Public dwBuildNumber As Integer
        Public dwPlatformID As Integer
        <System.Runtime.InteropServices.MarshalAs( _
            System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=128)> _
        Public szCSDVersion As String
        Public wServicePackMajor As Short
        Public wServicePackMinor As Short
        Public wSuiteMask As Short
        Public wProductType As Byte
        Public wReserved As Byte
    End Structure

    ' Finally, we have a SYSTEM_INFO structure. This structure contains
    ' information about the physical system, as opposed to the previous two,
    ' which dealt only with the OS.
    Public Structure SYSTEM_INFO
        Public dwOemID As Integer
        Public dwPageSize As Integer
        Public wProcessorArchitecture As Integer
        Public lpMinimumApplicationAddress As Integer
        Public lpMaximumApplicationAddress As Integer
        Public dwActiveProcessorMask As Integer
        Public dwNumberOfProcessors As Integer
        Public dwProcessorType As Integer
        Public dwAllocationGranularity As Integer
        Public dwReserved As Integer
    End Structure

#End Region

#Region "Declare version API consts"

#Region "Enum"

    ''' <summary>
    ''' These values are compared directly against dwMajorVersion.
    ''' </summary>
    Public Enum OSMajorVersion As Byte
        VER_OS_NT4 = 4
        VER_OS_2K_XP_2K3 = 5
        VER_OS_VISTA_LONGHORN = 6
    End Enum


#End Region

#Region "Fields"

#Region "Enums"


#Region "Ints"

    ''' <summary>
    ''' Bit flags tested against wSuiteMask with And. A flag is considered present only when its own
    ''' bit is set.
    ''' </summary>
    Public Enum WinSuiteMask As Integer
        VER_SUITE_SMALLBUSINESS = &H1
        VER_SUITE_ENTERPRISE = &H2
        VER_SUITE_BACKOFFICE = &H4
        VER_SUITE_COMMUNICATIONS = &H8
        VER_SUITE_TERMINAL = &H10
        VER_SUITE_SMALLBUSINESS_RESTRICTED = &H20
        VER_SUITE_EMBEDDEDNT = &H40
        VER_SUITE_DATACENTER = &H80
        VER_SUITE_SINGLEUSERTS = &H100
        VER_SUITE_PERSONAL = &H200
        VER_SUITE_BLADE = &H400
        VER_SUITE_STORAGE_SERVER = &H2000
        VER_SUITE_COMPUTE_SERVER = &H4000
    End Enum

#End Region

#Region "Bytes"

    ' These values can be got from
    ' http://msdn.microsoft.com/library/default.asp?url=/library/en-us/sysinfo/winver_12g1.asp
    ' Used to detect the version of Windows NT
    ' Is OS version VER_OS_2K_XP_2K3 or VER_OS_VISTA_LONGHORN?...
    Public Enum WinProductType As Byte
        ' If OSVERSIONINFOEX.wProductType = VER_NT_WORKSTATION, it's
        ' Windows 2000 Professional, Windows XP (both versions) or Windows Vista (all versions)
        VER_NT_WORKSTATION = 1
        ' or VER_NT_DOMAIN_CONTROLLER, it's Windows 2000 Server family Domain Controller
        VER_NT_DOMAIN_CONTROLLER = 2
        ' or VER_NT_SERVER, it's Windows 2000 Server, Windows NT 4, Windows Sever 2003 family
        VER_NT_SERVER = 3
    End Enum

#End Region

#End Region

#End Region

#End Region

#End Region

#Region "OS Version detector"

    ''' <summary>
    ''' Form1_Load compares the returned text against the literals "Windows Vista" and "Windows XP".
    ''' Changing those strings here stops the matching tool from launching.
    ''' </summary>
    Private Function GetOSPlatVerType() As String
        Dim oviEX As OSVERSIONINFOEX
        Dim intRtnValue As Integer
        oviEX = New OSVERSIONINFOEX
        ' set the structure size
        ' GetVersionEx reads dwOSVersionInfoSize to tell which structure it was given, so the size
        ' must be set before the call. Marshal.SizeOf measures the marshalled layout, including
        ' the 128-character szCSDVersion buffer.
        oviEX.dwOSVersionInfoSize = System.Runtime.InteropServices.Marshal.SizeOf(GetType(OSVERSIONINFOEX))

        ' get the version information
        Try
            ' Environment.OSVersion.Platform is 1 (Win32Windows) only on the 95/98/ME family.
            ' Every other platform continues to the GetVersionEx path below.
            If Environment.OSVersion.Platform = PlatformID.Win32Windows Then
                intRtnValue = GetVersion()
                ' The second byte of the result is the minor version: 0, 10 or 90.
                Select Case (intRtnValue >> 8) And &HFF
                    Case 0
                        GetOSPlatVerType = "Windows 95"
                    Case 10
                        GetOSPlatVerType = "Windows 98"
                    Case 90
                        GetOSPlatVerType = "Windows ME"
                End Select
                Exit Function
            End If

            intRtnValue = GetVersionEx(oviEX)
            ' The major version picks the family: 4 is NT 4, 5 is 2000/XP/2003 and 6 is Vista. Any
            ' other major version matches no case, so the function returns Nothing and Form1_Load
            ' treats it as unsupported.
            Select Case oviEX.dwMajorVersion
                Case OSMajorVersion.VER_OS_NT4
                    GetOSPlatVerType = "Windows NT 4"
                Case OSMajorVersion.VER_OS_2K_XP_2K3
                    Select Case oviEX.dwMinorVersion
                        Case 0 ' This is Windows 2000 family of OSes
                            ' Detect Win2k version
                            Select Case oviEX.wProductType
                                    ' version of Windows 2000 Pro
                                Case WinProductType.VER_NT_WORKSTATION
                                    GetOSPlatVerType = "Windows 2000 Pro"
                                Case WinProductType.VER_NT_SERVER
                                    ' The suite bits are tested from Datacenter down to Small
                                    ' Business, so when several bits are set, the first match
                                    ' decides the name.
                                    If (oviEX.wSuiteMask And WinSuiteMask.VER_SUITE_DATACENTER) = WinSuiteMask.VER_SUITE_DATACENTER Then
                                        GetOSPlatVerType = "Windows 2000 Datacenter Server"
                                    ElseIf (oviEX.wSuiteMask And WinSuiteMask.VER_SUITE_ENTERPRISE) = WinSuiteMask.VER_SUITE_ENTERPRISE Then
                                        GetOSPlatVerType = "Windows 2000 Advanced Server"
                                    ElseIf (oviEX.wSuiteMask And WinSuiteMask.VER_SUITE_SMALLBUSINESS) = WinSuiteMask.VER_SUITE_SMALLBUSINESS Then
                                        GetOSPlatVerType = "Windows 2000 Small Business Server"
                                    Else
                                        GetOSPlatVerType = "Windows 2000 Server"
                                    End If
                                Case WinProductType.VER_NT_DOMAIN_CONTROLLER
                                    If (oviEX.wSuiteMask And WinSuiteMask.VER_SUITE_DATACENTER) = WinSuiteMask.VER_SUITE_DATACENTER Then
                                        GetOSPlatVerType = "Windows 2000 Datacenter Server Domain Controller"
                                    ElseIf (oviEX.wSuiteMask And WinSuiteMask.VER_SUITE_ENTERPRISE) = WinSuiteMask.VER_SUITE_ENTERPRISE Then
                                        GetOSPlatVerType = "Windows 2000 Advanced Server Domain Controller"
                                    ElseIf (oviEX.wSuiteMask And WinSuiteMask.VER_SUITE_SMALLBUSINESS) = WinSuiteMask.VER_SUITE_SMALLBUSINESS Then
                                        GetOSPlatVerType = "Windows 2000 Small Business Server Domain Controller"
                                    Else
                                        GetOSPlatVerType = "Windows 2000 Server Domain Controller"
                                    End If
                            End Select
                        ' Both branches return the same text, because Form1_Load only accepts the
                        ' exact string "Windows XP".
                        Case 1 ' This is Windows XP family of OSes
                            If (oviEX.wSuiteMask And WinSuiteMask.VER_SUITE_PERSONAL) = WinSuiteMask.VER_SUITE_PERSONAL Then
                                GetOSPlatVerType = "Windows XP"
                            Else
                                GetOSPlatVerType = "Windows XP"
                            End If
                        ' A workstation with minor version 2 is reported as "Windows XP" as well,
                        ' so it gets the XP update tool.
                        Case 2 ' This is either Windows Server 2003 or Windows XP PME
                            Select Case oviEX.wProductType
                                Case WinProductType.VER_NT_WORKSTATION
                                    GetOSPlatVerType = "Windows XP"
                                Case WinProductType.VER_NT_SERVER
                                    ' GetSystemMetrics(SM_SERVERR2) gives R2's build number, and 0
                                    ' on any other Server 2003.
                                    If GetSystemMetrics(SM_SERVERR2) <> 0 Then
                                        GetOSPlatVerType = "Windows Server 2003 R2"
                                    Else
                                        GetOSPlatVerType = "Windows Server 2003"
                                    End If
                                Case WinProductType.VER_NT_DOMAIN_CONTROLLER
                                    If GetSystemMetrics(SM_SERVERR2) <> 0 Then
                                        GetOSPlatVerType = "Windows Server 2003 R2 Domain Controller"
                                    Else
                                        GetOSPlatVerType = "Windows Server 2003 Domain Controller"
                                    End If
                            End Select
                    End Select
                Case OSMajorVersion.VER_OS_VISTA_LONGHORN
                        ' The minor version is not checked here, so every 6.x workstation is
                        ' reported as "Windows Vista". A non-workstation product type becomes
                        ' "Windows Longhorn", which the launcher rejects.
                        If oviEX.wProductType = WinProductType.VER_NT_WORKSTATION Then
                            If (oviEX.wSuiteMask And WinSuiteMask.VER_SUITE_PERSONAL) = WinSuiteMask.VER_SUITE_PERSONAL Then
                                GetOSPlatVerType = "Windows Vista"
                            Else
                                GetOSPlatVerType = "Windows Vista"
                            End If
                        Else
                            GetOSPlatVerType = "Windows Longhorn"
                        End If
            End Select
        Catch ex As Exception
            ' Any exception shows its message and returns an empty string.
            ' Form1_Load then takes the unsupported branch with an empty OS label.
            System.Windows.Forms.MessageBox.Show(ex.Message)
            GetOSPlatVerType = String.Empty
        End Try
    End Function

#End Region

    Private Sub Form1_Load(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles MyBase.Load

        Dim strOSVer As String
        strOSVer = GetOSPlatVerType()
        'Allows to run the utility
        If strOSVer = "Windows Vista" Then
            Label1.Text = "Windows Vista"
            Label2.Text = "Loading Update Utility for Windows Vista..."

            ' The tool is started from a timer tick rather than from Load. Load runs before the
            ' form is shown, so this way the "Loading..." text is visible for the 800 ms interval
            ' before the launch.
            Timer1.Enabled = True
        ElseIf strOSVer = "Windows XP" Then
            Label1.Text = "Windows XP"
            Label2.Text = "Loading Update Utility for Windows XP..."
            Timer2.Enabled = True
        Else
            Label1.Text = strOSVer
            Label2.Text = "Error: Unsupported OS"
            MessageBox.Show("This OS is not supported. Please, use WinXP or Vista for update!", "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Closing the main form inside Load ends Application.Run once the message box is
            ' dismissed.
            Me.Close()
        End If
    End Sub

#Region "Timer 1 for Vista renteLin Update Utility Vista"

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Try
            ' The tool is expected in the launcher's own folder. StartupPath has no trailing
            ' separator, so the "/" is needed. If the launch fails, the timer stops, the error is
            ' shown and the form then closes.
            Microsoft.VisualBasic.Shell(Application.StartupPath & "/EUU_Vista.exe", AppWinStyle.NormalFocus)
        Catch ex As Exception
            Timer1.Enabled = False
            MessageBox.Show("The update utility could not be started: " & ex.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Closing on the first tick keeps the timer from launching the tool a second time, and it
        ' ends the application.
        Me.Close()

    End Sub
#End Region

#Region "Timer 2 for XP renteLin Update Utility XP"

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick

        Try
            ' The XP tool is also expected next to the launcher. As with Vista, a failed launch
            ' shows the error before the form closes.
            Microsoft.VisualBasic.Shell(Application.StartupPath & "/EUU_XP.exe", AppWinStyle.NormalFocus)
        Catch ex As Exception
            Timer2.Enabled = False
            MessageBox.Show("The update utility could not be started: " & ex.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Me.Close()

    End Sub

#End Region

End Class
