''' <summary>
''' Text effect flags; DrawSimpleText tests each bit on its own, so Outlined and DropShadowBlur can
''' be combined.
''' </summary>
Public Class clsDrawUtil
    <Flags()> Public Enum eTextMode As Integer
        Normal = 0
        Outlined = 1
        DropShadowBlur = 2
    End Enum
End Class
