''' <summary>
''' Keeps an ordered list of game components tied to one engine, and can create components by
''' reflection from an assembly file. LoadComponentObjects builds the instances, and AddRange passes
''' each one through Add, which connects it to the stored engine unless it is already connected.
''' Both Remove overloads can disconnect the component, then delete it and raise
''' RemoveComponentIndex with the index it had. Lookups by Type return the first match in list
''' order, so Swap changes which component they find. Dispose disconnects the components when
''' CallDisconnectOnDispose is true, then clears the list and drops the engine and the list, so
''' later calls that use the list fail.
''' </summary>
Public Class GameComponentsManager
    Implements IDisposable
    Implements IEnumerable(Of IGameComponent)

#Region " Component Loader "

    ''' <summary>
    ''' Receives each exception caught while loading components, both the non-fatal per-type ones
    ''' and the one that ends the scan.
    ''' </summary>
    Public Delegate Sub LoadComponentException(ByVal e As Exception)

    ''' <summary>
    ''' Returns Nothing, not an empty array, when no instance could be made; if the scan fails
    ''' partway, the instances made before the failure are still returned.
    ''' </summary>
    Public Shared Function LoadComponentObjects(ByVal AssemblyFile As String, Optional ByVal ExceptionCallback As LoadComponentException = Nothing) As IGameComponent()
        Dim Result As IGameComponent() = Nothing

        Try

            Dim LoadedAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(AssemblyFile)
            Dim AssemblyTypes As Type() = LoadedAssembly.GetTypes

            Dim t As Type
            For Each t In AssemblyTypes
                'Extract components and add to component list
                If t.IsClass And t.IsPublic Then
                    ' Looking up the interface by its full name matches a type that implements
                    ' IGameComponent itself or through a base type.
                    If Not t.GetInterface(GetType(IGameComponent).FullName) Is Nothing Then
                        ' Types without a public parameterless constructor are skipped quietly,
                        ' with no callback.
                        Dim DefaultConstructor As System.Reflection.ConstructorInfo = t.GetConstructor(Type.EmptyTypes)
                        If DefaultConstructor IsNot Nothing Then
                            Dim Obj As IGameComponent = Nothing
                            Try
                                'Create the command from the default constructor
                                Obj = CType(System.Activator.CreateInstance(t), IGameComponent)
                            Catch ex As Exception
                                'Non-critical error that occured while loading command
                                Try
                                    ' ExceptionCallback is optional; when it is Nothing, the call
                                    ' throws NullReferenceException, the empty Catch swallows it,
                                    ' and the error is dropped.
                                    ExceptionCallback(ex)
                                Catch : End Try
                            End Try

                            'Add componet definition to list
                            If Obj IsNot Nothing Then
                                If Result Is Nothing Then
                                    ' The array grows by one per instance: the first ReDim gives
                                    ' length 1 and fills slot 0, the next gives length 2 and fills
                                    ' slot 1, and so on.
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
            Try
                ' Failures of LoadFrom or GetTypes arrive here, so the caller hears of them only
                ' through the callback.
                ExceptionCallback(ex)
            Catch : End Try
        End Try

        'Return the result
        Return Result
    End Function

    ''' <summary>
    ''' Every item is connected as it is added; a Nothing array makes For Each throw, and a Nothing
    ''' element makes Add throw.
    ''' </summary>
    Public Sub AddRange(ByVal Items() As IGameComponent)
        Dim itm As IGameComponent
        For Each itm In Items
            Add(itm, True)
        Next
    End Sub
    ''' <summary>
    ''' Calls OnDisconnect on each component, whether or not it is connected, and leaves all of them
    ''' in the list.
    ''' </summary>
    Public Sub DisconnectAll()
        Dim itm As IGameComponent
        For Each itm In mobjComponents
            itm.OnDisconnect()
        Next
    End Sub

#End Region

#Region " Objects "

    Protected Friend mobjComponents As List(Of IGameComponent)
    Protected Friend mobjEngine As xCoreEngine
    Protected Friend mblnDisconnectOnDispose As Boolean = True

    ''' <summary>
    ''' Duplicates are allowed, and IndexOf returns the first match, so adding an instance that is
    ''' already present returns its earlier index.
    ''' </summary>
    Public Function Add(ByVal Ext As IGameComponent, Optional ByVal CallConnect As Boolean = True) As Integer
        If Ext Is Nothing Then Throw New ArgumentNullException("Ext")
        mobjComponents.Add(Ext)

        Add = mobjComponents.IndexOf(Ext)

        ' Uses the engine stored at construction or set through Engine; And evaluates IsConnected
        ' even when CallConnect is False.
        If Not Ext.IsConnected And CallConnect Then Ext.OnConnect(mobjEngine)
    End Function
    Public ReadOnly Property Count() As Integer
        Get
            Return mobjComponents.Count
        End Get
    End Property
    Default Public Property Item(ByVal Index As Integer) As IGameComponent
        Get
            ' Valid indexes run from 0 to Count - 1; with an empty list every index throws.
            If Index < 0 Or Index > mobjComponents.Count - 1 Then Throw New ArgumentOutOfRangeException("Index")
            Return mobjComponents.Item(Index)
        End Get
        Set(ByVal value As IGameComponent)
            If Index < 0 Or Index > mobjComponents.Count - 1 Then Throw New ArgumentOutOfRangeException("Index")
            ' Replaces the entry without connecting the new component or disconnecting the old
            ' one, and accepts Nothing.
            mobjComponents(Index) = value
        End Set
    End Property
    ''' <summary>
    ''' Returns or Sets the first occurance of the Type within this collection
    ''' </summary>
    ''' <param name="ItemEntry"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Property Item(ByVal ItemEntry As Type) As IGameComponent
        Get
            For Each itm As IGameComponent In mobjComponents
                ' IsInstanceOfType matches the exact class, any base class or any implemented
                ' interface, so a broad type returns the earliest component in the list.
                If ItemEntry IsNot Nothing AndAlso ItemEntry.IsInstanceOfType(itm) Then
                    Return itm
                End If
            Next

            Return Nothing
        End Get
        Set(ByVal value As IGameComponent)
            For Each itm As IGameComponent In mobjComponents
                If ItemEntry IsNot Nothing AndAlso ItemEntry.IsInstanceOfType(itm) Then
                    mobjComponents(mobjComponents.IndexOf(itm)) = value
                    Exit Property
                End If
            Next

            ' Reached when nothing matches, which includes an ItemEntry of Nothing.
            Throw New ArgumentOutOfRangeException("ItemEntry")
        End Set
    End Property
    Public Function GetComponent(ByVal Index As Integer) As IGameComponent
        If Index < 0 Or Index > mobjComponents.Count - 1 Then Throw New ArgumentOutOfRangeException("Index")
        Return mobjComponents.Item(Index)
    End Function
    ''' <summary>
    ''' Only the positions change; connection state is untouched and no event is raised.
    ''' </summary>
    Public Sub Swap(ByVal IndexA As Integer, ByVal IndexB As Integer)
        If IndexA < 0 Or IndexA > mobjComponents.Count - 1 Then Throw New ArgumentOutOfRangeException("IndexA")
        If IndexB < 0 Or IndexB > mobjComponents.Count - 1 Then Throw New ArgumentOutOfRangeException("IndexB")

        Dim t As IGameComponent = mobjComponents(IndexA)
        mobjComponents(IndexA) = mobjComponents(IndexB)
        mobjComponents(IndexB) = t
    End Sub
    Public Sub Swap(ByVal ItemEntryA As IGameComponent, ByVal ItemEntryB As IGameComponent)
        ' IndexOf compares by Equals and takes the first occurrence, so with duplicates only the
        ' first copy moves.
        Dim IndexA As Integer = mobjComponents.IndexOf(ItemEntryA)
        Dim IndexB As Integer = mobjComponents.IndexOf(ItemEntryB)

        If IndexA = -1 Then Throw New ArgumentException("ItemEntryA was not found in the collection.", "ItemEntryA")
        If IndexB = -1 Then Throw New ArgumentException("ItemEntryB was not found in the collection.", "ItemEntryB")

        Dim t As IGameComponent = mobjComponents(IndexA)
        mobjComponents(IndexA) = mobjComponents(IndexB)
        mobjComponents(IndexB) = t
    End Sub
    Public Function GetComponent(ByVal Type As Type) As IGameComponent
        For Each c As IGameComponent In mobjComponents
            If Type IsNot Nothing AndAlso Type.IsInstanceOfType(c) Then Return c
        Next

        Return Nothing
    End Function
    Public Function IndexOf(ByVal c As IGameComponent) As Integer
        Return mobjComponents.IndexOf(c)
    End Function
    Public Overloads Sub Remove(ByVal Index As Integer, Optional ByVal CallDisconnect As Boolean = True)
        If Index < 0 Or Index > mobjComponents.Count - 1 Then Throw New ArgumentOutOfRangeException("Index")

        Dim itm As IGameComponent = mobjComponents(Index)

        ' itm can be Nothing because the Integer indexer setter may store Nothing.
        If CallDisconnect AndAlso itm IsNot Nothing AndAlso itm.IsConnected Then
            itm.OnDisconnect()
        End If

        mobjComponents.RemoveAt(Index)

        ' Raised after removal, so Index names the slot the component had; later items have
        ' already shifted down by one.
        RaiseEvent RemoveComponentIndex(Index, itm)
    End Sub
    Public Event RemoveComponentIndex(ByVal Index As Integer, ByVal c As IGameComponent)
    Public Overloads Sub Remove(ByVal Extention As IGameComponent, Optional ByVal CallDisconnect As Boolean = True)
        Dim Index As Integer = mobjComponents.IndexOf(Extention)
        ' A component not in the list gives IndexOf -1, which is reported as an out-of-range
        ' Index.
        If Index < 0 Or Index > mobjComponents.Count - 1 Then Throw New ArgumentOutOfRangeException("Index")
        If CallDisconnect And mobjComponents(Index).IsConnected Then
            mobjComponents(Index).OnDisconnect()
        End If

        mobjComponents.RemoveAt(Index)

        RaiseEvent RemoveComponentIndex(Index, Extention)
    End Sub

#End Region

#Region " INIT/TERM "

    Public Sub New(ByVal EngineReference As xCoreEngine)
        mobjEngine = EngineReference

        mobjComponents = New List(Of IGameComponent)
    End Sub
    Private disposed As Boolean = False
    ''' <summary>
    ''' The flag makes repeat calls harmless: components are disconnected at most once through
    ''' Dispose.
    ''' </summary>
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Check to see if Dispose has already been called.
        If Not Me.disposed Then
            ' If disposing equals true, dispose all managed
            ' and unmanaged resources.
            If disposing Then
                ' Dispose managed resources.
                If mblnDisconnectOnDispose Then
                    Dim c As IGameComponent
                    For Each c In mobjComponents
                        c.OnDisconnect()
                    Next
                End If

                ' Clearing before dropping the reference empties the list for anyone still holding
                ' an enumerator over it.
                mobjComponents.Clear()
                mobjComponents = Nothing
                mobjEngine = Nothing
            End If
        End If
        Me.disposed = True
    End Sub
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region " Properties "

    Public Property Engine() As xCoreEngine
        Get
            Return mobjEngine
        End Get
        Set(ByVal value As xCoreEngine)
            mobjEngine = value
        End Set
    End Property
    ''' <summary>
    ''' If true then when this object is disposed, call OnDisconnect for each component
    ''' </summary>
    ''' <remarks></remarks>
    Public Property CallDisconnectOnDispose() As Boolean
        Get
            Return mblnDisconnectOnDispose
        End Get
        Set(ByVal value As Boolean)
            mblnDisconnectOnDispose = value
        End Set
    End Property

#End Region

#Region " Ienumerable "

    Public Function GetEnumerator() As IEnumerator(Of IGameComponent) Implements IEnumerable(Of IGameComponent).GetEnumerator
        Return mobjComponents.GetEnumerator
    End Function
    ''' <summary>
    ''' Serves non-generic enumeration over the same list as the generic GetEnumerator.
    ''' </summary>
    Friend Function GetEnumerator_Friend() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return mobjComponents.GetEnumerator
    End Function

#End Region

End Class
