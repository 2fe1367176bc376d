''' <summary>
''' Small arithmetic helpers.
''' </summary>
Public Class MathClass
    Public Shared Function IsEven(Number As Long) As Boolean
        Return Number Mod 2 = 0
    End Function
End Class
