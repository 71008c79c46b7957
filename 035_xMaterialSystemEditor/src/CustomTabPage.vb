''' <summary>
''' Tab page that also carries a file path and a material name.
''' </summary>
Public Class CustomTabPage
    Inherits TabPage
    Public File As String
    Public Material As String
End Class
