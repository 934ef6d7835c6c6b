Imports System.ComponentModel
Imports System.ComponentModel.Composition
Imports System.Windows
Imports System.Windows.Controls
Imports Contracts

<SearchFormAttribute(Nothing)> _
Partial Public Class SearchForm
    Inherits ChildWindow
    Implements ISearchForm

#Region "Private Variables"

    ''' <summary>
    ''' Filled by MEF composition; Show dereferences both, so they must be imported first.
    ''' </summary>
    <Import()> Public _bizClassFactory As IBizClassFactory
    <Import()> Public _bizServiceFactory As IBizServiceFactory
    Private _bizService As IBizService

#End Region

#Region "Constructors"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "Public Methods"

    Public Sub Show(targetTypeName As String) Implements ISearchForm.Show

        ' Get the bizclass suggested by the search method
        Dim bizClass As IBizClass = _bizClassFactory.GetItem(targetTypeName)

        ' Set the DataContext of LayoutRoot to this BizClass
        Me.DataContext = New Object() {bizClass}
        Title = targetTypeName & " Search"

        ' Get the bizservice suggested by the search method
        _bizService = _bizServiceFactory.GetItem(targetTypeName)

        ' Shown last so the title, DataContext and service exist before the form generates its
        ' fields.
        MyBase.Show()

    End Sub

#End Region

#Region "DataForm Methods"

    Private Sub OKButton_Click(sender As Object, e As RoutedEventArgs) Handles OKButton.Click
        ' Setting DialogResult also closes the ChildWindow.
        DialogResult = True
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
        DialogResult = False
    End Sub

#End Region

#Region "DataForm Event Methods"

    ''' <summary>
    ''' Reads _bizService, which Show assigns, so fields must not be generated before Show.
    ''' </summary>
    Private Sub DataForm_AutoGeneratingField(sender As Object, e As DataFormAutoGeneratingFieldEventArgs)

        ' Cancel generation of any field that cannot be read or is not designated as a Search Field
        e.Cancel = Not _bizService.CanReadProperty(e.PropertyName) OrElse Not _bizService.IsSearchProperty(e.PropertyName)

    End Sub

#End Region

    Public ReadOnly Property Filter As IFilter Implements ISearchForm.Filter
        Get
            Return Nothing
        End Get
    End Property
End Class
