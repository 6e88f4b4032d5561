Imports System.ServiceModel

Partial Public Class LoaderSession

    ''' <summary>
    ''' Each server call opens its own proxy (a ClientBase), and closes it here when the call is
    ''' done.
    ''' </summary>
    Private Sub CloseProxy(rzProxy As Object)
        CType(rzProxy, ICommunicationObject).Close()
    End Sub

    ''' <summary>
    ''' After a failed call the channel may be faulted, so it is aborted rather than closed.
    ''' </summary>
    Private Sub AbortProxy(rzProxy As Object)
        CType(rzProxy, ICommunicationObject).Abort()
    End Sub

End Class
