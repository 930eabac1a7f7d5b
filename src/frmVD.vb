''' <summary>
''' Declares frmVD with Friend access, visible only inside its assembly; it adds no members.
''' </summary>
Friend Class frmVD

End Class
