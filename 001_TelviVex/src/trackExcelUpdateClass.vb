Public Class trackExcelUpdateClass
    Public excelRow As Long = 0
    Public AddNew As Boolean = False
    Public done As Boolean = False
    Public ContactID As String = ""
    Public ContactNumber As String = ""
    Public AccountNumber As String = ""
    Public Name As String = ""

    ''' <summary>
    ''' Returns the first non-empty identifier in the order ContactID, ContactNumber, AccountNumber,
    ''' Name, or an empty string when all four are blank.
    ''' </summary>
    Public Function getKey() As String
        If ContactID <> "" Then Return ContactID
        If ContactNumber <> "" Then Return ContactNumber
        If AccountNumber <> "" Then Return AccountNumber
        If Name <> "" Then Return Name
        Return ""
    End Function
    ''' <summary>
    ''' Only the first field that is filled on both sides decides the result. For example, a row
    ''' with ContactNumber "C1" and a contact with "C2" gives False, even if their names agree.
    ''' </summary>
    Public Function isThisAmatch(contact As xeroContactRecord.Contact) As Boolean
        If ContactID <> "" And contact.ContactID <> "" Then Return ContactID = contact.ContactID
        If ContactNumber <> "" And contact.ContactNumber <> "" Then Return ContactNumber = contact.ContactNumber
        If AccountNumber <> "" And contact.AccountNumber <> "" Then Return AccountNumber = contact.AccountNumber
        If Name <> "" And contact.Name <> "" Then Return Name = contact.Name
        Return False
    End Function
End Class
