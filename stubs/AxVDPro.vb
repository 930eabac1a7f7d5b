' Stand-in for the VectorDraw drawing control, which can't be had here. It keeps the entities
' drawn into its document and saves them as plain text:
'   VDF vdFileVersion_R14_D12                   the file version asked for
'   VIEW xmin ymin xmax ymax                     the view that Zoom("ALL") set
'   POINT x,y | NAME=value | ...                 an entity: kind, x,y vertices, then its fields
'   POLYLINE x,y x,y ...                         CLOSEDPOLYLINE for a closed one
Imports System.Globalization

Namespace AxVDProLib5
    Public Class AxVDPro
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        Public Property OcxState As AxHost.State
        Public ReadOnly ActiveDocument As New VDProLib5.vdDocument
        Public ReadOnly CommandAction As New VDProLib5.vdCommandAction(ActiveDocument)

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace

Namespace VDProLib5
    Public Enum VdConstFileVer
        vdFileVersion_R14_D12
    End Enum

    Public Class vdEntity
        Public Kind As String
        Public Coordinates() As Double
        Public ReadOnly Fields As New Dictionary(Of String, String)
    End Class

    Public Class vdEntities
        Inherits List(Of vdEntity)

        Public Sub EraseAll()
            Clear()
        End Sub

        Public Function AddPoint(ByVal x As Double, ByVal y As Double) As vdEntity
            Return addEntity("POINT", New Double() {x, y})
        End Function

        ''' <summary>Coordinates are x, y pairs one after the other.</summary>
        Public Function AddPolyline(ByVal coordinates() As Double, ByVal bClosed As Boolean) As vdEntity
            Return addEntity(If(bClosed, "CLOSEDPOLYLINE", "POLYLINE"), coordinates)
        End Function

        Private Function addEntity(ByVal sKind As String, ByVal coordinates() As Double) As vdEntity
            Dim ent As New vdEntity With {.Kind = sKind, .Coordinates = coordinates}
            Add(ent)
            Return ent
        End Function
    End Class

    Public Class vdDocument
        Public ReadOnly Entities As New vdEntities
        Public View() As Double = {0, 0, 0, 0}

        ''' <summary>Throws when the file can't be written.</summary>
        Public Sub SaveAs(ByVal sFile As String, ByVal version As VdConstFileVer)
            Dim inv As CultureInfo = CultureInfo.InvariantCulture
            Using SW As New IO.StreamWriter(sFile, False)
                SW.WriteLine("VDF " & version.ToString())
                SW.WriteLine("VIEW " & String.Join(" ", View.Select(Function(d) d.ToString(inv))))
                For Each ent As vdEntity In Entities
                    Dim sLine As String = ent.Kind
                    For i As Integer = 0 To ent.Coordinates.Length - 2 Step 2
                        sLine &= " " & ent.Coordinates(i).ToString(inv) & "," & ent.Coordinates(i + 1).ToString(inv)
                    Next
                    For Each field As KeyValuePair(Of String, String) In ent.Fields
                        sLine &= " | " & field.Key & "=" & field.Value
                    Next
                    SW.WriteLine(sLine)
                Next
            End Using
        End Sub
    End Class

    Public Class vdCommandAction
        Private ReadOnly document As vdDocument

        Public Sub New(ByVal doc As vdDocument)
            document = doc
        End Sub

        ''' <summary>"ALL" sets the view to the extent of the document's entities.</summary>
        Public Sub Zoom(ByVal sWhat As String, ByVal sArg1 As String, ByVal sArg2 As String)
            If sWhat <> "ALL" OrElse document.Entities.Count = 0 Then Return
            Dim xs = document.Entities.SelectMany(Function(e) e.Coordinates.Where(Function(d, i) i Mod 2 = 0))
            Dim ys = document.Entities.SelectMany(Function(e) e.Coordinates.Where(Function(d, i) i Mod 2 = 1))
            document.View = {xs.Min(), ys.Min(), xs.Max(), ys.Max()}
        End Sub
    End Class
End Namespace
