' Small working replacement of the third-party WinForms controls the dialogs use (DevComponents
' DotNetBar and AdvTree): only the members the forms call, built on plain WinForms controls.
Imports System.ComponentModel

Namespace DevComponents.DotNetBar
    Public Enum eStyle
        Office2007Blue
        Metro
        Office2010Blue
    End Enum

    Public Enum eBallonStyle
        Balloon
        Alert
        Office2007Alert
    End Enum

    Public Enum eAlertAnimation
        None
        BottomToTop
        TopToBottom
    End Enum

    Public Enum eCornerType
        Square
        Rounded
    End Enum

    ''' <summary>
    ''' A borderless pop-up form with a close button; with AutoClose it closes itself after
    ''' AutoCloseTimeOut seconds.
    ''' </summary>
    Public Class Balloon
        Inherits Form
        Private WithEvents closeButton As New Button
        Private WithEvents closeTimer As New Timer
        Public Property AutoClose As Boolean
        Public Property AutoCloseTimeOut As Integer = 5
        ''' <summary>
        ''' AlertAnimation, AlertAnimationDuration, BackColor2, BorderColor and Style are only
        ''' stored in this stub. The balloon appears at once with plain form colours, while the
        ''' library's Balloon animates and paints with them.
        ''' </summary>
        Public Property AlertAnimation As eAlertAnimation
        Public Property AlertAnimationDuration As Integer
        Public Property BackColor2 As Color
        Public Property BorderColor As Color
        Public Property Style As eBallonStyle
        Public Event CloseButtonClick As EventHandler

        Public Sub New()
            FormBorderStyle = FormBorderStyle.None
            ShowInTaskbar = False
            StartPosition = FormStartPosition.Manual
            closeButton.Text = "x"
            closeButton.FlatStyle = FlatStyle.Flat
            closeButton.Size = New Size(20, 20)
            closeButton.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            Controls.Add(closeButton)
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            closeButton.Location = New Point(ClientSize.Width - closeButton.Width - 2, 2)
            closeButton.BringToFront()
            MyBase.OnLoad(e)
        End Sub

        Protected Overrides Sub OnShown(e As EventArgs)
            MyBase.OnShown(e)
            If AutoClose Then
                closeTimer.Interval = Math.Max(1, AutoCloseTimeOut) * 1000
                closeTimer.Start()
            End If
        End Sub

        Public Overloads Sub Show(focusBalloon As Boolean)
            Show()
            If focusBalloon Then Activate()
        End Sub

        Private Sub closeButton_Click(sender As Object, e As EventArgs) Handles closeButton.Click
            RaiseEvent CloseButtonClick(Me, EventArgs.Empty)
        End Sub

        Private Sub closeTimer_Tick(sender As Object, e As EventArgs) Handles closeTimer.Tick
            closeTimer.Stop()
            Close()
        End Sub
    End Class

    Public Class StyleManager
        Inherits Component
        Public Property ManagerStyle As eStyle
        Public Property MetroColorParameters As Metro.ColorTables.MetroColorGeneratorParameters
        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub
    End Class

    Public Class ElementStyle
        Public Property CornerType As eCornerType
    End Class

    ''' <summary>
    ''' A label; the markup tags of its text (such as &lt;b&gt;) are not shown.
    ''' </summary>
    Public Class LabelX
        Inherits Label
        Public ReadOnly Property BackgroundStyle As New ElementStyle
        Public Property TextLineAlignment As StringAlignment
        Public Property WordWrap As Boolean

        ''' <summary>
        ''' Draws the text as one plain string in ForeColor. The library's LabelX renders its markup
        ''' as formatting, and this stub drops the tags instead. BackgroundStyle and its CornerType
        ''' are never drawn here.
        ''' </summary>
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim plain = Text.Replace("<br/>", vbLf)
            plain = System.Text.RegularExpressions.Regex.Replace(plain, "<[^>]+>", "")
            Using brush As New SolidBrush(ForeColor), format As New StringFormat With {.LineAlignment = TextLineAlignment}
                If Not WordWrap Then format.FormatFlags = StringFormatFlags.NoWrap
                e.Graphics.DrawString(plain, Font, brush, ClientRectangle, format)
            End Using
        End Sub
    End Class
End Namespace

Namespace DevComponents.DotNetBar.Metro.ColorTables
    Public Class MetroColorGeneratorParameters
        Public ReadOnly Property CanvasColor As Color
        Public ReadOnly Property BaseColor As Color
        Public Sub New(canvasColor As Color, baseColor As Color)
            Me.CanvasColor = canvasColor
            Me.BaseColor = baseColor
        End Sub
    End Class
End Namespace

Namespace DevComponents.AdvTree
    Public Class Node
        Public Property Text As String = ""
        Public Property Name As String = ""
        Public Sub New()
        End Sub
        Public Sub New(text As String)
            Me.Text = text
        End Sub
    End Class
End Namespace
