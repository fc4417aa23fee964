' Sets the Windows local clock to a date and time taken from the first command-line argument, or
' read from the console when no argument is given. An optional second argument "silent" skips the
' final key wait. An optional third argument gives a start time, and the seconds elapsed since
' then are added to the target. Main builds the date and passes it to SetDeviceTime, which throws
' on failure; Main's Catch prints the message.
Imports System.Runtime.InteropServices

Module mainModule

    Private Declare Function SetLocalTime Lib "kernel32.dll" (ByRef time As SYSTEMTIME) As Boolean
    ''' <summary>
    ''' Sequential layout keeps the eight Short fields in declared order, matching the native
    ''' SYSTEMTIME that SetLocalTime reads.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure SYSTEMTIME
        Public year As Short
        Public month As Short
        Public dayOfWeek As Short
        Public day As Short
        Public hour As Short
        Public minute As Short
        Public second As Short
        Public milliseconds As Short
    End Structure

    Sub Main()
        Console.WriteLine(Now.ToString)

        Dim isSilent As Boolean = False ' do not suppress press any key at the end
        Dim newDate As Date
        Dim startedTime As Date = Nothing
        Dim difference As Integer = 0

        Try

            'If we received the argument with the date and time
            If Environment.GetCommandLineArgs.Length > 1 Then

                ' The string is converted implicitly to Date; unparsable text throws and ends in
                ' the Catch block.
                newDate = Environment.GetCommandLineArgs(1)
                Console.WriteLine("Setting new date: " + newDate.ToString + "...")

                ' if we have 'silent argument given'
                If Environment.GetCommandLineArgs.Length > 2 Then

                    If Environment.GetCommandLineArgs(2).ToLower = "silent" Then
                        isSilent = True
                    End If

                End If

                If Environment.GetCommandLineArgs.Length > 3 Then
                    ' get time when we were started
                    startedTime = Environment.GetCommandLineArgs(3)
                    ' For example, a start time of 10:00:00 with Now at 10:00:05 gives 5, so the
                    ' target moves forward five seconds.
                    difference = DateDiff(DateInterval.Second, startedTime, Now)
                    newDate = newDate.AddSeconds(difference)
                End If

            Else
                Console.WriteLine("Argument not given! Please enter new date and time?")
                newDate = Console.ReadLine
            End If

            ' change the time
            SetDeviceTime(newDate)

            Console.WriteLine("..................................")
            Console.WriteLine("New Time")

            Console.WriteLine(Now.ToString)

        Catch ex As Exception
            Console.WriteLine()
            Console.WriteLine("ERROR!")
            Console.WriteLine(ex.Message)
        Finally
            ' The Finally block runs after both success and error.
            If Not isSilent Then
                Console.ReadLine()
            End If
        End Try

    End Sub

    Public Sub SetDeviceTime(ByVal p_newDate As Date)

        Dim systTime As SYSTEMTIME
        systTime.year = p_newDate.Year
        systTime.month = p_newDate.Month
        systTime.dayOfWeek = p_newDate.DayOfWeek
        systTime.day = p_newDate.Day
        systTime.hour = p_newDate.Hour
        systTime.minute = p_newDate.Minute
        systTime.second = p_newDate.Second
        systTime.milliseconds = p_newDate.Millisecond

        If Not SetLocalTime(systTime) Then
            ' The parameterless Win32Exception takes its code and message from the last Win32
            ' error.
            Throw New ComponentModel.Win32Exception()
        End If

    End Sub

End Module
