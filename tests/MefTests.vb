Imports System.ComponentModel.Composition.Hosting
Imports System.ComponentModel.DataAnnotations
Imports System.Globalization
Imports BusinessClasses
Imports Common
Imports Contracts

Public Class MefTests

    ''' <summary>
    ''' Composed as the example composes it: over the Common and business-classes assemblies.
    ''' </summary>
    Private Shared Function Compose() As CompositionContainer
        ' Both assemblies go into one AggregateCatalog, so a single container can supply both
        ' IBizClassFactory and IBizServiceFactory. Every test calls Compose again, so no test
        ' reuses a part created for another test.
        Return New CompositionContainer(New AggregateCatalog(New AssemblyCatalog(GetType(BizServiceFactory).Assembly), New AssemblyCatalog(GetType(Invoice).Assembly)))
    End Function

    <Fact>
    Public Sub BizClassFactoryFindsAClassByTheNameOfItsType()
        Dim factory = Compose().GetExportedValue(Of IBizClassFactory)()
        Assert.IsType(Of Invoice)(factory.GetItem("Invoice"))
        Assert.IsType(Of InvoiceLineItem)(factory.GetItem("InvoiceLineItem"))
        Assert.Null(factory.GetItem("Address"))
    End Sub

    <Fact>
    Public Sub BizServiceFactoryFindsTheServiceThatRetrievesTheInvoices()
        ' The culture is pinned to en-US so that culture-sensitive formatting or parsing behind
        ' the expected dates and amounts gives the same result on any machine.
        CultureInfo.CurrentCulture = CultureInfo.GetCultureInfo("en-US")
        Dim factory = Compose().GetExportedValue(Of IBizServiceFactory)()
        Dim service = factory.GetItem("Invoice")
        Assert.IsType(Of InvoiceService)(service)

        ' RetrieveList is called with Nothing and its items need Cast(Of Invoice) before they are
        ' typed. The assertions rely on the order in which the service returns them.
        Dim invoices = service.RetrieveList(Nothing).Cast(Of Invoice)().ToList()
        Assert.Equal({"Sam Spade", "Card Shark", "Sam Spade"}, invoices.Select(Function(i) i.CustomerName))
        Assert.Equal(New Date(2009, 12, 1), invoices(0).InvoiceDate)
        ' Rounding to two places lets computed costs that carry binary floating-point remainders
        ' compare equal to the literal amounts.
        Assert.Equal({1.5, 2.5, 24.78}, invoices(0).LineItems.Select(Function(l) Math.Round(l.TotalCost, 2)))
        Assert.Equal(1234.56, invoices(2).LineItems(1).TotalCost)
        Assert.Equal({True, True, False, False}, {"CustomerName", "InvoiceDate", "CustomerId", "MoreInfo"}.Select(Function(p) service.IsSearchProperty(p)))
        Assert.Equal({True, True, False}, {"CustomerName", "CustomerId", "MoreInfo"}.Select(Function(p) service.CanReadProperty(p)))

        Dim lineItems = factory.GetItem("InvoiceLineItem")
        Assert.IsType(Of InvoiceLineItemService)(lineItems)
        Assert.Equal({True, False}, {"ProductName", "Cost"}.Select(Function(p) lineItems.IsSearchProperty(p)))
        Assert.True(lineItems.CanReadProperty("MoreInfo"))
        Assert.Null(factory.GetItem("Address"))
    End Sub

    <Fact>
    Public Sub ValidationRefusesABlankOrLongNameAndADateOutOfRange()
        CultureInfo.CurrentCulture = CultureInfo.GetCultureInfo("en-US")
        Dim invoice As New Invoice With {.CustomerName = "Sam Spade"}
        ' Passing True validates every property attribute, not only Required ones. A
        ' whitespace-only name fails, and so does a 51-character name.
        Assert.True(Validator.TryValidateObject(invoice, New ValidationContext(invoice), Nothing, True))
        invoice.CustomerName = " "
        Assert.False(Validator.TryValidateObject(invoice, New ValidationContext(invoice), Nothing, True))
        invoice.CustomerName = New String("x"c, 51)
        Assert.False(Validator.TryValidateObject(invoice, New ValidationContext(invoice), Nothing, True))

        ' The bounds are month/day/year strings, in the form the en-US culture set above uses. 1
        ' Dec 2009 falls inside the range and 1 Jan 2010 falls one day past the upper bound.
        Dim range As New DateRange("1/1/2009", "12/31/2009")
        Assert.Equal(ValidationResult.Success, range.GetValidationResult(New Date(2009, 12, 1), New ValidationContext(invoice)))
        Assert.NotEqual(ValidationResult.Success, range.GetValidationResult(New Date(2010, 1, 1), New ValidationContext(invoice)))
    End Sub

End Class
