' Supplies four BaseModifier subclasses that rewrite a byte array in place and return that same
' array. Each treats the data as groups of four bytes. All but SlideModifier change only the first
' three bytes of each group, and the array length is expected to be a multiple of four.
Imports DXTools

Public Class ColorSwapModifier
    Inherits BaseModifier

    Public Overrides Function Modify(ByVal Basedata() As Byte) As Byte()
        Dim j As Integer
        For j = 0 To Basedata.Length - 1 Step 4
            ' Rotates the first three bytes left, so (10, 20, 30) becomes (20, 30, 10).
            Dim th As Integer = Basedata(j)
            Basedata(j) = Basedata(j + 1)
            Basedata(j + 1) = Basedata(j + 2)
            Basedata(j + 2) = th
        Next j
        Return Basedata
    End Function

End Class

Public Class GreyscaleModifier
    Inherits BaseModifier

    Public Overrides Function Modify(ByVal Basedata() As Byte) As Byte()
        Dim j As Integer
        Dim th As Integer
        For j = 0 To Basedata.Length - 1 Step 4
            ' An Integer sum avoids Byte overflow: 10, 20 and 33 sum to 63, and integer division
            ' gives 21 for all three bytes.
            th = Basedata(j)
            th += Basedata(j + 1)
            th += Basedata(j + 2)
            th \= 3
            Basedata(j) = CByte(th)
            Basedata(j + 1) = CByte(th)
            Basedata(j + 2) = CByte(th)
        Next j
        Return Basedata
    End Function

End Class

Public Class SlideModifier
    Inherits BaseModifier

    Public Width As Integer
    Public Height As Integer

    Public Sub New( _
      ByVal Width As Integer, _
      ByVal Height As Integer _
    )
        Me.Width = Width
        Me.Height = Height

    End Sub
    Public Overrides Function Modify( _
      ByVal Basedata() As Byte _
    ) As Byte()
        Dim j As Integer = 0
        Dim i As Integer
        Dim k As Integer
        ' Treats the data as Width runs of Height four-byte groups and rotates each run by one
        ' group toward its start, so groups A, B, C become B, C, A; the array must hold Width
        ' times Height groups.
        For i = 0 To Width - 1
            Dim d() As Byte = {Basedata(j), Basedata(j + 1), Basedata(j + 2), Basedata(j + 3)}
            For k = 0 To Height - 2
                Dim c() As Byte = {Basedata(j + 4), Basedata(j + 5), Basedata(j + 6), Basedata(j + 7)}
                Basedata(j) = c(0)
                Basedata(j + 1) = c(1)
                Basedata(j + 2) = c(2)
                Basedata(j + 3) = c(3)

                j += 4
            Next k
            Basedata(j) = d(0)
            Basedata(j + 1) = d(1)
            Basedata(j + 2) = d(2)
            Basedata(j + 3) = d(3)
            j += 4
        Next i

        Return Basedata

    End Function
End Class

Public Class SnowModifier
    Inherits BaseModifier

    Public Overrides Function Modify(ByVal Basedata() As Byte) As Byte()
        Dim j As Integer
        Dim x As Byte
        For j = 0 To Basedata.Length - 1 Step 4
            ' A single random value from 0 to 255 is written to the first three bytes, which gives
            ' each group an equal grey level.
            x = CByte(Rnd() * 255.0F)
            Basedata(j) = x
            Basedata(j + 1) = x
            Basedata(j + 2) = x
        Next j
        Return Basedata
    End Function

End Class
