' Holds a mesh's file name and material as strings and raises the IMesh events around each change.
' Both setters follow the same order: ignore an equal value, raise the before event and stop if a
' handler cancels, store the value, then raise the changed event with the old and new values.
Option Strict On
Option Explicit On

Public Class Mesh : Implements IMesh

#Region "  Events  "
  Public Event BeforeFilenameChange(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String) Implements IMesh.BeforeFilenameChange
  Public Event FilenameChanged(ByVal OldValue As String, ByVal NewValue As String) Implements IMesh.FilenameChanged

  Public Event BeforeMaterialChange(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String) Implements IMesh.BeforeMaterialChange
  Public Event MaterialChanged(ByVal OldValue As String, ByVal NewValue As String) Implements IMesh.MaterialChanged
#End Region
#Region "  Variables / Properties  "
  ''' <summary>
  ''' Protected Friend, so code in the assembly or in subclasses can write it directly and bypass
  ''' the events.
  ''' </summary>
  Protected Friend mstrFilename As String = String.Empty
  Public Overridable Property Filename() As String Implements IMesh.Filename
    Get
      Return mstrFilename
    End Get
    Set(ByVal value As String)
      ' The comparison ignores case and surrounding spaces: setting "Ball.X " when "ball.x" is
      ' stored exits with the old text kept and no events raised. A Nothing value fails on Trim.
      If value.Trim.ToLower = mstrFilename.Trim.ToLower Then Exit Property

      Dim Cancel As Boolean = False
      ' Handler exceptions are swallowed. Because Cancel is ByRef, a handler that sets it True
      ' before throwing still cancels the change.
      Try
        RaiseEvent BeforeFilenameChange(Cancel, mstrFilename, value)
      Catch
      End Try
      If Cancel Then Exit Property

      Dim strOldFilename As String = mstrFilename
      mstrFilename = value

      Try
        RaiseEvent FilenameChanged(strOldFilename, mstrFilename)
      Catch
      End Try

    End Set
  End Property

  Protected Friend mstrMaterial As String = String.Empty
  Public Overridable Property Material() As String Implements IMesh.Material
    Get
      Return mstrMaterial
    End Get
    Set(ByVal value As String)
      If value.Trim.ToLower = mstrMaterial.Trim.ToLower Then Exit Property

      Dim Cancel As Boolean = False
      Try
        RaiseEvent BeforeMaterialChange(Cancel, mstrMaterial, value)
      Catch
      End Try
      If Cancel Then Exit Property

      Dim strOldMaterial As String = mstrMaterial
      mstrMaterial = value

      Try
        RaiseEvent MaterialChanged(strOldMaterial, mstrMaterial)
      Catch
      End Try

    End Set
  End Property

#End Region
#Region "  Methods  "
  Public Sub New()

  End Sub
#End Region
End Class
