' Stand-in for the Janus edit controls (not the commercial library): plain WinForms controls
' with the VisualStyle property that the forms' designers set.
Imports Janus.Windows.UI
Imports Janus.Windows.UI.Dock

Namespace Janus.Windows.EditControls

    Public Class UIGroupBox
        Inherits GroupBox
        Implements ISupportInitialize

        Public Property VisualStyle As PanelVisualStyle

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class UIButton
        Inherits Button
        Public Property VisualStyle As VisualStyle
    End Class

    Public Class UIRadioButton
        Inherits RadioButton
        Public Property VisualStyle As VisualStyle
    End Class

    Public Class UICheckBox
        Inherits CheckBox
        Public Property VisualStyle As VisualStyle
    End Class

End Namespace
