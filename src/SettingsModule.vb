Option Explicit On
Option Strict Off

Public Module SettingsModule

    ''' <summary>
    ''' Holds the text of a LogEntry's Message.
    ''' </summary>
    Public NotInheritable Class TextHolder

#Region "Property"
        ''' <summary>
        ''' Backing field of Text. It stays Nothing until a value is assigned.
        ''' </summary>
        Private _text As String
        ''' <summary>
        ''' The property stores whatever it is given, with no checks, so empty or Nothing text is
        ''' kept as is.
        ''' </summary>
        Public Property Text As String
            Get
                Return _text
            End Get
            Set(ByVal Value As String)
                _text = Value
            End Set
        End Property
#End Region

    End Class

End Module
