' SHELL - to be filled by issue 5.
Namespace QBAMerchantHandler
    <System.Runtime.InteropServices.ProgId("QBAMerchantHandler.EventHandler")> _
    Public Class EventhandlerClass
        Public Sub inform(ByVal eventXML As String)
        End Sub
        Public Sub StartEventTracking()
        End Sub
        Public Sub StopEventTracking()
        End Sub
        Public Sub Shutdown()
        End Sub
        Public Function GetEvent() As String
            Return ""
        End Function
    End Class
End Namespace
