''' <summary>
''' The deferred command queue. Excel events must not change the sheet while Excel is still busy
''' with them, so they queue a command here; the Tags window's Timer1 then calls timerCall, which
''' hands each command, in order, to updateCellsAfterLookup.doMessage.
''' </summary>
Public Class zprocessMessage

    ''' <summary>
    ''' Address of the selected cell, kept by SelectionChanged.
    ''' </summary>
    Public currentCellPos As String = ""

    Private Class queuedCommand
        Public Command As String
        Public Data1 As String
        Public Data2 As String
        Public Data3 As String
        Public Data4 As String
    End Class

    Private commands As New Queue(Of queuedCommand)

    Public Sub sendCommand(ByVal Command As String, Optional ByVal Data1 As String = "", Optional ByVal Data2 As String = "", Optional ByVal Data3 As String = "", Optional ByVal Data4 As String = "")
        commands.Enqueue(New queuedCommand With {.Command = Command, .Data1 = Data1, .Data2 = Data2, .Data3 = Data3, .Data4 = Data4})
        windowManager.TurnOnTimer()
    End Sub

    ''' <summary>
    ''' Row and column travel as Data3 and Data4.
    ''' </summary>
    Public Sub sendCommand2(ByVal Command As String, ByVal Data1 As String, ByVal Data2 As String, ByVal row As Long, ByVal col As Long)
        sendCommand(Command, Data1, Data2, CStr(row), CStr(col))
    End Sub

    ''' <summary>
    ''' Runs the commands queued before this call; a command queued while they run (doMessage
    ''' itself sends some) turns the timer on again and runs on the next tick.
    ''' </summary>
    Public Sub timerCall()
        Dim count As Integer = commands.Count
        For i As Integer = 1 To count
            Dim c As queuedCommand = commands.Dequeue()
            updateCellsAfterLookup.doMessage(c.Command, c.Data1, c.Data2, c.Data3, c.Data4)
        Next
    End Sub

End Class
