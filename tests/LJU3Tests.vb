' Each test drives its own handle on the stand-in device, so tests don't share lines.
Public Class LJU3Tests

    ''' <summary>
    ''' Each action string carries its port index, so an assertion can tell which port an action
    ''' came from; for example, EIO2 is index 10, giving "alarm10".
    ''' </summary>
    Private Shared Function Configs() As List(Of U3Config)
        Dim Config As New List(Of U3Config)
        For i As Integer = 0 To 19
            Config.Add(New U3Config With {.PortID = i, .Active = True, .AlarmState = True,
                .AlarmAction = "alarm" & i, .SafeAction = "safe" & i})
        Next
        Return Config
    End Function

    ' ChangeStatus hands over LJU3's own arrays, so each raise is copied.
    Private Shared Function Watch(ByVal Device As LJU3) As List(Of (Status As Boolean(), SetAction As String()))
        Dim Raised As New List(Of (Status As Boolean(), SetAction As String()))
        AddHandler Device.ChangeStatus, Sub(Status, SetAction) Raised.Add((CType(Status.Clone(), Boolean()), CType(SetAction.Clone(), String())))
        Return Raised
    End Function

    <Fact>
    Public Sub LineGoingHighGivesAlarmActionAndGoingLowGivesSafeAction()
        Dim Handle As Integer = 101
        Dim Device As New LJU3(Handle, Configs())
        Dim Raised = Watch(Device)
        LJUD.SetLine(Handle, LJU3.dPorts.EIO2, True)
        Device.Process()
        Assert.True(Raised.Single().Status(LJU3.dPorts.EIO2))
        ' Every port other than EIO2 is expected to have an empty action in the same raise.
        Dim Expected = Enumerable.Repeat("", 20).ToArray()
        Expected(LJU3.dPorts.EIO2) = "alarm10"
        Assert.Equal(Expected, Raised.Single().SetAction)

        Raised.Clear()
        ' A second pass with no line change raises nothing, so ChangeStatus fires only on a
        ' change.
        Device.Process()
        Assert.Empty(Raised)

        LJUD.SetLine(Handle, LJU3.dPorts.EIO2, False)
        Device.Process()
        Assert.False(Raised.Single().Status(LJU3.dPorts.EIO2))
        Assert.Equal("safe10", Raised.Single().SetAction(LJU3.dPorts.EIO2))
    End Sub

    <Fact>
    Public Sub TwoLinesChangingInOnePassGiveOneChangeStatus()
        Dim Handle As Integer = 102
        Dim Device As New LJU3(Handle, Configs())
        LJUD.SetLine(Handle, LJU3.dPorts.FIO0, True)
        LJUD.SetLine(Handle, LJU3.dPorts.CIO3, True)
        ' Both lines are already high before the first Process, so that pass sees two changes and
        ' reports them together in a single raise.
        Dim Raised = Watch(Device)
        Device.Process()
        Dim Change = Raised.Single()
        Assert.Equal("alarm0", Change.SetAction(LJU3.dPorts.FIO0))
        Assert.Equal("alarm19", Change.SetAction(LJU3.dPorts.CIO3))
        ' Exactly the two driven ports are reported high; the other eighteen stay low.
        Assert.Equal(2, Change.Status.Count(Function(s) s))
    End Sub

    <Fact>
    Public Sub WatchdogCountsEveryProcess()
        ' No line changes here, yet the count still rises with each Process: three calls give 3 as
        ' a Long.
        Dim Device As New LJU3(103, Configs())
        For Poll As Integer = 1 To 3
            Device.Process()
        Next
        Assert.Equal(3L, Device.Watchdog())
    End Sub

End Class
