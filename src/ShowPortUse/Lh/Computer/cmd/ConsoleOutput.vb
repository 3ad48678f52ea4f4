' Runs one command through a new shell process and returns what it writes to standard output as a
' single string. If starting the process fails, the exception text is returned instead. The shared
' WorkingDirectory applies to every call and starts as the user's Documents folder.
Imports System.ComponentModel

Namespace ShowPortUse.Lh.Computer.cmd
Public Class ConsoleOutput
    ' 工作目录
    Public Shared Property WorkingDirectory As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

    ''' <summary>
    ''' The constructor is private, so the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' 执行传入进来的进程类
    ''' </summary>
    Public Shared Function ExcuteCmd(Command As String) As String
        Dim output As String = ""
        Dim proc As Process
        Dim info As ProcessStartInfo

        Try
            proc = New Process()
            info = proc.StartInfo
            ' 默认的执行文件cmd.exe
            info.FileName = info.EnvironmentVariables(StringTables.MessageTable.YLjXtL44V3(60))
            info.WorkingDirectory = WorkingDirectory
            ' 禁用shell执行
            info.UseShellExecute = False
            info.CreateNoWindow = True
            ' 重定向输出
            info.RedirectStandardOutput = True
            ' The /c switch makes the shell run Command and then exit, so WaitForExit can return;
            ' "dir" becomes "/c dir".
            info.Arguments = String.Format("/c {0}", Command)
            ' The output is read while WaitForExit waits; after 3 seconds the process is ended and
            ' the output stays empty.
            proc.Start()
            Dim reading = proc.StandardOutput.ReadToEndAsync()
            ' 等待程序退出或者超时
            If proc.WaitForExit(3000) Then
                ' 获取输出结果
                output = reading.Result
            Else
                proc.Kill()
            End If
        Catch e As Win32Exception
            ' Start raises Win32Exception when the file cannot be launched, and that exception's
            ' text becomes the result.
            output = e.ToString()
        End Try
        ' 注意结束释放资源
        proc.Dispose()
        Return output
    End Function

End Class
End Namespace
