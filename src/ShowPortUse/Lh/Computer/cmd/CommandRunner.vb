Namespace ShowPortUse.Lh.Computer.cmd
Public Class CommandRunner
    ''' <summary>
    ''' Each Run first ends the process of the run before, so only the latest one is left for exitA.
    ''' </summary>
    Private Shared myCmd As Process = Nothing

    ''' <summary>
    ''' 封装开启cmd窗口和执行命令语句
    ''' </summary>
    ''' <param name="cmdstring">输入的命令语句</param>
    Public Shared Sub Run(cmdstring As String, handler As ICommandOutputHandler)
        ' This turns off the cross-thread check for all controls, because OutputDataReceived fires
        ' on a pool thread and handlers may touch controls.
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
        exitA()
        '开启cmd.exe进程
        myCmd = New Process
        myCmd.StartInfo.FileName = "cmd.exe"
        myCmd.StartInfo.WorkingDirectory = "C:\"
        '设置调用系统的shell执行命令
        myCmd.StartInfo.UseShellExecute = False
        '设置重定向输入流和输出流
        myCmd.StartInfo.RedirectStandardInput = True
        myCmd.StartInfo.RedirectStandardOutput = True
        '使不弹出命令窗口
        myCmd.StartInfo.CreateNoWindow = True
        '准备结果接收事件
        AddHandler myCmd.OutputDataReceived, New DataReceivedEventHandler(AddressOf handler.OutputHandler)
        '启动cmd窗口
        myCmd.Start()
        ' Standard input stays open, so cmd keeps running after the command until exitA.
        myCmd.StandardInput.WriteLine(cmdstring)
        '开始异步异步读取输出流
        myCmd.BeginOutputReadLine()
    End Sub

    Private Shared Sub checkoutput(sender As Object, e As DataReceivedEventArgs)
        If Not String.IsNullOrEmpty(e.Data) Then
            Console.WriteLine(e.Data)
        End If
    End Sub

    ''' <summary>
    ''' 退出cmd窗口
    ''' </summary>
    Public Shared Sub exitA()
        If Not IsNothing(myCmd) Then
            myCmd.Kill()
            myCmd = Nothing
        End If
    End Sub

    Public Interface ICommandOutputHandler
        Sub OutputHandler(sendingProcess As Object, outLine As DataReceivedEventArgs)
    End Interface

End Class
End Namespace
