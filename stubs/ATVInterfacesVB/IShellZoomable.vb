' Stand-in for the host shell's zoom contract: the shell zooms a control that implements
' IShellZoomable, and the control tells it the factor it set.

Namespace Global.AspenTech.EDR.Infrastructure.Interfaces
    Public Interface IShellZoomable
        ReadOnly Property SupportsZoom As Boolean
        Sub Zoom(ByVal oldValue As Double, ByVal newValue As Double)
        Sub ZoomToFit()
        ReadOnly Property CurrentZoomFactor As Double
    End Interface
End Namespace

Namespace Global.AspenTech.EDR.Infrastructure.Events
    Public Class ShellZoomChangedEventArgs
        Inherits EventArgs

        Public Sub New(ByVal zoomToSet As Double)
            Me.ZoomToSet = zoomToSet
        End Sub

        Public ReadOnly Property ZoomToSet As Double
    End Class
End Namespace
