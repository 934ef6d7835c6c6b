Imports Ekloges15Melous.BusinessClasses
Imports System.ComponentModel.Composition
Imports Contracts
Imports System.ComponentModel.DataAnnotations
Imports System.Linq

Namespace Global.BusinessClasses

    ''' <summary>
    ''' A simple invoice class
    ''' </summary>
    <BizClass(GetType(Invoice))>
    <PartCreationPolicy(CreationPolicy.NonShared)>
    Public Class Invoice
        Implements IBizClass

        ''' <summary>
        ''' Standard constructor
        ''' </summary>
        Public Sub New()
            MyBase.New()
            ' The list is created here and never replaced, so LineItems is never Nothing. Callers
            ' fill an invoice by adding to that list, as RetrieveList does.
            _lineItems = New List(Of InvoiceLineItem)
        End Sub

        ''' <summary>
        ''' Required never rejects an Integer, because it only fails on Nothing or blank strings. An
        ''' unset CustomerId is 0 and still passes.
        ''' </summary>
        Private _customerId As Integer

        ''' <summary>
        ''' Gets the customer identifier.
        ''' </summary>
        ''' <value>
        ''' The customer identifier.
        ''' </value>
        <Required()>
        <Display(Description:="The customer identifier", Prompt:="ID")>
        <Editable(False)>
        Public Property CustomerId As Integer
            Get
                Return _customerId
            End Get
            Set(value As Integer)
                _customerId = value
            End Set
        End Property

        ''' <summary>
        ''' The setter accepts any length. StringLength(50) is only checked when validation runs.
        ''' Required rejects Nothing, empty and whitespace-only names.
        ''' </summary>
        Private _customerName As String

        ''' <summary>
        ''' Gets the name of the customer.
        ''' </summary>
        ''' <value>
        ''' The name of the customer.
        ''' </value>
        <Display(Description:="The customer name", Name:="Name")>
        <StringLength(50)>
        <Required()>
        Public Property CustomerName As String
            Get
                Return _customerName
            End Get
            Set(value As String)
                _customerName = value
            End Set
        End Property

        ''' <summary>
        ''' As with CustomerId, Required cannot reject a DateTime. An unset date is
        ''' DateTime.MinValue and passes.
        ''' </summary>
        Private _invoiceDate As DateTime

        ''' <summary>
        ''' Gets the invoice date.
        ''' </summary>
        ''' <value>
        ''' The invoice date.
        ''' </value>
        <Required()>
        <Display(Description:="The invoice date", Prompt:="ID", AutoGenerateFilter:=True)>
        Public Property InvoiceDate As DateTime
            Get
                Return _invoiceDate
            End Get
            Set(value As DateTime)
                _invoiceDate = value
            End Set
        End Property

        Private _moreInfo As String

        ''' <summary>
        ''' Gets or sets the more info.
        ''' </summary>
        ''' <value>
        ''' The more info.
        ''' </value>
        Public Property MoreInfo As String
            Get
                Return _moreInfo
            End Get
            Set(value As String)
                _moreInfo = value
            End Set
        End Property

        Private _isPaid As Boolean

        ''' <summary>
        ''' Gets a value indicating whether this instance is paid.
        ''' </summary>
        ''' <value>
        ''' <c>true</c> if this instance is paid; otherwise, <c>false</c>.
        ''' </value>
        Public Property IsPaid As Boolean
            Get
                Return _isPaid
            End Get
            Set(value As Boolean)
                _isPaid = value
            End Set
        End Property

        Private _lineItems As List(Of InvoiceLineItem)

        ''' <summary>
        ''' Gets the line items.
        ''' </summary>
        ''' <value>
        ''' The line items.
        ''' </value>
        Public ReadOnly Property LineItems As IList(Of InvoiceLineItem)
            Get
                ' This returns the internal list itself, not a copy, so adding or removing through
                ' it changes the invoice.
                Return _lineItems
            End Get
        End Property
    End Class

    ''' <summary>
    ''' An invoice line item class
    ''' </summary>
    <PartCreationPolicy(CreationPolicy.NonShared)>
    <BizClass(GetType(InvoiceLineItem))>
    Public Class InvoiceLineItem
        Implements IBizClass

        Private _productId As Integer

        ''' <summary>
        ''' Gets or sets the product identifier.
        ''' </summary>
        ''' <value>
        ''' The product identifier.
        ''' </value>
        <Display(Description:="The product identifier", Prompt:="ID")>
        Public Property ProductId As Integer
            Get
                Return _productId
            End Get
            Set(value As Integer)
                _productId = value
            End Set
        End Property

        Private _productName As String

        ''' <summary>
        ''' Gets or sets the name of the product.
        ''' </summary>
        ''' <value>
        ''' The name of the product.
        ''' </value>
        Public Property ProductName As String
            Get
                Return _productName
            End Get
            Set(value As String)
                _productName = value
            End Set
        End Property

        Private _count As Integer

        ''' <summary>
        ''' Gets or sets the count.
        ''' </summary>
        ''' <value>
        ''' The count.
        ''' </value>
        Public Property Count As Integer
            Get
                Return _count
            End Get
            Set(value As Integer)
                _count = value
            End Set
        End Property

        ''' <summary>
        ''' Cost is a binary Double, so cent amounts are not held exactly. For example, 2 * 12.39
        ''' may differ from 24.78 in the last digits.
        ''' </summary>
        Private _cost As Double

        ''' <summary>
        ''' Gets or sets the cost.
        ''' </summary>
        ''' <value>
        ''' The cost.
        ''' </value>
        Public Property Cost As Double
            Get
                Return _cost
            End Get
            Set(value As Double)
                _cost = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the total cost.
        ''' </summary>
        ''' <value>
        ''' The total cost.
        ''' </value>
        Public ReadOnly Property TotalCost As Double
            Get
                ' This is recomputed on every read, so it always reflects the current Count and
                ' Cost. For example, Count 2 and Cost 0.75 give 1.5.
                Return _count * _cost
            End Get
        End Property
    End Class

    ''' <summary>
    ''' An Invoice Line Item Service class
    ''' </summary>
    <BizService(GetType(InvoiceLineItem))>
    Public Class InvoiceLineItemService
        Implements IBizService

        Private ReadOnly _searchProperties As String()

        ''' <summary>
        ''' Standard Constructor
        ''' </summary>
        Public Sub New()
            MyBase.New()

            ' These entries must match property names exactly. Contains compares strings
            ' case-sensitively, so "productname" is not a search property.
            _searchProperties = New String() {"ProductName"}
        End Sub

        ''' <summary>
        ''' Determines whether [is search property] [the specified property name].
        ''' </summary>
        ''' <param name="propertyName">Name of the property.</param>
        ''' <returns>
        ''' <c>true</c> if [is search property] [the specified property name]; otherwise, <c>false</c>.
        ''' </returns>
        Public ReadOnly Property IsSearchProperty(propertyName As String) As Boolean Implements IBizService.IsSearchProperty
            Get
                ' A name that is Nothing or not listed returns False.
                Return _searchProperties.Contains(propertyName)
            End Get
        End Property

        ''' <summary>
        ''' Retrieves the list.
        ''' </summary>
        ''' <param name="filter">The filter.</param>
        ''' <returns>
        ''' A list
        ''' </returns>
        Public Function RetrieveList(filter As IFilter) As IList Implements IBizService.RetrieveList
            Return Nothing
        End Function

        ''' <summary>
        ''' Gets a value indicating whether this instance is editable.
        ''' </summary>
        ''' <value>
        ''' <c>true</c> if this instance is editable; otherwise, <c>false</c>.
        ''' </value>
        Private Function IsEditableProperty(propertyName As String) As Boolean Implements IBizService.CanReadProperty
            ' Every name is reported editable, including unknown names and Nothing. The
            ' function is Private, so it is only reachable through IBizService.
            Return True
        End Function
    End Class

    ''' <summary>
    ''' An Invoice Service class
    ''' </summary>
    <BizService(GetType(Invoice))>
    Public Class InvoiceService
        Implements IBizService

        Private ReadOnly _searchProperties As String()

        ''' <summary>
        ''' Standard Constructor
        ''' </summary>
        Public Sub New()
            MyBase.New()

            ' Both entries must match Invoice property names exactly, with the same casing.
            _searchProperties = New String() {"CustomerName", "InvoiceDate"}
        End Sub

        ''' <summary>
        ''' Determines whether [is search property] [the specified property name].
        ''' </summary>
        ''' <param name="propertyName">Name of the property.</param>
        ''' <returns>
        ''' <c>true</c> if [is search property] [the specified property name]; otherwise, <c>false</c>.
        ''' </returns>
        Public ReadOnly Property IsSearchProperty(ByVal propertyName As String) As Boolean Implements IBizService.IsSearchProperty
            Get
                Return _searchProperties.Contains(propertyName)
            End Get
        End Property

        ' Just return a list of synthetic invoices

        ''' <summary>
        ''' Retrieves the list.
        ''' </summary>
        ''' <param name="filter">The filter.</param>
        ''' <returns>
        ''' A list
        ''' </returns>
        Public Function RetrieveList(ByVal filter As IFilter) As IList Implements IBizService.RetrieveList
            ' The filter is not applied. Every call builds new Invoice objects, so changes a
            ' caller makes do not carry into the next call.
            Dim list As New List(Of Invoice)
            Dim invoice As Invoice

            ' A date literal is always month/day/year, whatever the thread's culture.
            invoice = New Invoice With {.CustomerId = 40, .CustomerName = "Sam Spade", .InvoiceDate = #12/1/2009#}
            invoice.LineItems.Add(New InvoiceLineItem With {.ProductId = 11, .ProductName = "Rock", .Count = 2, .Cost = 0.75})
            invoice.LineItems.Add(New InvoiceLineItem With {.ProductId = 12, .ProductName = "Paper", .Count = 1, .Cost = 2.5})
            ' Line totals here are 1.5, 2.5 and 24.78.
            invoice.LineItems.Add(New InvoiceLineItem With {.ProductId = 13, .ProductName = "Scissors", .Count = 2, .Cost = 12.39})
            list.Add(invoice)

            invoice = New Invoice With {.CustomerId = 41, .CustomerName = "Card Shark", .InvoiceDate = #12/1/2009#}
            invoice.LineItems.Add(New InvoiceLineItem With {.ProductId = 11, .ProductName = "Heart", .Count = 2, .Cost = 35.62})
            invoice.LineItems.Add(New InvoiceLineItem With {.ProductId = 12, .ProductName = "Spade", .Count = 1, .Cost = 10.11})
            invoice.LineItems.Add(New InvoiceLineItem With {.ProductId = 13, .ProductName = "Club", .Count = 2, .Cost = 2.17})
            ' ProductId 13 also appears on the line above. Nothing requires product ids to be
            ' unique within an invoice or across invoices.
            invoice.LineItems.Add(New InvoiceLineItem With {.ProductId = 13, .ProductName = "Diamond", .Count = 2, .Cost = 21.02})
            list.Add(invoice)

            invoice = New Invoice With {.CustomerId = 40, .CustomerName = "Sam Spade", .InvoiceDate = #12/1/2009#}
            invoice.LineItems.Add(New InvoiceLineItem With {.ProductId = 11, .ProductName = "Knife", .Count = 2, .Cost = 12.75})
            ' This single line's TotalCost is 1234.56, because its Count is 1.
            invoice.LineItems.Add(New InvoiceLineItem With {.ProductId = 12, .ProductName = "LivingRoom", .Count = 1, .Cost = 1234.56})
            list.Add(invoice)

            Return list
        End Function

        ''' <summary>
        ''' Gets a value indicating whether this instance is editable.
        ''' </summary>
        ''' <value>
        ''' <c>true</c> if this instance is editable; otherwise, <c>false</c>.
        ''' </value>
        Private Function IsEditableProperty(propertyName As String) As Boolean Implements IBizService.CanReadProperty
            ' Only "MoreInfo" is read-only. This answer does not depend on the Editable
            ' attributes on Invoice, so "CustomerId" is reported True here even though it is
            ' marked Editable(False).
            Select Case propertyName
                Case "MoreInfo"
                    Return False
                Case Else
                    Return True
            End Select
        End Function
    End Class

    ''' <summary>
    ''' A Date validation attribute
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False)>
    Public Class DateRange
        Inherits RangeAttribute

        ''' <summary>
        ''' Initializes a new instance of the <see cref="DateRange"/> class.
        ''' </summary>
        ''' <param name="minimumString">The minimum.</param>
        ''' <param name="maximumString">The maximum.</param>
        Public Sub New(minimumString As String, maximumString As String)
            ' RangeAttribute converts the two strings to DateTime when validation first runs. A
            ' string that cannot be parsed, or a minimum above the maximum, fails then rather than
            ' here. A value of Nothing passes the range check, so pair this with Required to
            ' demand a date.
            MyBase.New(GetType(DateTime), minimumString, maximumString)
        End Sub

        ''' <summary>
        ''' Determines whether the specified value of the object is valid.
        ''' </summary>
        ''' <param name="value">The value of the object to validate.</param>
        ''' <param name="validationContext">The validation context.</param>
        ''' <returns>
        ''' true if the specified value is valid; otherwise, false.
        ''' </returns>
        Protected Overrides Function IsValid(value As Object, validationContext As ValidationContext) As ValidationResult
            Return MyBase.IsValid(value, validationContext)
        End Function
    End Class
End Namespace
