''' <summary>
''' Runs the Lua test script named by RunningForm.Filename, then ends the program.
''' </summary>
Public Class LuaThread
    ''' <summary>
    ''' The instruments that the script has opened, by VISA resource name.
    ''' </summary>
    Public Shared Bench As New Dictionary(Of String, IntPtr)
    Shared ResourceManager As IntPtr

    Public Shared Sub StartLua()
        Try
            Dim lua As New Script
            lua.Globals("write") = New Action(Of String, String)(AddressOf WriteInstrument)
            lua.Globals("read") = New Func(Of String, String)(AddressOf ReadInstrument)
            lua.DoFile(RunningForm.Filename)
        Catch ex As InterpreterException
            Console.WriteLine(If(ex.DecoratedMessage, ex.Message))
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        End
    End Sub

    ''' <summary>
    ''' Sends a command to an open instrument and returns the VISA status.
    ''' </summary>
    Public Shared Function Send(ByVal session As IntPtr, ByVal command As String) As Integer
        Dim buffer As Byte() = Text.Encoding.ASCII.GetBytes(command)
        Dim count As Integer
        Return Visa.Write(session, buffer, buffer.Length, count)
    End Function

    Private Shared Sub WriteInstrument(ByVal resource As String, ByVal command As String)
        Check(resource, Send(Session(resource), command))
    End Sub

    Private Shared Function ReadInstrument(ByVal resource As String) As String
        Dim buffer(1023) As Byte
        Dim count As Integer
        Check(resource, Visa.Read(Session(resource), buffer, buffer.Length, count))
        Return Text.Encoding.ASCII.GetString(buffer, 0, count)
    End Function

    ' Opens the instrument on its first use and keeps it on the bench.
    Private Shared Function Session(ByVal resource As String) As IntPtr
        If Not Bench.ContainsKey(resource) Then
            If ResourceManager = IntPtr.Zero Then Check(resource, Visa.OpenDefaultRM(ResourceManager))
            Dim instrument As IntPtr
            Check(resource, Visa.Open(ResourceManager, resource, 0, 1000, instrument))
            Bench(resource) = instrument
        End If
        Return Bench(resource)
    End Function

    Private Shared Sub Check(ByVal resource As String, ByVal status As Integer)
        If status < 0 Then Throw New ScriptRuntimeException(resource & ": VISA status " & status)
    End Sub
End Class
