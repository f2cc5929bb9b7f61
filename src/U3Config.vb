Imports LabJack.LabJackUD

Public Class U3Config

    ''' <summary>
    ''' U3 Configuration Class
    ''' </summary>

    Enum dPorts
        'digital ports
        FIO0 = 0
        FIO1 = 1
        FIO2 = 2
        FIO3 = 3
        FIO4 = 4
        FIO5 = 5
        FIO6 = 6
        FIO7 = 7
        ''' <summary>
        ''' EIO numbering continues at 8 after FIO7, so the values run without gaps from 0 to 19.
        ''' </summary>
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

    Public Property PortID As dPorts
    ''' <summary>
    ''' Plain strings, so any text is accepted here.
    ''' </summary>
    Public Property PortType As String '  digital/analog
    Public Property Direction As String ' input/output
    ''' <summary>
    ''' Byte limits this to 0 to 255; adding past 255 throws OverflowException unless integer
    ''' overflow checks are turned off.
    ''' </summary>
    Public Property DebounceCount As Byte ' how many times it was sampled low at < 50ms interval
    Public Property SkipCounter As Byte 'how many times to ignore 
    Public Property Active As Boolean ' digital high or low
    Public Property AlarmState As Boolean 'what is the alarm state()
    Public Property Description As String
    Public Property HSCode As String ' high speed code, see u3 docs
    Public Property AlarmAction As String 'what to do when alarm occurs
    Public Property SafeAction As String 'what to do if alarm not occur
    Public Property AlarmLabel As String '"Oily"
    Public Property SafeLabel As String ' "Clear"
    Public Property UnKnownLabel As String 'when the state is unknown


End Class
