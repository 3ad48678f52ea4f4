Imports System.Collections.Concurrent
Imports System.IO
Imports ShowPortUse.Lh.Computer.cmd

''' <summary>
''' The test passes itself to CommandRunner.Run as the handler, so output lines land in _lines.
''' </summary>
Public Class CommandRunnerTests
    Implements CommandRunner.ICommandOutputHandler

    ''' <summary>
    ''' Output events arrive on other threads; the blocking queue lets the test thread wait for them
    ''' in order.
    ''' </summary>
    Private ReadOnly _lines As New BlockingCollection(Of String)

    Public Sub OutputHandler(sendingProcess As Object, outLine As DataReceivedEventArgs) Implements CommandRunner.ICommandOutputHandler.OutputHandler
        ' Nothing marks the end of the shell's output.
        _lines.Add(If(outLine.Data, "(end)"))
    End Sub

    Private Function NextLine() As String
        Dim line As String = Nothing
        ' The ten-second timeout turns a silent shell into a failed assertion instead of a hung
        ' test.
        Assert.True(_lines.TryTake(line, 10000), "no output within 10 seconds")
        Return line
    End Function

    <Fact>
    Public Sub RunHandsOnEachOutputLineAndExitAEndsTheShell()
        Directory.CreateDirectory("C:\")
        CommandRunner.Run("echo first && echo second", Me)
        Assert.Equal("first", NextLine())
        Assert.Equal("second", NextLine())

        CommandRunner.exitA()
        Assert.Equal("(end)", NextLine())
    End Sub

    <Fact>
    Public Sub RunEndsTheShellOfTheRunBefore()
        Directory.CreateDirectory("C:\")
        CommandRunner.Run("echo first", Me)
        Assert.Equal("first", NextLine())
        CommandRunner.Run("echo second", Me)
        ' The old shell's end marker and the new shell's first line race, so they are sorted
        ' first; "(end)" sorts before "second" because "(" precedes letters.
        Assert.Equal({"(end)", "second"}, {NextLine(), NextLine()}.OrderBy(Function(line) line))

        CommandRunner.exitA()
        Assert.Equal("(end)", NextLine())
    End Sub

End Class
