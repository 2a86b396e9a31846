' Wraps single-argument System.Math methods as subclasses of the MathComputer Function type. Each
' one supplies Compute, which maps one Double to another, and Text, the name it is shown by.
' Out-of-domain inputs are not checked and produce whatever Math returns.
Imports Lorsanex.MathComputer

Public Class Abs
    Inherits [Function]
    Public Overrides Function Compute(ByVal value As Double) As Double
        Return Math.Abs(value)
    End Function
    Public Overrides ReadOnly Property Text() As String
        Get
            Return "Abs"
        End Get
    End Property
End Class
Public Class ACos
    Inherits [Function]
    ''' <summary>
    ''' Inputs outside -1 to 1 return NaN. Valid inputs give radians from 0 to π.
    ''' </summary>
    Public Overrides Function Compute(ByVal value As Double) As Double
        Return Math.Acos(value)
    End Function
    Public Overrides ReadOnly Property Text() As String
        Get
            Return "ACos"
        End Get
    End Property
End Class
Public Class ASin
    Inherits [Function]
    ''' <summary>
    ''' Inputs outside -1 to 1 return NaN. Valid inputs give radians from -π/2 to π/2.
    ''' </summary>
    Public Overrides Function Compute(ByVal value As Double) As Double
        Return Math.Asin(value)
    End Function

    Public Overrides ReadOnly Property Text() As String
        Get
            Return "ASin"
        End Get
    End Property
End Class
Public Class ATan
    Inherits [Function]
    Public Overrides Function Compute(ByVal value As Double) As Double
        ' Accepts any input and returns radians strictly between -π/2 and π/2.
        Return Math.Atan(value)
    End Function

    Public Overrides ReadOnly Property Text() As String
        Get
            Return "ATan"
        End Get
    End Property
End Class
Public Class Ceil
    Inherits [Function]
    ''' <summary>
    ''' Rounds towards positive infinity, so -2.5 becomes -2 and 2.1 becomes 3.
    ''' </summary>
    Public Overrides Function Compute(ByVal value As Double) As Double
        Return Math.Ceiling(value)
    End Function

    Public Overrides ReadOnly Property Text() As String
        Get
            Return "Ceil"
        End Get
    End Property
End Class
Public Class Cosh
    Inherits [Function]
    ''' <summary>
    ''' Grows exponentially, so inputs beyond about ±710 overflow to positive infinity instead of
    ''' throwing.
    ''' </summary>
    Public Overrides Function Compute(ByVal value As Double) As Double
        Return Math.Cosh(value)
    End Function
    Public Overrides ReadOnly Property Text() As String
        Get
            Return "Cosh"
        End Get
    End Property
End Class
