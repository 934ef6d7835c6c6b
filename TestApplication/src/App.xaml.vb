Imports System
Imports System.Collections.Generic
Imports System.ComponentModel.Composition
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Ink
Imports System.Windows.Media.Animation

Partial Public Class App
    Inherits Application


    <Import(GetType(MainPage))> Public _mainPage As MainPage
    ''' <summary>
    ''' ImportMany accepts zero or more exports, so composition does not fail when no factory is
    ''' found.
    ''' </summary>
    <ImportMany()> Public _bizServiceFactory As IEnumerable(Of Lazy(Of Contracts.IBizServiceFactory))

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Application_Startup(ByVal o As Object, ByVal e As StartupEventArgs) Handles Me.Startup
        ' Composition must run before RootVisual is set so that the MainPage import is available.
        System.ComponentModel.Composition.PartInitializer.SatisfyImports(Me)

        ' If composition supplied no MainPage, one is constructed directly so the application
        ' still gets a root visual.
        If _mainPage Is Nothing Then
            RootVisual = New MainPage()
        Else
            RootVisual = _mainPage
        End If
    End Sub

    Private Sub Application_UnhandledException(ByVal sender As Object, ByVal e As ApplicationUnhandledExceptionEventArgs) Handles Me.UnhandledException
        ' If the app is running outside of the debugger then report the exception using
        ' a ChildWindow control.
        If Not System.Diagnostics.Debugger.IsAttached Then
            ' NOTE: This will allow the application to continue running after an exception has been thrown
            ' but not handled. 
            ' For production applications this error handling should be replaced with something that will 
            ' report the error to the website and stop the application.
            e.Handled = True
            Dim errorWin As ChildWindow = New ErrorWindow(e.ExceptionObject)
            errorWin.Show()
        End If
    End Sub


End Class
