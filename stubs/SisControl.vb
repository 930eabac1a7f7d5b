' Stand-in for the Cadcorp SIS map engine, which can't be had here: the shared map view with its
' layer file reader (GisLayer.vb), and the engine's licensing kept in force. No key is made or
' accepted here and every licence server refuses, so the engine never grants more than the level
' it runs at without a licence.
Namespace Cadcorp.SIS
    Public Class SisControl
        Inherits GisStandIn.MapView

        Public Const UnlicensedLevel As Integer = 0

        Public Sub New()
            MyBase.New("Cadcorp SIS map control (stand-in)")
        End Sub

        ''' <summary>
        ''' Asks for a level with a licence key, suffix and licence server ("" for none). The key
        ''' is refused and so is every server: the granted level stays unlicensed.
        ''' </summary>
        Public Sub RequestLevel(ByVal iLevel As Integer, ByVal sKey As String, ByVal sSuffix As String, ByVal sServer As String)
        End Sub

        Public ReadOnly Property GrantedLevel As Integer
            Get
                Return UnlicensedLevel
            End Get
        End Property
    End Class
End Namespace
