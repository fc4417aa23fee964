''' <summary>
''' Starts the built program as its users do, with the kernel32 stand-in beside it, and reads what it
''' prints and the time that the stand-in was asked to set (on standard error).
''' </summary>
Public Class MainModuleTests

    ''' <summary>
    ''' Runs the DLL through the dotnet host from the test output directory, with all three streams
    ''' redirected so tests can write input and read both kinds of output.
    ''' </summary>
    Private Shared Function Start(ParamArray arguments As String()) As Process
        Dim info As New ProcessStartInfo("dotnet") With {
            .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True}
        info.ArgumentList.Add(IO.Path.Combine(AppContext.BaseDirectory, "DateTimeChanger.dll"))
        For Each argument In arguments
            info.ArgumentList.Add(argument)
        Next
        Return Process.Start(info)
    End Function

    ''' <summary>
    ''' Waits up to 30 seconds and fails the test if the program is still running, then reads
    ''' standard output and standard error to their ends.
    ''' </summary>
    Private Shared Function Finish(program As Process) As (Output As String, Asked As String)
        Assert.True(program.WaitForExit(30000), "the program did not end")
        Return (program.StandardOutput.ReadToEnd, program.StandardError.ReadToEnd)
    End Function

    ''' <summary>
    ''' Writes all the input and closes standard input before waiting, so a program that reads a
    ''' line sees end of input instead of waiting for more.
    ''' </summary>
    Private Shared Function Run(input As String, ParamArray arguments As String()) As (Output As String, Asked As String)
        Dim program = Start(arguments)
        program.StandardInput.Write(input)
        program.StandardInput.Close()
        Return Finish(program)
    End Function

    <Fact>
    Public Sub SetsTheGivenDateAndEndsByItselfWhenSilent()
        Dim result = Finish(Start("2026-12-24 12:00:00.250", "silent"))
        Assert.Contains("Setting new date:", result.Output)
        Assert.Contains("New Time", result.Output)
        ' 2026-12-24 is a Thursday, so the requested day of the week is 4, counting Sunday as 0.
        Assert.Contains("SetLocalTime 2026-12-24 12:00:00.250 day 4", result.Asked)
        ' A date in the year 1600 must be refused with ERROR! and no New Time line.
        Dim refused = Finish(Start("1600-12-24 12:00:00", "silent")).Output
        Assert.Contains("ERROR!", refused)
        Assert.DoesNotContain("New Time", refused)
    End Sub

    <Fact>
    Public Sub WaitsForEnterWhenNotSilent()
        Dim program = Start("2026-12-24 12:00:00")
        ' The 3-second wait must time out, showing that the program is still waiting on standard
        ' input for Enter.
        Assert.False(program.WaitForExit(3000), "the program ended without Enter")
        program.StandardInput.WriteLine()
        Assert.Contains("SetLocalTime 2026-12-24 12:00:00.000", Finish(program).Asked)
    End Sub

    <Fact>
    Public Sub AddsTheSecondsElapsedSinceTheStartTime()
        ' The start time is 90 seconds in the past, so 12:00:00 plus 90 seconds gives 12:01:30,
        ' and the pattern allows up to two more seconds for process start-up.
        Dim started = Now.AddSeconds(-90).ToString("yyyy-MM-dd HH:mm:ss")
        Assert.Matches("SetLocalTime 2026-12-24 12:01:3[0-2]", Run("", "2026-12-24 12:00:00", "loud", started).Asked)
    End Sub

    <Fact>
    Public Sub AsksForTheDateWhenNoneIsGiven()
        ' With no arguments, the date comes from the line typed at the prompt.
        Dim result = Run("2026-12-24 08:30:00" & vbLf)
        Assert.Contains("Argument not given! Please enter new date and time?", result.Output)
        Assert.Contains("SetLocalTime 2026-12-24 08:30:00.000", result.Asked)
    End Sub

    <Fact>
    Public Sub ReportsAnUnparsableDateAndSetsNothing()
        Dim result = Run("", "not-a-date", "silent")
        Assert.Contains("ERROR!" & vbLf & "Conversion from string ""not-a-date""", result.Output)
        ' Empty standard error shows that no time was requested.
        Assert.Equal("", result.Asked)
    End Sub

End Class
