' Stand-in for the shell's infrastructure assembly (BelneLia.EDR.Infrastructure): the zoom
' interface that a drawing offers to the shell, and the argument of its zoom event.
Namespace BelneLia.EDR.Infrastructure.Interfaces

    Public Interface IShellZoomable
        ReadOnly Property SupportsZoom As Boolean
        ReadOnly Property CurrentZoomFactor As Double
        Sub Zoom(ByVal oldValue As Double, ByVal newValue As Double)
        Sub ZoomToFit()
        Event ShellZoomChanged(ByVal Sender As Object, ByVal e As Events.ShellZoomChangedEventArgs)
    End Interface

End Namespace

Namespace BelneLia.EDR.Infrastructure.Events

    Public Class ShellZoomChangedEventArgs
        Inherits EventArgs

        Public Sub New(ByVal zoomToSet As Double)
            Me.ZoomToSet = zoomToSet
        End Sub

        Public ReadOnly Property ZoomToSet As Double
    End Class

End Namespace
