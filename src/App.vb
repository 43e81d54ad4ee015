Imports System.Windows

' The start: the plug-in creates App and raises Startup, which shows the first page.
Public Class App
    Inherits Application

    Private Sub Application_Startup(ByVal sender As Object, ByVal e As StartupEventArgs) Handles Me.Startup
        Me.RootVisual = New MainPage()
    End Sub
End Class
