' Measures how many index buffers of 10000 entries can be created, filled and disposed in one
' second on the current device. DoInit shows a waiting label on a form that cannot be closed. Run
' then repeats a one-second timing loop and reports the count in a message box, running again
' while the user answers Yes. Nothing is drawn.
Imports DXTTesterExt
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Windows.Forms
Public Class CreateIBSpeedTest
    Inherits BaseExample
    Implements IExample

    Protected Overloads Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Direct3D.DepthFormat = DepthFormat.D16)
        MyBase.DoInit(Windowed)
        With mobjForm
            .Text = "Create IndexBuffer Speed Test Example"

            ' With the control box removed, the form cannot be closed while the test runs.
            .ControlBox = False
            .MinimizeBox = False
            .MaximizeBox = False

            Dim lbl As New Label
            lbl.Name = "lblDesc"
            lbl.Text = "Please wait while test is running..."
            lbl.AutoSize = True
            .Controls.Add(lbl)
        End With
        ' Lets the form paint the label before Run starts its blocking loop.
        Application.DoEvents()
    End Sub

    Public Sub Run() Implements IExample.Run
        Dim Count As Integer = 0
        ' One second is 10,000,000 ticks of 100 nanoseconds each.
        Dim TickLen As Long = TimeSpan.FromSeconds(1).Ticks
        ' 10000 Integers, all zero, copied into every buffer.
        Dim Data(9999) As Integer
        DoInit()
        Dim d3dd As Device = DXTools.Graphics.GetCurrentD3DDevice()

        Dim StartTicks As Long = Now.Ticks
        Dim Msg As String
        Do
            Count = 0
            StartTicks = Now.Ticks
            ' The clock is checked only between iterations, so the measured time can run slightly
            ' past one second.
            Do While Now.Ticks < StartTicks + TickLen
                ' The size is given in bytes: 10000 entries × 4 bytes per Integer = 40000 bytes.
                Dim b As New IndexBuffer(d3dd, Data.Length * 4, Usage.None, Pool.Managed, True)
                b.SetData(Data, 0, LockFlags.None)
                b.Dispose()
                b = Nothing
                Count += 1
            Loop
            ' The elapsed time actually measured is reported next to the count.
            Dim Diff As Long = Now.Ticks - StartTicks
            Msg = String.Empty
            Msg &= "Total time (Milli): " & CLng(TimeSpan.FromTicks(Diff).TotalMilliseconds).ToString() & " - (Ticks: " & Diff.ToString() & ")" & vbNewLine
            Msg &= "Total Iterations: " & Count.ToString() & vbNewLine
            Msg &= "--------------------------" & vbNewLine
            Msg &= "Your system is capable of creating and destroying " & Count.ToString() & " Index Buffers every 1 second." & vbNewLine
            Msg &= "Would you like to run the test again?"
        Loop While MsgBox(Msg, MsgBoxStyle.Information Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes
        DoCleanUp()
    End Sub

    Public Function GetDescription() As String Implements IExample.GetDescription
        Return "Calculates how long it takes to create and destroy a series of index buffers (10000 indexes in size) and populate them in 1 second."
    End Function

    Public Function GetImage() As System.Drawing.Image Implements IExample.GetImage
        Return New Drawing.Bitmap(Me.GetType(), "IBSpeedTest.png")
    End Function

    Public Function GetName() As String Implements IExample.GetName
        Return "Create Index Buffer Speed Test"
    End Function
End Class
