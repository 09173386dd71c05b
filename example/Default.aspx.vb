Imports System.Web.UI.WebControls

Public Class _Default
    Inherits System.Web.UI.Page

    Protected Mood As ALSATRO.MoodSelect
    Protected MoodLabel As Label
    Protected Upload As FileUpload
    Protected UploadAny, UploadImage, UploadDocument, UploadSized As ALSATRO.UploadButton
    Protected UploadMessage As Label

    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        Mood.LabelResults = MoodLabel
        ' All four upload buttons share one FileUpload control and one message label. They also
        ' share one folder, App_Data/Uploads under the site root, which Server.MapPath turns into
        ' a physical path.
        For Each button In {UploadAny, UploadImage, UploadDocument, UploadSized}
            button.FileUploadSource = Upload
            button.MessageLabel = UploadMessage
            button.FileLocation = Server.MapPath("~/App_Data/Uploads/")
        Next
    End Sub

End Class
