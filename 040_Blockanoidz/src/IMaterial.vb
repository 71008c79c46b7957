' Defines a material with diffuse and ambient Color properties, each with a cancellable
' before-change event and a changed event, plus events around rendering and each render pass.
Option Strict On
Option Explicit On

Public Interface IMaterial

#Region "  Events  "
  Event BeforeDiffuseChange(ByRef Cancel As Boolean, ByVal OldValue As System.Drawing.Color, ByVal NewValue As System.Drawing.Color)
  Event DiffuseChanged(ByVal OldValue As System.Drawing.Color, ByVal NewValue As System.Drawing.Color)

  Event BeforeAmbientChange(ByRef Cancel As Boolean, ByVal OldValue As System.Drawing.Color, ByVal NewValue As System.Drawing.Color)
  Event AmbientChanged(ByVal OldValue As System.Drawing.Color, ByVal NewValue As System.Drawing.Color)

  Event BeforeRender(ByRef Cancel As Boolean)
  Event AfterRender()

  ''' <summary>
  ''' Cancel and Skip are both ByRef, so a handler can set either. PassIndex and PassCount tell it
  ''' which pass of how many is starting.
  ''' </summary>
  Event BeginPass(ByRef Cancel As Boolean, ByRef Skip As Boolean, ByVal PassIndex As Integer, ByVal PassCount As Integer)
  Event EndPass()
#End Region
#Region "  Variables / Properties  "
  Property Diffuse() As System.Drawing.Color
  Property Ambient() As System.Drawing.Color

#End Region

End Interface
