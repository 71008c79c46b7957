''' <summary>
''' Asks which kind of material New creates: fixed-function (rdoFFMaterial) or shader
''' (rdoMaterial). OK and Cancel close it through their DialogResult.
''' </summary>
Public Class NewMaterial
End Class
