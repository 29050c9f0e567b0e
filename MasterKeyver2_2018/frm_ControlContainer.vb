''' <summary>
''' Declares a class whose body here adds no members or behavior.
''' </summary>
Public Class frm_ControlContainer

End Class
