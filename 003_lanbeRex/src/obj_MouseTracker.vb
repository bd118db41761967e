' Re-raises each mouse-down reported to this callback as OnMouseEvent, after the base handler
' runs.
Option Explicit On
Imports Rhino.UI


Public NotInheritable Class obj_MouseTracker
    Inherits MouseCallback


    Protected Overrides Sub OnMouseDown(e As MouseCallbackEventArgs)
        MyBase.OnMouseDown(e)

        RaiseEvent OnMouseEvent(e)
    End Sub


    Public Event OnMouseEvent(e As MouseCallbackEventArgs)

End Class
