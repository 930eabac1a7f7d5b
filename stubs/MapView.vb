' Stand-in: the map view that the ESRI and Cadcorp map engine stand-ins share. It keeps the
' layers in order, the current view extent, paints the visible layers plainly and shows an about
' box. Loading a layer file or map document sets the view to the full extent.
Namespace GisStandIn
    Public Class MapView
        Inherits Control

        Private Shared ReadOnly colours() As Color = {Color.Blue, Color.Green, Color.Red, Color.Purple, Color.Brown}
        Private ReadOnly sAbout As String
        Private _extent As Envelope
        Public ReadOnly Layers As New List(Of GisLayer)

        Public Sub New(ByVal sAboutText As String)
            sAbout = sAboutText
            BackColor = Color.White
            DoubleBuffered = True
        End Sub

        Public Sub AddLayerFromFile(ByVal sFile As String)
            Layers.AddRange(GisLayer.ReadAll(sFile))
            Extent = FullExtent
        End Sub

        Public Sub DeleteLayer(ByVal i As Integer)
            Layers.RemoveAt(i)
            Invalidate()
        End Sub

        Public ReadOnly Property FullExtent As Envelope
            Get
                Return Envelope.Around(Layers.SelectMany(Function(l) l.Features))
            End Get
        End Property

        Public Property Extent As Envelope
            Get
                Return _extent
            End Get
            Set(ByVal value As Envelope)
                _extent = value
                Invalidate()
            End Set
        End Property

        Public Sub AboutBox()
            MessageBox.Show(sAbout, "About")
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            ' The view extent is fitted into the middle of the window, y upwards; a point-sized extent
            ' gets one unit.
            Dim dWidth As Double = Math.Max(_extent.XMax - _extent.XMin, 1)
            Dim dHeight As Double = Math.Max(_extent.YMax - _extent.YMin, 1)
            Dim dScale As Double = Math.Min((ClientSize.Width - 10) / dWidth, (ClientSize.Height - 10) / dHeight)
            If dScale <= 0 Then Return
            Dim dLeft As Double = (ClientSize.Width - dWidth * dScale) / 2
            Dim dBottom As Double = (ClientSize.Height + dHeight * dScale) / 2
            Dim toScreen As Func(Of Vertex, PointF) = Function(v) New PointF(CSng(dLeft + (v.X - _extent.XMin) * dScale), CSng(dBottom - (v.Y - _extent.YMin) * dScale))
            For i As Integer = 0 To Layers.Count - 1
                If Not Layers(i).Visible Then Continue For
                Using pen As New Pen(colours(i Mod colours.Length), 2)
                    For Each f As Feature In Layers(i).Features
                        For Each part As Vertex() In f.Parts
                            Dim pts() As PointF = part.Select(toScreen).ToArray()
                            If f.Kind = FeatureKind.Point OrElse pts.Length = 1 Then
                                e.Graphics.FillEllipse(pen.Brush, pts(0).X - 3, pts(0).Y - 3, 6, 6)
                            ElseIf f.Kind = FeatureKind.Polygon Then
                                e.Graphics.DrawPolygon(pen, pts)
                            Else
                                e.Graphics.DrawLines(pen, pts)
                            End If
                        Next
                    Next
                End Using
            Next
        End Sub
    End Class
End Namespace
