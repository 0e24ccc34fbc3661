''' <summary>
''' A stand-in for the reader application and its scanner, which can't be had here. It creates one
''' VMControl, shares it with clients over remoting, and answers its LibCalled texts by writing the
''' p-prefixed members: a read takes its tube codes from a rack file in place of the scanner.
''' Start: ReaderHost.exe RACKFILE [PORT]; it stops when a line, or the end of its input, reaches it.
''' </summary>
Module ReaderHost
    Private m_Control As IVMControl.IVMControl = New VMControl.VMControl
    Private m_RackFile As String

    Sub Main(ByVal args() As String)
        m_RackFile = args(0)
        Dim port As Integer = If(args.Length > 1, CInt(args(1)), 8085)
        Dim properties As New Hashtable
        properties("port") = port
        properties("bindTo") = "127.0.0.1"
        ChannelServices.RegisterChannel(New TcpChannel(properties, Nothing, Nothing), False)
        ' The host's one control lives as long as the host does.
        LifetimeServices.LeaseTime = TimeSpan.Zero
        AddHandler m_Control.LibCalled, AddressOf OnLibCalled
        CheckRack()
        RemotingServices.Marshal(CType(m_Control, MarshalByRefObject), "VMControl")
        Console.WriteLine("VMControl published at tcp://127.0.0.1:" & port & "/VMControl")
        Console.ReadLine()
    End Sub

    ''' <summary>
    ''' A rack is on the reader when the rack file exists.
    ''' </summary>
    Private Sub CheckRack()
        m_Control.pRackState = IO.File.Exists(m_RackFile)
        m_Control.pbSensorState = m_Control.pRackState
    End Sub

    Private Sub OnLibCalled(ByVal strPropertyName As String)
        Console.WriteLine(strPropertyName)
        Select Case True
            Case strPropertyName = "Read"
                ReadRack()
            Case strPropertyName = "LoadUI"
                m_Control.pUILoaded = True
            Case strPropertyName = "ShutDown"
                m_Control.pUIClosing = True
            Case strPropertyName = "Disconnect"
                m_Control.pDisconnecting = True
            Case strPropertyName.StartsWith("Visible")
                m_Control.pVisible = CBool(strPropertyName.Substring("Visible".Length))
            Case strPropertyName.StartsWith("Enabled")
                m_Control.pEnabled = CBool(strPropertyName.Substring("Enabled".Length))
            Case strPropertyName.StartsWith("BeepOnReadComplete")
                m_Control.pbBeepOnReadComplete = CBool(strPropertyName.Substring("BeepOnReadComplete".Length))
            Case strPropertyName.StartsWith("NumberExpected")
                m_Control.pnNumberExpected = CInt(strPropertyName.Substring("NumberExpected".Length))
            Case strPropertyName.StartsWith("FailureMessage")
                m_Control.pFailureMessage = strPropertyName.Substring("FailureMessage".Length)
            Case strPropertyName.StartsWith("nTriggerType")
                m_Control.pnTriggerType = CInt(strPropertyName.Substring("nTriggerType".Length))
        End Select
    End Sub

    ''' <summary>
    ''' Each line of the rack file is a row of the rack, its tube codes separated by commas; an
    ''' empty field is an empty position.
    ''' </summary>
    Private Sub ReadRack()
        Dim watch As Stopwatch = Stopwatch.StartNew()
        CheckRack()
        Dim rows()() As String = Array.ConvertAll(IO.File.ReadAllLines(m_RackFile), Function(line) line.Split(","c))
        Dim columns As Integer = 0
        For Each row() As String In rows
            columns = Math.Max(columns, row.Length)
        Next
        Dim rack(rows.Length - 1, columns - 1) As String
        Dim codes(rows.Length * columns - 1) As String
        Dim found As Integer = 0
        For r As Integer = 0 To rows.Length - 1
            For c As Integer = 0 To columns - 1
                rack(r, c) = If(c < rows(r).Length, rows(r)(c).Trim(), String.Empty)
                codes(r * columns + c) = rack(r, c)
                If rack(r, c) <> String.Empty Then found += 1
            Next
        Next
        m_Control.pRackData = rack
        m_Control.pOneDimensionalRackData = codes
        m_Control.pnNumberFound = found
        m_Control.pbPassFailCheckStatus = (found = m_Control.pnNumberExpected)
        m_Control.plProcessTime = watch.ElapsedMilliseconds
        m_Control.pReadComplete = True
    End Sub
End Module
