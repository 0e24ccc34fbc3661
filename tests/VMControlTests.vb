''' <summary>
''' Each test holds a VMControl through IVMControl.IVMControl, as clients and hosts do, and a
''' LibCalled handler stands for the host by recording the texts it receives.
''' </summary>
Public Class VMControlTests
    ''' <summary>
    ''' xUnit builds a new instance of the class for each Fact, so every test starts from a fresh
    ''' control with zeroed completion and flatbed state.
    ''' </summary>
    Private ReadOnly m_Control As IVMControl.IVMControl = New VMControl.VMControl
    Private ReadOnly m_Calls As New List(Of String)

    Public Sub New()
        ' The handler records texts but never answers, so getters keep their defaults until a test
        ' writes the p members itself.
        AddHandler m_Control.LibCalled, AddressOf m_Calls.Add
    End Sub

    <Fact>
    Public Sub CommandsRaiseTheirTexts()
        m_Control.Read()
        m_Control.LoadUI()
        m_Control.SaveImages()
        m_Control.Shutdown()
        m_Control.Disconnect()
        m_Control.HelloWorldMethod()
        ' Shutdown is raised as ShutDown, and HelloWorldMethod's text ends in a space; a host
        ' matching these strings must use them exactly.
        Assert.Equal({"Read", "LoadUI", "SaveImages", "ShutDown", "Disconnect", "Call HelloWorldMethod "}, m_Calls)
    End Sub

    <Fact>
    Public Sub RequestsRaiseTheirTextsAndGettersWaitForTheHost()
        m_Control.Visible = False
        m_Control.Enabled = True
        m_Control.bBeepOnReadComplete = True
        m_Control.FailureMessage = "No rack"
        m_Control.nNumberExpected = 96
        m_Control.nTriggerType = 2
        Assert.Equal({"VisibleFalse", "EnabledTrue", "BeepOnReadCompleteTrue", "FailureMessageNo rack", "NumberExpected96", "nTriggerType2"}, m_Calls)
        ' With no host answer, Visible still reads True and the rest read False, empty or zero, so
        ' a set request alone changes nothing a client can see.
        Assert.Equal({True, False, False, "", 0, 0}, {m_Control.Visible, m_Control.Enabled, m_Control.bBeepOnReadComplete, m_Control.FailureMessage, m_Control.nNumberExpected, m_Control.nTriggerType})

        m_Control.pVisible = False
        m_Control.pEnabled = True
        m_Control.pbBeepOnReadComplete = True
        m_Control.pFailureMessage = "No rack"
        m_Control.pnNumberExpected = 96
        m_Control.pnTriggerType = 2
        Assert.Equal({False, True, True, "No rack", 96, 2}, {m_Control.Visible, m_Control.Enabled, m_Control.bBeepOnReadComplete, m_Control.FailureMessage, m_Control.nNumberExpected, m_Control.nTriggerType})
    End Sub

    <Fact>
    Public Sub CompletionsAnswerTrueOnce()
        m_Control.pReadComplete = True
        m_Control.pUILoaded = True
        m_Control.pUIClosing = True
        m_Control.pRackState = True
        ' Reading the p members does not use up the completions; only the plain getters below
        ' clear them.
        Assert.Equal({True, True, True}, {m_Control.pReadComplete, m_Control.pUILoaded, m_Control.pUIClosing})
        Assert.Equal({True, True, True}, {m_Control.ReadComplete, m_Control.UILoaded, m_Control.UIClosing})
        ' Second reads answer False, so a client polling ReadComplete sees each finished read
        ' once.
        Assert.Equal({False, False, False}, {m_Control.ReadComplete, m_Control.UILoaded, m_Control.UIClosing})
        Assert.True(m_Control.RackState)
        ' RackState is not cleared by reading: it stays True across reads.
        Assert.True(m_Control.RackState)
    End Sub

    <Fact>
    Public Sub ResultsReadWhatTheHostWrote()
        Dim rack(,) As String = {{"A1", ""}, {"B1", "B2"}}
        Dim codes() As String = {"A1", "", "B1", "B2"}
        m_Control.pRackData = rack
        m_Control.pOneDimensionalRackData = codes
        m_Control.pnNumberFound = 3
        m_Control.pbPassFailCheckStatus = True
        m_Control.plProcessTime = 120
        m_Control.pbSensorState = True
        ' Assert.Same shows the getters hand back the very arrays the host wrote, not copies.
        Assert.Same(rack, m_Control.RackData)
        Assert.Same(codes, m_Control.OneDimensionalRackData)
        Assert.Equal(3, m_Control.nNumberFound)
        Assert.True(m_Control.bPassFailCheckStatus)
        Assert.Equal(120L, m_Control.lProcessTime)
        Assert.True(m_Control.bSensorState)
    End Sub

    <Fact>
    Public Sub FlatbedRackNumberSelectsTheRacksCounts()
        Dim rack2(,) As String = {{"C1"}}
        m_Control.pnNumberExpected = 96
        m_Control.pnNumberFound = 95
        m_Control.pnNumberExpected2 = 48
        m_Control.pnNumberFound2 = 47
        m_Control.pRack2Data = rack2
        ' With rack 2 selected, the counts and pRackData answer from the 2-suffixed members: 48
        ' expected, 47 found and rack2.
        m_Control.FlatbedRackNumber = 2
        Assert.Equal(2, m_Control.FlatbedRackNumber)
        Assert.Equal({48, 47}, {m_Control.nNumberExpected, m_Control.nNumberFound})
        Assert.Same(rack2, m_Control.pRackData)
        m_Control.FlatbedRackNumber = 3
        ' 5 is out of range and leaves the selection at 3; rack 3's counts were never written, so
        ' both read 0.
        m_Control.FlatbedRackNumber = 5
        Assert.Equal({3, 0, 0}, {m_Control.FlatbedRackNumber, m_Control.nNumberExpected, m_Control.nNumberFound})
        m_Control.FlatbedRackNumber = 0
        ' Selecting 0 brings back 96 and 95, which writing rack 2's values did not overwrite.
        Assert.Equal({96, 95}, {m_Control.nNumberExpected, m_Control.nNumberFound})
    End Sub

    <Fact>
    Public Sub HelloWorldAnswersAndCommandsNeedNoHandler()
        Assert.Equal("Hello World", m_Control.HelloWorld())
        Assert.Equal({"Call HelloWorld "}, m_Calls)
        ' With no LibCalled handler attached, commands and requests must still not throw.
        Dim unwatched As IVMControl.IVMControl = New VMControl.VMControl
        unwatched.Read()
        unwatched.Visible = False
    End Sub

    <Fact>
    Public Sub ControlInAnotherDomainIsShared()
        ' Same base directory as this domain, so the test assembly and VMControl's type load there
        ' too.
        Dim domain As AppDomain = AppDomain.CreateDomain("Reader", Nothing, AppDomain.CurrentDomain.BaseDirectory, Nothing, False)
        Try
            ' VMControl is a MarshalByRefObject, so the instance stays in the Reader domain and
            ' this side holds a transparent proxy.
            Dim proxy As IVMControl.IVMControl = CType(domain.CreateInstanceAndUnwrap(GetType(VMControl.VMControl).Assembly.FullName, GetType(VMControl.VMControl).FullName), IVMControl.IVMControl)
            Assert.True(Runtime.Remoting.RemotingServices.IsTransparentProxy(proxy))
            proxy.pnNumberFound = 7
            domain.SetData("Control", proxy)
            ' HostAnswers is Shared so no instance of this test class has to cross into the other
            ' domain.
            domain.DoCallBack(AddressOf HostAnswers)
            Assert.Equal(96, proxy.nNumberExpected)
            ' 96 was written in the other domain and 7 read there, so both sides work on one
            ' object.
            Assert.Equal(7, domain.GetData("Found"))
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

    ''' <summary>
    ''' Runs in the second domain, on the control that lives there.
    ''' </summary>
    Private Shared Sub HostAnswers()
        Dim control As IVMControl.IVMControl = CType(AppDomain.CurrentDomain.GetData("Control"), IVMControl.IVMControl)
        ' The Integer crosses back by value through SetData; the test reads it with GetData.
        AppDomain.CurrentDomain.SetData("Found", control.nNumberFound)
        control.pnNumberExpected = 96
    End Sub
End Class
