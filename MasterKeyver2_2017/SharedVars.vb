Imports System.IO

''' <summary>
''' State shared by the start, the commands, the event handlers and the dialogs of both parts.
''' </summary>
Public Module SharedVars
    Public formapp As UIApplication
    ''' <summary>
    ''' formdoc is the document the tag family gets loaded into when a drop hits the family node,
    ''' whichever document received the drop.
    ''' </summary>
    Public formdoc As Document
    Public sharedUIApp As UIControlledApplication
    ''' <summary>
    ''' setUpUpdater creates handler first and then ExEvent from it, so ExEvent stays Nothing until
    ''' that has run.
    ''' </summary>
    Public handler As ExtEvent
    Public ExEvent As ExternalEvent
    Public SharedTimer As Timers.Timer
    Public debugSW As StreamWriter
    Public mkServer As ExtKNServer
    Public updaterId As UpdaterId
    Public docPaneID As DockablePaneId
    ' The dockable pane's id.
    Public SharedGUID As String = "6b1d2c4e-3f5a-4e7b-9c8d-0a1b2c3d4e5f"
    Public shared_ParamID_KeynoteGUID As New Guid("1f3e5a7c-9b2d-4c6e-8a0f-2b4d6f8a0c11")
    Public shared_ParamID_CBGUID As New Guid("2a4c6e8f-0b1d-4f3a-9c5e-7d9f1b3d5e22")
    Public shared_ParamID_WorksetGUID As New Guid("3b5d7f9a-1c2e-4a4b-8d6f-8e0a2c4e6f33")
    Public RevitInstanceGUID As String = ""
    Public revitVer As String = ""
    Public Registered As Boolean = False
    ''' <summary>
    ''' IDropEvent.Execute clears this before it posts a keynote command.
    ''' </summary>
    Public SharedBol As Boolean = False
    Public sharedRefresh As Boolean = False
    ''' <summary>
    ''' Starts True. IDropEvent.Execute sets it to False at the start of each drop.
    ''' </summary>
    Public ProcessedUpdaterOnce As Boolean = True
    Public isDocOpening As Boolean = False
    Public docNeedsSaved As Boolean = False
    Public syncedWithCentral As Boolean = False
    ''' <summary>
    ''' The idle handler in IDropEvent sets this back to False once the suppression process has been
    ''' killed.
    ''' </summary>
    Public suppressKill As Boolean = False
    Public wasReloadSucessfull As Boolean = True
    Public notificationDiaShowing As Boolean = False
    Public KNFileOutOfDate As Boolean = False
    Public docKNPathLoc As String = ""
    Public docKNTime As String = ""
    Public NotificationTime As Date
    ''' <summary>
    ''' Counts Timer2_Tick calls in IDropEvent. closeKNDialog resets it to 0, and the timer stops
    ''' once it reaches 500.
    ''' </summary>
    Public timer_attempts As Integer = 0
    Public Pos As Point
    Public RevitMKElements As New List(Of MKRevitElement)
    ''' <summary>
    ''' The example host prints this list's count after ViewActivated and one idle pass.
    ''' </summary>
    Public kn_CurrentDoc As New List(Of MKKeynote)
    Public kn_NextGenDoc As New List(Of MKKeynote)
    ' The NextGen2 server's projects: name and DBKey.
    Public MKProjects As New Dictionary(Of String, String)
End Module
