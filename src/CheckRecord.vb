Option Explicit On
Option Strict Off

''' <summary>
''' Holds the stored check of a BreathTester: k is the recording officer, T the check date, h
''' whether a check is stored and C the note.
''' </summary>
Public NotInheritable Class CheckRecord

#Region "Property"
    Private _k As String
    Public Property k As String
        Get
            Return _k
        End Get
        Set(ByVal Value As String)
            _k = Value
        End Set
    End Property

    Private _t As Date
    Public Property T As Date
        Get
            Return _t
        End Get
        Set(ByVal Value As Date)
            _t = Value
        End Set
    End Property

    Private _h As Boolean
    Public Property h As Boolean
        Get
            Return _h
        End Get
        Set(ByVal Value As Boolean)
            _h = Value
        End Set
    End Property

    Private _c As String
    Public Property C As String
        Get
            Return _c
        End Get
        Set(ByVal Value As String)
            _c = Value
        End Set
    End Property
#End Region

End Class
