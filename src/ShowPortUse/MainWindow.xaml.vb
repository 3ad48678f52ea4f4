' Checks whether a port typed by the user has an active TCP or UDP listener, then runs netstat
' through a command helper, takes a PID from its output and lists that process's name, memory,
' window title and file name. The check stores the PID and executable path in two fields, which
' the open-folder and stop handlers read afterward, so those handlers only act after a check that
' found a process. Each new check resets both fields before doing anything else. The window can
' also be dragged and closed with the mouse.
Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ShowPortUse.Lh.String
Imports ShowPortUse.Lh.Computer.cmd

Namespace ShowPortUse
Public Class MainWindow
    ''' <summary>
    ''' Executable path of the last found process, the marker "拒绝访问" when its modules could not be
    ''' read, or Nothing when no path is known.
    ''' </summary>
    Private _path As String = Nothing
    ''' <summary>
    ''' PID found by the last check; 0 means no process was found.
    ''' </summary>
    Private _pid As Integer = 0

#Region "窗体创建事件"

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Listbox1.Items.Clear()
    End Sub
#End Region

    Public Sub DoNothing()
    End Sub

#Region "窗体内方法"

    ''' <summary>
    ''' 检查端口占用
    ''' </summary>
    ''' <param name="port">端口值</param>
    Public Shared Function PortInUse(port As Integer) As Boolean
        Dim inUse As Boolean = False

        Dim ipProperties As IPGlobalProperties = IPGlobalProperties.GetIPGlobalProperties()
        Dim ipEndPoints As IPEndPoint() = ipProperties.GetActiveTcpListeners()
        ' Only the port number is compared, so a listener bound to any local address counts.
        For Each endPoint As IPEndPoint In ipEndPoints
            If endPoint.Port = port Then

                inUse = True
                Exit For
            End If
        Next

        ' The UDP pass runs even after a TCP match, but it can only set the result to True, never
        ' back to False.
        ipEndPoints = ipProperties.GetActiveUdpListeners()
        For Each endPoint As IPEndPoint In ipEndPoints
            If endPoint.Port = port Then

                inUse = True
                Exit For
            End If
        Next

        Return inUse
    End Function

#End Region

#Region "窗体拖动关闭"

    ''' <summary>
    ''' DragMove only works while the left mouse button is held down, which is why it runs from a
    ''' MouseDown handler.
    ''' </summary>
    Private Sub MainWindow_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Me.DragMove()
    End Sub

    Private Sub CloseIcon_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Me.Close()
    End Sub
#End Region

#Region "检查端口占用"
    Private Sub CheckPortCommand(sender As Object, e As RoutedEventArgs)
        Dim _port As Integer
        _path = Nothing
        _pid = 0
        If Int32.TryParse(Textbox_Content.Text, _port) = False Then

            MsgBox(My.Resources.Lang.Tips_Input_Port_Error, MsgBoxStyle.OkOnly, "提示")
            Return
        End If

        ' Parsing has already succeeded here, so CInt cannot fail; this only rejects numbers
        ' outside the valid port range.
        If CInt(Textbox_Content.Text) < 0 OrElse CInt(Textbox_Content.Text) > 65535 Then
            MsgBox("端口值应在 0 到 65535 之间.", MsgBoxStyle.OkOnly)
            Return
        End If

        Listbox1.Items.Clear()

        If Not PortInUse(CInt(Textbox_Content.Text)) Then
            Listbox1.Items.Add(My.Resources.Lang.Tips_Port_IsNot_Used)
            Return
        End If

        ' The netstat output is filtered to lines that contain a colon followed by the port
        ' number.
        Dim content As String = ConsoleOutput.ExcuteCmd("netstat -ano | findstr "":" & _port.ToString() & " """)
        If String.IsNullOrWhiteSpace(content) Then
            Listbox1.Items.Add("未发现进程信息.")
            Return
        End If

        content = Regex.Match(content, "\d+", RegexOptions.RightToLeft).Value
        If String.IsNullOrWhiteSpace(content) Then
            Listbox1.Items.Add("未发现进程PID.")
            Return
        End If

        Dim item As ListBoxItem
        Dim memory As Decimal
        For Each ps As Process In Process.GetProcesses()
            If ps.Id = CInt(content) Then
                item = New ListBoxItem()
                item.Content = StringExtensions.PadRightWhileDouble("PID:", 12, " "c) & ps.Id.ToString()
                Listbox1.Items.Add(item)

                item = New ListBoxItem()
                item.Content = StringExtensions.PadRightWhileDouble("进程名称:", 12, " "c) & ps.ProcessName
                Listbox1.Items.Add(item)

                item = New ListBoxItem()
                ' Integer division truncates to whole megabytes before rounding, e.g. 3,145,727
                ' bytes gives 2.
                memory = Math.Round(CDec(ps.WorkingSet64 \ 1024L \ 1024L), MidpointRounding.AwayFromZero)
                item.Content = StringExtensions.PadRightWhileDouble("物理内存:", 12, " "c) & memory.ToString() & " MB"
                Listbox1.Items.Add(item)

                item = New ListBoxItem()
                memory = Math.Round(CDec(ps.VirtualMemorySize64 \ 1024L \ 1024L), MidpointRounding.AwayFromZero)
                item.Content = StringExtensions.PadRightWhileDouble("虚拟内存:", 12, " "c) & memory.ToString() & " MB"
                Listbox1.Items.Add(item)

                If Not IsNothing(ps.MainWindowTitle) Then
                    item = New ListBoxItem()
                    item.Content = StringExtensions.PadRightWhileDouble("窗口标题:", 12, " "c) & ps.MainWindowTitle
                    Listbox1.Items.Add(item)
                End If

                ' Reading Modules can throw for processes this app may not inspect; the first
                ' module is taken as the executable file.
                Try
                    If ps.Modules.Count > 0 Then
                        item = New ListBoxItem()
                        item.Content = StringExtensions.PadRightWhileDouble("文件名称:", 12, " "c) & Path.GetFileName(ps.Modules(0).FileName)
                        Listbox1.Items.Add(item)
                        _path = ps.Modules(0).FileName
                    End If
                Catch exp As Exception
                    ' The marker string makes OpenFolderCommand show an error instead of opening
                    ' Explorer.
                    _path = "拒绝访问"
                End Try

                ' The PID is kept even when the path could not be read, so the process can still
                ' be stopped.
                _pid = ps.Id
                Return
            End If
        Next
    End Sub
#End Region

#Region "打开文件夹"
    Private Sub OpenFolderCommand(sender As Object, e As RoutedEventArgs)
        If IsNothing(_path) Then
            Return
        End If

        If _path = "拒绝访问" Then
            MsgBox(My.Resources.Lang.Tips_Open_Folder_Error, MsgBoxStyle.OkOnly, "")
            Return
        End If

        ' The /select switch opens the containing folder with the file highlighted.
        Process.Start("explorer.exe", "/select," & _path)
    End Sub
#End Region

#Region "Stop"

    Private Sub KillApplication_Click(sender As Object, e As RoutedEventArgs)
        If _pid = 0 Then
            MsgBox("未发现进程信息.", MsgBoxStyle.OkOnly, "")
            Return
        End If

        ' The process is looked up again by PID because it may have exited since the check.
        For Each ps As Process In Process.GetProcesses()
            If ps.Id = _pid Then

                Try
                    ps.Kill()
                    System.Threading.Thread.Sleep(100)
                    Dim _myCount = 0
                    ' Polls every 100 ms for about 3 seconds, pumping messages with DoEvents so
                    ' the window keeps responding.
                    While Not ps.HasExited
                        If _myCount >= 3000 Then
                            MsgBox("Stop Application Fail,Use secondary admin permission .Try Run it! ", MsgBoxStyle.OkOnly, "")
                            Return
                        End If
                        System.Threading.Thread.Sleep(100)
                        System.Windows.Forms.Application.DoEvents()
                        _myCount += 100
                    End While

                    MsgBox("Stop Application Success", MsgBoxStyle.OkOnly, "")
                Catch ex As Exception
                    MsgBox("Stop Application Fail,Use secondary admin permission .Try Run it! ", MsgBoxStyle.OkOnly, "")
                End Try

                Return
            End If
        Next

        ' Reached when no running process still has the stored PID.
        MsgBox("未发现进程信息.", MsgBoxStyle.OkOnly, "")
    End Sub
#End Region

#Region "显示版本信息"
    Private Sub Footer_Version_Click(sender As Object, e As MouseButtonEventArgs)
        Dim url = "https://showportuse.example/"

        System.Diagnostics.Process.Start(url)
    End Sub
#End Region

End Class
End Namespace
