''' <summary>
''' Three drop-down content kinds: states, letters or numbers, valued 0–2.
''' </summary>
Public Enum DropDownTypeChoices
States
Letters
Numbers
End Enum
