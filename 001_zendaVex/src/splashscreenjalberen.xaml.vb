Imports System.Windows.Controls
Imports System.Windows

''' <summary>
''' No members beyond the XAML part; Rotulo shows the state the screens pass to DXSplashScreen.SetState.
''' </summary>
Public Class SplashScreenJalberen


End Class
