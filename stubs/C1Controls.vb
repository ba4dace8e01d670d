' Stand-ins for the ComponentOne WinForms controls (C1.Win.C1Input, C1.Win.C1SuperTooltip): the
' plain WinForms controls with the members that SolmeMex's designers set.
Imports System.ComponentModel

Namespace C1.Win.C1Input
    Public Enum VisualStyle
        Custom
        System
        Office2007Blue
    End Enum

    Public Class C1Button
        Inherits Button
        Implements ISupportInitialize

        Public Property VisualStyleBaseStyle As VisualStyle

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class C1TextBox
        Inherits TextBox
        Implements ISupportInitialize

        Public Property TextDetached As Boolean

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace

Namespace C1.Win.C1SuperTooltip
    ''' <summary>
    ''' A plain Label: its text is shown as it stands, whereas ComponentOne's C1SuperLabel renders
    ''' HTML markup in it.
    ''' </summary>
    Public Class C1SuperLabel
        Inherits Label
    End Class
End Namespace
