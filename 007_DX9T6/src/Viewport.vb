Imports System.Collections.Generic
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Drawing

''' -----------------------------------------------------------------------------
''' Project	 : DX9T6
''' Class	 : Viewport
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' This class represents a viewport
''' </summary>
''' -----------------------------------------------------------------------------
Public Class Viewport

    ' Variables
    Public D3DViewport As Microsoft.DirectX.Direct3D.Viewport
    Public BackgroundColor As Color = Color.Black

#Region " DD8T Source "

    Friend mstrName As String

    Public Property Name() As String
        Get
            Return mstrName
        End Get
        Set(ByVal Value As String)
            ' Check if this is the primary screen viewport, if so, disallow to rename
            If mstrName = _
                "{58A6DD2B-BFBF-4542-B931-9FF95A82F0B9}" Then
                ' The reserved primary key makes renaming a silent no-op. This check runs before
                ' validation, so even Nothing is ignored for that viewport.
                Exit Property
            End If

            ' Validate Value
            If Value Is Nothing Then
                Throw New System.ArgumentNullException("Value")
            End If
            ' Whitespace-only names are rejected like Nothing.
            If Value.Trim = String.Empty Then
                Throw New System.ArgumentNullException("Value")
            End If

            ' A name held by another viewport is rejected before the old key is removed
            If Viewports.mobjViewports IsNot Nothing AndAlso _
                Value <> mstrName AndAlso _
                Viewports.mobjViewports.ContainsKey(Value) Then
                Throw New System.ArgumentException("A viewport with this name already exists.", "Value")
            End If

            ' Remove object by its old key, if possible
            ' => Will not be called if Viewports.mobjViewports == Nothing
            If Viewports.mobjViewports IsNot Nothing AndAlso _
                mstrName IsNot Nothing Then
                If Viewports.mobjViewports.ContainsKey(mstrName) Then
                    Viewports.mobjViewports.Remove(mstrName)
                End If
            End If

            ' Save new key
            mstrName = Value

            ' Re-add object by its new key, if possible
            ' => Will not be called if Viewports.mobjViewports == Nothing
            If Viewports.mobjViewports IsNot Nothing Then
                ' Setting Name always registers this viewport under the new key. Dictionary.Add
                ' throws ArgumentException if the key is taken.
                Viewports.mobjViewports.Add(mstrName, Me)
            End If
        End Set
    End Property

#End Region

End Class
