' Plays the library's caller. Arguments: [DebounceCount [SkipCounter]] for every line.
' Each line of standard input is one poll: 20 characters for FIO0..CIO3, '1' high, anything else low.
Module Program

    ''' <summary>
    ''' Builds twenty configs for port indexes 0 to 19, each alarming when its line goes high; CByte
    ''' throws if an argument isn't a number from 0 to 255.
    ''' </summary>
    Sub Main(ByVal args As String())
        Dim Handle As Integer = 1
        Dim Config As New List(Of U3Config)
        For i As Integer = 0 To 19
            Config.Add(New U3Config With {.PortID = i, .Active = True, .AlarmState = True,
                .AlarmAction = "alarm", .SafeAction = "clear",
                .DebounceCount = If(args.Length > 0, CByte(args(0)), 0),
                .SkipCounter = If(args.Length > 1, CByte(args(1)), 0)})
        Next
        Dim Device As New LJU3(Handle, Config)
        ' The handler is attached before the first Process, so changes seen on the first poll are
        ' reported.
        AddHandler Device.ChangeStatus, AddressOf Report

        Dim Levels As String = Console.ReadLine()
        Do Until Levels Is Nothing
            For i As Integer = 0 To 19
                ' The length check leaves lines past the end of a short input low; for example,
                ' "1" drives only FIO0 high.
                LJUD.SetLine(Handle, i, i < Levels.Length AndAlso Levels(i) = "1"c)
            Next
            Device.Process()
            Levels = Console.ReadLine()
        Loop
        Console.WriteLine("Watchdog " & Device.Watchdog())
    End Sub

    Private Sub Report(ByVal Status() As Boolean, ByVal SetAction() As String)
        For i As Integer = 0 To 19
            ' Only ports with a non-empty action are printed, named through the dPorts enum.
            If SetAction(i) <> "" Then Console.WriteLine(CType(i, LJU3.dPorts).ToString() & " " & Status(i) & " " & SetAction(i))
        Next
    End Sub

End Module
