''' <summary>
''' Values start at 1, so an uninitialized field (0) matches no named member.
''' </summary>
Public Enum DrawMode As Integer
    UseFixedHeight = 1
    UseVariableHeight = 2
End Enum
