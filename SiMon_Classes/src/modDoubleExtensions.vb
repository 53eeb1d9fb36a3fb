''' <summary>
''' Compares doubles for approximate equality within a fixed absolute tolerance of 10^-3 through
''' 10^-7, all through one shared helper.
''' </summary>
Public Module modDoubleExtensions

    Const _3DigitPrecision As Double = 1 / 1000
    Const _4DigitPrecision As Double = 1 / 10000
    Const _5DigitPrecision As Double = 1 / 100000
    Const _6DigitPrecision As Double = 1 / 1000000
    Const _7DigitPrecision As Double = 1 / 10000000

    <Runtime.CompilerServices.Extension()>
    Public Function Equals3DigitPrecision(left As Double, right As Double) As Boolean

        Return EqualsXDigitPrecision(left, right, _3DigitPrecision)

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function Equals4DigitPrecision(left As Double, right As Double) As Boolean

        Return EqualsXDigitPrecision(left, right, _4DigitPrecision)

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function Equals5DigitPrecision(left As Double, right As Double) As Boolean

        Return EqualsXDigitPrecision(left, right, _5DigitPrecision)

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function Equals6DigitPrecision(left As Double, right As Double) As Boolean

        Return EqualsXDigitPrecision(left, right, _6DigitPrecision)

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function Equals7DigitPrecision(left As Double, right As Double) As Boolean

        Return EqualsXDigitPrecision(left, right, _7DigitPrecision)

    End Function

    ''' <summary>
    ''' The test is a strict less-than on the absolute difference, so 1.0004 and 1.0 are equal at
    ''' three digits (0.0004 &lt; 0.001) but not at four. A NaN operand always gives False. The
    ''' tolerance is absolute, not relative to the size of the values.
    ''' </summary>
    Private Function EqualsXDigitPrecision(left As Double, right As Double, precision As Double) As Boolean

        Dim diff As Double = Math.Abs(left - right)
        Return diff < precision

    End Function

End Module
