' Stand-in for CBXSupport.Support, the crash dialog of an outside library that is not to be had.
' Only the members MelleNor calls: WebSite, SetInfo(exception, product, title) and ShowDialog
' (from Form). It shows what went wrong, the support web site, and closes on OK.
Imports System.Windows.Forms
Imports System.Drawing

Public Class Support
    Inherits Form

    Private mstrWebSite As String = String.Empty
    Private WithEvents lblTitle As New Label
    Private WithEvents txtError As New TextBox
    Private WithEvents lnkWebSite As New LinkLabel
    Private WithEvents btnOK As New Button

    ''' <summary>
    ''' The address shown as the place to report the error.
    ''' </summary>
    Public Property WebSite() As String
        Get
            Return mstrWebSite
        End Get
        Set(ByVal value As String)
            mstrWebSite = value
            lnkWebSite.Text = value
            lnkWebSite.Visible = Not String.IsNullOrEmpty(value)
        End Set
    End Property

    ''' <summary>
    ''' Fills the dialog with the error, the product it happened in and the game's title.
    ''' </summary>
    Public Sub SetInfo(ByVal Ex As Exception, ByVal Product As String, ByVal Title As String)
        Me.Text = Title & " - " & Product
        lblTitle.Text = "An unexpected error occurred in " & Title & " (" & Product & "):"
        txtError.Text = Ex.ToString.Replace(vbLf, vbCrLf)
    End Sub

    Public Sub New()
        Me.ClientSize = New Size(520, 300)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "Error"
        lblTitle.SetBounds(8, 8, 504, 20)
        txtError.Multiline = True
        txtError.ReadOnly = True
        txtError.ScrollBars = ScrollBars.Both
        txtError.SetBounds(8, 32, 504, 200)
        lnkWebSite.SetBounds(8, 240, 400, 20)
        lnkWebSite.Visible = False
        btnOK.Text = "OK"
        btnOK.DialogResult = DialogResult.OK
        btnOK.SetBounds(432, 266, 80, 26)
        Me.AcceptButton = btnOK
        Me.Controls.AddRange(New Control() {lblTitle, txtError, lnkWebSite, btnOK})
    End Sub

    Private Sub lnkWebSite_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkWebSite.LinkClicked
        Try
            Process.Start(mstrWebSite)
        Catch
        End Try
    End Sub
End Class
