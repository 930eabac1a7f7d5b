' Stand-in: the layer file and map document reader shared by the stand-ins for the ESRI and
' Cadcorp map engines, which can't be had here. The real formats can't be read, so the stand-ins
' read a plain text form of their own.
'
' A layer file (.lyr), one statement a line; blank lines and lines starting with # are skipped:
'   LAYER Roads                                    the layer's name (else the file's name)
'   FIELDS NAME|CLASS                              its field names
'   POINT 100,200 | Well 1|Water                   a feature: kind, x,y vertices, then its values
'   POLYLINE 0,0 100,100 200,50 | High Street|A    parts are separated by ";"
'   POLYGON 0,0 100,0 100,100 0,100 ; 20,20 40,20 40,40 | Park|Green    further rings are holes
' A map document (.mxd) lists layer files, one a line, relative to the document's folder.
Imports System.Globalization

Namespace GisStandIn
    Public Enum FeatureKind
        Point
        Polyline
        Polygon
    End Enum

    Public Structure Vertex
        Public X As Double
        Public Y As Double
    End Structure

    Public Structure Envelope
        Public XMin, YMin, XMax, YMax As Double

        Public Function Intersects(ByVal other As Envelope) As Boolean
            Return XMin <= other.XMax AndAlso other.XMin <= XMax AndAlso YMin <= other.YMax AndAlso other.YMin <= YMax
        End Function

        ''' <summary>The bounds of the features' vertices; all zero when there are none.</summary>
        Public Shared Function Around(ByVal features As IEnumerable(Of Feature)) As Envelope
            Dim env As Envelope
            Dim bFirst As Boolean = True
            For Each f As Feature In features
                For Each part As Vertex() In f.Parts
                    For Each v As Vertex In part
                        If bFirst OrElse v.X < env.XMin Then env.XMin = v.X
                        If bFirst OrElse v.Y < env.YMin Then env.YMin = v.Y
                        If bFirst OrElse v.X > env.XMax Then env.XMax = v.X
                        If bFirst OrElse v.Y > env.YMax Then env.YMax = v.Y
                        bFirst = False
                    Next
                Next
            Next
            Return env
        End Function
    End Structure

    Public Class Feature
        Public Kind As FeatureKind
        Public ReadOnly Parts As New List(Of Vertex())
        Public Values() As String
    End Class

    Public Class GisLayer
        Public Name As String
        Public FieldNames() As String = New String() {}
        Public Visible As Boolean = True
        Public ReadOnly Features As New List(Of Feature)

        Public Function FeaturesIn(ByVal env As Envelope) As List(Of Feature)
            Return Features.FindAll(Function(f) Envelope.Around({f}).Intersects(env))
        End Function

        Public Shared Function Read(ByVal sFile As String) As GisLayer
            Dim layer As New GisLayer With {.Name = IO.Path.GetFileNameWithoutExtension(sFile)}
            For Each sLine As String In IO.File.ReadAllLines(sFile)
                sLine = sLine.Trim()
                If sLine.Length = 0 OrElse sLine.StartsWith("#") Then Continue For
                Dim iSpace As Integer = (sLine & " ").IndexOf(" ")
                Dim sWord As String = sLine.Substring(0, iSpace).ToUpperInvariant()
                Dim sRest As String = sLine.Substring(iSpace).Trim()
                Select Case sWord
                    Case "LAYER"
                        layer.Name = sRest
                    Case "FIELDS"
                        layer.FieldNames = sRest.Split("|"c).Select(Function(s) s.Trim()).ToArray()
                    Case Else
                        Dim asParts() As String = sRest.Split("|"c)
                        Dim f As New Feature With {.Kind = CType([Enum].Parse(GetType(FeatureKind), sWord, True), FeatureKind)}
                        f.Values = asParts.Skip(1).Select(Function(s) s.Trim()).ToArray()
                        For Each sPart As String In asParts(0).Split(";"c)
                            f.Parts.Add(sPart.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries).Select(
                                Function(s) New Vertex With {.X = Double.Parse(s.Split(","c)(0), CultureInfo.InvariantCulture),
                                                             .Y = Double.Parse(s.Split(","c)(1), CultureInfo.InvariantCulture)}).ToArray())
                        Next
                        layer.Features.Add(f)
                End Select
            Next
            Return layer
        End Function

        ''' <summary>A map document's layers, or the one layer of a layer file.</summary>
        Public Shared Function ReadAll(ByVal sFile As String) As List(Of GisLayer)
            If Not IO.Path.GetExtension(sFile).Equals(".mxd", StringComparison.OrdinalIgnoreCase) Then Return New List(Of GisLayer) From {Read(sFile)}
            Dim sFolder As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(sFile))
            Return IO.File.ReadAllLines(sFile).Select(Function(s) s.Trim()).Where(Function(s) s.Length > 0 AndAlso Not s.StartsWith("#")).
                Select(Function(s) Read(IO.Path.Combine(sFolder, s))).ToList()
        End Function
    End Class
End Namespace
