''' <summary>
''' Relays requests from a client to whatever code handles LibCalled, and holds the results that
''' code writes back. Client-facing setters and the command methods store nothing: they only raise
''' LibCalled with a string made of a name and, for setters, the value. The p-prefixed properties
''' read and write the private fields directly, so the handling side writes state through them and
''' the client reads it through the plain getters. ReadComplete, UILoaded and UIClosing are consumed
''' on read: their plain getters return True once and then clear the flag. FlatbedRackNumber selects
''' whether counts and rack arrays come from the default fields or from one of three per-rack sets.
''' MarshalByRefObject lets remoting callers share one instance by reference, and ComClass exposes
''' it to COM.
''' </summary>
<ComClass()> _
Public Class VMControl : Inherits System.MarshalByRefObject
    Implements IVMControl.IVMControl

#Region "Private Members"
    Private m_bBeepOnReadComplete As Boolean = False
    Private m_bPassFailCheckStatus As Boolean = False
    Private m_Enabled As Boolean = False
    Private m_FailureMessage As String = String.Empty
    Private m_lProcessTime As Long = 0
    Private m_nNumberExpected As Integer = 0
    Private m_nNumberFound As Integer = 0
    Private m_Visible As Boolean = True
    Private m_bSensorState As Boolean = False
    Private m_nTriggerType As Integer = 0
    ''' <summary>
    ''' Set only through pReadComplete and cleared by the first ReadComplete get that finds it True;
    ''' m_UILoaded and m_UIClosing below follow the same cycle.
    ''' </summary>
    Private m_ReadComplete As Boolean = False
    Private m_UILoaded As Boolean = False
    Private m_UIClosing As Boolean = False
    Private m_RackState As Boolean = False
    Private m_Disconnecting As Boolean = False

    ''' <summary>
    ''' Any value below 1, including this initial -1, makes the rack-aware getters use the default
    ''' fields; 1, 2 and 3 select the matching per-rack set.
    ''' </summary>
    Private m_FlatbedRackNumber As Integer = -1
    Private m_OneDimensionalRackData() As String
    Private m_RackData(,) As String
    ''' <summary>
    ''' The per-rack arrays stay Nothing until their pRack setters are called, so a rack-aware
    ''' getter can return Nothing while a rack is selected.
    ''' </summary>
    Private m_OneDimensionalRack1Data() As String = Nothing
    Private m_OneDimensionalRack2Data() As String = Nothing
    Private m_OneDimensionalRack3Data() As String = Nothing
    Private m_Rack1Data(,) As String = Nothing
    Private m_Rack2Data(,) As String = Nothing
    Private m_Rack3Data(,) As String = Nothing
    ''' <summary>
    ''' Per-rack counts start at 0 and are written only through pnNumberExpected1-3 and
    ''' pnNumberFound1-3.
    ''' </summary>
    Private m_nNumberExpected1 As Integer = 0
    Private m_nNumberExpected2 As Integer = 0
    Private m_nNumberExpected3 As Integer = 0
    Private m_nNumberFound1 As Integer = 0
    Private m_nNumberFound2 As Integer = 0
    Private m_nNumberFound3 As Integer = 0
    Private m_bPassFailCheckStatus1 As Boolean = False
    Private m_bPassFailCheckStatus2 As Boolean = False
    Private m_bPassFailCheckStatus3 As Boolean = False
#End Region

#Region "public Interface"
    ''' <summary>
    ''' Carries every client request as one string. RaiseEvent does nothing when no handler is
    ''' attached, so requests made before a handler subscribes are lost without error.
    ''' </summary>
    Public Event LibCalled(ByVal strPropertyName As String) Implements IVMControl.IVMControl.LibCalled

    ''' <summary>
    ''' Consumes the flag: after pReadComplete = True, the first ReadComplete returns True and
    ''' resets it, and the next returns False until the flag is set again.
    ''' </summary>
    Public ReadOnly Property ReadComplete() As Boolean Implements IVMControl.IVMControl.ReadComplete
        Get
            If m_ReadComplete Then
                m_ReadComplete = False
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Reads without clearing, so the handling side can inspect or reset the flag without using up
    ''' the client's notification.
    ''' </summary>
    Public Property pReadComplete() As Boolean Implements IVMControl.IVMControl.pReadComplete
        Get
            Return m_ReadComplete
        End Get
        Set(ByVal Value As Boolean)
            m_ReadComplete = Value
        End Set
    End Property

    ''' <summary>
    ''' Same consume-once behaviour as ReadComplete, fed by pUILoaded.
    ''' </summary>
    Public ReadOnly Property UILoaded() As Boolean Implements IVMControl.IVMControl.UILoaded
        Get
            If m_UILoaded Then
                m_UILoaded = False
                Return True
            Else
                Return False
            End If
        End Get

    End Property
    Public Property pUILoaded() As Boolean Implements IVMControl.IVMControl.pUILoaded
        Get
            Return m_UILoaded
        End Get
        Set(ByVal Value As Boolean)
            m_UILoaded = Value
        End Set
    End Property

    ''' <summary>
    ''' Same consume-once behaviour, fed by pUIClosing.
    ''' </summary>
    Public ReadOnly Property UIClosing() As Boolean Implements IVMControl.IVMControl.UIClosing
        Get
            If m_UIClosing Then
                m_UIClosing = False
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public Property pUIClosing() As Boolean Implements IVMControl.IVMControl.pUIClosing
        Get
            Return m_UIClosing
        End Get
        Set(ByVal Value As Boolean)
            m_UIClosing = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the three flags above, reading RackState leaves the value unchanged.
    ''' </summary>
    Public ReadOnly Property RackState() As Boolean Implements IVMControl.IVMControl.RackState
        Get
            Return m_RackState
        End Get
    End Property
    Public Property pRackState() As Boolean Implements IVMControl.IVMControl.pRackState
        Get
            Return m_RackState
        End Get
        Set(ByVal Value As Boolean)
            m_RackState = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter only raises a request such as "BeepOnReadCompleteTrue". The getter keeps
    ''' returning the old value until pbBeepOnReadComplete is written, so a read right after a set
    ''' may not reflect it.
    ''' </summary>
    Public Property bBeepOnReadComplete() As Boolean Implements IVMControl.IVMControl.bBeepOnReadComplete
        Get
            Return m_bBeepOnReadComplete
        End Get
        Set(ByVal Value As Boolean)
            RaiseEvent LibCalled("BeepOnReadComplete" & Value.ToString)
        End Set
    End Property
    Public Property pbBeepOnReadComplete() As Boolean Implements IVMControl.IVMControl.pbBeepOnReadComplete
        Get
            Return m_bBeepOnReadComplete
        End Get
        Set(ByVal Value As Boolean)
            m_bBeepOnReadComplete = Value
        End Set
    End Property

    ''' <summary>
    ''' Always returns the default status and ignores FlatbedRackNumber; the per-rack results are
    ''' reachable only through pbPassFailCheckStatus1-3.
    ''' </summary>
    Public ReadOnly Property bPassFailCheckStatus() As Boolean Implements IVMControl.IVMControl.bPassFailCheckStatus
        Get
            Return m_bPassFailCheckStatus
        End Get
    End Property
    Public Property pbPassFailCheckStatus() As Boolean Implements IVMControl.IVMControl.pbPassFailCheckStatus
        Get
            Return m_bPassFailCheckStatus
        End Get
        Set(ByVal Value As Boolean)
            m_bPassFailCheckStatus = Value

        End Set
    End Property

    ''' <summary>
    ''' Set raises "EnabledTrue" or "EnabledFalse" and stores nothing; m_Enabled changes only
    ''' through pEnabled.
    ''' </summary>
    Public Property Enabled() As Boolean Implements IVMControl.IVMControl.Enabled
        Get
            Return m_Enabled
        End Get
        Set(ByVal Value As Boolean)
            RaiseEvent LibCalled("Enabled" & Value.ToString)
        End Set
    End Property
    Public Property pEnabled() As Boolean Implements IVMControl.IVMControl.pEnabled
        Get
            Return m_Enabled
        End Get
        Set(ByVal Value As Boolean)
            m_Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Set raises "FailureMessage" with the text appended directly, so a handler must strip that
    ''' prefix; a Nothing value yields just "FailureMessage" because &amp; treats Nothing as empty.
    ''' </summary>
    Public Property FailureMessage() As String Implements IVMControl.IVMControl.FailureMessage
        Get
            Return m_FailureMessage
        End Get
        Set(ByVal Value As String)
            RaiseEvent LibCalled("FailureMessage" & Value)
        End Set
    End Property
    Public Property pFailureMessage() As String Implements IVMControl.IVMControl.pFailureMessage
        Get
            Return m_FailureMessage
        End Get
        Set(ByVal Value As String)
            m_FailureMessage = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only to the client; plProcessTime is the only writer.
    ''' </summary>
    Public ReadOnly Property lProcessTime() As Long Implements IVMControl.IVMControl.lProcessTime
        Get
            Return m_lProcessTime
        End Get
    End Property
    Public Property plProcessTime() As Long Implements IVMControl.IVMControl.plProcessTime
        Get
            Return m_lProcessTime
        End Get
        Set(ByVal value As Long)
            m_lProcessTime = value
        End Set
    End Property

    ''' <summary>
    ''' The getter is rack-aware. For example, with FlatbedRackNumber = 2 it returns
    ''' m_nNumberExpected2, and with -1 or 0 it returns m_nNumberExpected. The setter raises a
    ''' request such as "NumberExpected96", whose prefix lacks the leading "n".
    ''' </summary>
    Public Property nNumberExpected() As Integer Implements IVMControl.IVMControl.nNumberExpected
        Get
            If (m_FlatbedRackNumber < 1) Then
                Return m_nNumberExpected
            Else
                Select Case m_FlatbedRackNumber
                    Case 1
                        Return m_nNumberExpected1
                    Case 2
                        Return m_nNumberExpected2
                    Case 3
                        Return m_nNumberExpected3
                    Case Else
                        Return -1
                End Select
            End If
        End Get
        Set(ByVal Value As Integer)
            RaiseEvent LibCalled("NumberExpected" & Value.ToString)
        End Set
    End Property
    ''' <summary>
    ''' Ignores FlatbedRackNumber in both directions, so with a rack selected, this value and
    ''' nNumberExpected can differ.
    ''' </summary>
    Public Property pnNumberExpected() As Integer Implements IVMControl.IVMControl.pnNumberExpected
        Get
            Return m_nNumberExpected
        End Get
        Set(ByVal Value As Integer)
            m_nNumberExpected = Value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same rack mapping as nNumberExpected; for example, rack 3 returns m_nNumberFound3.
    ''' </summary>
    Public ReadOnly Property nNumberFound() As Integer Implements IVMControl.IVMControl.nNumberFound
        Get
            If (m_FlatbedRackNumber < 1) Then
                Return m_nNumberFound
            Else
                Select Case m_FlatbedRackNumber
                    Case 1
                        Return m_nNumberFound1
                    Case 2
                        Return m_nNumberFound2
                    Case 3
                        Return m_nNumberFound3
                    Case Else
                        Return -1
                End Select
            End If
        End Get
    End Property
    ''' <summary>
    ''' Touches only the default count, never the per-rack ones.
    ''' </summary>
    Public Property pnNumberFound() As Integer Implements IVMControl.IVMControl.pnNumberFound
        Get
            Return m_nNumberFound
        End Get
        Set(ByVal Value As Integer)
            m_nNumberFound = Value
        End Set
    End Property

    ''' <summary>
    ''' Always returns the default array, even while a rack is selected; pOneDimensionalRackData is
    ''' the rack-aware reader.
    ''' </summary>
    Public ReadOnly Property OneDimensionalRackData() As String() Implements IVMControl.IVMControl.OneDimensionalRackData
        Get
            Return m_OneDimensionalRackData
        End Get
    End Property
    ''' <summary>
    ''' The getter follows FlatbedRackNumber but the setter always writes the default array. With
    ''' rack 1 selected, assigning here and then reading back returns m_OneDimensionalRack1Data, not
    ''' the new value; pOneDimensionalRack1Data fills rack 1.
    ''' </summary>
    Public Property pOneDimensionalRackData() As String() Implements IVMControl.IVMControl.pOneDimensionalRackData
        Get
            If (m_FlatbedRackNumber < 1) Then
                Return m_OneDimensionalRackData
            Else
                Select Case m_FlatbedRackNumber
                    Case 1
                        Return m_OneDimensionalRack1Data
                    Case 2
                        Return m_OneDimensionalRack2Data
                    Case 3
                        Return m_OneDimensionalRack3Data
                    Case Else
                        Return Nothing
                End Select
            End If
        End Get
        Set(ByVal Value() As String)
            m_OneDimensionalRackData = Value
        End Set
    End Property

    ''' <summary>
    ''' Always the default two-dimensional array, regardless of FlatbedRackNumber.
    ''' </summary>
    Public ReadOnly Property RackData() As String(,) Implements IVMControl.IVMControl.RackData
        Get
            Return m_RackData
        End Get
    End Property
    ''' <summary>
    ''' Same split as pOneDimensionalRackData: the get is rack-aware, while the set writes only
    ''' m_RackData.
    ''' </summary>
    Public Property pRackData() As String(,) Implements IVMControl.IVMControl.pRackData
        Get
            If (m_FlatbedRackNumber < 1) Then
                Return m_RackData
            Else
                Select Case m_FlatbedRackNumber
                    Case 1
                        Return m_Rack1Data
                    Case 2
                        Return m_Rack2Data
                    Case 3
                        Return m_Rack3Data
                    Case Else
                        Return Nothing
                End Select
            End If
        End Get
        Set(ByVal Value(,) As String)
            m_RackData = Value
        End Set
    End Property

    ''' <summary>
    ''' Set raises "VisibleTrue" or "VisibleFalse". The stored value starts as True and changes only
    ''' through pVisible.
    ''' </summary>
    Public Property Visible() As Boolean Implements IVMControl.IVMControl.Visible
        Get
            Return m_Visible
        End Get
        Set(ByVal Value As Boolean)
            RaiseEvent LibCalled("Visible" & Value.ToString)
        End Set
    End Property
    Public Property pVisible() As Boolean Implements IVMControl.IVMControl.pVisible
        Get
            Return m_Visible
        End Get
        Set(ByVal Value As Boolean)
            m_Visible = Value
        End Set
    End Property

    ''' <summary>
    ''' Client view of the sensor state; only pbSensorState writes it.
    ''' </summary>
    Public ReadOnly Property bSensorState() As Boolean Implements IVMControl.IVMControl.bSensorState
        Get
            Return m_bSensorState
        End Get
    End Property
    Public Property pbSensorState() As Boolean Implements IVMControl.IVMControl.pbSensorState
        Get
            Return m_bSensorState
        End Get
        Set(ByVal Value As Boolean)
            m_bSensorState = Value
        End Set
    End Property

    Public Property nTriggerType() As Integer Implements IVMControl.IVMControl.nTriggerType
        Get
            Return m_nTriggerType
        End Get
        Set(ByVal value As Integer)
            ' A request only, e.g. 2 raises "nTriggerType2"; m_nTriggerType changes only through pnTriggerType.
            RaiseEvent LibCalled("nTriggerType" & value.ToString)
        End Set
    End Property
    Public Property pnTriggerType() As Integer Implements IVMControl.IVMControl.pnTriggerType
        Get
            Return m_nTriggerType
        End Get
        Set(ByVal value As Integer)
            m_nTriggerType = value
        End Set
    End Property

    ''' <summary>
    ''' The only accessor for this flag. Disconnect() raises its request without touching it, so it
    ''' changes only when something writes pDisconnecting.
    ''' </summary>
    Public Property pDisconnecting() As Boolean Implements IVMControl.IVMControl.pDisconnecting
        Get
            Return m_Disconnecting
        End Get
        Set(ByVal Value As Boolean)
            m_Disconnecting = Value
        End Set
    End Property

    ''' <summary>
    ''' Values above 3 are dropped silently and the previous choice is kept: if it is 2, setting 5
    ''' leaves it at 2. Any value of 3 or less is accepted, so 0 or -7 switches the rack-aware
    ''' getters back to the default fields.
    ''' </summary>
    Public Property FlatbedRackNumber() As Integer Implements IVMControl.IVMControl.FlatbedRackNumber
        Get
            Return m_FlatbedRackNumber
        End Get
        Set(ByVal Value As Integer)
            If (Value <= 3) Then
                m_FlatbedRackNumber = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The per-rack writers do not check FlatbedRackNumber, so any rack can be filled while another
    ''' is selected.
    ''' </summary>
    Public Property pOneDimensionalRack1Data() As String() Implements IVMControl.IVMControl.pOneDimensionalRack1Data
        Get
            Return m_OneDimensionalRack1Data
        End Get
        Set(ByVal Value() As String)
            m_OneDimensionalRack1Data = Value
        End Set
    End Property
    Public Property pOneDimensionalRack2Data() As String() Implements IVMControl.IVMControl.pOneDimensionalRack2Data
        Get
            Return m_OneDimensionalRack2Data
        End Get
        Set(ByVal Value() As String)
            m_OneDimensionalRack2Data = Value
        End Set
    End Property
    Public Property pOneDimensionalRack3Data() As String() Implements IVMControl.IVMControl.pOneDimensionalRack3Data
        Get
            Return m_OneDimensionalRack3Data
        End Get
        Set(ByVal Value() As String)
            m_OneDimensionalRack3Data = Value
        End Set
    End Property

    ''' <summary>
    ''' The two-dimensional per-rack writers likewise ignore the current rack selection.
    ''' </summary>
    Public Property pRack1Data() As String(,) Implements IVMControl.IVMControl.pRack1Data
        Get
            Return m_Rack1Data
        End Get
        Set(ByVal Value(,) As String)
            m_Rack1Data = Value
        End Set
    End Property
    Public Property pRack2Data() As String(,) Implements IVMControl.IVMControl.pRack2Data
        Get
            Return m_Rack2Data
        End Get
        Set(ByVal Value(,) As String)
            m_Rack2Data = Value
        End Set
    End Property
    Public Property pRack3Data() As String(,) Implements IVMControl.IVMControl.pRack3Data
        Get
            Return m_Rack3Data
        End Get
        Set(ByVal Value(,) As String)
            m_Rack3Data = Value
        End Set
    End Property

    ''' <summary>
    ''' Per-rack pass/fail results. No rack-aware getter reads them, so clients must use these
    ''' directly.
    ''' </summary>
    Public Property pbPassFailCheckStatus1() As Boolean Implements IVMControl.IVMControl.pbPassFailCheckStatus1
        Get
            Return m_bPassFailCheckStatus1
        End Get
        Set(ByVal Value As Boolean)
            m_bPassFailCheckStatus1 = Value
        End Set
    End Property
    Public Property pbPassFailCheckStatus2() As Boolean Implements IVMControl.IVMControl.pbPassFailCheckStatus2
        Get
            Return m_bPassFailCheckStatus2
        End Get
        Set(ByVal Value As Boolean)
            m_bPassFailCheckStatus2 = Value
        End Set
    End Property
    Public Property pbPassFailCheckStatus3() As Boolean Implements IVMControl.IVMControl.pbPassFailCheckStatus3
        Get
            Return m_bPassFailCheckStatus3
        End Get
        Set(ByVal Value As Boolean)
            m_bPassFailCheckStatus3 = Value
        End Set
    End Property

    ''' <summary>
    ''' Source values for nNumberExpected when racks 1-3 are selected.
    ''' </summary>
    Public Property pnNumberExpected1() As Integer Implements IVMControl.IVMControl.pnNumberExpected1
        Get
            Return m_nNumberExpected1
        End Get
        Set(ByVal Value As Integer)
            m_nNumberExpected1 = Value
        End Set
    End Property
    Public Property pnNumberExpected2() As Integer Implements IVMControl.IVMControl.pnNumberExpected2
        Get
            Return m_nNumberExpected2
        End Get
        Set(ByVal Value As Integer)
            m_nNumberExpected2 = Value
        End Set
    End Property
    Public Property pnNumberExpected3() As Integer Implements IVMControl.IVMControl.pnNumberExpected3
        Get
            Return m_nNumberExpected3
        End Get
        Set(ByVal Value As Integer)
            m_nNumberExpected3 = Value
        End Set
    End Property

    ''' <summary>
    ''' Source values for nNumberFound when racks 1-3 are selected.
    ''' </summary>
    Public Property pnNumberFound1() As Integer Implements IVMControl.IVMControl.pnNumberFound1
        Get
            Return m_nNumberFound1
        End Get
        Set(ByVal Value As Integer)
            m_nNumberFound1 = Value
        End Set
    End Property
    Public Property pnNumberFound2() As Integer Implements IVMControl.IVMControl.pnNumberFound2
        Get
            Return m_nNumberFound2
        End Get
        Set(ByVal Value As Integer)
            m_nNumberFound2 = Value
        End Set
    End Property
    Public Property pnNumberFound3() As Integer Implements IVMControl.IVMControl.pnNumberFound3
        Get
            Return m_nNumberFound3
        End Get
        Set(ByVal Value As Integer)
            m_nNumberFound3 = Value
        End Set
    End Property

    ''' <summary>
    ''' Performs no read itself. Callers see an outcome only after the handling side writes the
    ''' p-properties, for example pReadComplete, which ReadComplete then reports once.
    ''' </summary>
    Public Sub Read() Implements IVMControl.IVMControl.Read
        RaiseEvent LibCalled("Read")
    End Sub

    ''' <summary>
    ''' Raises "LoadUI" only; completion shows up through UILoaded once pUILoaded is set.
    ''' </summary>
    Public Sub LoadUI() Implements IVMControl.IVMControl.LoadUI
        RaiseEvent LibCalled("LoadUI")
    End Sub

    ''' <summary>
    ''' Raises "SaveImages" only; nothing here reports success or failure.
    ''' </summary>
    Public Sub SaveImages() Implements IVMControl.IVMControl.SaveImages
        RaiseEvent LibCalled("SaveImages")
    End Sub

    ''' <summary>
    ''' The event text is spelled "ShutDown" with a capital D, unlike the method name, so handlers
    ''' matching on the string must use that spelling.
    ''' </summary>
    Public Sub Shutdown() Implements IVMControl.IVMControl.Shutdown
        RaiseEvent LibCalled("ShutDown")
    End Sub

    ''' <summary>
    ''' Raises "Disconnect" only and leaves m_Disconnecting unchanged.
    ''' </summary>
    Public Sub Disconnect() Implements IVMControl.IVMControl.Disconnect
        RaiseEvent LibCalled("Disconnect")
    End Sub

    ''' <summary>
    ''' Raises "Call HelloWorld " with a trailing space, then returns the fixed text whether or not
    ''' any handler ran.
    ''' </summary>
    Public Function HelloWorld() As String Implements IVMControl.IVMControl.HelloWorld
        RaiseEvent LibCalled("Call HelloWorld ")
        Return "Hello World"
    End Function

    ''' <summary>
    ''' Same as HelloWorld but returns nothing; the event text again ends in a space.
    ''' </summary>
    Public Sub HelloWorldMethod() Implements IVMControl.IVMControl.HelloWorldMethod
        RaiseEvent LibCalled("Call HelloWorldMethod ")
    End Sub
#End Region

    ''' <summary>
    ''' COM clients can create a ComClass only through a public parameterless constructor, so this
    ''' one must stay; all fields take their declared initial values here.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
End Class
