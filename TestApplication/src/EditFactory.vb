' Exports an IEditFactory through MEF by closing FactoryBase over the edit form and its
' composition contracts.
Imports System.ComponentModel.Composition
Imports Common
Imports Contracts
<Export(GetType(IEditFactory))> _
Public Class EditFactory
    Inherits FactoryBase(Of IEditForm, IEditFormComposition)
    Implements IEditFactory

End Class
