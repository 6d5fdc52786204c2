Option Explicit On
Option Strict Off

''' <summary>
''' Amount and Date of a Sale. A Structure, so the Sale's field holds a value without being
''' created.
''' </summary>
Public Structure SaleRecord

#Region "Property"
    Private _amount As Decimal
    Public Property Amount As Decimal
        Get
            Return _amount
        End Get
        Set(ByVal Value As Decimal)
            _amount = Value
        End Set
    End Property

    Private _date As DateTime
    Public Property [Date] As DateTime
        Get
            Return _date
        End Get
        Set(ByVal Value As DateTime)
            _date = Value
        End Set
    End Property
#End Region

End Structure
