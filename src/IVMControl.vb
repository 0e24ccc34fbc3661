''' <summary>
''' The members of VMControl that clients and the host call. Clients and hosts hold the control
''' through this interface; the host answers LibCalled by writing the p-prefixed members.
''' </summary>
Namespace Global.IVMControl
    ''' <summary>
    ''' Each client-facing member has a p-prefixed twin: the plain member is what clients use, and
    ''' its getter answers what the host last wrote into the p member.
    ''' </summary>
    Public Interface IVMControl
        ''' <summary>
        ''' Handlers get either a command name such as Read, or a member name with the requested
        ''' value appended, such as NumberExpected96 or FailureMessageNo rack.
        ''' </summary>
        Event LibCalled(ByVal strPropertyName As String)
        ''' <summary>
        ''' The tests expect this to answer True once after pReadComplete is set and False after
        ''' that, so clients poll it; UILoaded and UIClosing work the same way, while RackState
        ''' keeps its value.
        ''' </summary>
        ReadOnly Property ReadComplete() As Boolean
        Property pReadComplete() As Boolean
        ReadOnly Property UILoaded() As Boolean
        Property pUILoaded() As Boolean
        ReadOnly Property UIClosing() As Boolean
        Property pUIClosing() As Boolean
        ReadOnly Property RackState() As Boolean
        Property pRackState() As Boolean
        Property bBeepOnReadComplete() As Boolean
        Property pbBeepOnReadComplete() As Boolean
        ReadOnly Property bPassFailCheckStatus() As Boolean
        Property pbPassFailCheckStatus() As Boolean
        ''' <summary>
        ''' Setting this only raises LibCalled with EnabledTrue or EnabledFalse; the getter keeps
        ''' answering pEnabled until the host writes it.
        ''' </summary>
        Property Enabled() As Boolean
        Property pEnabled() As Boolean
        Property FailureMessage() As String
        Property pFailureMessage() As String
        ReadOnly Property lProcessTime() As Long
        Property plProcessTime() As Long
        Property nNumberExpected() As Integer
        Property pnNumberExpected() As Integer
        ReadOnly Property nNumberFound() As Integer
        Property pnNumberFound() As Integer
        ReadOnly Property OneDimensionalRackData() As String()
        Property pOneDimensionalRackData() As String()
        ReadOnly Property RackData() As String(,)
        Property pRackData() As String(,)
        Property Visible() As Boolean
        Property pVisible() As Boolean
        ReadOnly Property bSensorState() As Boolean
        Property pbSensorState() As Boolean
        Property nTriggerType() As Integer
        Property pnTriggerType() As Integer
        Property pDisconnecting() As Boolean
        ''' <summary>
        ''' Picks which 1-to-3-suffixed members stand behind the count and rack-data members; 0
        ''' returns to the unsuffixed ones, and the tests expect a value outside 0 to 3 to be
        ''' ignored.
        ''' </summary>
        Property FlatbedRackNumber() As Integer
        Property pOneDimensionalRack1Data() As String()
        Property pOneDimensionalRack2Data() As String()
        Property pOneDimensionalRack3Data() As String()
        Property pRack1Data() As String(,)
        Property pRack2Data() As String(,)
        Property pRack3Data() As String(,)
        Property pbPassFailCheckStatus1() As Boolean
        Property pbPassFailCheckStatus2() As Boolean
        Property pbPassFailCheckStatus3() As Boolean
        Property pnNumberExpected1() As Integer
        Property pnNumberExpected2() As Integer
        Property pnNumberExpected3() As Integer
        Property pnNumberFound1() As Integer
        Property pnNumberFound2() As Integer
        Property pnNumberFound3() As Integer
        ''' <summary>
        ''' These commands only raise LibCalled with their names, Shutdown as ShutDown, and need no
        ''' handler; results come back through the p members.
        ''' </summary>
        Sub Read()
        Sub LoadUI()
        Sub SaveImages()
        Sub Shutdown()
        Sub Disconnect()
        ''' <summary>
        ''' Answers Hello World and raises LibCalled with Call HelloWorld followed by a space.
        ''' </summary>
        Function HelloWorld() As String
        Sub HelloWorldMethod()
    End Interface
End Namespace
