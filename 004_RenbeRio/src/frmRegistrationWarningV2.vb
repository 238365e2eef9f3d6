''' <summary>
''' The evaluation warning: txtRegistration holds the message and txtRegistration2 the licence's
''' restrictions; the caller reads CheckBox1 after ShowDialog to silence it.
''' </summary>
Public Class frmRegistrationWarningV2

End Class
