''' <summary>
''' Starts the built program with mono in a folder of its own, as the README does, and reads what it
''' prints and writes.
''' </summary>
Public Class EngineTests
    ''' <summary>
    ''' Each test instance gets its own fresh temporary folder, so the project.lua and data.txt of
    ''' one test never reach another.
    ''' </summary>
    Private ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Const Instrument As String = "GPIB0::24::INSTR"

    ' Runs project.lua (none when script is Nothing); with abortAfter, presses Abort once standard
    ' error shows that text. Returns standard output and standard error.
    Private Function Run(ByVal instruments As String, ByVal script As String, Optional ByVal abortAfter As String = Nothing) As String()
        If script IsNot Nothing Then File.WriteAllText(Path.Combine(Folder, "project.lua"), script)
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LuaNetTest.exe") & """") With {
            .WorkingDirectory = Folder, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        ' Removing the inherited variable first lets a Nothing argument run the program as if VISA
        ' were not installed, since OpenDefaultRM then fails.
        info.EnvironmentVariables.Remove("VISA_INSTRUMENTS")
        If instruments IsNot Nothing Then info.EnvironmentVariables("VISA_INSTRUMENTS") = instruments
        Dim engine As Process = Process.Start(info)
        ' Standard output is drained in the background so the child cannot block on a full pipe
        ' while standard error is read line by line.
        Dim output = engine.StandardOutput.ReadToEndAsync()
        Dim seen As String = ""
        If abortAfter IsNot Nothing Then
            ' The loop also stops at end of stream, so a program that exits before echoing
            ' abortAfter does not keep the test waiting.
            Do Until seen.Contains(abortAfter) OrElse engine.StandardError.EndOfStream
                seen &= engine.StandardError.ReadLine() & vbLf
            Loop
            ' xdotool waits for the status window to show, then clicks at point 100,47 inside it,
            ' where the Abort press is expected to land.
            Process.Start("xdotool", "search --sync --onlyvisible --name ""Run Time Engine Status"" mousemove --window %1 100 47 click 1").WaitForExit()
        End If
        Dim errors = engine.StandardError.ReadToEndAsync()
        Dim ended As Boolean = engine.WaitForExit(60000)
        If Not ended Then engine.Kill()
        Assert.True(ended, "the program did not end by itself")
        ' Lines already consumed while waiting for abortAfter go back in front of the rest of
        ' standard error.
        Return New String() {output.Result, seen & errors.Result}
    End Function

    Private Function DataFile() As String
        Return File.ReadAllText(Path.Combine(Folder, "data.txt"))
    End Function

    <Theory>
    <InlineData(Instrument, "3")>
    <InlineData("GPIB0::9::INSTR", "2")>
    <InlineData(Nothing, "1")>
    Public Sub StartUpCheckPrintsItsCode(ByVal instruments As String, ByVal code As String)
        ' Only the first line of standard output is compared, trimmed of any carriage return.
        Assert.Equal(code, Run(instruments, Nothing)(0).Split(ControlChars.Lf)(0).Trim())
    End Sub

    <Fact>
    Public Sub ScriptDrivesTheBenchAndEnds()
        Dim result = Run(Instrument, "write('GPIB0::24::INSTR', ':SOUR:VOLT 1.5')" & vbLf &
            "write('GPIB0::24::INSTR', ':SOUR:VOLT 2.5')" & vbLf & "write('GPIB0::24::INSTR', ':SOUR:VOLT?')" & vbLf &
            "local f = io.open('data.txt', 'w') f:write(read('GPIB0::24::INSTR')) f:close()")
        ' The query returns 2.5, not 1.5, because each write of the same header replaces the value
        ' stored before it.
        Assert.Equal("2.5", DataFile())
        Assert.Contains(Instrument & " <- :SOUR:VOLT 1.5", result(1))
    End Sub

    <Fact>
    Public Sub WriteToAMissingInstrumentPrintsTheError()
        ' Open finds no listed name equal to GPIB0::9::INSTR and returns VI_ERROR_RSRC_NFOUND,
        ' &HBFFF0011, which Check prints as the signed Integer -1073807343.
        Assert.Contains("GPIB0::9::INSTR: VISA status -1073807343", Run(Instrument, "write('GPIB0::9::INSTR', '*RST')")(0))
    End Sub

    ' Abort comes while the script computes, or while it waits on the instrument (WaitSleepJoin).
    <Theory>
    <InlineData("local x = 0 while true do x = x + 1 end")>
    <InlineData("while true do pcall(read, 'GPIB0::24::INSTR') end")>
    Public Sub AbortZeroesTheBenchAndAddsTheStatus(ByVal work As String)
        ' Abort is pressed only after standard error echoes the 5 V command, so the bench already
        ' holds a session for ResetThread to zero.
        Dim result = Run(Instrument, "local f = io.open('data.txt', 'w') f:write('started') f:close()" & vbLf &
            "write('GPIB0::24::INSTR', ':SOUR:VOLT 5')" & vbLf & work, ":SOUR:VOLT 5")
        Assert.Contains("STATUS: 3", result(0))
        Assert.EndsWith("STATUS: 1", DataFile())
        ' The zero-volt echo must come directly after the 5 V echo, so no other command reaches
        ' the instrument between them.
        Assert.Contains(":SOUR:VOLT 5" & vbLf & Instrument & " <- :SOUR:VOLT 0", result(1))
    End Sub
End Class
