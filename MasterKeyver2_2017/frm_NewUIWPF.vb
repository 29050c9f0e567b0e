''' <summary>
''' The MasterKey dockable pane.
''' </summary>
Public Class frm_NewUIWPF
    Inherits System.Windows.Controls.Page
    Implements IDockablePaneProvider

    ''' <summary>
    ''' Revit calls this while registering the pane. Handing back Me makes this WPF page the pane's
    ''' content.
    ''' </summary>
    Public Sub SetupDockablePane(ByVal data As DockablePaneProviderData) Implements IDockablePaneProvider.SetupDockablePane
        data.FrameworkElement = Me
    End Sub
End Class
