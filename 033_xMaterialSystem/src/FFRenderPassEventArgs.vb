' Event data that carries an FFMaterial along with the Cancel flag from CancelEventArgs, so a
' handler can read the material and cancel; the constructors without a material leave Material as
' Nothing.
Imports System.ComponentModel

Public Class FFRenderPassEventArgs
    Inherits System.ComponentModel.CancelEventArgs

    Private mobjMaterial As FFMaterial

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub

    Public Sub New(ByVal Mat As FFMaterial)
        Me.New(False, Mat)
    End Sub

    Public Sub New(ByVal Cancel As Boolean, ByVal Mat As FFMaterial)
        Me.New(Cancel)
        Me.mobjMaterial = Mat
    End Sub

    Public Property Material() As FFMaterial
        Get
            Return mobjMaterial
        End Get

        Set(ByVal Value As FFMaterial)
            mobjMaterial = Value
        End Set
    End Property
End Class
