Namespace Global.Trimble.TPS.Controls.TpsSisControls
    ''' <summary>
    ''' The Cadcorp SIS map engine's control. The licence is handed to the engine; setting Level asks
    ''' the engine for that level, and reading it gives the level the engine granted.
    ''' </summary>
    Public Class TpsSisMapControl
        Inherits Cadcorp.SIS.SisControl

        Public Enum SISLevels
            Unlicensed = Cadcorp.SIS.SisControl.UnlicensedLevel
            AdvancedView = 1
        End Enum

        Private sLicenceServer As String = ""

        Public Property LicenceKey As String = ""
        Public Property LicenceSuffix As String = ""

        Public Sub setNetworkLicenceServer(ByVal sServer As String)
            sLicenceServer = sServer
        End Sub

        Public Property Level As SISLevels
            Get
                Return CType(GrantedLevel, SISLevels)
            End Get
            Set(ByVal value As SISLevels)
                RequestLevel(value, LicenceKey, LicenceSuffix, sLicenceServer)
            End Set
        End Property
    End Class
End Namespace
