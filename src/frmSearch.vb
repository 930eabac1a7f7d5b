''' <summary>
''' Declares frmSearch as a public class; this body adds no members or behaviour.
''' </summary>
Public Class frmSearch

End Class
