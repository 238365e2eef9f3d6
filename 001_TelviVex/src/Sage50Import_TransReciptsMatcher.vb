''' <summary>
''' Declares no members, so an instance carries no state or behaviour.
''' </summary>
Public Class Sage50Import_TransReciptsMatcher

End Class
