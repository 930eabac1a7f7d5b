Namespace Global.Trimble.TPS.Tools
    ''' <summary>
    ''' The program's ini file, beside the program and named after it. Section and key names match
    ''' whatever their case, as in Windows ini files; a missing file, section or key reads as "".
    ''' </summary>
    Public Class IniFile
        ''' <summary>
        ''' The ini path is the assembly's path with its extension swapped, e.g. C:\App\Prog.exe
        ''' gives C:\App\Prog.ini.
        ''' </summary>
        Private ReadOnly sFileName As String = IO.Path.ChangeExtension(GetType(IniFile).Assembly.Location, "ini")
        Private ReadOnly sections As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)

        Public Sub New()
            ' With no file, every section and key reads as "".
            If Not IO.File.Exists(sFileName) Then Return
            Dim section As Dictionary(Of String, String) = Nothing
            For Each sLine As String In IO.File.ReadAllLines(sFileName)
                sLine = sLine.Trim()
                If sLine.StartsWith("[") AndAlso sLine.EndsWith("]") Then
                    section = getSection(sLine.Substring(1, sLine.Length - 2).Trim())
                ElseIf section IsNot Nothing AndAlso sLine.Contains("=") AndAlso Not sLine.StartsWith(";") Then
                    Dim i As Integer = sLine.IndexOf("=")
                    section(sLine.Substring(0, i).Trim()) = sLine.Substring(i + 1).Trim()
                End If
            Next
        End Sub

        ''' <summary>
        ''' Makes the section on first use, so both loading and the setter can add keys to it.
        ''' </summary>
        Private Function getSection(ByVal sSection As String) As Dictionary(Of String, String)
            If Not sections.ContainsKey(sSection) Then
                sections(sSection) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            End If
            Return sections(sSection)
        End Function

        Default Public Property Item(ByVal sSection As String, ByVal sKey As String) As String
            Get
                Dim sValue As String = ""
                ' Checking ContainsKey first means a read never creates an empty section, unlike
                ' getSection, so reads add nothing that Save would write.
                If sections.ContainsKey(sSection) AndAlso sections(sSection).TryGetValue(sKey, sValue) Then Return sValue
                Return ""
            End Get
            Set(ByVal value As String)
                getSection(sSection)(sKey) = value
            End Set
        End Property

        Public Sub Save()
            ' Rewrites the whole file from memory, so comments and lines that came before any
            ' header are not kept.
            Using SW As New IO.StreamWriter(sFileName, False)
                For Each section As KeyValuePair(Of String, Dictionary(Of String, String)) In sections
                    SW.WriteLine("[" & section.Key & "]")
                    For Each entry As KeyValuePair(Of String, String) In section.Value
                        SW.WriteLine(entry.Key & "=" & entry.Value)
                    Next
                Next
            End Using
        End Sub
    End Class
End Namespace
