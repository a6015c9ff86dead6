' A WPF window that lists the ErrorContent of each validation error in
' propietario.Aplicacion.ErroresValidacion and shows or hides itself with storyboards from its
' resources.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Documents
Imports System.Windows.Media.Animation


Public Class VentanaErr

    Friend propietario As ContenedorCabLin
    Public Sub New()
        InitializeComponent()

    End Sub

    Public Sub MostrarVentana()
        RellenaDatos()
        Dim Sb As Storyboard = CType(FindResource("Mostrar"), Storyboard)
        Sb.Begin(Me)
    End Sub

    Public Sub OcultarVentana()
        Dim Sb As Storyboard = CType(FindResource("Ocultar"), Storyboard)
        Sb.Begin(Me)
    End Sub

    Public Sub MostrarYOcultarVentana()
        RellenaDatos()
        Dim Sb As Storyboard = CType(FindResource("MostrarYOcultar"), Storyboard)
        Sb.Begin(Me)
    End Sub

    Private Sub RellenaDatos()
        Dim Item As New CollectionViewSource
        Dim Datos As List(Of Object) = (From er In propietario.Aplicacion.ErroresValidacion.Errores Select er.ErrorContent).ToList
        Me.DataContext = Datos

        Dim propietario1 As Window = Window.GetWindow(Me.propietario)
        ' The window sits 30 pixels in from the owner's right edge: an owner at Left 100 that is
        ' 800 wide, with this window 300 wide, gives Left 570.
        Me.Left = propietario1.ActualWidth - Me.ActualWidth + propietario1.Left - 30
        Me.Top = propietario1.ActualHeight - Me.ActualHeight + propietario1.Top - 70

    End Sub


End Class
