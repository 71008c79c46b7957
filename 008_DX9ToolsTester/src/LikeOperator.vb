' Runs a simple identifier check against a fixed set of sample names and draws each result on
' screen. ValidateVaribleName rejects a name through successive tests: a character blacklist, a
' leading digit, control characters and characters from '{' to code 255. Run rebuilds two text
' columns of results every frame, one at x = 10 and one at x = 275. This continues until a click
' or key press closes the form and DoCleanUp removes the handlers.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports System.Drawing

Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX.Direct3DX

Imports DXTools
Imports DXTTesterExt
Public Class LikeOperator
	Inherits DXTTesterExt.BaseExample
	Implements DXTTesterExt.IExample

	''' <summary>
	''' Returns False at the first failing test and True only when all of them pass. The order
	''' decides only which test rejects a name; '}Foo', for example, is caught by the blacklist
	''' before the range test.
	''' </summary>
	Private Function ValidateVaribleName(ByVal VaribleName As String) As Boolean
		'Check for null values
		If (VaribleName Is Nothing) Or (VaribleName = String.Empty) Then Return False

		'Check for invalid chars
		If VaribleName.IndexOfAny("!@#$%^&*()[]{}\|'"";:<>,./?`~+=- ".ToCharArray) <> -1 Then Return False

		'Check for numbers as the first character 
		If VaribleName Like "[0-9]*" Then Return False

		'Check for characters 0-31
		If VaribleName Like "*[" & Chr(0) & "-" & Chr(31) & "]*" Then Return False

		'Check for characters { through 255
		If VaribleName Like "*[{-" & Chr(255) & "]*" Then Return False

		'If it passed all the above checks then I can mark it as valid
		Return True
	End Function

	Public Sub Run() Implements DXTTesterExt.IExample.Run
		DoInit()
		While mobjForm.Created
			DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

			' The text is rebuilt from scratch each frame. The left column covers Foo variants
			' with underscores, spaces, digits, ':' and '*'.
			Dim Str As String = String.Empty

			Str &= "Varname: 'Foo' is valid = " & ValidateVaribleName("Foo").ToString() & ControlChars.NewLine & ControlChars.NewLine
			Str &= "Varname: '_Foo' is valid = " & ValidateVaribleName("_Foo").ToString() & ControlChars.NewLine
			Str &= "Varname: 'Foo_' is valid = " & ValidateVaribleName("Foo_").ToString() & ControlChars.NewLine
			Str &= "Varname: 'F_oo' is valid = " & ValidateVaribleName("F_oo").ToString() & ControlChars.NewLine & ControlChars.NewLine

			Str &= "Varname: 'Foo ' is valid = " & ValidateVaribleName("Foo ").ToString() & ControlChars.NewLine
			Str &= "Varname: ' Foo' is valid = " & ValidateVaribleName(" Foo").ToString() & ControlChars.NewLine
			Str &= "Varname: 'F oo' is valid = " & ValidateVaribleName("F oo").ToString() & ControlChars.NewLine & ControlChars.NewLine

			Str &= "Varname: '1Foo' is valid = " & ValidateVaribleName("1Foo").ToString() & ControlChars.NewLine
			Str &= "Varname: 'Foo1' is valid = " & ValidateVaribleName("Foo1").ToString() & ControlChars.NewLine
			Str &= "Varname: 'F1oo' is valid = " & ValidateVaribleName("F1oo").ToString() & ControlChars.NewLine & ControlChars.NewLine

			Str &= "Varname: ':Foo' is valid = " & ValidateVaribleName(":Foo").ToString() & ControlChars.NewLine
			Str &= "Varname: 'Foo:' is valid = " & ValidateVaribleName("Foo:").ToString() & ControlChars.NewLine
			Str &= "Varname: 'F:oo' is valid = " & ValidateVaribleName("F:oo").ToString() & ControlChars.NewLine & ControlChars.NewLine

			Str &= "Varname: '*Foo' is valid = " & ValidateVaribleName("*Foo").ToString() & ControlChars.NewLine
			Str &= "Varname: 'Foo*' is valid = " & ValidateVaribleName("Foo*").ToString() & ControlChars.NewLine
			Str &= "Varname: 'F*oo' is valid = " & ValidateVaribleName("F*oo").ToString() & ControlChars.NewLine & ControlChars.NewLine

			Str &= "Click or press any key to exit..."

			DrawingHelpers.DrawText(Str, 10, 0)
			' Str is reassigned here rather than appended, which starts the second column after
			' the first has been drawn.
			Str = "Varname: '}Foo' is valid = " & ValidateVaribleName("}Foo").ToString() & ControlChars.NewLine
			Str &= "Varname: 'F}oo' is valid = " & ValidateVaribleName("F}oo").ToString() & ControlChars.NewLine
			Str &= "Varname: 'Foo}' is valid = " & ValidateVaribleName("Foo}").ToString() & ControlChars.NewLine & ControlChars.NewLine

			Str &= "Varname: '" & Chr(219) & "Foo' is valid = " & ValidateVaribleName(Chr(219) & "Foo").ToString() & ControlChars.NewLine
			Str &= "Varname: 'F" & Chr(219) & "oo' is valid = " & ValidateVaribleName("F" & Chr(219) & "oo").ToString() & ControlChars.NewLine
			Str &= "Varname: 'Foo" & Chr(219) & "' is valid = " & ValidateVaribleName("Foo" & Chr(219)).ToString() & ControlChars.NewLine & ControlChars.NewLine

			Str &= "Varname: '" & Chr(255) & "Foo' is valid = " & ValidateVaribleName(Chr(255) & "Foo").ToString() & ControlChars.NewLine
			Str &= "Varname: 'F" & Chr(255) & "oo' is valid = " & ValidateVaribleName("F" & Chr(255) & "oo").ToString() & ControlChars.NewLine
			Str &= "Varname: 'Foo" & Chr(255) & "' is valid = " & ValidateVaribleName("Foo" & Chr(255)).ToString() & ControlChars.NewLine & ControlChars.NewLine

			Str &= "Varname: '-Foo' is valid = " & ValidateVaribleName("-Foo").ToString() & ControlChars.NewLine
			Str &= "Varname: 'F-oo' is valid = " & ValidateVaribleName("F-oo").ToString() & ControlChars.NewLine
			Str &= "Varname: 'Foo-' is valid = " & ValidateVaribleName("Foo-").ToString() & ControlChars.NewLine & ControlChars.NewLine

			Str &= "Varname: '|Foo' is valid = " & ValidateVaribleName("|Foo").ToString() & ControlChars.NewLine
			Str &= "Varname: 'F|oo' is valid = " & ValidateVaribleName("F|oo").ToString() & ControlChars.NewLine
			Str &= "Varname: 'Foo|' is valid = " & ValidateVaribleName("Foo|").ToString() & ControlChars.NewLine & ControlChars.NewLine

			DrawingHelpers.DrawText(Str, 275, 0)

			DXTools.Graphics.EndScene(True, Filter.None, -1)
			Application.DoEvents()
		End While
		DoCleanUp()
	End Sub

	''' <summary>
	''' Removes the handlers added in DoInit before the base cleanup runs. The Nothing check lets
	''' this run even when no form exists.
	''' </summary>
	Protected Overrides Sub DoCleanUp()
		If Not mobjForm Is Nothing Then
			RemoveHandler mobjForm.Click, AddressOf Form_Click
			RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
		End If
		MyBase.DoCleanUp()
	End Sub

	''' <summary>
	''' Whatever values are passed in, this always passes True, False and D16 to the base.
	''' </summary>
	Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
		MyBase.DoInit(True, False, DepthFormat.D16)
		mobjForm.Text = "D3D Like Operator Example"
		AddHandler mobjForm.Click, AddressOf Form_Click
		AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown
	End Sub

	Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		mobjForm.Close()
	End Sub

	Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
		mobjForm.Close()
	End Sub

	Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
		Return "Demonstrates use of the Like operator."
	End Function

	Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
		' Loads the preview from a resource named LikeOperator.png, looked up relative to this
		' type's namespace.
		Return New Bitmap(Me.GetType(), "LikeOperator.png")
	End Function

	Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
		Return "Like Operator"
	End Function
End Class
