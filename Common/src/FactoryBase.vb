' Resolves MEF-imported parts of T by the name of the target type given in their metadata. The
' container must fill _set before GetItem is called. GetItem filters _set by that name and, when
' default support is on, falls back to parts whose metadata has no target type.
Imports System.ComponentModel.Composition
Imports Contracts
Imports System.Linq

Public MustInherit Class FactoryBase(Of T, TComposition As ITargetTypeProvider)
    Implements IFactoryBase(Of T)

    Private _supportDefault As Boolean
    <ImportMany()>
    Public _set As IEnumerable(Of Lazy(Of T, TComposition))

    <ImportMany()>
    Public _setTest As IEnumerable(Of Lazy(Of T))

    <ImportMany()>
    Public _setTest2 As IEnumerable(Of Lazy(Of T, IDictionary(Of String, Object)))

    Public Sub New()
    End Sub

    Public Sub New(supportDefault As Boolean)
        _supportDefault = supportDefault
    End Sub

    Private Function Report() As String
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine(GetType(TComposition).Name)
        For Each item In _setTest2
            sb.Append(item.Value.GetType.Name & " : ")
            For Each meta In item.Metadata
                sb.Append(meta.Key + "(" + meta.Value.ToString + ") : ")
            Next
            sb.AppendLine("")
        Next

        Return sb.ToString
    End Function

    Public Function GetItem(typeName As String) As T Implements Contracts.IFactoryBase(Of T).GetItem
        Dim result = (From item In _set Where item.Metadata.TargetType IsNot Nothing AndAlso item.Metadata.TargetType.Name = typeName)

        ' With the parameterless constructor, _supportDefault stays False, so an unmatched name
        ' returns Nothing instead of a default part.
        If result.Count = 0 And _supportDefault Then
            result = (From item In _set Where item.Metadata.TargetType Is Nothing)
        End If

        If result.Count = 0 Then
            Return Nothing
        End If

        ' When several parts match, the first one in import order is returned.
        Return result.First.Value
    End Function


End Class
