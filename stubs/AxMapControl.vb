' Stand-in for the ESRI map engine's map control, which can't be had here: the shared map view
' with its layer file and map document reader (GisLayer.vb).
Namespace ESRI.ArcGIS.Controls
    Public Class AxMapControl
        Inherits GisStandIn.MapView

        Public Sub New()
            MyBase.New("ESRI map control (stand-in)")
        End Sub
    End Class
End Namespace
