Namespace BuildingQRARandom.SharpNeatLib.Maths
    ''' <summary>
    ''' Small xorshift generator: the same seed, 0 included, gives the same sequence.
    ''' </summary>
    Public Class FastRandom
        Private State As UInteger
        Public Sub New(ByVal Seed As Integer)
            ' The high bit is always set, so the state is never 0.
            State = CUInt(Seed And &H7FFFFFFF) Xor &H9E3779B9UI
        End Sub
        ''' <summary>
        ''' Next value in [0, 1).
        ''' </summary>
        Public Function NextDouble() As Double
            State = State Xor (State << 13)
            State = State Xor (State >> 17)
            State = State Xor (State << 5)
            Return State / 4294967296.0
        End Function
    End Class
End Namespace
