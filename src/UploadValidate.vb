''' <summary>
''' Upload check modes; None is 0 and so the default value.
''' </summary>
Public Enum UploadValidate
None
Image
Document
End Enum
