' Adds calculator operations as subclasses of [Function] and NumberDeal, each overriding Compute
' to turn one Double into another and Text to give its label. The [Function] subclasses call
' System.Math directly, while Percent and SPercent scale a number. SPercent takes its label from
' the constructor and its multiplier from Value, which must be set before Compute.
Imports Lorsanex.MathComputer

Public Class Floor
    Inherits [Function]

    Public Overrides Function Compute(ByVal value As Double) As Double
        Return Math.Floor(value)
    End Function

    Public Overrides ReadOnly Property Text() As String
        Get
            Return "Floor"
        End Get
    End Property
End Class

Public Class Round
    Inherits [Function]

    Public Overrides Function Compute(ByVal value As Double) As Double
        ' Math.Round with no mode rounds halves to the nearest even number, so 2.5 gives 2 and 3.5
        ' gives 4.
        Return Math.Round(value)
    End Function

    Public Overrides ReadOnly Property Text() As String
        Get
            Return "Round"
        End Get
    End Property
End Class

Public Class Sinh
    Inherits [Function]

    Public Overrides Function Compute(ByVal value As Double) As Double
        Return Math.Sinh(value)
    End Function

    Public Overrides ReadOnly Property Text() As String
        Get
            Return "Sinh"
        End Get
    End Property
End Class

Public Class Tanh
    Inherits [Function]

    Public Overrides Function Compute(ByVal value As Double) As Double
        Return Math.Tanh(value)
    End Function

    Public Overrides ReadOnly Property Text() As String
        Get
            Return "Tanh"
        End Get
    End Property
End Class

Public Class Percent
    Inherits NumberDeal

    Public Overrides Function Compute(ByVal value As Double) As Double
        ' Divides by 100, so 50 becomes 0.5.
        Return value / 100
    End Function

    Public Overrides ReadOnly Property Text() As String
        Get
            Return "%"
        End Get
    End Property
End Class

Public Class SPercent
    Inherits NumberDeal

    Public Sub New(ByVal Text As String)
        _Text = Text
    End Sub

    ''' <summary>
    ''' Multiplier read by Compute; it starts at 0, so Compute returns 0 until Value is set.
    ''' </summary>
    Public _Value As Double
    Public Property Value() As Double
        Get
            Return _Value
        End Get
        Set(ByVal value As Double)
            _Value = value
        End Set
    End Property

    Private _Text As String
    Public Overrides ReadOnly Property Text() As String
        Get
            Return _Text
        End Get
    End Property

    Public Overrides Function Compute(ByVal value As Double) As Double
        ' With Value 0.2 and input 150, the result is 30.
        Return value * Me._Value
    End Function
End Class
