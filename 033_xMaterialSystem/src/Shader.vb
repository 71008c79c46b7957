' Describes one shader as a version, a file name and an entry method name, with no loading or
' compiling of its own. With no constructor, all three fields start as Nothing until they are set.
Imports System

Public Class Shader
    ''' <summary>
    ''' Protected Friend lets assembly code read and write these fields directly, skipping the
    ''' properties below.
    ''' </summary>
    Protected Friend mobjVersion As System.Version
    Protected Friend mstrFile As String
    Protected Friend mstrEntryMethod As String

    Public Property Version() As Version
        Get
            Return mobjVersion
        End Get
        Set(ByVal value As Version)
            mobjVersion = value
        End Set
    End Property
    Public Property File() As String
        Get
            Return mstrFile
        End Get
        Set(ByVal value As String)
            mstrFile = value
        End Set
    End Property
    Public Property EntryMethod() As String
        Get
            Return mstrEntryMethod
        End Get
        Set(ByVal value As String)
            mstrEntryMethod = value
        End Set
    End Property
End Class
