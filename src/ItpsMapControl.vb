Namespace Global.Trimble.TPS.TpsGisMapControls
    ''' <summary>
    ''' What the main form asks of a map control, whichever GIS engine it hosts. Layers are counted
    ''' from 0 in the map's order.
    ''' </summary>
    Public Interface ItpsMapControl
        Structure Extents
            Public xMin As Double
            Public yMin As Double
            Public xMax As Double
            Public yMax As Double
        End Structure

        ''' <summary>A layer file, or a map document whose layers are all added.</summary>
        Sub addLayerFromFile(ByVal sFile As String)
        ReadOnly Property layerCount As Integer
        Function getLayerName(ByVal iLayer As Integer) As String
        Property LayerVisibility(ByVal iLayer As Integer) As Boolean
        Sub deleteLayer(ByVal iLayer As Integer)
        ''' <summary>The filter for the Add dialog.</summary>
        Function getLayerFilterList() As String
        Function getFullExtents() As Extents
        Function getCurrentExtents() As Extents
        ''' <summary>How many features of the named layers meet the extents; a name may be Nothing.</summary>
        Function getNumEntities(ByVal rect As Extents, ByVal sLayerNames() As String) As Integer
        ''' <summary>
        ''' Without zoom, the distinct values of the field that start with the text; with zoom, the
        ''' map is zoomed to the features whose value is the text. Never Nothing.
        ''' </summary>
        Function search(ByVal sLayer As String, ByVal sField As String, ByVal sText As String, ByVal bZoom As Boolean) As String()
        Sub showHelpInfo()
    End Interface
End Namespace
