' Stand-in for SolidWorks.Interop.swpublished: the add-in interface that the host calls.
Namespace SolidWorks.Interop.swpublished

    Public Interface SwAddin
        Function ConnectToSW(ThisSW As Object, Cookie As Integer) As Boolean
        Function DisconnectFromSW() As Boolean
    End Interface

End Namespace
