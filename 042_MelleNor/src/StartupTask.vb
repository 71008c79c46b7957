Option Strict On
Option Explicit On

Imports System.Xml
Imports System.IO
Imports System.CodeDom.compiler

''' <summary>
''' Loads a game in fixed steps driven by Execute; the step names are in enumTasks.
''' </summary>
Public Class StartupTask
    Inherits BaseEngineTask

    ''' <summary>
    ''' Holds only errors set by the missing-game-file check and TryGetSingletonTagValue; other
    ''' failures are logged and shown without being stored here.
    ''' </summary>
    Protected Friend mobjError As Exception = Nothing
    Private mstrGameFile As String = String.Empty

    ''' <summary>
    ''' First step run by Execute.
    ''' </summary>
    Protected Friend mintTask As enumTasks = enumTasks.SearchForAvailibleGameTypes
    ''' <summary>
    ''' Holds the messages from the last failed compile; created in the constructor and set to
    ''' Nothing by Dispose.
    ''' </summary>
    Protected Friend mobjScriptCompileErrors As Specialized.StringCollection
    Public ReadOnly Property LastError() As Exception
        Get
            Return mobjError
        End Get
    End Property
    ''' <summary>
    ''' shouldReturn is True when the file is missing, is not well-formed XML, or LoadGame
    ''' threw. A root other than Tag_ZiderGame is neither loaded nor reported and leaves
    ''' shouldReturn False.
    ''' </summary>
    Private Sub LoadGameFile(ByRef shouldReturn As Boolean)
        shouldReturn = False

        'figure out if the file aready exists
        Dim itExists As Boolean

        itExists = File.Exists(mstrGameFile)

        'if it does not exist then log it and throw an error.
        If itExists = False Then
            ' The missing path becomes the exception's FileName, and the ToString shown to the
            ' user includes the stack trace.
            mobjError = New FileNotFoundException(My.Resources.GameFileNotFoundDescription, mstrGameFile)
            My.Application.Log.WriteException(mobjError)
            mobjEngine.ShowError(mobjError.ToString, My.Resources.GameFileNotFoundCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)

            shouldReturn = True
            Exit Sub
        End If

        'create a new xml document class
        Dim Doc As New Xml.XmlDocument
        ' With no resolver the parser does not fetch external DTDs or entities named in the
        ' game file.
        Doc.XmlResolver = Nothing

        'load the game file into it, capturing any error and loging it, imforminguser and stopping processing this file
        Try
            Doc.Load(mstrGameFile)

        Catch ex As Exception
            My.Application.Log.WriteException(ex)
            mobjEngine.ShowError(ex.Message, My.Resources.ProblemLoadingGameFileCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Doc = Nothing
            shouldReturn = True
            Return
        End Try

        'if the game file loaded is not a Zider Game file then we will remove the setting for it.
        If Doc.DocumentElement.Name.Trim.ToLower = My.Resources.Tag_ZiderGame Then
            'get the phisical path to the game file
            Dim GamePath As String = My.Computer.FileSystem.GetFileInfo(My.Settings.GameFile).DirectoryName

            'if the game path is not empty,, then we will set the current directory to the game path
            If GamePath <> String.Empty Then
                ' The current directory is process-wide; from here on, relative paths anywhere
                ' in the process resolve against the game file's folder.
                Directory.SetCurrentDirectory(GamePath)
            End If

            'then try calling the LoadGame function passing the Root element of the file in to load
            Try
                ' Tag validation and plugin loading errors surface here and send the sequence
                ' to PostProcessing.
                LoadGame(Doc.DocumentElement)

            Catch ex As Exception
                My.Application.Log.WriteException(ex)
                mobjEngine.ShowError(ex.Message, My.Resources.ProblemLoadingGameFileCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Doc = Nothing
                shouldReturn = True
                Return
            End Try
        End If

        Doc = Nothing
    End Sub
    ''' <summary>
    ''' Every failure is logged and shown, moves the task to PostProcessing and returns with
    ''' shouldReturn True. The first matching Catch wins, so a new specific handler must go
    ''' above the final Exception catch.
    ''' </summary>
    Private Sub TryToRunStartupScript(ByRef shouldReturn As Boolean, ByVal strScriptFile As String)
        shouldReturn = False
        Try
            RunCodeScript(strScriptFile)

        Catch fileNotFound As FileNotFoundException
            My.Application.Log.WriteException(fileNotFound)
            mobjEngine.ShowError(fileNotFound.Message, My.Resources.FileNotFound, MessageBoxButtons.OK, MessageBoxIcon.Error)
            mintTask = enumTasks.PostProcessing
            shouldReturn = True
            Return

        Catch InvalidData As InvalidDataException
            Dim strMsg As String = My.Resources.DuplicateTagsFoundDescription
            My.Application.Log.WriteEntry(strMsg, TraceEventType.Error)
            mobjEngine.ShowError(strMsg, My.Resources.DuplicateTagsFound, MessageBoxButtons.OK, MessageBoxIcon.Error)
            mintTask = enumTasks.PostProcessing
            shouldReturn = True
            Return

        Catch notCompiledEx As ScriptDidNotCompile
            My.Application.Log.WriteException(notCompiledEx)
            mobjEngine.ShowError(notCompiledEx.Message, My.Resources.ErrorCompilingScript, MessageBoxButtons.OK, MessageBoxIcon.Error)
            mintTask = enumTasks.PostProcessing
            shouldReturn = True
            Return

        Catch ex As ErrorRetrievingScriptCode
            Dim strMsg As String = My.Resources.ErrorRetrievingScriptCodeDescription
            strMsg &= vbNewLine & ex.Message
            My.Application.Log.WriteEntry(strMsg, TraceEventType.Error)
            mobjEngine.ShowError(strMsg, My.Resources.ErrorRetrievingScriptCode, MessageBoxButtons.OK, MessageBoxIcon.Error)
            mintTask = enumTasks.PostProcessing
            shouldReturn = True
            Return

        Catch ex As Exception
            Dim strMsg As String = My.Resources.ErrorRunningScriptDescription
            strMsg &= vbNewLine & ex.StackTrace(0) & vbNewLine & ex.Message
            My.Application.Log.WriteEntry(strMsg, TraceEventType.Error)
            mobjEngine.ShowError(strMsg, My.Resources.ErrorRunningScript, MessageBoxButtons.OK, MessageBoxIcon.Error)
            mintTask = enumTasks.PostProcessing
            shouldReturn = True
            Return
        End Try
    End Sub
    ''' <summary>
    ''' An empty StartupScript, or an extension other than .xml or .zgscript, does nothing and
    ''' leaves shouldReturn False, so Execute moves on to PostProcessing. The extension is
    ''' lowercased, so ".XML" also counts.
    ''' </summary>
    Private Sub RunStartupScript(ByRef shouldReturn As Boolean)
        shouldReturn = False

        'Get the path to the script we are going to be running, if the name is empty, then we will just return
        If My.Settings.StartupScript = String.Empty Then Exit Sub

        'if the file specified is not there then we will log an error and alert the user
        Dim ScriptFile As String = mobjEngine.GetFilePath(DataPaths.Scripts, My.Settings.StartupScript)

        ' StartupScript is resolved through GetFilePath with DataPaths.Scripts, so it is
        ' relative to the scripts data path.
        If File.Exists(ScriptFile) = False Then
            'log the error and show the user a message saying so
            Dim strError As String = My.Resources.FileNotFoundDescription
            strError = strError.Replace(My.Resources.StringReplacer, ScriptFile)
            My.Application.Log.WriteEntry(strError, TraceEventType.Error)
            mobjEngine.ShowError(strError, My.Resources.FileNotFound, MessageBoxButtons.OK, MessageBoxIcon.Information)
            mintTask = enumTasks.PostProcessing
            shouldReturn = True
            Exit Sub
        End If

        'get the extension to determan what type of file we are working with
        Dim strExt As String = Path.GetExtension(ScriptFile).Trim.ToLower

        'if the extension is for an xml file the we will try to run it as a code file
        If strExt = ".xml" Then
            TryToRunStartupScript(shouldReturn, ScriptFile)
            If shouldReturn Then Exit Sub

        ElseIf strExt = ".zgscript" Then
            'if We intend to run the script manually, then we will generate a unique ID to use as the name of our script
            Dim ScriptName As String = System.Guid.NewGuid.ToString

            'then load the script, tell the console manager to add the loaded script, and execute it
            'finally with that executed, we will tell the console manager to remove the loaded script as it is no longer needed
            mobjEngine.CommandManager.ExecuteString("loadscript " & ScriptName & " " & ScriptFile)
            ' The GUID name avoids clashing with scripts already loaded, and the same name is
            ' removed after execution so the temporary script is not left registered.
            mobjEngine.CommandManager.ExecuteString("executescript " & ScriptName)
            mobjEngine.CommandManager.ExecuteString("removescript " & ScriptName)
        End If
    End Sub
    ''' <summary>
    ''' Exactly one match is required. For zero or several, the error is logged, kept in
    ''' LastError and shouldReturn is set, but nothing is thrown and Value keeps its previous
    ''' content.
    ''' </summary>
    Private Sub TryGetSingletonTagValue(ByVal Node As XmlNode, ByVal TagName As String, ByRef Value As String, ByRef shouldReturn As Boolean)
        shouldReturn = False
        'execute a lookup for all the nodes of the specified tagname from the specified node
        Dim Results As XmlNodeList = Node.SelectNodes(TagName)

        'grab the count of nodes that the query says we have
        Dim TagCount As Integer = Results.Count

        'if the count is > 1 then we will log an error and throw an exception saying we had duplicate tags for a singleton tag
        If TagCount > 1 Then
            Dim strErrorMessage As String = My.Resources.DuplicateTagsFound & " " & My.Resources.TagNameWas.Replace(My.Resources.StringReplacer, TagName)
            mobjError = New InvalidDataException(strErrorMessage)
            My.Application.Log.WriteException(mobjError)
            shouldReturn = True

            'if the count is 1 then we will set the value to the node's inner text property, trimmed.
        ElseIf TagCount = 1 Then
            ' InnerText joins the text of all descendants, so nested elements contribute their
            ' text too.
            Value = Results(0).InnerText.Trim

            'if count is 0 then we are missing a tag that we need, we log an error and throw an exception.
        ElseIf TagCount = 0 Then
            Dim strErrorMessage As String = My.Resources.TagNotFoundDescription
            strErrorMessage &= " " & My.Resources.TagNameIs.Replace(My.Resources.StringReplacer, TagName)
            mobjError = New InvalidDataException(strErrorMessage)
            My.Application.Log.WriteException(mobjError)
            shouldReturn = True
        End If
    End Sub
    ''' <summary>
    ''' The script body runs only when the root name equals Tag_ZiderScript exactly, with no
    ''' trimming or lowercasing unlike the game file root; any other root returns without error.
    ''' </summary>
    Private Sub RunCodeScript(ByVal File As String)
        'read the file to check and see if it is a script file
        Dim FileContent As New Xml.XmlDocument
        ' With no resolver the parser does not fetch external DTDs or entities named in the
        ' file.
        FileContent.XmlResolver = Nothing
        Try
            FileContent.Load(File)
        Catch ex As Exception
            ' swallow the error here,,, as we have caught this event earlyer in the processing of the script file
        End Try

        'if its the expected file content, then we will begin processing the file
        If FileContent.DocumentElement.Name = My.Resources.Tag_ZiderScript Then

            'declair the collections that are going to hold our data we will send to the compiler
            '         File based... 
            'Tag_CodeFile
            '         String based ...
            'Tag_Code
            'Tag_Language
            '         General... 
            'Tag_Name
            'Tag_ResourceFile
            'Tag_reference

            'declair the script object that we will store the compiled script into
            Dim Script As IScript

            'declair the place we are going to store any of the referenced assembiles
            Dim Refs As Specialized.StringCollection
            Dim Resourcefiles As Specialized.StringCollection

            'get the referenced assemblies
            Refs = Nothing
            ' Reference and resource values are resolved through GetFilePath with
            ' DataPaths.Scripts before compiling, so they are relative to the scripts data
            ' path.
            Refs = GetXMLTagValues(FileContent.DocumentElement, My.Resources.Tag_Reference)

            For i As Integer = 0 To Refs.Count - 1
                Refs(i) = mobjEngine.GetFilePath(DataPaths.Scripts, Refs(i))
            Next i

            'set references to any resource files that are needed to be embedded into the assmbily
            Resourcefiles = Nothing
            Resourcefiles = GetXMLTagValues(FileContent.DocumentElement, My.Resources.Tag_ResourceFile)

            For i As Integer = 0 To Resourcefiles.Count - 1
                Resourcefiles(i) = mobjEngine.GetFilePath(DataPaths.Scripts, Resourcefiles(i))
            Next i

            'now read the file contents for code or referenced code files.
            Dim CodeToCompile() As String = Nothing
            Try
                CodeToCompile = GetCodeForScript(FileContent.DocumentElement)
            Catch ex1 As FileNotFoundException
                ' A missing code file passes through as FileNotFoundException so the caller
                ' shows its file-not-found message. Every other failure is replaced by
                ' ErrorRetrievingScriptCode and loses the original message.
                Throw ex1
            Catch ex As Exception
                Dim strError As String = My.Resources.ErrorRetrievingScriptCodeDescription
                Throw New ErrorRetrievingScriptCode(strError)
            End Try

            'now we need to get the name of the script to be compiled.
            Dim ScriptName As String = String.Empty
            Dim shouldReturn As Boolean
            ' A missing or duplicated name tag ends RunCodeScript here without an exception,
            ' so the caller sees no failure; only LastError and the log record it.
            TryGetSingletonTagValue(FileContent.DocumentElement, My.Resources.Tag_Name, ScriptName, shouldReturn)
            If shouldReturn Then Exit Sub


            'read the language of the source code
            Dim strLanguage As String = String.Empty
            ' Same rule for the language tag.
            TryGetSingletonTagValue(FileContent.DocumentElement, My.Resources.Tag_Language, strLanguage, shouldReturn)
            If shouldReturn Then Exit Sub

            'select the prober script compiler based on language used in the script
            Select Case strLanguage.Trim.ToLower
                ' The language is matched trimmed and lowercased, so "VB" and " vb.net " are
                ' accepted; any other value throws InvalidDataException.
                Case "vb", "vb.net"
                    Script = CompileVBCodeScript(CodeToCompile, Refs, Resourcefiles, ScriptName)
                Case Else
                    'the language that was specified for the script was not one that we can handle,, so we will log an error and throw an exception.
                    Dim strError As String = My.Resources.UnknownLanguageDescription
                    Dim Ex As New InvalidDataException(strError)
                    My.Application.Log.WriteException(Ex)
                    Throw Ex
            End Select

            'if Script is not nothing then we are fine to execute the script,, so we will
            If Script IsNot Nothing Then

                'run the script and pass a reference to the engine to the script
                Try
                    ' Any exception from the script is wrapped in ScriptException, which
                    ' carries the original exception's full text.
                    Script.Execute(mobjEngine)
                Catch ex As Exception
                    Dim ScriptEx As New ScriptException(My.Resources.ScriptThrewAnException & " " & My.Resources.TheExceptionWas.Replace(My.Resources.StringReplacer, vbNewLine) & ex.ToString)
                    My.Application.Log.WriteException(ScriptEx)
                    Throw ScriptEx
                End Try
            Else
                'if the script is nothing the we are going to log an error and throw an exception

                'first off build our error message
                Dim strError As String = My.Resources.ScriptDidNotCompile
                ' Only the first collected compiler message goes into the shown text; all of
                ' them stay in mobjScriptCompileErrors.
                If mobjScriptCompileErrors.Count <> 0 Then
                    strError &= vbNewLine & mobjScriptCompileErrors(0)
                End If
                strError &= vbNewLine & My.Resources.ScriptNameWas.Replace(My.Resources.StringReplacer, ScriptName)
                ' This path is built from the script name under the scripts folder, not from
                ' the file that was actually loaded.
                Dim strFileName As String = mobjEngine.GetFilePath(DataPaths.Scripts, ScriptName)
                strError &= vbNewLine & My.Resources.FilenameWas.Replace(My.Resources.StringReplacer, strFileName)

                'then create our exception object and log it, and throw it.
                Dim Ex As New ScriptDidNotCompile(strError)
                My.Application.Log.WriteException(Ex)
                Throw Ex
            End If
        End If

        FileContent = Nothing
    End Sub
    ''' <summary>
    ''' Code file contents come first in the result, then inline code elements in document
    ''' order. Inline code is not trimmed.
    ''' </summary>
    Private Function GetCodeForScript(ByVal Node As XmlNode) As String()
        Dim strCodes As New Specialized.StringCollection

        'create a search of all CodeFile Tags for this node.
        Dim Results As XmlNodeList = Node.SelectNodes(My.Resources.Tag_CodeFile)

        'if results is nothing, then there is no node list to read, so we will return a result of nothing
        If Results Is Nothing Then Return Nothing

        'go thrugh all of the results, loading the content of the files refered to and adding it to our codes collections
        For Each item As XmlNode In Results
            'get the full path to the file,
            Dim FullPath As String = mobjEngine.GetFilePath(DataPaths.Scripts, item.InnerText.Trim)

            'if it exists then read contents and add them to our collection.
            If File.Exists(FullPath) = True Then
                Dim strCode As String = My.Computer.FileSystem.ReadAllText(FullPath)
                strCodes.Add(strCode)

            Else
                Dim strError As String = My.Resources.FilenameWas
                strError = strError.Replace(My.Resources.StringReplacer, FullPath)
                ' The full path is the exception's FileName; RunCodeScript lets this exception
                ' type through unchanged.
                Dim EX As New FileNotFoundException(My.Resources.FileNotFound & vbNewLine & strError, FullPath)
                My.Application.Log.WriteException(EX)
                Throw EX
            End If
        Next item

        'if no files were on record, then there is nothing left to check
        'so we can now look for embedded code in the script node.
        Results = Node.SelectNodes(My.Resources.Tag_Code)

        'if Both the result we got from the first lookup is nothing AND
        'the count of embeddded code segements found was = 0 then we will say that we did not
        'find any code in the file specified, so we will return nothing.
        If Results Is Nothing AndAlso strCodes.Count = 0 Then Return Nothing

        If Results.Count = 0 AndAlso strCodes.Count = 0 Then Return Nothing

        'if we get to this piont in the function then we found code in the file, both in a seperate file and/or in the script itself
        'now we will loop throught the nodes we found and add them to our collection
        For Each item As XmlNode In Results
            strCodes.Add(item.InnerText)
        Next item

        'if the collection of codes contains entries, then we wuill create an array and copy its contents into it, and return the array.
        If strCodes.Count <> 0 Then
            ' VB array bounds are inclusive, so Count - 1 gives exactly Count slots: three
            ' sources make indices 0 to 2.
            Dim AryResults(strCodes.Count - 1) As String
            strCodes.CopyTo(AryResults, 0)
            strCodes.Clear()
            strCodes = Nothing
            Return AryResults

        Else
            'else we will return nothing
            strCodes = Nothing
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Returns an empty collection, never Nothing, when no tag matches, so callers can loop to
    ''' Count - 1 without a check. Values are trimmed.
    ''' </summary>
    Private Function GetXMLTagValues(ByVal Node As XmlNode, ByVal TagName As String) As Specialized.StringCollection
        Dim Results As New Specialized.StringCollection

        'setup the lookup for all tags that match tagname
        Dim Matches As XmlNodeList = Node.SelectNodes(TagName)

        'loop throught all of the matches and add them to the collection
        For Each item As XmlNode In Matches
            Results.Add(item.InnerText.Trim)
        Next item

        'return the result
        Return Results
    End Function
    Private Function CompileVBCodeScript(ByVal Code() As String, ByVal Refs As Specialized.StringCollection, _
                                         ByVal ResourceFiles As Specialized.StringCollection, ByVal Script As String) As IScript
        'create the compiler
        Dim VBc As New Microsoft.VisualBasic.VBCodeProvider
        Dim theclass As Type

        'declair our compiler to use
        Dim Provider As CodeDomProvider = Nothing
        ' The provider is looked up through the compiler configuration registered for the VB
        ' extension; VBc only supplies that extension.
        Dim LanguageName As String = CodeDomProvider.GetLanguageFromExtension(VBc.FileExtension)
        Provider = CodeDomProvider.CreateProvider(LanguageName)


        'create the complier params data
        Dim CompilerParams As New CompilerParameters
        With CompilerParams
            ' The assembly is loaded into this process so its types can be read straight from
            ' CompiledAssembly.
            .GenerateInMemory = True
            .GenerateExecutable = False
            .IncludeDebugInformation = True
        End With

        'add base references
        Dim strDefaultRefs As New Specialized.StringCollection

        ' The settings collection is copied to an array for AddRange. With zero auto
        ' references the upper bound is -1, which gives an empty array.
        Dim aryDefaultReferences(My.Settings.AutoReferences.Count - 1) As String
        My.Settings.AutoReferences.CopyTo(aryDefaultReferences, 0)

        strDefaultRefs.AddRange(aryDefaultReferences)

        'add references passsed to the function
        If Refs IsNot Nothing AndAlso Refs.Count > 0 Then
            For Each item As String In Refs
                ' StringCollection.IndexOf is case-sensitive, so an auto reference is replaced
                ' only when it is stored lowercase and equals the lowercased script reference;
                ' otherwise both are added.
                Dim indOfItemToMatchAt As Integer = strDefaultRefs.IndexOf(item.ToLower)
                If Not indOfItemToMatchAt = -1 Then
                    strDefaultRefs.RemoveAt(indOfItemToMatchAt)
                End If
                ' Script references go in before the remaining auto references and are not
                ' checked against each other for duplicates.
                CompilerParams.ReferencedAssemblies.Add(item)
            Next item
        End If


        'add the default refs that we are using
        For Each strAssembly As String In strDefaultRefs
            CompilerParams.ReferencedAssemblies.Add(strAssembly)
        Next strAssembly

        'add references to resource files that could have been passed to the function
        If ResourceFiles IsNot Nothing AndAlso ResourceFiles.Count > 0 Then
            For Each item As String In ResourceFiles
                ' A resource path listed twice is embedded once.
                If CompilerParams.EmbeddedResources.IndexOf(item) = -1 Then
                    CompilerParams.EmbeddedResources.Add(item)
                End If
            Next item
        End If

        'Invoke compilation of the source code.
        Dim Cr As CompilerResults
        ' Each array entry is compiled as its own source unit into one assembly.
        Cr = Provider.CompileAssemblyFromSource(CompilerParams, Code)

        'if any errors were found, then we will log the error, report the error to the user, and return nothing
        If Cr.Errors.Count <> 0 Then

            'clear the errors
            mobjScriptCompileErrors.Clear()

            'put the errors that we got fromthe compiler into our stringcollection
            For Each item As CompilerError In Cr.Errors
                Dim strError As String = "(" & item.Line.ToString & "," & item.Column.ToString & ")"
                strError &= " ErrorNumber(" & item.ErrorNumber & ") " & item.ErrorText
                mobjScriptCompileErrors.Add(strError)
            Next item

            ' Nothing is the only failure signal. RunCodeScript turns it into
            ' ScriptDidNotCompile using the messages collected here.
            Return Nothing
        End If

        'here once we have an assembly that has no errors,, then we can look for our type

        'first step is to reset thet the type to nothing
        theclass = Nothing

        'then look thrugh every type in the compiled assembly, looking for the script we are trying to build..
        For Each t As Type In Cr.CompiledAssembly.GetTypes

            'if we find the script.... then we will store it and stop looking...
            If t.Name = Script Then
                ' The match is on the simple type name, case-sensitive and ignoring the
                ' namespace; the first match in GetTypes order wins.
                theclass = t
                Exit For
            End If
        Next t

        'if the class is not nothing then we will have found one, so we will create that instance and an instance of its instance as well
        'otherwise they wil remain nothing as they are now.

        Dim Inst_Script As IScript = Nothing
        ' If no type has that name, or it does not implement IScript, Nothing is returned.
        ' RunCodeScript then reports a script that did not compile, even with zero compiler
        ' errors.
        If Not theclass Is Nothing Then
            'create the class
            Dim objClass = Cr.CompiledAssembly.CreateInstance(theclass.FullName)

            'if it was the type we were looking for then set it.
            If TypeOf objClass Is IScript Then
                Inst_Script = DirectCast(objClass, IScript)

                'then  set off class to nothing to free up any and all ties that it may have to code that it may execute when disposed.
                objClass = Nothing

            End If
        End If

        'if we created any temp files, then we want to clean up after ourseleves at this point.
        Cr.TempFiles.Delete()

        'then we will return the result
        Return Inst_Script

    End Function
    ''' <summary>
    ''' The menu handler is added before the console input handler. This method sets the next
    ''' step itself.
    ''' </summary>
    Private Sub LoadGameComponents()
        'create the menu plugin
        Dim MenuPlugin As New MenuHandler
        mobjEngine.Plugins.Add(MenuPlugin)

        'create the input handler plugin
        Dim inputHandlePlugin As New ConsoleInputHandler(mobjEngine, Keys.Oemtilde)
        mobjEngine.Plugins.Add(inputHandlePlugin)

        'set the load game components to the next task
        mintTask = enumTasks.RunStartupScript
    End Sub
    ''' <summary>
    ''' The generic console command sets are registered first, then the engine-specific ones.
    ''' This runs before the startup script step, whose .zgscript path sends its commands
    ''' through the engine's command manager.
    ''' </summary>
    Private Sub LoadConsoleCommands()
        Dim Console As xGameConsole.Console = mobjEngine.Console
        Dim CommandManager As xGameConsole.CommandExtenderManager = mobjEngine.ConsoleExtentionsManager
        CommandManager.Add(New xGameConsole.GenericCommands.GenericCommands(Console), True)
        CommandManager.Add(New xGameConsole.GenericCommands.VaribleCommands(Console), True)
        CommandManager.Add(New xGameConsole.GenericCommands.LogicCommands(Console), True)
        CommandManager.Add(New xGameConsole.GenericCommands.CommandLogger(Console), True)
        CommandManager.Add(New xGameConsole.GenericCommands.SimpleScripting(Console), True)
        CommandManager.Add(New DratevanGameCommands(mobjEngine), True)
        CommandManager.Add(New DratevanConsoleCommands(mobjEngine), True)

        ' Only the local reference is cleared; the manager stays with the engine.
        CommandManager = Nothing

        ' The next step is set here, which is why Execute assigns nothing after calling this.
        mintTask = enumTasks.LoadGameFile
    End Sub
    ''' <summary>
    ''' Each call runs one step and names the next one in mintTask. A failing step sets
    ''' PostProcessing itself, which is why several cases leave the Select without assigning a
    ''' state.
    ''' </summary>
    Public Overrides Sub Execute()

        Select Case mintTask

            Case enumTasks.SearchForAvailibleGameTypes
                Dim GamePacks As GamePackInfoCollection = mobjEngine.GetAvailibleGamePacks

                'if there were no gamepacks availible then there is no point in running the game load code
                If GamePacks.Count = 0 Then
                    ' With no installed game packs, loading the game file is skipped entirely.
                    mobjEngine.ShowError(My.Resources.NoGamePacksAvailible, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    mintTask = enumTasks.PostProcessing
                    Exit Select
                End If
                mintTask = enumTasks.PreProcessing

            Case enumTasks.PreProcessing
                ' This step does no work and only advances to command registration.
                mintTask = enumTasks.LoadConsoleCommands

            Case enumTasks.LoadConsoleCommands
                LoadConsoleCommands()

            Case enumTasks.LoadGameFile
                Dim shouldReturn As Boolean

                'load game file, if something happened then we will post process this action now.
                LoadGameFile(shouldReturn)
                ' On failure the game components and the startup script are skipped.
                If shouldReturn Then
                    mintTask = enumTasks.PostProcessing
                    Exit Select
                End If
                mintTask = enumTasks.loadGameComponents

            Case enumTasks.loadGameComponents
                LoadGameComponents()

            Case enumTasks.RunStartupScript
                Dim shouldReturn As Boolean
                RunStartupScript(shouldReturn)
                ' Failures inside RunStartupScript have already set PostProcessing, so only
                ' the success path assigns it here.
                If shouldReturn Then Exit Select
                mintTask = enumTasks.PostProcessing

            ' Removing this task from the engine's components ends the sequence, so this state
            ' must stay last.
            Case enumTasks.PostProcessing
                'all processing for this is done
                'so remove the loader object from the compoents list.
                mobjEngine.Components.Remove(Me, True)
        End Select
    End Sub
    ''' <summary>
    ''' Exactly one game pack tag is required; zero or several stop the engine and return False.
    ''' The trimmed tag text must be a key in the collection from GetAvailibleGamePacks.
    ''' </summary>
    Private Function TryToloadGamePack(ByVal N As XmlNode) As Boolean
        'now continue if we have not experianced an error
        Dim GamePacks As XmlNodeList = N.SelectNodes(My.Resources.Tag_GamePack)

        'if there was no gamepacks specified then we will make sure the game engine is shutdown
        'and let the user know that we had a problem.

        Dim GamePack_ID_Count As Integer = GamePacks.Count

        If GamePack_ID_Count = 0 Then
            My.Application.Log.WriteEntry(My.Resources.NoGamePackSpecified, TraceEventType.Error)
            mobjEngine.ShowError(My.Resources.NoGamePackSpecified, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            mobjEngine.StopRunning()
            mintTask = enumTasks.PostProcessing
            Return False
        End If

        'if there were more the one gamepack specified then we will also stop the engine and let the user
        'know that we had a problem
        If GamePack_ID_Count > 1 Then
            My.Application.Log.WriteEntry(My.Resources.MoreThenOneGamePackWasSpecified, TraceEventType.Error)
            mobjEngine.ShowError(My.Resources.MoreThenOneGamePackWasSpecified, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            mobjEngine.StopRunning()
            mintTask = enumTasks.PostProcessing
            Return False
        End If

        'if we get to this piont then we have one specified, so time to start looking for it.
        'if its not found or has a problem loading, then we will inform the user,,, and stop the engine.

        Dim ProblemLoadingGamePack As Exception = Nothing

        Dim GamePackData As New GamePackInfo
        ' The installed packs are fetched again here rather than reusing the list checked in
        ' Execute.
        Dim GamePacksAvailible As GamePackInfoCollection = mobjEngine.GetAvailibleGamePacks

        'if TryToGetValue returns true then we found our specified gamepack loaded, if its false then we did not find our specified one
        'and we need to inform the user
        If GamePacksAvailible.TryGetValue(GamePacks(0).InnerText.Trim, GamePackData) Then
            'now if it exists to load, then we will try to load it.
            Try
                ' Load failures are captured and reported below rather than rethrown, so
                ' LoadGameFile's handler never sees them.
                mobjEngine.LoadGamePack(GamePackData)

            Catch ex As Exception
                ProblemLoadingGamePack = ex
            End Try

            'if we had an error while loading the new modual, then we will inform the user and shutdown the engine.
            If ProblemLoadingGamePack Is Nothing = False Then
                Dim strErrorMessage As String = String.Empty
                strErrorMessage = My.Resources.CouldNotLoadGamePack & vbNewLine
                strErrorMessage &= My.Resources.TheExceptionWas.Replace(My.Resources.StringReplacer, vbNewLine)
                If ProblemLoadingGamePack Is Nothing = False Then strErrorMessage &= ProblemLoadingGamePack.Message
                My.Application.Log.WriteEntry(strErrorMessage, TraceEventType.Error)
                mobjEngine.ShowError(strErrorMessage, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                mobjEngine.StopRunning()
                mintTask = enumTasks.PostProcessing
                Return False
            End If

            'else if we did not find our gamepack to load,, then we will inform the user and shutdown the engine.
        Else
            Dim strErrorMessage As String = My.Resources.CouldNotFindGamePack & vbNewLine
            strErrorMessage &= My.Resources.TheTagValueWas.Replace(My.Resources.StringReplacer, GamePacks(0).InnerText.Trim)
            strErrorMessage &= vbNewLine & My.Resources.CheckGamePackUniqueID
            My.Application.Log.WriteEntry(strErrorMessage, TraceEventType.Error)
            mobjEngine.ShowError(strErrorMessage, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            mobjEngine.StopRunning()
            mintTask = enumTasks.PostProcessing
            Return False
        End If

        Return True
    End Function
    Private Sub ParseGameFileForPlugins(ByVal N As XmlNode)
        'now preform the lookup to load all plugins that we can find specified in the file.

        'setup the list of plugins we are going to load.
        Dim Plugins As New Specialized.StringCollection
        For Each item As Xml.XmlNode In N.ChildNodes

            Dim strName As String = item.Name.Trim.ToLower

            ' Plugin elements are taken both directly under the root and inside a plugins
            ' element, and both go into one list in document order.
            If strName = My.Resources.Tag_Plugin Then
                Dim strPluginFile As String = String.Empty
                Dim strPluginName As String = String.Empty

                ReadXMLPluginData(item, mstrGameFile, strPluginFile, strPluginName)
                ' Name and file travel as one "*"-joined string until the loading loop below.
                Plugins.Add(strPluginName & "*" & strPluginFile)

            ElseIf strName = My.Resources.Tag_Plugins Then
                Dim PluginLookup As XmlNodeList = item.SelectNodes(My.Resources.Tag_Plugin)

                For Each PluginNode As XmlNode In PluginLookup
                    Dim strPluginFile As String = String.Empty
                    Dim strPluginName As String = String.Empty

                    ReadXMLPluginData(PluginNode, mstrGameFile, strPluginFile, strPluginName)
                    Plugins.Add(strPluginName & "*" & strPluginFile)
                Next PluginNode
            End If

        Next item

        'go thrugh all of the saved filnames and class names.

        For Each item As String In Plugins
            ' The pair is split at the first "*", so the class name must not contain one.
            ' Example: "MyPlugin*c:\g\p.dll" gives class MyPlugin and file c:\g\p.dll.
            Dim strClassName As String = item.Substring(0, item.IndexOf("*"))
            Dim strFileName As String = item.Substring(item.IndexOf("*") + 1)

            ' Plugins load in that list order, and only after the game pack has loaded.
            mobjEngine.Plugins.LoadPlugin(strFileName, strClassName)
        Next item

        'then clear and destroy the stringcollection
        Plugins.Clear()
        Plugins = Nothing
    End Sub
    Private Sub LoadGame(ByVal N As XmlNode)
        'THE FILE is a zgGame file so we will start parseing it.
        'The data we are expecting is 

        'General ...
        'Tag_name
        'Tag_Description

        'Path Info
        'Tag_MaterialPath
        'Tag_MeshPath
        'Tag_TexturePath
        'Tag_MapPath

        'map info
        'Tag_StartMap

        'menu info
        'Tag_MenuPath

        'script info
        'Tag_ScriptPath
        'Tag_StartupScript

        'additonal info
        'Tag_SupportWebsite

        'graphics info
        'Tag_Windowed
        'Tag_ScreenWidth
        'Tag_ScreenHeight

        'Wenn dese are loaded then any other data that was a replacible value is no longer needed
        'Tag_GamePath
        'Tag_replacible

        'Any values that are listed as replacible we are going to look for and load at the end of the 
        'folder

        For Each item As Xml.XmlNode In N.ChildNodes

            'item is the node that we are operating with...

            'the content of Value is the element tags contents
            Dim Value As String = item.InnerText.Trim

            'Name is the tag name 
            Dim Name As String = item.Name.Trim.ToLower

            ' Name is lowercased before matching, so each Tag_ resource must be lowercase to
            ' ever match. Unknown tags are ignored, and a repeated tag overwrites the earlier
            ' value.
            Select Case Name

                'Match up to loaded values
                Case My.Resources.Tag_Name
                    'Tag_name
                    My.Settings.GameTitle = Value

                Case My.Resources.Tag_Description
                    'Tag_Description
                    My.Settings.GameDescription = Value

                Case My.Resources.Tag_MaterialPath
                    'Tag_MaterialPath
                    My.Settings.MaterialPath = Value

                Case My.Resources.Tag_MeshPath
                    'Tag_MeshPath
                    My.Settings.MeshPath = Value

                Case My.Resources.Tag_TexturePath
                    'Tag_TexturePath
                    My.Settings.TexturePath = Value

                Case My.Resources.Tag_MapPath
                    'Tag_MapPath
                    My.Settings.MapPath = Value

                Case My.Resources.Tag_StartMap
                    'Tag_StartMap
                    My.Settings.StartMap = Value

                Case My.Resources.Tag_MenuPath
                    'Tag_MenuPath
                    My.Settings.MenuPath = Value

                Case My.Resources.Tag_ScriptPath
                    'Tag_ScriptPath
                    My.Settings.ScriptPath = Value

                Case My.Resources.Tag_StartupScript
                    'Tag_StartupScript
                    My.Settings.StartupScript = Value

                Case My.Resources.Tag_SupportWebsite
                    'Tag_SupportWebsite
                    My.Settings.SupportWebsite = Value

                Case My.Resources.Tag_Windowed
                    'Tag_Windowed
                    Select Case Value

                        ' Value keeps its case, so only "0", "1", "true" and "false" pass and
                        ' "True" goes to the error branch. CBool maps "0" to False and "1" to
                        ' True.
                        Case "0", "1", Boolean.TrueString.ToLower, Boolean.FalseString.ToLower
                            My.Settings.StartWindowed = CBool(Value)
                        Case Else
                            Dim strError As String = My.Resources.InvalidTagValue & Space(1)
                            strError &= My.Resources.TagNameWas.Replace(My.Resources.StringReplacer, item.Name) & Space(1)
                            strError &= My.Resources.TheTagValueWas.Replace(My.Resources.StringReplacer, item.InnerText)

                            Dim EX As New InvalidDataException(strError)
                            My.Application.Log.WriteException(EX)
                            Throw EX
                    End Select


                Case My.Resources.Tag_ScreenWidth
                    'Tag_ScreenWidth

                    For i As Integer = 0 To Value.Length - 1
                        ' Every character must be a digit, so signs, decimals and inner spaces
                        ' are rejected. An empty value skips the loop and leaves the setting
                        ' unchanged. CInt of a digit string above 2147483647 throws
                        ' OverflowException.
                        Select Case Value(i)
                            Case "0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c
                                ' The assignment repeats once per digit with the same
                                ' whole-string value, so only the last one matters.
                                My.Settings.ScreenWidth = CInt(Value)
                            Case Else
                                Dim strError As String = My.Resources.InvalidTagValue & Space(1)
                                strError &= My.Resources.TagNameWas.Replace(My.Resources.StringReplacer, item.Name) & Space(1)
                                strError &= My.Resources.TheTagValueWas.Replace(My.Resources.StringReplacer, item.InnerText)

                                Dim EX As New InvalidDataException(strError)
                                My.Application.Log.WriteException(EX)
                                Throw EX
                        End Select
                    Next i

                ' Same digit-only rule, empty-value behaviour and Integer limit as the width
                ' above.
                Case My.Resources.Tag_ScreenHeight
                    'Tag_ScreenHeight

                    For i As Integer = 0 To Value.Length - 1
                        Select Case Value(i)
                            Case "0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c
                                My.Settings.ScreenHeight = CInt(Value)
                            Case Else
                                Dim strError As String = My.Resources.InvalidTagValue & Space(1)
                                strError &= My.Resources.TagNameWas.Replace(My.Resources.StringReplacer, item.Name) & Space(1)
                                strError &= My.Resources.TheTagValueWas.Replace(My.Resources.StringReplacer, item.InnerText)

                                Dim EX As New InvalidDataException(strError)
                                My.Application.Log.WriteException(EX)
                                Throw EX
                        End Select
                    Next i

                Case My.Resources.Tag_GamePath
                    'Tag_GamePath

                    'Game path is replacible,, but any refrence to it must be relative to the path that the Game file is located at.
                    'global and rooted paths are not allowed,, as those should be set seperatly as the paths for the specified purpose
                    If Path.IsPathRooted(Value) Then
                        ' IsPathRooted is true for both "C:\x" and "\x", so both forms are
                        ' rejected.
                        Dim strError As String = My.Resources.ThePathCannotBeRooted & Space(1)
                        strError &= My.Resources.TagNameWas.Replace(My.Resources.StringReplacer, My.Resources.Tag_GamePath)

                        My.Application.Log.WriteEntry(strError)
                        Throw New InvalidDataException(strError)
                    End If

                    'if we get here we do not have a rooted path,, so we will combine our gamefile path with this game path.
                    Dim shortgamefile As String = My.Computer.FileSystem.GetFileInfo(My.Settings.GameFile).DirectoryName
                    ' Example: game file C:\Games\X\game.xml with game path "data" gives
                    ' C:\Games\X\data.
                    My.Settings.GamePath = Path.Combine(shortgamefile, Value)

            End Select
        Next item

        'now try to load the gamepack specified
        Dim ContinueOn As Boolean = TryToloadGamePack(N)
        ' On a game pack failure the engine has already been told to stop, and plugins are not
        ' loaded.
        If ContinueOn = False Then Exit Sub


        ' Plugins are read only after the whole child loop, so GamePath is final here wherever
        ' its tag appeared; relative plugin paths depend on it.
        ParseGameFileForPlugins(N)
    End Sub
    ''' <summary>
    ''' Returns through File and Name. The file text is trimmed, while the name
    ''' attribute is kept as written. A relative file is made absolute against GamePath.
    ''' </summary>
    Private Sub ReadXMLPluginData(ByVal item As XmlNode, ByVal SourceFile As String, ByRef File As String, ByRef Name As String)
        Dim strPluginFile As String = String.Empty
        Dim strPluginName As String = String.Empty

        'get the plugin name
        Dim Attr As XmlAttribute = item.Attributes(My.Resources.Tag_Name)

        'if the attribute is nothing then we throw an error then exit.
        If Attr Is Nothing = True Then
            ' The name attribute is required before the inner text is even looked at.
            Dim FileLoadingError As New NoClassNameSpecifiedException(My.Resources.PluginNameIsMissing)
            My.Application.Log.WriteException(FileLoadingError)
            Throw FileLoadingError
        End If

        'Get the plugin name from the inner text of the node
        strPluginFile = item.InnerText.Trim

        'Get the name of the plugin from the attribute
        strPluginName = Attr.InnerText

        'if either the plugin name,, or the file name is empty string.... than log an error and stop processing this file
        'and throw an error.
        If strPluginFile = String.Empty Or strPluginName = String.Empty Then
            ' An empty file text or an empty name attribute stops with InvalidDataException,
            ' which LoadGameFile catches and reports.
            Dim strErrorMsg As String = My.Resources.PluginNameOrFileIsMissing
            strErrorMsg &= My.Resources.FilenameWas.Replace(My.Resources.StringReplacer, SourceFile)
            Dim EX As New InvalidDataException(strErrorMsg)
            My.Application.Log.WriteException(EX)
            Throw EX
        End If

        'if our filename is not rooted, then we will append the required path to it
        If Path.IsPathRooted(strPluginFile) = False Then
            ' Path.Combine returns its second argument when that one is rooted, and GamePath
            ' holds an absolute folder after the constructor and after LoadGame. So for game
            ' file C:\G\game.xml and GamePath C:\G\data, a plugin "p.dll" resolves to
            ' C:\G\data\p.dll.
            Dim pluginpath As String = Path.Combine(Path.GetDirectoryName(My.Settings.GameFile), My.Settings.GamePath)
            strPluginFile = Path.Combine(pluginpath, strPluginFile)
        End If

        'Plug the values into the ByRef variables
        File = strPluginFile
        Name = strPluginName

    End Sub
    ''' <summary>
    ''' Once disposedValue is set, further calls return at once. The base class is disposed
    ''' before the compile error list is cleared.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Check to see if Dispose has already been called.
        If Me.disposedValue Then Return

        MyBase.Dispose(disposing)

        mobjScriptCompileErrors.Clear()
        mobjScriptCompileErrors = Nothing
    End Sub
    ''' <summary>
    ''' GameFile is stored both here and in My.Settings; later path resolution reads the
    ''' settings copy. GamePath starts as the game file's folder and is replaced if the file has
    ''' a game path tag.
    ''' </summary>
    Public Sub New(ByVal Engine As ZiderGameEngine, ByVal GameFile As String)
        MyBase.New(Engine)

        mstrGameFile = GameFile

        'Go to the default settings file, get its coppy of the settings so we are working from the default
        'this make it so that we are not using any of the settings from the class
        Settings.Default.Reload()

        ' Reload has just replaced the in-memory settings with the stored values, so these
        ' assignments must come after it or they would be lost.
        My.Settings.GameFile = GameFile

        'caluclate the path to the GameFile and store it into our settings class
        'by setting this value,, it documents to the engine that all linked files in the game file
        'are relational to the path to the game file.
        My.Settings.GamePath = My.Computer.FileSystem.GetFileInfo(mstrGameFile).DirectoryName
        mobjScriptCompileErrors = New Specialized.StringCollection
    End Sub
    ''' <summary>
    ''' Run order comes from the explicit assignments in Execute, not from these member values,
    ''' so reordering or inserting members does not change the sequence.
    ''' </summary>
    Public Enum enumTasks
        SearchForAvailibleGameTypes
        PreProcessing
        LoadConsoleCommands
        LoadGameFile
        loadGameComponents
        RunStartupScript
        PostProcessing
    End Enum
End Class
