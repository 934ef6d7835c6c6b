' Exports an IBizService factory to MEF, with lookup by target type name inherited from
' FactoryBase.
Imports System.ComponentModel.Composition

Imports Contracts

<Export(GetType(IBizServiceFactory))>
Public Class BizServiceFactory
    Inherits FactoryBase(Of IBizService, IBizServiceComposition)
    Implements IBizServiceFactory
End Class
