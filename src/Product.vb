' Holds a product's id, name, price and quantity, each exposed as a read-write property.
Option Explicit On
Option Strict On

Public NotInheritable Class Product

#Region "Property"
    Private _id As Integer
    Public Property Id As Integer
        Get
            Return _id
        End Get
        Set(ByVal Value As Integer)
            _id = Value
        End Set
    End Property

    Private _name As String
    Public Property Name As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    ''' <summary>
    ''' Price is not kept in a Decimal field: the value passes through to the Amount of this object,
    ''' which is created with each Product.
    ''' </summary>
    Private _price As InnovationRegistry.IdMatcher.Price = New InnovationRegistry.IdMatcher.Price
    Public Property Price As Decimal
        Get
            Return _price.Amount
        End Get
        Set(ByVal Value As Decimal)
            _price.Amount = Value
        End Set
    End Property

    Private _quantity As Integer
    Public Property Quantity As Integer
        Get
            Return _quantity
        End Get
        Set(ByVal Value As Integer)
            _quantity = Value
        End Set
    End Property
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Leaves the fields at their defaults, so Id and Quantity start at 0 and Name at Nothing until
    ''' they are set.
    ''' </summary>
    Public Sub New()

    End Sub
#End Region

End Class
