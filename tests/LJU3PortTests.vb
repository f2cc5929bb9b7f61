' Each test drives its own handle on the stand-in device, so tests don't share lines.
Public Class LJU3PortTests

    ''' <summary>
    ''' Records only the Status of each StateChange, in order, so tests can compare the whole
    ''' sequence of reports.
    ''' </summary>
    Private Shared Function Reports(ByVal Port As LJU3Port) As List(Of Boolean)
        Dim Raised As New List(Of Boolean)
        AddHandler Port.StateChange, Sub(PortID, Status, TimeInState) Raised.Add(Status)
        Return Raised
    End Function

    <Fact>
    Public Sub DebounceCountThreeReportsOnTheFourthRead()
        Dim Handle As Integer = 201
        Dim Port As New LJU3Port(Handle, New U3Config With {.PortID = U3Config.dPorts.FIO5, .Active = True, .DebounceCount = 3})
        Dim Raised = Reports(Port)
        LJUD.SetLine(Handle, U3Config.dPorts.FIO5, True)
        ' With DebounceCount 3, the first three reads of the high line report nothing and Status
        ' stays False.
        For Read As Integer = 1 To 3
            Port.Process()
        Next
        Assert.Empty(Raised)
        Assert.False(Port.Status)
        Port.Process()
        Assert.Equal({True}, Raised)
        Assert.True(Port.Status)
    End Sub

    <Fact>
    Public Sub SkipCounterTwoReadsSkipsSkipsReads()
        Dim Handle As Integer = 202
        Dim Port As New LJU3Port(Handle, New U3Config With {.PortID = U3Config.dPorts.CIO1, .Active = True, .SkipCounter = 2})
        Dim Raised = Reports(Port)
        LJUD.SetLine(Handle, U3Config.dPorts.CIO1, True)
        ' With SkipCounter 2, the first read reports the high line at once.
        Port.Process()
        Assert.Equal({True}, Raised)
        LJUD.SetLine(Handle, U3Config.dPorts.CIO1, False)
        ' After the line drops, the next two reads are skipped, so Raised is unchanged until the
        ' third read reports False.
        Port.Process()
        Port.Process()
        Assert.Equal({True}, Raised)
        Port.Process()
        Assert.Equal({True, False}, Raised)
    End Sub

    <Fact>
    Public Sub InactivePortReadsNothingAndRaisesNothing()
        Dim Handle As Integer = 203
        Dim Port As New LJU3Port(Handle, New U3Config With {.PortID = U3Config.dPorts.EIO7, .Active = False})
        Dim Raised = Reports(Port)
        ' The line is driven high, but the port is inactive, so Process raises nothing and Status
        ' stays False.
        LJUD.SetLine(Handle, U3Config.dPorts.EIO7, True)
        Port.Process()
        Assert.Empty(Raised)
        Assert.False(Port.Status)
    End Sub

End Class
