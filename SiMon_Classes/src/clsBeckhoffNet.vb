' Configures a Beckhoff network link: net id, read and write ports, group and offset values, cycle
' times and lists of read and write blocks. The group and offset values are entered as hex
' strings, and each setter parses its string at once into a public UInt32 mirror for direct
' numeric use. clsConfigBeckhoffBlock maps one block to a clsDataKonfig by name and by reference.
' It splits its "byte.bit" offset text into two integers and records the terminal type as an enum.
Option Explicit On
Option Strict On

Imports CommunityToolkit.Mvvm.ComponentModel

Public Class clsConfigBeckhoffNet
    Implements IDevOpsChangeable(Of clsConfigBeckhoffNet)
    Implements IInputOutput

    ''' <summary>
    ''' ReadBlock and WriteBlock are not initialized here, so they are Nothing until assigned.
    ''' </summary>
    Public Property ReadBlock As List(Of clsConfigBeckhoffBlock)
    Public Property WriteBlock As List(Of clsConfigBeckhoffBlock)
    Public Property Aktiv As Integer

    ''' <summary>
    ''' The field initializers skip the setters, so every UInt32 mirror below starts at 0 until its
    ''' string property is set.
    ''' </summary>
    Private _sname As String = ""
    Public Property sName As String
        Get
            Return _sname
        End Get
        Set(ByVal value As String)
            _sname = value
        End Set
    End Property

    Private _BeckhoffNetId As String = ""
    Public Property BeckhoffNetId As String
        Get
            Return _BeckhoffNetId
        End Get
        Set(ByVal value As String)
            _BeckhoffNetId = value
        End Set
    End Property

    Public Property ReadPort As Integer
    Public Property WritePort As Integer

    Private _ReadGrp As String = ""
    Public Property ReadGrp As String
        Get
            Return _ReadGrp
        End Get
        Set(ByVal value As String)
            _ReadGrp = value
            ' Parses the string as hex, e.g. "F020" gives 61472. The string field is written
            ' first, so if parsing throws (for example on non-hex text) the string and its mirror
            ' disagree. The same pattern repeats for WriteGrp, ReadOfs and WriteOfs.
            ReadGrpUInt32 = Convert.ToUInt32(_ReadGrp, 16)
        End Set
    End Property
    Public ReadGrpUInt32 As UInt32

    Private _WriteGrp As String = ""
    Public Property WriteGrp As String
        Get
            Return _WriteGrp
        End Get
        Set(ByVal value As String)
            _WriteGrp = value
            WriteGrpUInt32 = Convert.ToUInt32(_WriteGrp, 16)
        End Set
    End Property
    Public WriteGrpUInt32 As UInt32

    Private _ReadOfs As String = ""
    Public Property ReadOfs As String
        Get
            Return _ReadOfs
        End Get
        Set(ByVal value As String)
            _ReadOfs = value
            ReadOfsUInt32 = Convert.ToUInt32(_ReadOfs, 16)
        End Set
    End Property
    Public ReadOfsUInt32 As UInt32

    Private _WriteOfs As String = ""
    Public Property WriteOfs As String
        Get
            Return _WriteOfs
        End Get
        Set(ByVal value As String)
            _WriteOfs = value
            WriteOfsUInt32 = Convert.ToUInt32(_WriteOfs, 16)
        End Set
    End Property
    Public WriteOfsUInt32 As UInt32

    Public Property interval As Integer
    Public Property ReadCycle As Integer
    Public Property WriteCycle As Integer

    ''' <summary>
    ''' Starts as the text "rw"; the setter stores any value unchecked.
    ''' </summary>
    Private _RWorder As String = "rw"
    Public Property RWorder As String
        Get
            Return _RWorder
        End Get
        Set(ByVal value As String)
            _RWorder = value
        End Set
    End Property

    Public Function GetIdentifier() As String Implements IDevOpsChangeable(Of clsConfigBeckhoffNet).GetIdentifier
        Return sName
    End Function

    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable(Of clsConfigBeckhoffNet).SetIdentifier
        If identifierValues Is Nothing OrElse identifierValues.Length = 0 Then Return
        sName = identifierValues(0)
    End Sub

    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable(Of clsConfigBeckhoffNet).GetDevOpsSaveType
        Return DevOpsSaveType.BeckhoffNet
    End Function

    Public Function ShallowEquals(other As clsConfigBeckhoffNet) As OneOf.OneOf(Of OneOf.Types.True, UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsConfigBeckhoffNet).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Me, other)
    End Function
End Class

Public Class clsConfigBeckhoffBlock
    Inherits ObservableObject

    ''' <summary>
    ''' Output terminal codes run from 1 to 5 and input terminal codes from 1001 (&amp;H3E9) to 1008
    ''' (&amp;H3F0), so the two groups never overlap.
    ''' </summary>
    Public Enum eBeckhoffDevices
        undefined = 0
        KL2012 = &H1 'Ausgänge digital
        KL4001 = &H2 'Ausgänge analog
        KL2408 = &H3 'Ausgänge digital
        KL4408 = &H4 'Ausgänge analog
        KL2114 = &H5 'Ausgänge Spannung
        KL1104 = &H3E9 'Eingänge digital lesen
        KL3208 = &H3EA 'Eingänge analog lesen
        KL1408 = &H3EB 'Eingänge digital lesen
        KL3468 = &H3EC 'Eingänge analog lesen
        KL3022 = &H3ED 'Eingänge analog lesen
        KL1002 = &H3EE 'Eingänge digital lesen
        KL1501 = &H3EF 'Eingänge digital lesen
        KL3208notrounded = &H3F0
    End Enum

    Private _RefBeckHoffNet As String = ""
    Public Property RefBeckhoffNet As String
        Get
            Return _RefBeckHoffNet
        End Get
        Set(ByVal value As String)
            _RefBeckHoffNet = value
        End Set
    End Property

    Private _RefDK As String = ""
    Public Property RefDK As String
        Get
            Return _RefDK
        End Get
        Set(ByVal value As String)
            _RefDK = value
        End Set
    End Property

    ''' <summary>
    ''' Only this property raises a change notification; the name-based RefDK does not.
    ''' </summary>
    Private _realDKRef As clsDataKonfig
    Public Property realDKRef As clsDataKonfig
        Get
            Return _realDKRef
        End Get
        Set(ByVal value As clsDataKonfig)
            _realDKRef = value
            OnPropertyChanged("realDKRef")
        End Set
    End Property

    Private _Offset As String = ""
    Public Property Offset As String
        Get
            Return _Offset
        End Get
        Set(ByVal value As String)
            _Offset = value
            ' Example: "12.3" gives OffsetByte 12 and OffsetBit 3. "12" gives 12 and 0, and "12."
            ' gives 12 and 0 because the empty part fails to parse. "1.2.3" ignores everything
            ' after the second part. A failed TryParse writes 0, and assigning Nothing throws at
            ' Contains.
            If _Offset.Contains(".") Then
                Dim strTemp() As String = _Offset.Split(New Char() {"."c})
                Integer.TryParse(strTemp(0), OffsetByte)
                Integer.TryParse(strTemp(1), OffsetBit)
            Else
                OffsetBit = 0
                Integer.TryParse(_Offset, OffsetByte)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Public fields written only by the Offset setter; setting them directly does not update the
    ''' Offset text.
    ''' </summary>
    Public OffsetByte As Integer
    Public OffsetBit As Integer

    Private _BType As String = ""
    Public Property BType As String
        Get
            Return _BType
        End Get
        Set(ByVal value As String)
            _BType = value
        End Set
    End Property

    Public Property BeckhoffDevice As eBeckhoffDevices

End Class
