''' <summary>
''' Holds no code; its label, fixed placement and topmost window are set in InitializeComponent.
''' </summary>
Public Class pleaseWait

End Class
