' Stand-in for the ComponentOne controls the forms use: plain Windows Forms controls.
Namespace C1.Win.C1Input
    Public Enum VisualStyle
        Custom
        System
        Office2007Blue
    End Enum

    Public Class C1Button
        Inherits Button
        Public Property VisualStyleBaseStyle As VisualStyle
    End Class
End Namespace

Namespace C1.Win.C1SuperTooltip
    Public Class C1SuperLabel
        Inherits Label
    End Class
End Namespace
