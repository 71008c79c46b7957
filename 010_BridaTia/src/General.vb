Imports System.Xml

Public Module General
	Private WithEvents Frm As New MainForm
	<STAThread()> _
	Public Sub Main()
		Application.Run(Frm)
		' Run pumps messages until the window closes, so by the time this loop is reached the
		' window's handle is destroyed and Created is False.
		Do While Frm.Created
			Threading.Thread.Sleep(1000)
		Loop
		Frm.Close()
		Frm = Nothing
	End Sub
	Friend Sub LoadAddins()
		Dim oXml As New XmlDocument
		Dim oGUI As BridaTiaExt.ISplashGUI
		' A missing add-in file is not an error.
		If Not IO.File.Exists(My.Settings.Addins) Then Exit Sub
		oXml.Load(My.Settings.Addins)
		If oXml.DocumentElement.Name.Trim.ToLower <> "addins" Then
			oGUI = My.Application.SplashGUI
			oGUI.StatusText = "Problems loading addins file"
			oGUI.StatusColor = Color.Red
			oGUI = Nothing
			' DoEvents lets the splash screen repaint the red status text before the
			' three-second sleep blocks this thread.
			Application.DoEvents()
			Threading.Thread.Sleep(3000)
		End If
		oXml = Nothing
	End Sub
#Region "Event handlers"
	Private Sub Frm_NewMap(ByVal sender As Object, ByVal e As System.EventArgs) Handles Frm.NewMap

	End Sub
#End Region
End Module
