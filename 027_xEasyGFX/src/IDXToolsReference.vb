''' <summary>
''' Requires implementers to expose an xEasyGFX instance through one read-only property.
''' </summary>
Public Interface IDXToolsReference
    ReadOnly Property DXToolsReference() As xEasyGFX
End Interface
