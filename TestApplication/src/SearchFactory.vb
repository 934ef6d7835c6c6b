' Exports an ISearchFactory over the search form contracts and passes True to the base
' constructor.
Imports System.ComponentModel.Composition
Imports Common
Imports Contracts
<Export(GetType(ISearchFactory))> _
Public Class SearchFactory
    Inherits FactoryBase(Of ISearchForm, ISearchFormComposition)
    Implements ISearchFactory

    Public Sub New()
        MyBase.New(True)
    End Sub
End Class
