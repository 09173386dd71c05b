''' <summary>
''' Seven named visual styles, valued 0 through 6 in declared order.
''' </summary>
Public Enum MyFace
Opera
YUI
XP
Tech
MSN
IE
JQuery
End Enum
