' Stand-in for LabJack's UD driver and the U3 it talks to, which can't be had here: each handle
' holds 20 digital lines (FIO0..CIO3), all low at first. SetLine plays the wiring, eDI reads a line.
Imports System.Collections.Concurrent

Public Class LJUD

    Private Shared ReadOnly Lines As New ConcurrentDictionary(Of Integer, Boolean())

    Public Shared Sub eDI(ByVal Handle As Integer, ByVal Channel As Integer, ByRef State As Boolean)
        State = LinesOf(Handle)(Channel)
    End Sub

    Public Shared Sub SetLine(ByVal Handle As Integer, ByVal Channel As Integer, ByVal State As Boolean)
        LinesOf(Handle)(Channel) = State
    End Sub

    Private Shared Function LinesOf(ByVal Handle As Integer) As Boolean()
        Return Lines.GetOrAdd(Handle, Function(h) New Boolean(19) {})
    End Function

End Class
