' Holds the engine's plugins and connects each one to the engine as it is added. A plugin comes
' either as an IPlugin instance or from LoadPlugin. LoadPlugin loads an assembly file, finds the
' first public class with a matching name and creates an instance of it. It adds the instance
' through the Object overload, which calls the IPlugin Add and so OnConnect.
Imports CommonBaseTypes

Public Class PluginCollection
    Inherits GenericCollection(Of IPlugin)

    Protected Friend mobjEngine As ZiderGameEngine = Nothing

    ''' <summary>
    ''' Stores the plugin first and then calls OnConnect, so the plugin is already in the collection
    ''' when it connects.
    ''' </summary>
    Public Overrides Sub Add(ByVal item As IPlugin)
        MyBase.Add(item)
        item.OnConnect(mobjEngine)
    End Sub

    Public Overloads Sub Add(ByVal item As Object)
        If TypeOf item Is IPlugin Then
            Add(DirectCast(item, IPlugin))
        Else
            Throw New System.InvalidCastException(My.Resources.SpecifiedObjectIsNotAPlugin)
        End If
    End Sub


    ''' <summary>
    ''' With CallConnect False the plugin is stored, but OnConnect is not called.
    ''' </summary>
    Public Overloads Sub Add(ByVal item As IPlugin, ByVal CallConnect As Boolean)
        MyBase.Add(item)
        If CallConnect Then item.OnConnect(mobjEngine)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        mobjEngine = Nothing
    End Sub

    Public Sub New(ByVal Engine As ZiderGameEngine)
        MyBase.New()
        If Engine Is Nothing Then Throw New ArgumentNullException("Engine")
        mobjEngine = Engine
    End Sub

    Public Sub LoadPlugin(ByVal File As String, ByVal ClassName As String)
        LoadPlugin(File, ClassName, False)
    End Sub

    Public Sub LoadPlugin(ByVal File As String, ByVal ClassName As String, ByVal ignoreCase As Boolean)
        Dim objAssembly As System.Reflection.Assembly

        ' A missing file throws FileNotFoundException naming the file. Any failure inside LoadFile
        ' is rethrown as FileLoadException with the file name.
        If Not My.Computer.FileSystem.FileExists(File) Then
            Throw New IO.FileNotFoundException(My.Resources.FileNotFoundDescription.Replace(My.Resources.StringReplacer, File), File)
        End If

        Try
            objAssembly = System.Reflection.Assembly.LoadFile(IO.Path.GetFullPath(File))
        Catch
            Throw New IO.FileLoadException(My.Resources.CouldNotLoadTheFile & My.Resources.FilenameWas.Replace(My.Resources.StringReplacer, File))
        End Try

        Dim objType As System.Type

        For Each objType In objAssembly.GetTypes
            ' Compares the short type name, not the namespace-qualified one. The first public
            ' class that matches is added, then the method returns, so if nothing matches it
            ' returns without adding anything.
            If String.Compare(objType.Name, ClassName, ignoreCase) = 0 Then
                If objType.IsClass AndAlso objType.IsPublic Then

                    Dim objObject As Object = Nothing
                    Try
                        objObject = objAssembly.CreateInstance(objType.FullName, ignoreCase)
                    Catch
                        'do nothing here. The next "if" statement will attempt to catch this
                        'incase assemblies have changed to prevent bugs.
                    End Try

                    ' A CreateInstance that throws or returns Nothing ends up here as a
                    ' NullReferenceException.
                    If objObject Is Nothing Then
                        Throw New NullReferenceException(My.Resources.CouldNotCreateInstanceOfPluginObject)
                    End If

                    ' Passed as Object, so a class that does not implement IPlugin makes the
                    ' Object overload throw InvalidCastException.
                    Add(objObject)
                    Return
                End If
            End If
        Next 'For Each objType In objAssembly.GetTypes

    End Sub

End Class
