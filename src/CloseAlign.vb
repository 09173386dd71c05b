''' <summary>
''' Three horizontal alignment choices, valued 0 to 2 in declared order.
''' </summary>
Public Enum CloseAlign
Left
Center
Right
End Enum
