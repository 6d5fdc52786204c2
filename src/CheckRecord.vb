Option Explicit On
Option Strict Off

''' <summary>
''' Holds the stored check of a BreathTester: the recording officer, the check date, whether a
''' check is stored and the note.
''' </summary>
Public NotInheritable Class CheckRecord

#Region "Property"
    Private _officer As String
    Public Property Officer As String
        Get
            Return _officer
        End Get
        Set(ByVal Value As String)
            _officer = Value
        End Set
    End Property

    Private _checkDate As Date
    Public Property CheckDate As Date
        Get
            Return _checkDate
        End Get
        Set(ByVal Value As Date)
            _checkDate = Value
        End Set
    End Property

    Private _isChecked As Boolean
    Public Property IsChecked As Boolean
        Get
            Return _isChecked
        End Get
        Set(ByVal Value As Boolean)
            _isChecked = Value
        End Set
    End Property

    Private _note As String
    Public Property Note As String
        Get
            Return _note
        End Get
        Set(ByVal Value As String)
            _note = Value
        End Set
    End Property
#End Region

End Class
