Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Navigation

Imports Contracts
Imports System.Windows.Controls.Data
Imports System.Windows.Data
Imports System.ComponentModel.Composition

Public Partial Class GeneralForm
    Inherits Page

    <Import()> Public _bizServiceFactory As IBizServiceFactory
    <Import()> Public _searchFactory As ISearchFactory
    <Import()> Public _editFactory As IEditFactory
    Dim _searchChild As ChildWindow
    Dim _searchForm As ISearchForm
    Dim _bizClassName As String
    Dim _bizService As IBizService

    Public Sub New()
        InitializeComponent()

        ' The page is created by the navigation frame, not by composition, so its imports are
        ' filled here; OnNavigatedTo needs the factories set.
        System.ComponentModel.Composition.PartInitializer.SatisfyImports(Me)
    End Sub


    Protected Overrides Sub OnNavigatedTo(e As NavigationEventArgs)
        Const QSBIZCLASSNAME As String = "biz"
        ' With no biz query value nothing happens and the page stays empty. For example,
        ' "/GeneralForm?biz=Basic Address" gives the class name "Basic Address".
        If NavigationContext.QueryString.ContainsKey(QSBIZCLASSNAME) Then
            _bizClassName = NavigationContext.QueryString(QSBIZCLASSNAME)
            _searchForm = _searchFactory.GetItem(_bizClassName)
            _searchChild = TryCast(_searchForm, ChildWindow)
            ' Search_Closed reads DialogResult from this ChildWindow, so a search form of any
            ' other kind cannot be used.
            If _searchChild Is Nothing Then Throw New InvalidOperationException("Must be child window")
            AddHandler _searchChild.Closed, AddressOf Search_Closed

            _searchForm.Show(_bizClassName)
        End If
    End Sub

    Private Sub Search_Closed(sender As Object, e As EventArgs)
        ' DialogResult is nullable; False or Nothing (closed without a choice) both return to the
        ' previous page.
        If _searchChild.DialogResult Then
            Dim uc As UserControl
            ' A plug-in edit view for the class takes precedence; the generated DataForm is only
            ' the fallback.
            uc = TryCast(_editFactory.GetItem(_bizClassName), UserControl)
            If uc IsNot Nothing Then
                Me.dataContentBorder.Child = uc
            Else
                Me.dataContentBorder.Child = GetDataForm()
            End If
        Else
            Me.NavigationService.GoBack()
        End If
    End Sub

    Private Function GetDataForm() As UIElement

        Dim df As New DataForm()
        ' An empty Binding binds ItemsSource to the DataContext itself, so the list set below
        ' becomes the form's items.
        df.SetBinding(DataForm.ItemsSourceProperty, New Binding())
        AddHandler df.AutoGeneratingField, AddressOf DataForm_AutoGeneratingField

        _bizService = _bizServiceFactory.GetItem(_bizClassName)
        Dim ds As IList
        ds = _bizService.RetrieveList(_searchForm.Filter)
        Me.DataContext = ds
        Return df
    End Function

    Private Sub DataForm_AutoGeneratingField(ByVal sender As Object, e As DataFormAutoGeneratingFieldEventArgs)
        ' Unreadable properties get no field at all. Collection properties, strings excluded, are
        ' shown as a grid bound to that property.
        If Not _bizService.CanReadProperty(e.PropertyName) Then
            e.Cancel = True
        ElseIf IsEnumerableNotString(e.PropertyType) = True Then
            Dim dg As New DataGrid
            dg.SetBinding(DataGrid.ItemsSourceProperty, New Binding(e.PropertyName))
            AddHandler dg.AutoGeneratingColumn, AddressOf DataGrid_AutoGeneratingColumn
            e.Field.Content = dg
        End If
    End Sub
    Private Sub DataGrid_AutoGeneratingColumn(ByVal sender As Object, e As DataGridAutoGeneratingColumnEventArgs)
        Dim dg As DataGrid = TryCast(sender, DataGrid)
        If dg.ItemsSource IsNot Nothing Then
            ' The element class comes from an array's element type or the first generic argument;
            ' for example, List(Of Address) gives "Address", which selects the service for
            ' permission checks. A collection that names no class, or a class with no service,
            ' leaves its columns unchecked.
            Dim itemsType = dg.ItemsSource.GetType
            Dim nestedClassName = If(itemsType.IsArray, itemsType.GetElementType.Name, If(itemsType.IsGenericType, itemsType.GetGenericArguments(0).Name, Nothing))
            Dim bizSvc As IBizService = _bizServiceFactory.GetItem(nestedClassName)
            If bizSvc IsNot Nothing AndAlso Not bizSvc.CanReadProperty(e.PropertyName) Then e.Cancel = True
            ' Collections inside a nested row are dropped rather than shown as a further level.
            If Me.IsEnumerableNotString(e.PropertyType) Then e.Cancel = True
        End If
    End Sub
    Private Function IsEnumerableNotString(ByVal type As Type) As Boolean
        ' String is IEnumerable (of Char) but must stay a plain text field.
        If type Is GetType(String) Then Return False
        Return GetType(IEnumerable).IsAssignableFrom(type)
    End Function
End Class
