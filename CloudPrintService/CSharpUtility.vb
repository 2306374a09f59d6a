Imports System.Net.NetworkInformation

Namespace CSharpUtility

    ''' <summary>
    ''' Tells the handlers of NetworkStatus.AvailabilityChanged whether any network is up.
    ''' </summary>
    Public Class NetworkStatusChangedArgs
        Inherits EventArgs

        Public ReadOnly IsAvailable As Boolean

        Public Sub New(ByVal IsAvailable As Boolean)
            Me.IsAvailable = IsAvailable
        End Sub
    End Class

    ''' <summary>
    ''' Passes on the system's network availability changes as one shared event. The system
    ''' event is joined the first time a handler is added.
    ''' </summary>
    Public Class NetworkStatus

        Public Shared Event AvailabilityChanged As EventHandler(Of NetworkStatusChangedArgs)

        Shared Sub New()
            AddHandler NetworkChange.NetworkAvailabilityChanged, AddressOf OnNetworkAvailabilityChanged
        End Sub

        Private Shared Sub OnNetworkAvailabilityChanged(ByVal sender As Object, ByVal e As NetworkAvailabilityEventArgs)
            RaiseEvent AvailabilityChanged(Nothing, New NetworkStatusChangedArgs(e.IsAvailable))
        End Sub

    End Class

End Namespace
