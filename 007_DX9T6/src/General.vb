Imports Microsoft.VisualBasic.DateAndTime
Imports System.Math
Imports Microsoft.VisualBasic.Strings
Imports Microsoft.VisualBasic.FileIO

''' -----------------------------------------------------------------------------
''' Project	 : DX9T6
''' Class	 : General
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' This Module contains general functions
''' </summary>
''' -----------------------------------------------------------------------------
Public Module General

#Region " Error Handling "
    ' Declarations
    ' The Last Error message
    Friend mobjLastError As New DX9TError

#End Region

    ''' ----------------------------------------------------------------------------
    ''' Function	: Log
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Allows to log information into VisualStudio output window
    ''' </summary>
    ''' <param name="Message">The message to display</param>
    ''' ----------------------------------------------------------------------------
    Friend Sub Log(ByVal Message As String, _
                   Optional ByVal MultiLine As Boolean = False, _
                   Optional ByVal CategorySpacing As Integer = 16, _
                   Optional ByVal UTSpacing As Integer = 90, _
                   Optional ByVal WriteCategory As Boolean = True, _
                   Optional ByVal WriteUTStamp As Boolean = True)

        Dim strCategory As String

        ' Write product version followed by dots and UT
        Dim intLen As Integer = CategorySpacing - My.Application.AssemblyInfo.Title.Length + 2
        ' Leading padding is CategorySpacing minus the title length plus two. With the default 16
        ' and a five-letter title, 13 spaces precede the message.
        Dim strNewMsg As String = IIf(intLen < 0, String.Empty, Space(intLen)).ToString
        strNewMsg &= Message
        ' The gap before the time adds UTSpacing minus the padded message length to the leading
        ' padding. A 20-character message gives 13 + 90 - 33 = 70 spaces.
        intLen += UTSpacing - strNewMsg.Length
        If WriteUTStamp = True Then
            ' Clamped because Space throws on a negative count.
            If intLen < 0 Then intLen = 0
            ' The stamp is the current time in UTC.
            strNewMsg = String.Concat(strNewMsg, IIf(intLen < 0, String.Empty, Space(intLen)).ToString, Now.ToUniversalTime.ToString)
        End If

        ' Create category name
        strCategory = Nothing
        If WriteCategory = True Then strCategory = My.Application.AssemblyInfo.Title

        ' Write to log
        If MultiLine = True Then
            ' Both branches end the entry with a line break.
            Trace.Write(strNewMsg & vbNewLine, strCategory)
        Else
            Trace.WriteLine(strNewMsg, strCategory)
        End If

    End Sub

    ''' ----------------------------------------------------------------------------
    ''' Function	: RemoveAllStoredResources
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' This function removes all stored resources, as specified by DX9T. Call this
    ''' function before terminating DX9T.
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Public Sub RemoveAllStoredResources(Optional ByVal CallDispose As Boolean = True)

        Cameras.RemoveAllCameras()
        ' Only fonts, meshes, textures and vertex buffers are passed CallDispose.
        Fonts.RemoveAllFonts(CallDispose)
        ' True also empties the active light list.
        Lights.RemoveAllLights(True)
        Materials.RemoveAllMaterials()
        Meshes.RemoveAllMeshes(CallDispose)
        Textures.RemoveAllTextures(CallDispose)
        VertexBuffers.RemoveAllVertexBuffers(CallDispose)
        Viewports.RemoveAllViewports()

    End Sub

    ''' ----------------------------------------------------------------------------
    ''' Function	: GetLastError
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns a Error object with the last error
    ''' </summary>
    ''' <returns>The Error object</returns>
    ''' ----------------------------------------------------------------------------
    Public Function GetLastError() As DX9TError

        ' One shared instance. Every error overwrites it, so a held reference always shows the
        ' latest error.
        Return mobjLastError

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: SpecifyError
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Sets a new error condition
    ''' </summary>
    ''' <param name="Source">String containing the Error source</param>
    ''' <param name="Message">String containing the error message</param>
    ''' ----------------------------------------------------------------------------
    Friend Sub SpecifyError(Optional ByVal Source As String = "", _
                            Optional ByVal Message As String = "")

        ' Both fields are replaced together, and omitted arguments become empty strings.
        mobjLastError.Source = Source
        mobjLastError.Message = Message

    End Sub

End Module

''' ----------------------------------------------------------------------------
''' Class	 : DX9TError
''' 
''' ----------------------------------------------------------------------------
''' <summary>
''' Holds a Error object
''' </summary>
''' ----------------------------------------------------------------------------
Public Class DX9TError

    ' Variables
    Public Source As String
    Public Message As String

    ''' <summary>
    ''' The Friend constructor means code outside this assembly cannot create error objects.
    ''' </summary>
    Friend Sub New()
        ' Hide the constructor
    End Sub

End Class
