Imports System.Threading
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Public Class Form2
    Private MyAssembly As Assembly = Assembly.GetExecutingAssembly()
    Private IcA = New System.Drawing.Icon(MyAssembly.GetManifestResourceStream("CoreZero.Icon1.ico"))
    Private IcB = New System.Drawing.Icon(MyAssembly.GetManifestResourceStream("CoreZero.Icon2.ico"))
    Private Prs As System.Diagnostics.Process
    Private Monitoring As Boolean
    Private CpuCounter As New System.Diagnostics.PerformanceCounter()
    Private Trs As System.Threading.Thread
    Private TmFlg As Boolean


    Public Enum ExitWindows
        EWX_LOGOFF = 0
        EWX_SHUTDOWN = 1
        EWX_REBOOT = &H2
        EWX_POWEROFF = 8
        EWX_RESTARTAPPS = 64
        EWX_FORCE = 4
        EWX_FORCEIFHUNG = 16
    End Enum

    <DllImport("user32.dll", EntryPoint:="ExitWindowsEx", SetLastError:=True)> _
    Public Shared Function ExitWindowsEx(ByVal uFlags As ExitWindows, ByVal dwReason As Integer) As Boolean
    End Function

    ''' <summary>
    ''' Pack=1 keeps Luid at offset 4, as in the native TOKEN_PRIVILEGES with one entry, which is 4
    ''' + 8 + 4 = 16 bytes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Private Structure TOKEN_PRIVILEGES
        Public PrivilegeCount As Integer
        Public Luid As Long
        Public Attributes As Integer
    End Structure

    <DllImport("kernel32.dll", EntryPoint:="GetCurrentProcess")> _
    Private Shared Function GetCurrentProcess() As IntPtr
    End Function

    <DllImport("advapi32.dll", EntryPoint:="OpenProcessToken", SetLastError:=True)> _
    Public Shared Function OpenProcessToken(ByVal ProcessHandle As IntPtr, ByVal DesiredAccess As Integer, ByRef TokenHandle As IntPtr) As Boolean
    End Function

    <DllImport("advapi32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function LookupPrivilegeValue(ByVal lpSystemName As String, ByVal lpName As String, ByRef lpLuid As Long) As Boolean
    End Function

    <DllImport("advapi32.dll", EntryPoint:="AdjustTokenPrivileges", SetLastError:=True)> _
    Private Shared Function AdjustTokenPrivileges(ByVal TokenHandle As IntPtr, ByVal DisableAllPrivileges As Boolean, ByRef NewState As TOKEN_PRIVILEGES, ByVal BufferLength As Integer, ByVal PreviousState As IntPtr, ByVal ReturnLength As IntPtr) As Boolean
    End Function

    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' In VB, Nothing compares equal to "", so starting with no argument selects total-CPU
            ' mode.
            If PrName = "" Then
                'CPUの使用率
                NowP = "Cpu"
                NotifyIcon1.Text = "CPU総使用率監視中"
                With CpuCounter
                    .CategoryName = "Processor"
                    .CounterName = "% Processor Time"
                    .InstanceName = "_Total"
                End With
            Else
                '指定プロセスをスタート
                Prs = Diagnostics.Process.Start(PrName)

                NowP = Prs.ProcessName
                ' NotifyIcon.Text accepts at most 63 characters, and a longer value throws.
                NotifyIcon1.Text = NowP & " 監視中"

                'カテゴリ名を指定
                With CpuCounter
                    .CategoryName = "Process"
                    .CounterName = "% Processor Time"
                    .InstanceName = NowP
                End With
            End If
            NotifyIcon1.Icon = IcA
            With Timer1
                .Interval = 1000
                .Enabled = True
            End With
            With Timer2
                ' IdleSeconds = 3 gives 3000 ms.
                .Interval = IdleSeconds * 1000
                .Enabled = False
            End With
        Catch ex As Exception
            ' A program that cannot be started leaves nothing to watch, so the error is shown and
            ' CoreZero ends, once ShowDialog in Main is running.
            MessageBox.Show(ex.Message, "CoreZero")
            BeginInvoke(New MethodInvoker(AddressOf 終了ToolStripMenuItem.PerformClick))
        End Try
    End Sub

    Private Sub アイドリング監視ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles アイドリング監視ToolStripMenuItem.Click
        Try
            If Monitoring = False Then
                アイドリング監視ToolStripMenuItem.Text = "監視を中止する"
                設定ToolStripMenuItem.Enabled = False
                Monitoring = True
                TmFlg = False
                NotifyIcon1.Icon = IcB
                ' Only process mode has a program to wait for. Total-CPU mode relies on the timers
                ' alone.
                If NowP <> "Cpu" Then
                    Trs = New Threading.Thread(AddressOf EndEx)
                    ' As a background thread, it does not keep the application alive after
                    ' Application.Exit.
                    Trs.IsBackground = True
                    Trs.Start()
                End If
            Else
                アイドリング監視ToolStripMenuItem.Text = "アイドリング監視"
                設定ToolStripMenuItem.Enabled = True
                NotifyIcon1.Icon = IcA
                Timer2.Enabled = False
                Monitoring = False
                TmFlg = False
                Trs.Abort()
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub 終了ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 終了ToolStripMenuItem.Click
        ' The icon is hidden before the exit, or under Mono the process may not end.
        NotifyIcon1.Visible = False
        Application.Exit()
    End Sub

    Private Sub 設定ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 設定ToolStripMenuItem.Click
        If Not Monitoring Then
            Dim Fm As New Form1
            NotifyIcon1.Visible = False
            Fm.ShowDialog()
            ' These are the same limits Main applies after loading: CpuLimit at least 1, IdleSeconds
            ' at least 3, and IdleAction either 0 (mail) or 1 (power off).
            If CpuLimit < 1 Then CpuLimit = 1
            If IdleSeconds < 3 Then IdleSeconds = 3
            If IdleAction <> 0 And IdleAction <> 1 Then IdleAction = 0
            With Timer2
                .Interval = IdleSeconds * 1000
            End With
            NotifyIcon1.Visible = True
        End If
    End Sub

    Private Sub EndEx()
        Try
            Prs.WaitForExit()
            ' Monitoring is checked after the wait, so a program that ends while monitoring is
            ' off triggers nothing.
            If Monitoring Then
                Select Case IdleAction
                    Case 0
                        SendMail(Now & vbCrLf & NowP & "が終了しました。")
                    Case 1
                        ShtDwn()
                End Select
                ' The exit runs on the form's own thread, where it also ends ShowDialog in Main.
                Invoke(New MethodInvoker(AddressOf 終了ToolStripMenuItem.PerformClick))
            End If
        Catch ex As Exception

        End Try
    End Sub


    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try
            Timer1.Enabled = False
            ' The first NextValue on a rate counter returns 0, so the first tick always reads 0 %.
            ' For the Process category the value is summed over all cores and can go above 100.
            ' Converting to Integer rounds the value.
            Dim Prct As Integer = CpuCounter.NextValue()
            If Monitoring Then
                If Prct <= CpuLimit Then
                    ' TmFlg makes Timer2 start only once per low-load stretch. With CpuLimit = 5
                    ' and IdleSeconds = 30, the load must stay at or below 5 % for 30 seconds in a
                    ' row before Timer2 fires.
                    If TmFlg = False Then
                        Timer2.Enabled = True
                        TmFlg = True
                    End If
                Else
                    TmFlg = False
                    ' Any reading above CpuLimit stops Timer2, so the next low reading starts a full
                    ' new countdown.
                    Timer2.Enabled = False
                End If
                NotifyIcon1.Icon = IcB
            Else
                NotifyIcon1.Icon = IcA
            End If
            NotifyIcon1.Text = NowP & ":" & Prct.ToString & " %"
            Timer1.Enabled = True
        Catch ex As Exception

        End Try

    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Try
            ' Timer2 is stopped first so the mail or power-off happens only once per countdown.
            Timer2.Enabled = False
            Select Case IdleAction
                Case 0
                    SendMail(Now & vbCrLf & NowP & "が休止しました。")
                Case 1
                    ShtDwn()
            End Select
            NotifyIcon1.Icon = IcA
            ' After the action, monitoring is off again. Timer1 keeps running only to refresh the
            ' icon and tooltip.
            Monitoring = False
            Timer1.Enabled = True
            アイドリング監視ToolStripMenuItem.Text = "アイドリング監視"
            設定ToolStripMenuItem.Enabled = True
            ' The thread waiting for the program stops too, as when watching is turned off from the
            ' menu, so a later watch does not act twice when the program ends.
            If Trs IsNot Nothing Then Trs.Abort()
        Catch ex As Exception

        End Try

    End Sub

    Public Sub AdjustToken()
        Dim hToken As IntPtr
        Dim tkp As TOKEN_PRIVILEGES

        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Exit Sub

        ' &H28 is TOKEN_ADJUST_PRIVILEGES (&H20) Or TOKEN_QUERY (&H8).
        OpenProcessToken(GetCurrentProcess(), &H28, hToken)

        ' Shutdown or log off requires SE_SHUTDOWN_NAME privileges
        tkp = New TOKEN_PRIVILEGES()

        ' &H2 is SE_PRIVILEGE_ENABLED.
        tkp.Attributes = &H2
        tkp.PrivilegeCount = 1

        LookupPrivilegeValue(Nothing, "SeShutdownPrivilege", tkp.Luid)
        AdjustTokenPrivileges(hToken, False, tkp, 0, IntPtr.Zero, IntPtr.Zero)
    End Sub

    Private Sub ShtDwn()
        AdjustToken()
        ' EWX_FORCE closes programs without asking them, so any unsaved work in them is lost.
        ExitWindowsEx(ExitWindows.EWX_POWEROFF Or ExitWindows.EWX_FORCE, 0) 'シャットダウン
    End Sub
End Class
