Option Explicit On
Option Strict Off

Namespace My.Resources

    Public Module Resources

        ''' <summary>
        ''' The list of an InnovationRegistry's entries; it starts empty and Sort swaps in a new list.
        ''' </summary>
        Public NotInheritable Class ResourceEntries

#Region "Property"
            Private _items As New List(Of LogEntry)()
            Public Property Items As List(Of LogEntry)
                Get
                    Return _items
                End Get
                Set(ByVal Value As List(Of LogEntry))
                    _items = Value
                End Set
            End Property
#End Region

        End Class

    End Module

End Namespace
