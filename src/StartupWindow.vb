' Plain Windows Forms window whose constructor only calls InitializeComponent.
Imports System.Windows.Forms

Public Class StartupWindow
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
