''' <summary>
''' Code half of the upgrade wait form, whose label and layout come from its designer class.
''' </summary>
Public Class pleaseWait

End Class
