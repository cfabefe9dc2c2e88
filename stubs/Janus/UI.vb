' Stand-in for the Janus UI library (not the commercial library): the visual-style enums and a
' status bar on a WinForms StatusStrip, whose panels are text labels or a progress bar.
Namespace Janus.Windows.UI

    ''' <summary>
    ''' The visual-style enums here have one member each, where the library's have several, and
    ''' nothing reads the bar's VisualStyle or a panel's BorderColor, which the library uses when it
    ''' draws them.
    ''' </summary>
    Public Enum VisualStyle
        Office2007
    End Enum

End Namespace

Namespace Janus.Windows.UI.Dock

    Public Enum PanelVisualStyle
        Office2003
    End Enum

End Namespace

Namespace Janus.Windows.UI.StatusBar

    Public Enum StatusBarPanelType
        TextPanel
        ProgressBar
    End Enum

    Public Class UIStatusBar
        Inherits StatusStrip

        Public ReadOnly Property Panels As UIStatusBarPanelCollection
        Public Property VisualStyle As VisualStyle

        Public Sub New()
            Panels = New UIStatusBarPanelCollection(Me)
        End Sub
    End Class

    Public Class UIStatusBarPanelCollection
        Private ReadOnly Barra As UIStatusBar
        Private ReadOnly Pannelli As New List(Of UIStatusBarPanel)

        Friend Sub New(ByVal barra As UIStatusBar)
            Me.Barra = barra
        End Sub

        Default Public ReadOnly Property Item(ByVal indice As Integer) As UIStatusBarPanel
            Get
                Return Pannelli(indice)
            End Get
        End Property

        ''' <summary>
        ''' Adds the panels, each shown as a label, or as a progress bar when its PanelType is
        ''' ProgressBar; the other item stays hidden, and goes with the bar when it is disposed.
        ''' </summary>
        Public Sub AddRange(ByVal pannelli() As UIStatusBarPanel)
            For Each pannello As UIStatusBarPanel In pannelli
                Me.Pannelli.Add(pannello)
                pannello.Etichetta.Available = pannello.Visible AndAlso pannello.PanelType <> StatusBarPanelType.ProgressBar
                pannello.Progresso.Available = pannello.Visible AndAlso pannello.PanelType = StatusBarPanelType.ProgressBar
                Barra.Items.AddRange({pannello.Etichetta, pannello.Progresso})
            Next
        End Sub
    End Class

    Public Class UIStatusBarPanel
        Friend ReadOnly Etichetta As New ToolStripStatusLabel With {.TextAlign = Drawing.ContentAlignment.MiddleLeft}
        Friend ReadOnly Progresso As New ToolStripProgressBar
        Private Visibile As Boolean = True

        Public Property Key As String
        Public Property BorderColor As Drawing.Color
        Public Property PanelType As StatusBarPanelType

        Friend ReadOnly Property Elemento As ToolStripItem
            Get
                If PanelType = StatusBarPanelType.ProgressBar Then Return Progresso
                Return Etichetta
            End Get
        End Property

        Public Property Text As String
            Get
                Return Etichetta.Text
            End Get
            Set(ByVal value As String)
                Etichetta.Text = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return Visibile
            End Get
            Set(ByVal value As Boolean)
                Visibile = value
                Elemento.Available = value
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return Elemento.Width
            End Get
            Set(ByVal value As Integer)
                Etichetta.Width = value
                Progresso.Width = value
            End Set
        End Property

        Public Property AutoSize As StatusBarPanelAutoSize
            Get
                Return If(Etichetta.Spring, StatusBarPanelAutoSize.Spring, StatusBarPanelAutoSize.None)
            End Get
            Set(ByVal value As StatusBarPanelAutoSize)
                Etichetta.Spring = (value = StatusBarPanelAutoSize.Spring)
            End Set
        End Property

        Public Property ProgressBarMinValue As Integer
            Get
                Return Progresso.Minimum
            End Get
            Set(ByVal value As Integer)
                Progresso.Minimum = value
            End Set
        End Property

        Public Property ProgressBarMaxValue As Integer
            Get
                Return Progresso.Maximum
            End Get
            Set(ByVal value As Integer)
                Progresso.Maximum = value
            End Set
        End Property

        Public Property ProgressBarValue As Integer
            Get
                Return Progresso.Value
            End Get
            Set(ByVal value As Integer)
                Progresso.Value = value
            End Set
        End Property
    End Class

End Namespace
