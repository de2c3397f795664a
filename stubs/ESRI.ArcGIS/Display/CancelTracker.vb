' Part of the ArcObjects stand-in: ESRI.ArcGIS.Display.CancelTracker (nothing here cancels a run).
Namespace ESRI.ArcGIS.Display
    Public Class CancelTrackerClass : Implements esriSystem.ITrackCancel, CancelTracker
        Public Property CheckTime As Integer Implements esriSystem.ITrackCancel.CheckTime
        Public Function [Continue]() As Boolean Implements esriSystem.ITrackCancel.Continue
            Return True
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(CancelTrackerClass))> Public Interface CancelTracker : Inherits esriSystem.ITrackCancel : End Interface
End Namespace
