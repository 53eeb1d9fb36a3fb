''' <summary>
''' Holds the values of one CAN node: 32 digital byte slots and 32 analog integer slots, each with a
''' flag marking whether it has been set. It also keeps two last-send times for digital values and
''' eight per-block send times. Setters silently ignore out-of-range indexes. The digital,
''' digitalSet and analog getters throw for those indexes, while analogSet returns False.
''' valueString lists only the slots whose flag is set.
''' </summary>
Public Class CANKnoten

    Private _Knoten As Byte
    Private _ipadresse As String
    ''' <summary>
    ''' Declared with upper bound 31, so indexes 0 to 31 (32 slots) are valid; the same holds for
    ''' the other three arrays.
    ''' </summary>
    Private _digital(31) As Byte
    Private _digitalSet(31) As Boolean
    Private _analog(31) As Integer
    Private _analogSet(31) As Boolean
    Private _lastDigitalSent As DateTime
    Private _lastDigitalSent2 As DateTime
    ''' <summary>
    ''' Upper bound 8 gives indexes 0 to 8, but only 1 to 8 are written, so index 0 stays
    ''' DateTime.MinValue.
    ''' </summary>
    Private _lastBlockSent(8) As DateTime

    Public Property Knoten As Byte
        Get
            Return _Knoten
        End Get
        Set(value As Byte)
            _Knoten = value
        End Set
    End Property

    Public Property ipadresse As String
        Get
            Return _ipadresse
        End Get
        Set(value As String)
            _ipadresse = value
        End Set
    End Property

    ''' <summary>
    ''' As the Default property, node(i) reads and writes digital(i). An index outside 0 to 31 is
    ''' dropped on set but throws IndexOutOfRangeException on get.
    ''' </summary>
    Public Default Property digital(_orderNR As Integer) As Byte
        Get
            Return _digital(_orderNR)
        End Get
        Set(value As Byte)
            If _orderNR >= 0 And _orderNR <= 31 Then _digital(_orderNR) = value
        End Set
    End Property

    Public Property digitalSet(_orderNR As Integer) As Boolean
        Get
            Return _digitalSet(_orderNR)
        End Get
        Set(value As Boolean)
            If _orderNR >= 0 AndAlso _orderNR <= 31 Then _digitalSet(_orderNR) = value
        End Set
    End Property

    Public Property analog(_orderNR As Integer) As Integer
        Get
            Return _analog(_orderNR)
        End Get
        Set(value As Integer)
            If _orderNR >= 0 AndAlso _orderNR <= 31 Then _analog(_orderNR) = value
        End Set
    End Property

    Public Property analogSet(_orderNR As Integer) As Boolean
        Get
            ' Unlike the other getters, this one checks the range and answers False instead of
            ' throwing.
            If _orderNR >= 0 AndAlso _orderNR <= 31 Then
                Return _analogSet(_orderNR)
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If _orderNR >= 0 AndAlso _orderNR <= 31 Then _analogSet(_orderNR) = value
        End Set
    End Property

    Public Property lastDigitalSent As DateTime
        Get
            Return _lastDigitalSent
        End Get
        Set(value As DateTime)
            _lastDigitalSent = value
        End Set
    End Property

    Public Property lastDigitalSent2 As DateTime
        Get
            Return _lastDigitalSent2
        End Get
        Set(value As DateTime)
            _lastDigitalSent2 = value
        End Set
    End Property

    ''' <summary>
    ''' Blocks are numbered 1 to 8. The setter ignores 0, but the getter accepts 0 and returns the
    ''' never-written slot.
    ''' </summary>
    Public Property lastBlockSent(_BlockNR As Integer) As DateTime
        Get
            Return _lastBlockSent(_BlockNR)
        End Get
        Set(value As DateTime)
            If _BlockNR >= 1 AndAlso _BlockNR <= 8 Then _lastBlockSent(_BlockNR) = value
        End Set
    End Property

    ''' <summary>
    ''' Example: node 5, with analog slot 0 set to 120 and digital slot 2 set to 1, both flagged,
    ''' gives "Knoten:5", "analog 1:120" and "digital 3:1", each line ending in CRLF. Labels count
    ''' from 1.
    ''' </summary>
    Public ReadOnly Property valueString As String
        Get
            Dim result As String = "Knoten:" & _Knoten.ToString() & vbCrLf
            For i As Integer = 0 To 31
                ' Writing analog or digital does not set the matching flag, so callers must set
                ' analogSet or digitalSet themselves or the value is left out here.
                If _analogSet(i) Then result = result & "analog " & (i + 1).ToString() & ":" & _analog(i).ToString() & vbCrLf
            Next
            For j As Integer = 0 To 31
                If _digitalSet(j) Then result = result & "digital " & (j + 1).ToString() & ":" & digital(j).ToString() & vbCrLf
            Next
            Return result
        End Get
    End Property

    Public Sub New()
        Try
            For i As Integer = 0 To 31
                _analogSet(i) = False
                _digitalSet(i) = False
            Next
            ' Send times start at a fixed past moment rather than DateTime.MinValue.
            _lastDigitalSent = New DateTime(2016, 1, 1, 0, 0, 0)
            _lastDigitalSent2 = New DateTime(2016, 1, 1, 0, 0, 0)
            For j As Integer = 1 To 8
                _lastBlockSent(j) = New DateTime(2016, 1, 1, 0, 0, 0)
            Next
        Catch ex As Exception
        End Try
    End Sub

End Class
