' Records one sale with an id, a quantity and an amount, stamped with the time it was created. Id
' and Quantity live in their own fields, while Amount and Date are read and written through the
' members of the held SaleRecord.
Option Explicit On
Option Strict Off

Public NotInheritable Class Sale

#Region "Instance Member"
    Private _id As Integer
    Private _quantity As Integer
    Private _record As SaleRecord
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Assigns through the properties, so amount and time go into the record, and Date is the
    ''' construction time unless it is set again later.
    ''' </summary>
    Public Sub New(ByVal id As Integer, ByVal quantity As Integer, ByVal amount As Decimal)

        Me.Id = id
        Me.Quantity = quantity
        Me.Amount = amount
        [Date] = DateTime.Now
    End Sub
#End Region

#Region "Property"
    Public Property Id As Integer
        Get
            Return _id
        End Get
        Set(ByVal Value As Integer)
            _id = Value
        End Set
    End Property

    Public Property Quantity As Integer
        Get
            Return _quantity
        End Get
        Set(ByVal Value As Integer)
            _quantity = Value
        End Set
    End Property

    Public Property Amount As Decimal
        Get
            Return _record.Amount
        End Get
        Set(ByVal Value As Decimal)
            _record.Amount = Value
        End Set
    End Property

    ''' <summary>
    ''' Bracketed because Date is a Visual Basic keyword.
    ''' </summary>
    Public Property [Date] As DateTime
        Get
            Return _record.Date
        End Get
        Set(ByVal Value As DateTime)
            _record.Date = Value
        End Set
    End Property
#End Region

End Class
