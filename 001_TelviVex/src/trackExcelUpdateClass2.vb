Public Class trackExcelUpdateClass2
    ' is only used for UPLOADS...

    Public excelRow As Long = 0
    Public AddNew As Boolean = False
    Public done As Boolean = False

    Public ContactID As String = ""
    Public ContactNumber As String = ""
    Public AccountNumber As String = ""
    Public Name As String = ""

    ''' <summary>
    ''' Returns the first non-blank of ContactID, ContactNumber, AccountNumber and Name, in that
    ''' order, or "" when all four are blank.
    ''' </summary>
    Public Function getKey() As String
        If ContactID <> "" Then Return ContactID
        If ContactNumber <> "" Then Return ContactNumber
        If AccountNumber <> "" Then
            Return AccountNumber
        End If
        If Name <> "" Then Return Name
        Return ""
    End Function
    ''' <summary>
    ''' The first field that is non-blank on both sides decides alone. If both ContactIDs are set
    ''' but differ, the result is False even when the names are equal. Returns False when no field
    ''' is filled on both sides.
    ''' </summary>
    Public Function isThisAmatch(ByVal contact As xeroContactRecord.Contact) As Boolean
        ' ordered by best key first,...

        If ContactID <> "" And contact.ContactID <> "" Then
            Return ContactID = contact.ContactID
        End If

        If ContactNumber <> "" And contact.ContactNumber <> "" Then
            Return ContactNumber = contact.ContactNumber
        End If

        If AccountNumber <> "" And contact.AccountNumber <> "" Then
            Return AccountNumber = contact.AccountNumber
        End If

        If Name <> "" And contact.Name <> "" Then
            Return Name = contact.Name
        End If

        Return False
    End Function
End Class
