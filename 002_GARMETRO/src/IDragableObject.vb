' Position, size and rotation angle that draggable elements expose; all are whole numbers except
' the angle.
Public Interface IDragableObject
    Property Top As Integer
    Property Left As Integer
    Property Width As Integer
    Property Height As Integer
    Property Angle As Double
End Interface
