Imports System.Windows.Controls
Imports System.Windows

''' <summary>
''' No members beyond the XAML part; Rotulo starts without text.
''' </summary>
Public Class SplashScreenJalberen


End Class
