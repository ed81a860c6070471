''' <summary>
''' Shows a fixed apology text followed by ExMessage in a read-only style text box when the form
''' loads, with the caret placed at the start; the close button ends the whole process with exit
''' code zero rather than only closing the form.
''' </summary>
Public Class FormUnhandledException
    Private nl As String = Environment.NewLine
    Private baseMessage As String _
        = "Unfortunately, an unhandled exception has occurred in this application." + nl + nl + _
          "Please contact SelvaVo Technical Support at 800-555-0199 for assistance." & _
          " Details of the error have been logged to this system for DRARITEC Support personnel to review." & _
          " The error log does not contain any personal information." + nl + nl + "Error message: " + nl

    Public ExMessage As String = ""

    Public Sub frmLoad() Handles MyBase.Load
        tbText.Text = baseMessage + ExMessage
        tbText.Select(0, 0)
    End Sub

    Public Sub btnClose_Click() Handles btnClose.Click
        Environment.Exit(0)
    End Sub

End Class
