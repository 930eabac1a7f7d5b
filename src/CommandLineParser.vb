Namespace Global.Trimble.TPS.Tools
    ''' <summary>
    ''' The program's own arguments, each NAME=value. Item gives "" for an argument that is absent.
    ''' </summary>
    Public Class CommandLineParser
        ''' <summary>
        ''' Names match whatever their case, so "mode=a" and "MODE=b" share one entry, and the later
        ''' argument wins.
        ''' </summary>
        Private ReadOnly values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Sub New()
            Dim asArgs() As String = Environment.GetCommandLineArgs()
            ' Element 0 of GetCommandLineArgs is the program itself, so the arguments start at 1.
            For i As Integer = 1 To asArgs.Length - 1
                Dim iEquals As Integer = asArgs(i).IndexOf("=")
                ' Only an "=" after at least one character counts: "=x" and "flag" are dropped.
                ' The value is everything after the first "=", so "A=b=c" stores A as "b=c".
                If iEquals > 0 Then values(asArgs(i).Substring(0, iEquals)) = asArgs(i).Substring(iEquals + 1)
            Next
        End Sub

        Default Public ReadOnly Property Item(ByVal sName As String) As String
            Get
                Dim sValue As String = ""
                If values.TryGetValue(sName, sValue) Then Return sValue
                Return ""
            End Get
        End Property
    End Class
End Namespace
