Imports System.IO
Partial Public Class RunningForm
    Inherits System.Windows.Forms.Form
    Public Shared FileString As String = "  "
    Public Shared LuaReset As New ResetThread
    ''' <summary>
    ''' A Thread can be started only once, so a second abort on this form throws
    ''' ThreadStateException.
    ''' </summary>
    Public Shared MyResetThread As New Threading.Thread(AddressOf ResetThread.StartLua)
    Dim time As New System.Windows.Forms.Timer
    Public Shared Filename As String
    Dim LuaRunner As New LuaThread
    ''' <summary>
    ''' This thread starts once per form, so only one of Load and BeginTest can start it.
    ''' </summary>
    Public MyLuaThread As New Threading.Thread(AddressOf LuaThread.StartLua)
    Dim sr As StreamReader
    Dim FileBuffer As String
    Private Shared myVisa_direct As Visa
    Shared session As System.IntPtr
    Shared val, error1 As Integer

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub BeginTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BeginTest.Click
        BeginTest.Enabled = False
        panel1.Text = "Running test script..."
        Cursor = Cursors.Default
        InitializeMyTimer()
        MyLuaThread.Start()
        AbortTest.Enabled = True
    End Sub
    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub


    Private Sub RunningForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Determine if VISA is installed
        ' error1 starts at 3 and is only ever lowered by the checks below.
        error1 = 3
        val = Visa.OpenDefaultRM(session)
        If val = 0 Then ' if open is sucessful indicates presence of VISA.
        Else
            error1 = 1
        End If
        'Determine if we can reach the GPIB instrument, note if we cannot then we can assume
        '2 things has gone wrong.
        val = Visa.Open(session, "::GPIB0::24::INSTR", 0, 1000, session)
        ' Both 0 and 1073676413 count as reaching the instrument. Any other code gives 2, but only
        ' while error1 is still 3, so a missing VISA (1) is never overwritten.
        If (val = 0) Or (val = 1073676413) Then 'if there was an error in opening then the instrument is not there
        Else
            If error1 = 3 Then
                error1 = 2
            End If
        End If
        Visa.Close(session) 'Close the session with the GPIB instrument.

        Console.Write(error1)
        Console.WriteLine()
        'end of determining if VISA is installed

        Filename = "project.lua"

        panel1.Text = "Ready to test..."
        StatusBar1.ShowPanels = True
        WindowState = FormWindowState.Normal
        Cursor = Cursors.Default
        BeginTest.Enabled = False
        panel1.Text = "Running test script..."
        Cursor = Cursors.Default
        InitializeMyTimer()
        MyLuaThread.Start()
        AbortTest.Enabled = True
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        panel1.Text = "Returning..."
        MyLuaThread.Suspend() 'this temporarily suspends MyLuaThread land
        MyResetThread.Start() 'this starts a new thread that sends all voltages
        ' to zero before quitting.
        Append_status("data.txt", "1")
        End 'Kills both threads
    End Sub
    Private Sub ProgressBar1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProgressBar1.Click
    End Sub
    Private Sub InitializeMyTimer()
        'set up the timer and progress bar
        time.Interval = 1000 ' Every second an event will fire to update the progress bar
        ' Each call adds another handler, so a second call makes every tick increment twice.
        AddHandler time.Tick, AddressOf IncreaseProgressBar 'Tell the progress bar to run
        ' whenever its event goes off.
        time.Start()
    End Sub

    Private Sub IncreaseProgressBar(ByVal sender As Object, ByVal e As EventArgs)
        ' Maximum keeps the default of 100, so 10 ticks of 10 fill the bar in about 10 seconds
        ' before it wraps to 0.
        ProgressBar1.Increment(10)
        If ProgressBar1.Value = ProgressBar1.Maximum Then ProgressBar1.Value = 0
    End Sub

    Private Sub StatusBar1_PanelClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.StatusBarPanelClickEventArgs) Handles StatusBar1.PanelClick
    End Sub
    Private Sub ExitButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        panel1.Text = "Aborting Test..."
        If (MyLuaThread.ThreadState And Not (Threading.ThreadState.WaitSleepJoin Or Threading.ThreadState.Background)) = Threading.ThreadState.Running Then
            MyLuaThread.Suspend()
            MyResetThread.Start()
        Else
            Append_status("data.txt", "1")
            End
        End If

        Append_status("data.txt", "1")
        Console.Write("STATUS: 3")
        Console.WriteLine()

    End Sub
    Private Sub Append_status(ByVal FileName As String, ByVal status_value As String)
        ' The file must already exist or StreamReader throws. No newline is added, so "a" becomes
        ' "aSTATUS: 1".
        Dim reader As New StreamReader(FileName)
        FileBuffer = reader.ReadToEnd()
        reader.Close()
        Dim sw As New StreamWriter(FileName)
        sw.Write(FileBuffer + "STATUS: " + status_value)
        sw.Close()
    End Sub

    Private Sub AbortTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AbortTest.Click
        panel1.Text = "Aborting Test..."
        ' A thread that is sleeping, waiting or in the background still runs the script, so it takes
        ' the reset branch too.
        If (MyLuaThread.ThreadState And Not (Threading.ThreadState.WaitSleepJoin Or Threading.ThreadState.Background)) = Threading.ThreadState.Running Then
            MyLuaThread.Suspend()
            MyResetThread.Start()
        Else
            Append_status("data.txt", "1")
            End
        End If

        Console.Write("STATUS: 3")
        Console.WriteLine()
        Append_status("data.txt", "1")


    End Sub
    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment on the UI thread.
    ''' </summary>
    <STAThread()> Public Shared Sub Main()
        Application.Run(New RunningForm)
    End Sub
End Class
