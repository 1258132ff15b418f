''' <summary>
''' Attribute modifiers, kept by clsI12 as AttribMods. None of its members is used yet.
''' </summary>
Public Class Modifiers
End Class
