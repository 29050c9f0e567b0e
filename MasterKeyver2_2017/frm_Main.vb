''' <summary>
''' A form type derived from the Windows Forms Form class, with no members declared.
''' </summary>
Public Class frm_Main
    Inherits System.Windows.Forms.Form
End Class
