' Defines the signature for command handlers, which take argument strings and return a string.
' Also defines the contract for extenders that a CommandManager connects and disconnects.
Option Strict On

Imports System.Collections.Specialized.StringCollection

Public Delegate Function CommandCallback(ByVal args() As String) As String

#Region " Interfaces "

Public Interface ICommandExtender

    ReadOnly Property IsConnected() As Boolean

    Sub OnConnect(ByVal Manager As CommandManager, ByVal ExtenderManager As CommandExtenderManager)

    Sub OnDisconnect()

End Interface

Public Delegate Sub ICommandExtenderLoaded(ByVal e As ICommandExtender)

#End Region
