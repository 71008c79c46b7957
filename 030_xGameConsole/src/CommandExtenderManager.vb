''' <summary>
''' Holds the command extenders of one CommandManager: connects them to it, loads them from an
''' assembly file, and disconnects them again.
''' </summary>
Public Class CommandExtenderManager
    Implements IDisposable

#Region " Extender Loader "

    ''' <summary>
    ''' Creates one of every public, non-abstract class in AssemblyFile that implements
    ''' ICommandExtender and has a parameterless constructor. LoadedCallback is called with each
    ''' one created; errors go to ExceptionCallback. Returns Nothing when none was created.
    ''' </summary>
    Public Shared Function LoadExtenderObjects(ByVal AssemblyFile As String, _
                                               ByVal ExceptionCallback As LoadExtenderException, _
                                               ByVal LoadedCallback As ICommandExtenderLoaded) As ICommandExtender()
        Dim Result As ICommandExtender() = Nothing

        Try
            Dim LoadedAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(AssemblyFile)

            For Each t As Type In LoadedAssembly.GetTypes
                If t.IsClass And t.IsPublic And Not t.IsAbstract Then
                    If Not t.GetInterface(GetType(ICommandExtender).FullName) Is Nothing Then
                        If t.GetConstructor(Type.EmptyTypes) IsNot Nothing Then
                            Dim Obj As ICommandExtender = Nothing
                            Try
                                Obj = CType(System.Activator.CreateInstance(t), ICommandExtender)
                                If LoadedCallback IsNot Nothing Then LoadedCallback(Obj)
                            Catch ex As Exception
                                If ExceptionCallback IsNot Nothing Then ExceptionCallback(ex)
                            End Try

                            If Obj IsNot Nothing Then
                                If Result Is Nothing Then
                                    ReDim Result(0)
                                Else
                                    ReDim Preserve Result(Result.Length)
                                End If
                                Result(Result.Length - 1) = Obj
                            End If
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            If ExceptionCallback IsNot Nothing Then ExceptionCallback(ex)
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Adds each extender; Nothing (as LoadExtenderObjects gives when it found none) adds none.
    ''' </summary>
    Public Sub AddRange(ByVal Items() As ICommandExtender, Optional ByVal CallConnect As Boolean = True)
        If Items Is Nothing Then Exit Sub
        For Each itm As ICommandExtender In Items
            Add(itm, CallConnect)
        Next
    End Sub

    Public Sub DisconnectAll()
        For Each itm As ICommandExtender In mobjExtenders
            If itm.IsConnected Then itm.OnDisconnect()
        Next
    End Sub

#End Region

#Region " Objects "

    Protected Friend mobjExtenders As New List(Of ICommandExtender)
    Protected Friend mobjManager As CommandManager

    ''' <summary>
    ''' Raised for each extender added, after it is connected.
    ''' </summary>
    Public Event ExtenderAdded As ICommandExtenderLoaded

    ''' <summary>
    ''' Adds Ext and, with CallConnect, connects it to the CommandManager.
    ''' </summary>
    Public Function Add(ByVal Ext As ICommandExtender, Optional ByVal CallConnect As Boolean = True) As Integer
        If Ext Is Nothing Then Throw New ArgumentNullException("Ext")
        mobjExtenders.Add(Ext)
        Add = mobjExtenders.IndexOf(Ext)

        If Not Ext.IsConnected And CallConnect Then Ext.OnConnect(mobjManager, Me)

        RaiseEvent ExtenderAdded(Ext)
    End Function

    Public ReadOnly Property CommandManager() As CommandManager
        Get
            Return mobjManager
        End Get
    End Property

#End Region

#Region " INIT/TERM "

    Public Sub New(ByVal Manager As CommandManager)
        mobjManager = Manager
    End Sub

    Private disposed As Boolean = False

    ''' <summary>
    ''' Disconnects every extender and forgets them.
    ''' </summary>
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                DisconnectAll()
                mobjExtenders.Clear()
                mobjManager = Nothing
            End If
        End If
        Me.disposed = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
