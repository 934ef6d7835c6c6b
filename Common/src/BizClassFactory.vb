' Exports an IBizClass factory to MEF, with all lookup behavior inherited from FactoryBase.
Imports System.ComponentModel.Composition

Imports Contracts

<Export(GetType(IBizClassFactory))>
Public Class BizClassFactory
    Inherits FactoryBase(Of IBizClass, IBizClassComposition)
    Implements IBizClassFactory

End Class
