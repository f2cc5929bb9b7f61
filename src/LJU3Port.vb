Public Class LJU3Port

    ''' <summary>
    ''' Values must match LJU3.dPorts. StateChange sends the value as a Byte that LJU3 uses as an
    ''' array index, and eDI receives it as the channel number.
    ''' </summary>
    Public Enum dPorts
        'enum values for LJU3
        FIO0 = 0
        FIO1 = 1
        FIO2 = 2
        FIO3 = 3
        FIO4 = 4
        FIO5 = 5
        FIO6 = 6
        FIO7 = 7
        EIO0 = 8
        EIO1 = 9
        EIO2 = 10
        EIO3 = 11
        EIO4 = 12
        EIO5 = 13
        EIO6 = 14
        EIO7 = 15
        CIO0 = 16
        CIO1 = 17
        CIO2 = 18
        CIO3 = 19
    End Enum

    Public Event StateChange(ByVal _PortID As Byte, ByVal status As Boolean, ByVal _TimeInState As System.TimeSpan)


    'private communications parameters
    Private iHandle As Integer

    'Private parameters for state and filtering the inputs.
    Private _CurrentSkipCounter As Byte = 0
    Private _CurrentDebounce As Byte = 0
    Private _CurrentState As Boolean
    Private _ReportedState As Boolean
    Private _StateStartTime As Date
    Private _PortID As dPorts
    Private _PortType As String
    Private _Direction As String
    Private _DeBounceCycles As Byte
    Private _SkipCounter As Byte = 0
    Private _Active As Boolean = True
    Private _TimeInState As TimeSpan
    Private _CyclesInState As Long


    ' These constructors are designed to force you to set the port ID and PortCount ID.
    ' Default, Port ID, Skip Counter, DeBounce
    '=====================
    ' Constructors
    '=====================
    Public Sub New(ByRef pHandle As Integer)
        ' Without PortNum, _PortID stays 0 (FIO0). With DebounceCycles left at 0, a change is
        ' reported on the first differing read.
        iHandle = pHandle
        _StateStartTime = Now
    End Sub
    Public Sub New(ByRef pHandle As Integer, ByVal PortNum As Byte)
        _PortID = PortNum
        iHandle = pHandle
        _StateStartTime = Now
    End Sub
    Public Sub New(ByRef pHandle As Integer, ByVal PortNum As Byte, ByVal SkipCounter As Byte)
        iHandle = pHandle
        _PortID = PortNum
        _SkipCounter = SkipCounter
        _StateStartTime = Now
    End Sub
    Public Sub New(ByRef pHandle As Integer, ByVal PortNum As Byte, ByVal SkipCounter As Byte, ByVal DebounceCycleCount As Byte)
        iHandle = pHandle
        _PortID = PortNum
        _SkipCounter = SkipCounter
        _DeBounceCycles = DebounceCycleCount
        _StateStartTime = Now
    End Sub
    ''' <summary>
    ''' Only this constructor sets Active; the others leave it True.
    ''' </summary>
    Public Sub New(ByRef pHandle As Integer, ByVal _Config As U3Config)
        iHandle = pHandle
        _PortID = _Config.PortID
        _SkipCounter = _Config.SkipCounter
        _DeBounceCycles = _Config.DebounceCount
        _Active = _Config.Active
        _StateStartTime = Now
    End Sub

    '=====================
    'Getters and Setters
    '=====================
    Public Property PortID() As dPorts
        Get
            Return _PortID
        End Get
        Set(ByVal value As dPorts)
            _PortID = value
        End Set
    End Property
    Public Property PortType() As String
        Get
            Return _PortType
        End Get
        Set(ByVal value As String)
            _PortType = value
        End Set
    End Property
    Public Property Direction() As String
        Get
            Return _Direction
        End Get
        Set(ByVal value As String)
            _Direction = value
        End Set
    End Property
    Public Property DeBounceCycles() As Byte
        Get
            Return _DeBounceCycles
        End Get
        Set(ByVal value As Byte)
            _DeBounceCycles = value
        End Set
    End Property
    Public Property SkipCounter() As Byte
        Get
            Return _SkipCounter
        End Get
        Set(ByVal value As Byte)
            _SkipCounter = value
        End Set
    End Property
    Public Property Active() As Boolean
        Get
            Return _Active
        End Get
        Set(ByVal value As Boolean)
            _Active = value
        End Set
    End Property
    ''' <summary>
    ''' Recomputed from Now on every read.
    ''' </summary>
    Public ReadOnly Property TimeInState() As TimeSpan
        Get
            _TimeInState = Now - _StateStartTime
            Return _TimeInState
        End Get
    End Property
    ''' <summary>
    ''' Counts every Process call while active, skipped calls included, not only actual reads.
    ''' </summary>
    Public ReadOnly Property CyclesInState() As Long
        Get
            Return _CyclesInState
        End Get
    End Property
    Public ReadOnly Property Status() As Boolean
        'Only return a status after the debounce criteria is met.
        Get
            Return _ReportedState
        End Get
    End Property
    '=====================

    Public Sub Process()

        'Performs a Read of the port.
        'Raises StateChange if there was a state change, otherwise the Status keeps the last reported state.
        Dim Incoming As Boolean
        ' An inactive port does no read and leaves every counter unchanged, CyclesInState
        ' included.
        If Not Active Then
            Exit Sub
        End If

        ' Reads happen once every SkipCounter+1 calls. With SkipCounter 2 the calls go read, skip,
        ' skip, read. The Byte is decremented only when above 0, so it never wraps. _CurrentState
        ' starts False, so a line already True is treated as a transition on its first read.
        If _CurrentSkipCounter <= 0 Then

            'check for incoming.
            LabJack.LabJackUD.LJUD.eDI(iHandle, _PortID, Incoming)
            'see if we need to take action based on the last state
            If Incoming <> _CurrentState Then
                'okay, there's a transition, lets do some work..
                If _DeBounceCycles = 0 Then
                    'No debounce expected, flag a state change to check for alarm condition
                    _ReportedState = Incoming
                    _CurrentState = Incoming
                    _CyclesInState = 1
                    ' _StateStartTime is reset before raising, so the TimeInState sent is measured
                    ' from this change and is close to zero.
                    _StateStartTime = Now
                    RaiseEvent StateChange(_PortID, Incoming, TimeInState)
                Else
                    'Existing debounce process not complete, wait for it to settle.
                    'Reset debounce counter, and just set the current state, don't report...
                    _CurrentDebounce = _DeBounceCycles
                    ' Any differing read reloads the counter, so the line must read the same value
                    ' for DebounceCycles further reads before it is reported. With DebounceCycles
                    ' 3, a change seen on read 1 is reported on read 4. A bounce back to the
                    ' already reported value also restarts the count, and that value is raised
                    ' again once it settles.
                    _CurrentState = Incoming
                End If
            Else
                'No transitions, check for debounce work...
                If _DeBounceCycles > 0 AndAlso _CurrentDebounce > 0 Then
                    'Debounce must be running, check the count
                    _CurrentDebounce -= 1
                    ' The counter was above 0 before the decrement, so it stops at 0 without
                    ' wrapping.
                    If _CurrentDebounce <= 0 Then
                        'We have a state change!!!
                        ' This update will keep the debounce calculation as the top priority being driven at the same polling rate.
                        _ReportedState = Incoming
                        _CurrentState = Incoming
                        _CyclesInState = 1
                        _StateStartTime = Now
                        RaiseEvent StateChange(_PortID, Incoming, TimeInState)
                    End If
                End If
            End If

            'reset Skip counter
            _CurrentSkipCounter = SkipCounter

        Else

            'decrement the SkipCounter
            _CurrentSkipCounter = _CurrentSkipCounter - 1

        End If

        'keep track of cycles in state. 
        _CyclesInState += 1

    End Sub


End Class
