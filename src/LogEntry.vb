' Holds one log record with a numbered id, a category, message text and a creation time, and
' renders it as one pipe-separated line. The public constructor takes the id from a counter shared
' by all instances and stamps the current local time. The message text is kept in a held
' TextHolder and reached through the Message property.
Option Explicit On
Option Strict Off
Imports System
Imports System.Windows.Forms

Public NotInheritable Class LogEntry

#Region "Instance Member"
    Private _id As Integer
    Private _category As String
    Private _timestamp As DateTime
    Private _message As SettingsModule.TextHolder = New SettingsModule.TextHolder
#End Region

#Region "Static Member"
    ''' <summary>
    ''' Raised once per public construction, so entries get ids 1, 2, 3 in creation order.
    ''' </summary>
    Private Shared _lastId As Integer = 0
#End Region

#Region "Constructor"
    Public Sub New(ByVal category As String, ByVal message As String)
        _lastId = _lastId + 1

        _id = _lastId
        Me.Category = category
        Me.Message = message
        Timestamp = DateTime.Now
    End Sub

    ''' <summary>
    ''' Empty on purpose, for XmlSerializer; it takes no id.
    ''' </summary>
    Private Sub New()

    End Sub

#End Region

#Region "Property"
    Public ReadOnly Property Id As Integer
        Get
            Return _id
        End Get
    End Property

    Public Property Category As String
        Get
            Return _category
        End Get
        Set(ByVal Value As String)
            _category = Value
        End Set
    End Property

    Public Property Message As String
        Get
            Return _message.Text
        End Get
        Set(ByVal Value As String)
            _message.Text = Value
        End Set
    End Property

    Public Property Timestamp As DateTime
        Get
            Return _timestamp
        End Get
        Set(ByVal Value As DateTime)
            _timestamp = Value
        End Set
    End Property
#End Region

#Region "Method"
    Public Function FormatLine() As String

        ' Fields come out as id, category, message, timestamp, for example 1|Error|Disk full|
        ' followed by the time.
        Return String.Format("{0}|{1}|{2}|{3}", Me.Id, Me.Category, Me.Message, Me.Timestamp)

    End Function
#End Region

End Class
