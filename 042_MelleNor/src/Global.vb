''' <summary>
''' Integer-backed enums for player input actions, kinds of game data paths, and which screen the
''' game is showing.
''' </summary>
Public Enum Actions As Integer
    Jump = 0
    Quit = 4
    MoveLeft = 5
    MoveRight = 6
    ToggleConsole = 7
End Enum

Public Enum DataPaths As Integer
    Maps = 0
    Scripts = 1
    Meshes = 2
    Menus = 3
    Textures = 4
    Materials = 5
End Enum

Public Enum GameState As Integer
    ''' <summary>
    ''' Being zero, this is the value any unassigned GameState field holds by default.
    ''' </summary>
    Unknown = 0
    Playing = 1
    MenuDisplayed = 2
    ConsoleDisplayed = 3
End Enum
