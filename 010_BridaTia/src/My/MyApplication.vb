' Keeps one editor object for the application's lifetime, created at Startup and disposed at
' Shutdown, and exposes the splash screen form as ISplashGUI.
Imports BridaTiaExt

Namespace My
	Partial Class MyApplication
		Private WithEvents mobjEditor As BridaTiaExt.BridaTia
		Public Property Editor() As BridaTiaExt.BridaTia
			Get
				Return mobjEditor
			End Get
			Set(ByVal value As BridaTiaExt.BridaTia)
				mobjEditor = value
			End Set
		End Property
		Private Sub MyApplication_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown
			' Assumes the editor from Startup is still set; the Editor setter can replace it or
			' clear it first.
			mobjEditor.Dispose()
			mobjEditor = Nothing
		End Sub
		Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
			mobjEditor = New BridaTiaExt.BridaTia
		End Sub
		Public ReadOnly Property SplashGUI() As BridaTiaExt.ISplashGUI
			Get
				Return My.Forms.SplashScreen
			End Get
		End Property
	End Class
End Namespace
