Namespace Global.Trimble.TPS.TpsGisMapControls
    ''' <summary>
    ''' What the ESRI and Cadcorp map controls share: the engine's map view hosted docked, and
    ''' ItpsMapControl answered over it.
    ''' </summary>
    Public MustInherit Class TpsMapControlBase
        Inherits UserControl
        Implements ItpsMapControl

        ''' <summary>
        ''' Each derived control passes its own engine here and hands it back through its getter.
        ''' </summary>
        Protected ReadOnly engine As GisStandIn.MapView

        Protected Sub New(ByVal mapEngine As GisStandIn.MapView)
            engine = mapEngine
            ' Docked to fill and added as a child control, the engine's view takes the whole user
            ' control.
            engine.Dock = DockStyle.Fill
            Controls.Add(engine)
        End Sub

        ''' <summary>
        ''' Copies the four bounds field by field. It is Friend so that the background export can
        ''' turn its extents into the engine's envelope.
        ''' </summary>
        Friend Shared Function toEnvelope(ByVal rect As ItpsMapControl.Extents) As GisStandIn.Envelope
            Return New GisStandIn.Envelope With {.XMin = rect.xMin, .YMin = rect.yMin, .XMax = rect.xMax, .YMax = rect.yMax}
        End Function

        Private Shared Function toExtents(ByVal env As GisStandIn.Envelope) As ItpsMapControl.Extents
            Return New ItpsMapControl.Extents With {.xMin = env.XMin, .yMin = env.YMin, .xMax = env.XMax, .yMax = env.YMax}
        End Function

        Public Sub addLayerFromFile(ByVal sFile As String) Implements ItpsMapControl.addLayerFromFile
            ' The engine adds a map document's layers, or the one layer of a layer file, and then
            ' resets the view to the full extent.
            engine.AddLayerFromFile(sFile)
        End Sub

        Public ReadOnly Property layerCount As Integer Implements ItpsMapControl.layerCount
            Get
                Return engine.Layers.Count
            End Get
        End Property

        Public Function getLayerName(ByVal iLayer As Integer) As String Implements ItpsMapControl.getLayerName
            ' iLayer is the position in the engine's layer list, counted from 0. An index outside
            ' 0 to layerCount-1 throws, as a List index does.
            Return engine.Layers(iLayer).Name
        End Function

        Public Property LayerVisibility(ByVal iLayer As Integer) As Boolean Implements ItpsMapControl.LayerVisibility
            Get
                Return engine.Layers(iLayer).Visible
            End Get
            Set(ByVal value As Boolean)
                engine.Layers(iLayer).Visible = value
            End Set
        End Property

        Public Sub deleteLayer(ByVal iLayer As Integer) Implements ItpsMapControl.deleteLayer
            ' The layers after the deleted one each move down one index.
            engine.DeleteLayer(iLayer)
        End Sub

        Public Function getLayerFilterList() As String Implements ItpsMapControl.getLayerFilterList
            ' Only layer files are offered, although the engine also reads .mxd map documents.
            Return "Layer files (*.lyr)|*.lyr"
        End Function

        Public Function getFullExtents() As ItpsMapControl.Extents Implements ItpsMapControl.getFullExtents
            Return toExtents(engine.FullExtent)
        End Function

        Public Function getCurrentExtents() As ItpsMapControl.Extents Implements ItpsMapControl.getCurrentExtents
            Return toExtents(engine.Extent)
        End Function

        Public Function getNumEntities(ByVal rect As ItpsMapControl.Extents, ByVal sLayerNames() As String) As Integer Implements ItpsMapControl.getNumEntities
            ' Each listed layer counts the features whose vertex bounds meet rect. Names must
            ' match exactly, case included, so a Nothing entry matches only a layer with no name.
            ' For example, if Roads has 3 features in rect and Parks has 2, {"Roads", Nothing}
            ' gives 3.
            Return engine.Layers.Where(Function(l) sLayerNames.Contains(l.Name)).Sum(Function(l) l.FeaturesIn(toEnvelope(rect)).Count)
        End Function

        Public Function search(ByVal sLayer As String, ByVal sField As String, ByVal sText As String, ByVal bZoom As Boolean) As String() Implements ItpsMapControl.search
            ' Find takes the first layer with that exact name. A missing layer or field gives an
            ' empty array.
            Dim layer As GisStandIn.GisLayer = engine.Layers.Find(Function(l) l.Name = sLayer)
            Dim iField As Integer = If(layer Is Nothing, -1, Array.IndexOf(layer.FieldNames, sField))
            If iField < 0 Then Return New String() {}
            If bZoom Then
                ' Zoom needs an exact, case-sensitive match. With no match, the extent is left as
                ' it was. The result holds the value once for each matched feature.
                Dim found As List(Of GisStandIn.Feature) = layer.Features.FindAll(Function(f) f.Values(iField) = sText)
                If found.Count > 0 Then engine.Extent = GisStandIn.Envelope.Around(found)
                Return found.Select(Function(f) f.Values(iField)).ToArray()
            End If
            ' The prefix test ignores case but Distinct does not. With the values "Main St", "main
            ' st" and "Mill", the text "MA" returns "Main St" and "main st".
            Return layer.Features.Select(Function(f) f.Values(iField)).Where(Function(s) s.StartsWith(sText, StringComparison.OrdinalIgnoreCase)).Distinct().ToArray()
        End Function

        Public Sub showHelpInfo() Implements ItpsMapControl.showHelpInfo
            engine.AboutBox()
        End Sub
    End Class

    ''' <summary>The map control over the ESRI map engine.</summary>
    Public Class TpsEsriMapControl
        Inherits TpsMapControlBase

        Public Sub New()
            MyBase.New(New ESRI.ArcGIS.Controls.AxMapControl())
        End Sub

        Public Function getEsriMapControl() As ESRI.ArcGIS.Controls.AxMapControl
            ' Gives callers the engine that the constructor made, so they can reach its
            ' engine-specific members.
            Return engine
        End Function
    End Class

    ''' <summary>The map control over the Cadcorp SIS map engine.</summary>
    Public Class TpsCadcorpMapControl
        Inherits TpsMapControlBase

        Public Sub New()
            MyBase.New(New Trimble.TPS.Controls.TpsSisControls.TpsSisMapControl())
        End Sub

        Public Function getCadcorpMapControl() As Trimble.TPS.Controls.TpsSisControls.TpsSisMapControl
            Return engine
        End Function
    End Class
End Namespace
