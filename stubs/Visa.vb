' Stand-in for the VISA I/O library of a lab PC and the GPIB instruments it reaches, neither of which
' can be had here. VISA_INSTRUMENTS lists the resource names of the instruments present, separated
' by ";" (GPIB0::24::INSTR); without it VISA counts as not installed. An instrument keeps the value
' of each "HEADER value" command it is sent, answers a "HEADER?" query on the next read (0 when
' nothing was set; a read with no query before it times out after 2 s) and echoes every command on
' standard error.
Public Class Visa
    Const VI_SUCCESS As Integer = 0
    Const VI_ERROR_SYSTEM_ERROR As Integer = &HBFFF0000
    Const VI_ERROR_INV_OBJECT As Integer = &HBFFF000E
    Const VI_ERROR_RSRC_NFOUND As Integer = &HBFFF0011
    Const VI_ERROR_TMO As Integer = &HBFFF0015

    ' The resource name of each open session; a resource manager's is "".
    Shared Sessions As New Dictionary(Of IntPtr, String)
    ' Each instrument's settings, by resource name and header, and its replies waiting to be read.
    Shared Settings As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Shared Replies As New Dictionary(Of String, String)
    Shared LastSession As Integer

    Public Shared Function OpenDefaultRM(ByRef sesn As IntPtr) As Integer
        If Environment.GetEnvironmentVariable("VISA_INSTRUMENTS") Is Nothing Then Return VI_ERROR_SYSTEM_ERROR
        sesn = NewSession("")
        Return VI_SUCCESS
    End Function

    Public Shared Function Open(ByVal sesn As IntPtr, ByVal rsrcName As String, ByVal accessMode As Integer, ByVal openTimeout As Integer, ByRef vi As IntPtr) As Integer
        If Not Sessions.ContainsKey(sesn) Then Return VI_ERROR_INV_OBJECT
        For Each name As String In Environment.GetEnvironmentVariable("VISA_INSTRUMENTS").Split(";"c)
            If String.Equals(name.Trim(), rsrcName.TrimStart(":"c), StringComparison.OrdinalIgnoreCase) Then
                vi = NewSession(name.Trim())
                Return VI_SUCCESS
            End If
        Next
        Return VI_ERROR_RSRC_NFOUND
    End Function

    Public Shared Function Close(ByVal vi As IntPtr) As Integer
        Return If(Sessions.Remove(vi), VI_SUCCESS, VI_ERROR_INV_OBJECT)
    End Function

    Public Shared Function Write(ByVal vi As IntPtr, ByVal buf As Byte(), ByVal count As Integer, ByRef retCount As Integer) As Integer
        Dim name As String = Instrument(vi)
        If name Is Nothing Then Return VI_ERROR_INV_OBJECT
        Dim command As String = Text.Encoding.ASCII.GetString(buf, 0, count).Trim()
        Console.Error.WriteLine(name & " <- " & command)
        Dim parts As String() = command.Split(New Char() {" "c}, 2)
        If command.EndsWith("?") Then
            Dim key As String = name & " " & command.TrimEnd("?"c)
            Replies(name) = If(Settings.ContainsKey(key), Settings(key), "0")
        ElseIf parts.Length = 2 Then
            Settings(name & " " & parts(0)) = parts(1).Trim()
        End If
        retCount = count
        Return VI_SUCCESS
    End Function

    Public Shared Function Read(ByVal vi As IntPtr, ByVal buf As Byte(), ByVal count As Integer, ByRef retCount As Integer) As Integer
        Dim name As String = Instrument(vi)
        If name Is Nothing Then Return VI_ERROR_INV_OBJECT
        If Not Replies.ContainsKey(name) Then
            ' Nothing to answer: the read waits out VISA's default timeout of 2 s, as an instrument's does.
            Threading.Thread.Sleep(2000)
            Return VI_ERROR_TMO
        End If
        Dim reply As Byte() = Text.Encoding.ASCII.GetBytes(Replies(name))
        Replies.Remove(name)
        retCount = Math.Min(count, reply.Length)
        Array.Copy(reply, buf, retCount)
        Return VI_SUCCESS
    End Function

    Private Shared Function NewSession(ByVal name As String) As IntPtr
        LastSession += 1
        Sessions(New IntPtr(LastSession)) = name
        Return New IntPtr(LastSession)
    End Function

    ' The resource name of an open instrument session, or Nothing.
    Private Shared Function Instrument(ByVal vi As IntPtr) As String
        Dim name As String = Nothing
        If Sessions.TryGetValue(vi, name) AndAlso name <> "" Then Return name
        Return Nothing
    End Function
End Class
