''' <summary>
''' Receives QuickBooks' event callbacks. QuickBooks creates its own instance for each callback
''' (CreateObject of the ProgID that subscribe registers) and calls inform, so the events are kept
''' in one queue shared by every instance; MainForm's instance hands them out through GetEvent.
''' </summary>
Namespace QBAMerchantHandler
    <System.Runtime.InteropServices.ProgId("QBAMerchantHandler.EventHandler")> _
    Public Class EventhandlerClass
        Private Shared events As New Queue(Of String)
        Private Shared tracking As Boolean = False

        ''' <summary>Queues one event while tracking is on; events that come while it is off are dropped.</summary>
        Public Sub inform(ByVal eventXML As String)
            SyncLock events
                If tracking Then events.Enqueue(eventXML)
            End SyncLock
        End Sub

        Public Sub StartEventTracking()
            SyncLock events
                tracking = True
            End SyncLock
        End Sub

        Public Sub StopEventTracking()
            SyncLock events
                tracking = False
            End SyncLock
        End Sub

        ''' <summary>Stops tracking and drops the events not yet taken.</summary>
        Public Sub Shutdown()
            SyncLock events
                tracking = False
                events.Clear()
            End SyncLock
        End Sub

        ''' <summary>The next event's XML, "" when none is waiting.</summary>
        Public Function GetEvent() As String
            SyncLock events
                If events.Count = 0 Then Return ""
                Return events.Dequeue()
            End SyncLock
        End Function
    End Class
End Namespace
