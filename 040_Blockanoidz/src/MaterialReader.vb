Imports System.Drawing
Imports System.Xml

''' <summary>
''' Reads a material file:
''' &lt;materials&gt;&lt;material name="button" diffuse="White" ambient="Gray" texture="button.png" /&gt;&lt;/materials&gt;
''' Colours are names, #RRGGBB or "A, R, G, B"; a material with a texture attribute is textured.
''' Each material is keyed by its name, with the file as its source.
''' </summary>
Public Class MaterialReader
    Implements IDisposable

    Friend mobjMaterials As New MaterialParametersDictionary

    Public ReadOnly Property Materials() As MaterialParametersDictionary
        Get
            Return mobjMaterials
        End Get
    End Property

    ''' <summary>
    ''' Adds the materials of File. With ContinueOnError a faulty material is skipped and the rest
    ''' are read; otherwise reading stops at it. Returns False with Message set when anything failed.
    ''' </summary>
    Public Function Read(ByVal File As String, ByVal ContinueOnError As Boolean, ByRef Message As String) As Boolean
        Dim Doc As New XmlDocument
        Doc.XmlResolver = Nothing
        Try
            Doc.Load(File)
        Catch ex As Exception
            Message = ex.Message
            Return False
        End Try

        Dim blnOK As Boolean = True
        Dim Converter As New ColorConverter
        For Each Node As XmlNode In Doc.DocumentElement.SelectNodes("material")
            Try
                Dim strName As String = Node.Attributes("name").Value.Trim
                Dim P As MaterialParameters
                If Node.Attributes("texture") Is Nothing Then
                    P = New MaterialParameters
                Else
                    P = New MaterialTexturedParameters
                    DirectCast(P, MaterialTexturedParameters).Texture = Node.Attributes("texture").Value.Trim
                End If
                If Node.Attributes("diffuse") IsNot Nothing Then P.Diffuse = CType(Converter.ConvertFromInvariantString(Node.Attributes("diffuse").Value), Color)
                If Node.Attributes("ambient") IsNot Nothing Then P.Ambient = CType(Converter.ConvertFromInvariantString(Node.Attributes("ambient").Value), Color)
                mobjMaterials.Add(File, strName, P)
            Catch ex As Exception
                Message = ex.Message
                blnOK = False
                If Not ContinueOnError Then Exit For
            End Try
        Next Node
        Return blnOK
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mobjMaterials = Nothing
    End Sub

End Class
