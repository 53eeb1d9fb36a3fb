Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' Plain holder for database connection settings. No value is checked, and each one is Nothing
''' until it is assigned.
''' </summary>
Public Class clsConnectionClass

#Region "Public code"

    ''' <summary>
    ''' Each property here reads and writes only its own private field, with no trimming, check or
    ''' change event, so a value comes back exactly as it was assigned.
    ''' </summary>
    Public Property SQLSERVER As String
        Get
            Return m_SQLSERVER
        End Get
        Set(value As String)
            m_SQLSERVER = value
        End Set
    End Property
    Public Property SQLDB As String
        Get
            Return m_SQLDB
        End Get
        Set(value As String)
            m_SQLDB = value
        End Set
    End Property
    Public Property SQLUSER As String
        Get
            Return m_SQLUSER
        End Get
        Set(value As String)
            m_SQLUSER = value
        End Set
    End Property
    ''' <summary>
    ''' The password is held as an ordinary String, the same way as the other three settings.
    ''' </summary>
    Public Property SQLPASS As String
        Get
            Return m_SQLPASS
        End Get
        Set(value As String)
            m_SQLPASS = value
        End Set
    End Property


#End Region

#Region "Private code"

    ''' <summary>
    ''' Backing fields for the four properties above, which are the only code in this class that
    ''' touches them.
    ''' </summary>
    Private m_SQLSERVER As String
    Private m_SQLDB As String
    Private m_SQLUSER As String
    Private m_SQLPASS As String

#End Region

End Class
