' Keeps the open menus as a stack on top of a generic collection, with the last item added as the
' top. A menu can be pushed as a ready Menu object or by file name. For a file name, LoadMenu
' builds a Menu from the controls read from XML. Each push sets the menu container's bounds and
' then appends the menu. The bounds come either from explicit coordinates, which default to the
' screen size in settings, or from a named control inside the menu. The Do* methods republish
' input from a menu as stack events tagged with that menu, so a listener such as MenuHandling
' subscribes once, to the stack.
Imports CommonBaseTypes
Imports xFrippery
Imports GameInput

Public Class MenuStack
    Inherits GenericCollection(Of Menu)

    Public Event Click(ByVal Menu As Menu, ByVal Control As xFrippery.Control)
    Public Event MouseDown(ByVal Menu As Menu, ByVal e As xFrippery.MouseEventArgs)
    Public Event MouseMove(ByVal Menu As Menu, ByVal e As xFrippery.MouseEventArgs)
    Public Event MouseUp(ByVal Menu As Menu, ByVal e As xFrippery.MouseEventArgs)
    Public Event KeyDown(ByVal Menu As Menu, ByVal e As xFrippery.KeyEventArgs)
    Public Event KeyPressed(ByVal Menu As Menu, ByVal e As xFrippery.KeyPressEventArgs)
    Public Event KeyUp(ByVal Menu As Menu, ByVal e As xFrippery.KeyEventArgs)

    ''' <summary>
    ''' Given in the constructor and never Nothing after New. Dispose sets it back to Nothing.
    ''' </summary>
    Protected Friend mobjEngine As ZiderGameEngine = Nothing

    ''' <summary>
    ''' Raises Click to every handler attached to the stack and passes the menu, so a listener can
    ''' tell which menu the control belongs to.
    ''' </summary>
    Protected Friend Sub DoClick(ByVal Menu As Menu, ByVal Control As xFrippery.Control)
        RaiseEvent Click(Menu, Control)
    End Sub

    Protected Friend Sub DoMouseDown(ByVal Menu As Menu, ByVal e As xFrippery.MouseEventArgs)
        RaiseEvent MouseDown(Menu, e)
    End Sub

    Protected Friend Sub DoMouseMove(ByVal Menu As Menu, ByVal e As xFrippery.MouseEventArgs)
        RaiseEvent MouseMove(Menu, e)
    End Sub

    Protected Friend Sub DoMouseUp(ByVal Menu As Menu, ByVal e As xFrippery.MouseEventArgs)
        RaiseEvent MouseUp(Menu, e)
    End Sub

    Protected Friend Sub DoKeyDown(ByVal Menu As Menu, ByVal e As xFrippery.KeyEventArgs)
        RaiseEvent KeyDown(Menu, e)
    End Sub

    Protected Friend Sub DoKeyPressed(ByVal Menu As Menu, ByVal e As xFrippery.KeyPressEventArgs)
        RaiseEvent KeyPressed(Menu, e)
    End Sub

    Protected Friend Sub DoKeyUp(ByVal Menu As Menu, ByVal e As xFrippery.KeyEventArgs)
        RaiseEvent KeyUp(Menu, e)
    End Sub

    ''' <summary>
    ''' Returns the top menu without removing it, or Nothing when the stack is empty.
    ''' </summary>
    Public Function Peek() As Menu
        If mobjItems.Count = 0 Then Return Nothing
        Return mobjItems.Item(mobjItems.Count - 1)
    End Function

    ''' <summary>
    ''' Reads the last item before RemoveAt so the removed menu can still be returned. An empty
    ''' stack gives Nothing, not an exception.
    ''' </summary>
    Public Function Pop() As Menu
        If mobjItems.Count = 0 Then Return Nothing
        Dim objItem As Menu = mobjItems.Item(mobjItems.Count - 1)
        RemoveAt(mobjItems.Count - 1)
        Return objItem
    End Function

    ''' <summary>
    ''' Defaults to the origin 0,0 and the full screen size from My.Settings.
    ''' </summary>
    Public Sub Push(ByVal Menu As Menu)
        Push(Menu, 0, 0, My.Settings.ScreenWidth, My.Settings.ScreenHeight)
    End Sub

    Public Sub Push(ByVal Menu As Menu, ByVal X As Single, ByVal Y As Single)
        Push(Menu, X, Y, My.Settings.ScreenWidth, My.Settings.ScreenHeight)
    End Sub

    Public Sub Push(ByVal Menu As Menu, ByVal Bounds As System.Drawing.RectangleF)
        Push(Menu, Bounds.Left, Bounds.Top, Bounds.Width, Bounds.Height)
    End Sub

    Public Sub Push(ByVal Menu As Menu, ByVal ControlName As String)
        Push(Menu, ControlName, True)
    End Sub

    ''' <summary>
    ''' Does nothing when Menu is Nothing or when no control named ControlName is found. In either
    ''' case the menu is not added.
    ''' </summary>
    Public Sub Push(ByVal Menu As Menu, ByVal ControlName As String, ByVal CenterOnScreen As Boolean)
        If Menu Is Nothing Then
            Return
        End If

        Dim objControl As xFrippery.Control
        objControl = Menu.mobjContainer.Children.FindControl(ControlName, True, False)
        If objControl Is Nothing Then Return
        ' The container takes the named control's bounds, and centering then uses the menu's own
        ' size. Example: an 800x600 screen and a 200x100 menu give Left 400-100=300 and Top
        ' 300-50=250.
        Menu.mobjContainer.Bounds = objControl.Bounds
        If CenterOnScreen Then
            Menu.Left = My.Settings.ScreenWidth / 2.0F - Menu.Width / 2.0F
            Menu.Top = My.Settings.ScreenHeight / 2.0F - Menu.Height / 2.0F
        End If

        Add(Menu)
    End Sub

    Public Sub Push(ByVal Menu As Menu, ByVal X As Single, ByVal Y As Single, ByVal Width As Single, ByVal Height As Single)
        If Menu Is Nothing Then
            Return
        End If
        ' Overwrites the container bounds on every push, so a Menu pushed again takes the newest
        ' position.
        Menu.mobjContainer.Bounds = New System.Drawing.RectangleF(X, Y, Width, Height)
        Add(Menu)
    End Sub

    Public Function Push(ByVal MenuFile As String) As Menu
        Return Push(MenuFile, 0, 0, My.Settings.ScreenWidth, My.Settings.ScreenHeight)
    End Function

    Public Function Push(ByVal MenuFile As String, ByVal X As Single, ByVal Y As Single) As Menu
        Return Push(MenuFile, X, Y, My.Settings.ScreenWidth, My.Settings.ScreenHeight)
    End Function

    Public Function Push(ByVal MenuFile As String, ByVal Bounds As System.Drawing.RectangleF) As Menu
        Return Push(MenuFile, Bounds.Left, Bounds.Top, Bounds.Width, Bounds.Height)
    End Function

    Public Function Push(ByVal MenuFile As String, ByVal ControlName As String) As Menu
        Return Push(MenuFile, ControlName, True)
    End Function

    ''' <summary>
    ''' Returns Nothing only when loading fails. If the named control is missing, the inner Push
    ''' adds nothing, but the loaded menu is still returned, so a non-Nothing result does not show
    ''' that the menu is on the stack.
    ''' </summary>
    Public Function Push(ByVal MenuFile As String, ByVal ControlName As String, ByVal CenterOnScreen As Boolean) As Menu
        Dim objMenu As Menu
        objMenu = LoadMenu(MenuFile)
        If objMenu Is Nothing Then Return Nothing

        Push(objMenu, ControlName, CenterOnScreen)
        Return objMenu
    End Function

    Public Function Push(ByVal MenuFile As String, ByVal X As Single, ByVal Y As Single, ByVal Width As Single, ByVal Height As Single) As Menu
        Dim objMenu As Menu

        objMenu = LoadMenu(MenuFile)
        If objMenu Is Nothing Then Return Nothing

        Push(objMenu, X, Y, Width, Height)
        Return objMenu
    End Function

    ''' <summary>
    ''' Returns Nothing when the reader yields no collection or an empty one. Otherwise the menu's
    ''' bounds come from the first control read, all controls read are added to it, and the path is
    ''' stored unchanged in mstrFile.
    ''' </summary>
    Public Function LoadMenu(ByVal MenuFile As String) As Menu
        Dim objControls As xFrippery.ControlCollection = Nothing

        'Try assuming that MenuFile is an absolute path (i.e. c:\xx\xxx\mymenu.xml
        objControls = GUIReader.FromFile(MenuFile)
        If objControls Is Nothing Then Return Nothing
        If objControls.Count = 0 Then Return Nothing

        Dim objResult As New Menu
        objResult.Bounds = objControls(0).Bounds
        objResult.Controls.Add(objControls)
        objResult.mstrFile = MenuFile
        objControls = Nothing

        Return objResult
    End Function

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        mobjEngine = Nothing
    End Sub

    Public Sub New(ByVal Engine As ZiderGameEngine)
        MyBase.new()
        ' The base constructor runs first, then a null engine throws.
        If Engine Is Nothing Then Throw New ArgumentNullException("Engine")
        mobjEngine = Engine
    End Sub


End Class
