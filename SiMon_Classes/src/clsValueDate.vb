''' <summary>
''' Holds one dated value with a slot for each data kind, and DataType, which is numeric by default,
''' selects the slot that counts. WertFromDataType returns that slot as a Double. Integer, bool and
''' numeric slots are returned directly, a DateTime gives its Ticks count, and any other kind gives
''' NaN. For example, DataType _Bool with WertBool 1 gives 1.0.
''' </summary>
<DebuggerDisplay("V:{WertNumeric} | D:{Datum}")>
Public Class clsValueDate

    Public Property refID As Long
    Public Property DataType As clsDataKonfig.DataKonfigTyp = clsDataKonfig.DataKonfigTyp._Numeric
    Public Property Datum As DateTime
    Public Property WertNumeric As Double

    Public Property WertInt As Long

    Public Property WertBool As Integer

    Public Property WertText As String

    Public Property WertDateTime As DateTime

    Public Property WertAsString As String

    Public Property istOnline As Long


    Public ReadOnly Property WertFromDataType As Double
        Get
            Select Case DataType
                Case clsDataKonfig.DataKonfigTyp._Integer
                    Return WertInt
                Case clsDataKonfig.DataKonfigTyp._Bool
                    Return WertBool
                Case clsDataKonfig.DataKonfigTyp._Numeric
                    Return WertNumeric
                Case clsDataKonfig.DataKonfigTyp._DateTime
                    Return WertDateTime.Ticks
                Case Else
            End Select
            Return Double.NaN
        End Get
    End Property

End Class
