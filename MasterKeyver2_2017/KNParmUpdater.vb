''' <summary>
''' Runs after a keynote was dropped: writes the MasterKey data of each element whose keynote
''' matches a keynote of the NextGen2 server.
''' </summary>
Public Class KNParmUpdater
    Implements IUpdater
    ''' <summary>
    ''' Built as the instance is constructed, so SharedVars.sharedUIApp must already be set.
    ''' </summary>
    Private m_updaterId As New UpdaterId(SharedVars.sharedUIApp.ActiveAddInId, New Guid("8d4f2a6c-1e3b-4c5d-9f7a-0b2c4d6e8f10"))

    Public Sub Execute(ByVal data As UpdaterData) Implements IUpdater.Execute
        ' Only the first change after a drop is processed.
        If SharedVars.ProcessedUpdaterOnce Then Exit Sub
        Dim doc As Document = data.GetDocument()
        ' Each modified element's keynote value is matched against every server keynote's number.
        ' For example, an element keyed "04 20 00" gets the data of each server entry with that
        ' number, and the last one written wins.
        For Each id As ElementId In data.GetModifiedElementIds()
            Dim element As Element = doc.GetElement(id)
            Dim knParm As Parameter = element.Parameter(BuiltInParameter.KEYNOTE_PARAM)
            If knParm Is Nothing Then Continue For
            For Each kn In SharedVars.kn_NextGenDoc.Where(Function(k) k.KeynoteNo = knParm.AsString())
                writeElementGUIDData(kn.KeynoteParant, kn.KeynoteGUID, element, kn.KeynoteNo, kn.KeynoteText)
                ' Each of the three shared parameters gets the number. A failed write on one, such
                ' as a missing parameter, doesn't stop the others.
                For Each parmID In {shared_ParamID_WorksetGUID, shared_ParamID_CBGUID, shared_ParamID_KeynoteGUID}
                    Try
                        element.get_Parameter(parmID).Set(kn.KeynoteNo)
                    Catch ex As Exception

                    End Try
                Next
            Next
        Next
        ' Set even when nothing matched, so later calls return at once until the flag is cleared.
        SharedVars.ProcessedUpdaterOnce = True
    End Sub

    Public Function GetAdditionalInformation() As String Implements IUpdater.GetAdditionalInformation
        Return "Writes the MasterKey keynote data of tagged elements."
    End Function

    Public Function GetChangePriority() As ChangePriority Implements IUpdater.GetChangePriority
        Return ChangePriority.Annotations
    End Function

    Public Function GetUpdaterId() As UpdaterId Implements IUpdater.GetUpdaterId
        Return m_updaterId
    End Function

    Public Function GetUpdaterName() As String Implements IUpdater.GetUpdaterName
        Return "MasterKey Keynote Updater"
    End Function
End Class
