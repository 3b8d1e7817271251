''' <summary>
''' Runs on Abort while the test thread is suspended: sends every instrument that the script opened
''' to zero volts, then ends the program.
''' </summary>
Public Class ResetThread
    Public Shared Sub StartLua()
        For Each session As IntPtr In LuaThread.Bench.Values
            LuaThread.Send(session, ":SOUR:VOLT 0")
        Next
        ' Ends on the window's thread, so after the Abort handler has added its status line.
        Application.OpenForms(0).Invoke(New MethodInvoker(AddressOf EndProgram))
    End Sub

    Private Shared Sub EndProgram()
        End
    End Sub
End Class
