' Stand-in for the Infragistics status bar (a commercial WinForms control that can't be had here).
' It holds only the members that the library and its designer file use, and draws its panels
' plainly: left to right at their width, with text, date, time or a progress bar.
Imports System.ComponentModel

Namespace Infragistics.Win

    Public Enum DefaultableBoolean
        [Default] = 0
        [True] = 1
        [False] = 2
    End Enum

    ''' <summary>
    ''' How a panel looks: its back colour (Color.Empty draws none) and the horizontal text
    ''' alignment by name ("Left", "Center", "Right").
    ''' </summary>
    Public Class Appearance
        Public Property BackColor As Color = Color.Empty
        Public Property TextHAlignAsString As String = "Left"
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinProgressBar

    Public Enum ProgressBarStyle
        Continuous = 0
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinStatusBar

    Public Enum PanelSizingMode
        Fixed = 0
        Automatic = 1
        Spring = 2
        Adjustable = 3
    End Enum

    Public Enum PanelStyle
        Text = 0
        Progress = 1
        [Date] = 2
        Time = 3
    End Enum

    Public Enum ViewStyle
        [Default] = 0
        Windows7 = 1
    End Enum

    ''' <summary>
    ''' The progress bar of a panel whose Style is Progress.
    ''' </summary>
    Public Class ProgressBarInfo
        Public Property SegmentWidth As Integer
        Public Property ShowLabel As Boolean = True
        Public Property Style As UltraWinProgressBar.ProgressBarStyle
        Public Property Value As Integer
        Public Property Minimum As Integer = 0
        Public Property Maximum As Integer = 100

        ''' <summary>
        ''' The stand-in keeps no appearance of its own for the bar, so there is nothing to reset.
        ''' </summary>
        Public Sub ResetAppearance()
        End Sub
    End Class

    Public Class UltraStatusPanel
        Public Property Appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Public Property SizingMode As PanelSizingMode = PanelSizingMode.Fixed
        Public Property Text As String = ""
        Public Property Width As Integer = 100
        Public Property WrapText As Infragistics.Win.DefaultableBoolean
        Public Property Key As String = ""
        Public ReadOnly Property ProgressBarInfo As New ProgressBarInfo()
        Public Property Style As PanelStyle = PanelStyle.Text
        Public Property Visible As Boolean = True
    End Class

    ''' <summary>
    ''' The panels of a status bar, by index or by their Key.
    ''' </summary>
    Public Class StatusPanelsCollection
        Inherits System.Collections.ObjectModel.Collection(Of UltraStatusPanel)

        Public Sub AddRange(panels_in As UltraStatusPanel())
            For Each panel As UltraStatusPanel In panels_in
                Me.Add(panel)
            Next
        End Sub

        Default Public Overloads ReadOnly Property Item(key As String) As UltraStatusPanel
            Get
                For Each panel As UltraStatusPanel In Me
                    If panel.Key = key Then Return panel
                Next
                Return Nothing
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A status bar that docks at the bottom and draws its visible panels. A one-second timer
    ''' repaints it, so panel changes and the clock show.
    ''' </summary>
    Public Class UltraStatusBar
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly repaintTimer As New Timer() With {.Interval = 1000}

        Public Sub New()
            Me.Dock = DockStyle.Bottom
            Me.DoubleBuffered = True
            AddHandler Me.repaintTimer.Tick, Sub() Me.Invalidate()
            Me.repaintTimer.Start()
        End Sub

        Public ReadOnly Property Panels As New StatusPanelsCollection()
        Public Property ViewStyle As ViewStyle

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            Me.SuspendLayout()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Me.ResumeLayout()
            Me.Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim x As Integer = 0
            For Each panel As UltraStatusPanel In Me.Panels
                If Not panel.Visible Then Continue For
                Dim bounds As New Rectangle(x, 0, panel.Width, Me.Height)
                If panel.Appearance.BackColor <> Color.Empty Then
                    Using brush As New SolidBrush(panel.Appearance.BackColor)
                        e.Graphics.FillRectangle(brush, bounds)
                    End Using
                End If
                If panel.Style = PanelStyle.Progress Then
                    Me.DrawProgress(e.Graphics, panel.ProgressBarInfo, Rectangle.Inflate(bounds, -2, -3))
                Else
                    Me.DrawText(e.Graphics, panel, bounds)
                End If
                e.Graphics.DrawLine(SystemPens.ControlDark, bounds.Right - 1, 2, bounds.Right - 1, Me.Height - 3)
                x += panel.Width
            Next
        End Sub

        Private Sub DrawText(graphics_in As Graphics, panel As UltraStatusPanel, bounds As Rectangle)
            Dim text As String = panel.Text
            If panel.Style = PanelStyle.Date Then text &= " " & DateTime.Now.ToShortDateString()
            If panel.Style = PanelStyle.Time Then text &= " " & DateTime.Now.ToLongTimeString()
            Dim flags As TextFormatFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis
            Select Case panel.Appearance.TextHAlignAsString
                Case "Right" : flags = flags Or TextFormatFlags.Right
                Case "Center" : flags = flags Or TextFormatFlags.HorizontalCenter
            End Select
            TextRenderer.DrawText(graphics_in, text, Me.Font, bounds, Me.ForeColor, flags)
        End Sub

        Private Sub DrawProgress(graphics_in As Graphics, bar As ProgressBarInfo, bounds As Rectangle)
            graphics_in.DrawRectangle(SystemPens.ControlDark, bounds)
            Dim range As Integer = bar.Maximum - bar.Minimum
            Dim part As Double = If(range > 0, Math.Max(0, Math.Min(1, (bar.Value - bar.Minimum) / range)), 0)
            Dim filled As New Rectangle(bounds.X + 1, bounds.Y + 1, CInt((bounds.Width - 1) * part), bounds.Height - 1)
            graphics_in.FillRectangle(SystemBrushes.Highlight, filled)
            If bar.ShowLabel Then
                TextRenderer.DrawText(graphics_in, bar.Value.ToString(), Me.Font, bounds, Me.ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
            End If
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Me.repaintTimer.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
