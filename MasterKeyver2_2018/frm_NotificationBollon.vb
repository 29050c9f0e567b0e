''' <summary>
''' The pop-up that shows a tick or a cross after a drop.
''' </summary>
Public Class frm_NotificationBollon
    Inherits DevComponents.DotNetBar.Balloon
End Class
