Public Class LJU3
    Public Enum dPorts
        'enum values for LJU3, four registers for FIO, EIO, CIO, and MIO.
        'Port ID is 8 * FIOEIOCIO + bit offset.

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

    ''' <summary>
    ''' Handlers receive this class's own arrays, not copies, indexed by dPorts value. Both are
    ''' overwritten on the next Process call, so a handler that keeps them must copy them.
    ''' </summary>
    Public Event ChangeStatus(ByVal _Status() As Boolean, ByVal SetAction() As String)

    'Defines events for physical ports - we'll just bind existing routine to their event - simplifies the setup
    Private WithEvents FIO0 As LJU3Port
    Private WithEvents FIO1 As LJU3Port
    Private WithEvents FIO2 As LJU3Port
    Private WithEvents FIO3 As LJU3Port
    Private WithEvents FIO4 As LJU3Port
    Private WithEvents FIO5 As LJU3Port
    Private WithEvents FIO6 As LJU3Port
    Private WithEvents FIO7 As LJU3Port
    Private WithEvents EIO0 As LJU3Port
    Private WithEvents EIO1 As LJU3Port
    Private WithEvents EIO2 As LJU3Port
    Private WithEvents EIO3 As LJU3Port
    Private WithEvents EIO4 As LJU3Port
    Private WithEvents EIO5 As LJU3Port
    Private WithEvents EIO6 As LJU3Port
    Private WithEvents EIO7 As LJU3Port
    Private WithEvents CIO0 As LJU3Port
    Private WithEvents CIO1 As LJU3Port
    Private WithEvents CIO2 As LJU3Port
    Private WithEvents CIO3 As LJU3Port

    ''' <summary>
    ''' The field holds a copy of the handle value taken in the constructor. Later changes to the
    ''' caller's variable do not reach it.
    ''' </summary>
    Private iHandle As Integer             '11_20_2014 - revised to pass by reference, typical behavior for a handle.
    Private _Status() As Boolean
    Private AnyChanges As Boolean = False
    Private _CycleCount As Long = 0
    Private _Config As List(Of U3Config)
    ''' <summary>
    ''' One action per line, indexed 0 to 19. An empty string means the line did not change in this
    ''' pass.
    ''' </summary>
    Private SetAction(19) As String

    ''' <summary>
    ''' Config needs at least 20 entries, with entry i for line i. StateChange uses each entry's
    ''' PortID to index _Status, SetAction and _Config, so the PortID must lie in 0..19 and equal
    ''' the entry's position.
    ''' </summary>
    Public Sub New(ByRef pHandle As Integer, ByVal Config As List(Of U3Config))
        'pass device handle, U3 will assign to each port class the necessary element. Can also handle initiaziation stuff.
        iHandle = pHandle
        _Config = Config
        InitPorts()
        ' Ports raise StateChange only from Process, so no handler runs before this ReDim. Lines
        ' never reported stay False.
        ReDim _Status(19)
    End Sub

    ''' <summary>
    ''' Each port's Process raises StateChange synchronously, so all changes from this pass are
    ''' collected first. Several lines changing in one pass give a single ChangeStatus.
    ''' </summary>
    Public Sub Process()
        'AnyChanges will be set by the events fired from the port object processing
        AnyChanges = False
        _CycleCount += 1

        'clear all current actions...
        For i As Int16 = 0 To 19
            SetAction(i) = ""
        Next i

        'Call all ports to process.
        FIO0.Process()
        FIO1.Process()
        FIO2.Process()
        FIO3.Process()
        FIO4.Process()
        FIO5.Process()
        FIO6.Process()
        FIO7.Process()
        EIO0.Process()
        EIO1.Process()
        EIO2.Process()
        EIO3.Process()
        EIO4.Process()
        EIO5.Process()
        EIO6.Process()
        EIO7.Process()
        CIO0.Process()
        CIO1.Process()
        CIO2.Process()
        CIO3.Process()

        'see if we need to fire the change event.
        If AnyChanges Then
            RaiseEvent ChangeStatus(_Status, SetAction)
        End If

    End Sub

    Public Function Watchdog() As Long
        Return _CycleCount
    End Function

    Private Sub InitPorts()
        'Should create individual ports running through the configuration
        FIO0 = New LJU3Port(iHandle, _Config(dPorts.FIO0))
        FIO1 = New LJU3Port(iHandle, _Config(dPorts.FIO1))
        FIO2 = New LJU3Port(iHandle, _Config(dPorts.FIO2))
        FIO3 = New LJU3Port(iHandle, _Config(dPorts.FIO3))
        FIO4 = New LJU3Port(iHandle, _Config(dPorts.FIO4))
        FIO5 = New LJU3Port(iHandle, _Config(dPorts.FIO5))
        FIO6 = New LJU3Port(iHandle, _Config(dPorts.FIO6))
        FIO7 = New LJU3Port(iHandle, _Config(dPorts.FIO7))
        EIO0 = New LJU3Port(iHandle, _Config(dPorts.EIO0))
        EIO1 = New LJU3Port(iHandle, _Config(dPorts.EIO1))
        EIO2 = New LJU3Port(iHandle, _Config(dPorts.EIO2))
        EIO3 = New LJU3Port(iHandle, _Config(dPorts.EIO3))
        EIO4 = New LJU3Port(iHandle, _Config(dPorts.EIO4))
        EIO5 = New LJU3Port(iHandle, _Config(dPorts.EIO5))
        EIO6 = New LJU3Port(iHandle, _Config(dPorts.EIO6))
        EIO7 = New LJU3Port(iHandle, _Config(dPorts.EIO7))
        CIO0 = New LJU3Port(iHandle, _Config(dPorts.CIO0))
        CIO1 = New LJU3Port(iHandle, _Config(dPorts.CIO1))
        CIO2 = New LJU3Port(iHandle, _Config(dPorts.CIO2))
        CIO3 = New LJU3Port(iHandle, _Config(dPorts.CIO3))
    End Sub

    Private Sub StateChange(ByVal _PortID As Byte, ByVal status As Boolean, ByVal TimeInState As System.TimeSpan) Handles FIO0.StateChange, FIO1.StateChange, FIO2.StateChange, FIO3.StateChange, FIO4.StateChange, FIO5.StateChange, FIO6.StateChange, FIO7.StateChange, EIO0.StateChange, EIO1.StateChange, EIO2.StateChange, EIO3.StateChange, EIO4.StateChange, EIO5.StateChange, EIO6.StateChange, EIO7.StateChange, CIO0.StateChange, CIO1.StateChange, CIO2.StateChange, CIO3.StateChange
        'Event handler to receive state change information from individual ports and cope accordingly. _PortID indicates WHAT port changed. 
        _Status(_PortID) = status
        ' With AlarmState True, a line now reading True gets AlarmAction and one reading False
        ' gets SafeAction.
        If _Config(_PortID).AlarmState = status Then
            SetAction(_PortID) = _Config(_PortID).AlarmAction
        Else
            SetAction(_PortID) = _Config(_PortID).SafeAction
        End If
        AnyChanges = True
    End Sub


End Class
