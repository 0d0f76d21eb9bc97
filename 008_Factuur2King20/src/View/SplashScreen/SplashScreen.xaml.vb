Imports DevExpress.Xpf.Core

Namespace View.SplashScreen
''' <summary>
''' Interaction logic for SplashScreen.xaml
''' </summary>
Public Class SplashScreen
    ''' <summary>
    ''' Builds the visual tree defined in SplashScreen.xaml.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

    End Sub
End Class
End Namespace
