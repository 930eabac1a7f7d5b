Namespace Global.Trimble.TPS.TpsGisMapControls
    ''' <summary>
    ''' A background export of map layers into a drawing. Setting StatusMessage raises statusUpdate.
    ''' </summary>
    Public Interface IMapBkgrnd
        Event statusUpdate(ByVal sMessage As String)
        Property ExportAllFields As Boolean
        ''' <summary>The names of the layers to draw; a name may be Nothing.</summary>
        Property LayerList As String()
        ''' <summary>Draws a polyline only in the extent that holds its middle point.</summary>
        Property TestPolylineMiddlePoint As Boolean
        Property gridSize As Double
        Property StatusMessage As String
        ''' <summary>Draws the features that meet rect and returns how many entities were drawn.</summary>
        Function createBackgroundVdf(ByVal vd As AxVDProLib5.AxVDPro, ByVal rect As ItpsMapControl.Extents) As Integer
    End Interface

    ''' <summary>
    ''' What the ESRI and Cadcorp exports share: the features of the listed layers drawn from the
    ''' engine's map into the drawing control. Points as points, polylines as polylines, polygons as
    ''' closed polylines, every ring.
    ''' </summary>
    Public MustInherit Class MapBkgrnd
        Implements IMapBkgrnd

        Private ReadOnly engine As GisStandIn.MapView
        Private sStatus As String = ""

        Public Event statusUpdate(ByVal sMessage As String) Implements IMapBkgrnd.statusUpdate
        Public Property ExportAllFields As Boolean Implements IMapBkgrnd.ExportAllFields
        Public Property LayerList As String() = New String() {} Implements IMapBkgrnd.LayerList
        Public Property TestPolylineMiddlePoint As Boolean Implements IMapBkgrnd.TestPolylineMiddlePoint
        Public Property gridSize As Double Implements IMapBkgrnd.gridSize

        Protected Sub New(ByVal mapEngine As GisStandIn.MapView)
            engine = mapEngine
        End Sub

        Public Property StatusMessage As String Implements IMapBkgrnd.StatusMessage
            Get
                Return sStatus
            End Get
            Set(ByVal value As String)
                sStatus = value
                RaiseEvent statusUpdate(value)
            End Set
        End Property

        Public Function createBackgroundVdf(ByVal vd As AxVDProLib5.AxVDPro, ByVal rect As ItpsMapControl.Extents) As Integer Implements IMapBkgrnd.createBackgroundVdf
            Dim env As GisStandIn.Envelope = TpsMapControlBase.toEnvelope(rect)
            Dim iCount As Integer = 0
            For Each layer As GisStandIn.GisLayer In engine.Layers.Where(Function(l) LayerList.Contains(l.Name))
                For Each f As GisStandIn.Feature In layer.FeaturesIn(env)
                    ' A line that crosses tiles is drawn only in the tile that holds its middle point.
                    If f.Kind = GisStandIn.FeatureKind.Polyline AndAlso TestPolylineMiddlePoint AndAlso Not holds(env, middlePoint(f)) Then Continue For
                    If f.Kind = GisStandIn.FeatureKind.Polygon AndAlso f.Parts.Count > 1 Then StatusMessage = "HOLE ENCOUNTERED"
                    For Each part As GisStandIn.Vertex() In f.Parts
                        Dim ent As VDProLib5.vdEntity
                        If f.Kind = GisStandIn.FeatureKind.Point Then
                            ent = vd.ActiveDocument.Entities.AddPoint(part(0).X, part(0).Y)
                        Else
                            ent = vd.ActiveDocument.Entities.AddPolyline(part.SelectMany(Function(v) {v.X, v.Y}).ToArray(), f.Kind = GisStandIn.FeatureKind.Polygon)
                        End If
                        If ExportAllFields Then
                            For i As Integer = 0 To Math.Min(layer.FieldNames.Length, f.Values.Length) - 1
                                ent.Fields(layer.FieldNames(i)) = f.Values(i)
                            Next
                        End If
                        iCount += 1
                    Next
                Next
            Next
            Return iCount
        End Function

        ''' <summary>A tile holds its lower and left edges, so a point lies in one tile only.</summary>
        Private Shared Function holds(ByVal env As GisStandIn.Envelope, ByVal v As GisStandIn.Vertex) As Boolean
            Return v.X >= env.XMin AndAlso v.X < env.XMax AndAlso v.Y >= env.YMin AndAlso v.Y < env.YMax
        End Function

        ''' <summary>The point halfway along the line's length, over all its parts.</summary>
        Private Shared Function middlePoint(ByVal f As GisStandIn.Feature) As GisStandIn.Vertex
            Dim segLength As Func(Of GisStandIn.Vertex, GisStandIn.Vertex, Double) = Function(a, b) Math.Sqrt((b.X - a.X) ^ 2 + (b.Y - a.Y) ^ 2)
            Dim dHalf As Double = f.Parts.Sum(Function(p) Enumerable.Range(1, p.Length - 1).Sum(Function(i) segLength(p(i - 1), p(i)))) / 2
            For Each p As GisStandIn.Vertex() In f.Parts
                For i As Integer = 1 To p.Length - 1
                    Dim dSeg As Double = segLength(p(i - 1), p(i))
                    If dSeg > 0 AndAlso dHalf <= dSeg Then
                        Return New GisStandIn.Vertex With {.X = p(i - 1).X + (p(i).X - p(i - 1).X) * dHalf / dSeg, .Y = p(i - 1).Y + (p(i).Y - p(i - 1).Y) * dHalf / dSeg}
                    End If
                    dHalf -= dSeg
                Next
            Next
            Return f.Parts(0)(0)
        End Function
    End Class

    ''' <summary>The export from the ESRI map engine's map.</summary>
    Public Class EsriBkgrnd
        Inherits MapBkgrnd

        Public Sub New(ByVal mapControl As ESRI.ArcGIS.Controls.AxMapControl)
            MyBase.New(mapControl)
        End Sub
    End Class

    ''' <summary>The export from the Cadcorp SIS map engine's map.</summary>
    Public Class CadcorpBkgrnd
        Inherits MapBkgrnd

        Public Sub New(ByVal mapControl As Trimble.TPS.Controls.TpsSisControls.TpsSisMapControl)
            MyBase.New(mapControl)
        End Sub
    End Class
End Namespace
