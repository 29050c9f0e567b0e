Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI.Selection

''' <summary>
''' Lets the user pick keynote tags only.
''' </summary>
Public Class TagFilter
    Implements ISelectionFilter

    Public Function AllowElement(ByVal elem As Element) As Boolean Implements ISelectionFilter.AllowElement
        ' Only elements in the keynote tag category pass. An element with no category is refused
        ' rather than throwing.
        Return elem.Category IsNot Nothing AndAlso elem.Category.Id.IntegerValue = BuiltInCategory.OST_KeynoteTags
    End Function

    ''' <summary>
    ''' Every reference is refused, so only whole elements accepted by AllowElement can be picked.
    ''' </summary>
    Public Function AllowReference(ByVal reference As Reference, ByVal position As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return False
    End Function
End Class
