Imports TelviVex
Imports GenericParsing
Imports System.Runtime.InteropServices
''' <summary>
''' Collects one contact's details from template cells, decides whether to read, update or create
''' that contact, saves it through the contact GET/POST object and writes contact data back into the
''' sheet. It uses transHeaderMappings, templateStructure, xeroOnLine and the override recorder from
''' xeroTransCommon. State is shared between calls: the import methods fill rec and choose
''' AddUpdateMode, Import_HeaderLogic may lower that mode, and UpdateOrCreateContact uses both. One
''' instance therefore follows one contact at a time, and values left in rec carry over to later
''' calls.
''' </summary>
Public Class xeroTransContactUpdateCreate
    Inherits xeroTransCommon

    ''' <summary>
    ''' Contact update setting passed to init. getModeText shows 2 as update, 3 as create-or-update
    ''' and any other value as read only. Value 1 stops Import_Line and makes a successful lookup
    ''' choose read. Value 4 turns an update into a read in Import_HeaderLogic. Any value above 1
    ''' turns on header field collection and the single-transaction CoID check.
    ''' </summary>
    Private Header_THContactUpdateMode As Long = 0
    ''' <summary>
    ''' This field and the next four hold the template column numbers for the contact, CoID, contact
    ''' number, account number and name tags. OverideHeaderValues reads a row value for a tag only
    ''' when its column is above zero, so zero means that tag has no column.
    ''' </summary>
    Private Header_THContactCol As Long = 0
    Private Header_CoIDCol As Long = 0
    Private Header_CoContactNumCol As Long = 0
    Private Header_CoAccountNumCol As Long = 0
    Private Header_CoNameCol As Long = 0
    ''' <summary>
    ''' When True, ImportHeaderValues_A shows none of its questions. An unknown contact in
    ''' create/update mode is then neither matched by name nor confirmed for creation, and
    ''' AddUpdateMode keeps the value it already had.
    ''' </summary>
    Private SW_silent As Boolean
    ''' <summary>
    ''' Single-transaction runs behave differently from multi-transaction runs in three ways. In
    ''' modes above 1 they must have the CoID header tag. In create/update mode they may question
    ''' the user. After a save or an unchanged update they write the contact ID and display text
    ''' back into header cells. Multi-transaction runs do none of this.
    ''' </summary>
    Private isMultipleTransactions As Boolean = False
    ''' <summary>
    ''' Display copies of the incoming name, account number and contact number. Import_HeaderLogic
    ''' uses them when no cached online contact exists. ImportHeaderValues_B, Import_Line and the
    ''' lookups in OverideHeaderValues keep them in step with the values they read.
    ''' </summary>
    Private New_CoName As String = ""
    Private New_CoAccountNum As String = ""
    Private New_CoContactNum As String = ""

    ''' <summary>
    ''' Action chosen for the contact: read leaves the online record alone, update edits an existing
    ''' record and create posts a new one. UpdateOrCreateContact returns straight away when the
    ''' action is read.
    ''' </summary>
    Public Enum func
        read = 0
        update = 1
        create = 2
    End Enum
    ''' <summary>
    ''' Set True only after a save whose first returned contact reports OK or WARNING. An update
    ''' skipped because nothing changed leaves it as it was, and no code here sets it back to False.
    ''' </summary>
    Public contactWasUpdated As Boolean = False

    ''' <summary>
    ''' Starts as create, so a contact that no lookup matched is created unless a later step picks
    ''' read or update. Every successful lookup in the import methods switches it to update or read.
    ''' </summary>
    Private AddUpdateMode As func = func.create

    ''' <summary>
    ''' Holder for values read from the sheet. Each fieldSet flag marks a group of fields as
    ''' supplied, and UpdateOrCreateContact copies only flagged groups onto the online record.
    ''' Flags: 1 name, 2 account number, 3 contact number, 4 postal address, 5 street address, 6 to
    ''' 8 first name, last name and email, 9 to 13 the five extra persons, 14 Skype name, 15 tax
    ''' number, 21 phone, 22 fax, 23 mobile and 24 DD phone.
    ''' </summary>
    Public Class ContactClass

        ''' <summary>
        ''' Sizes fieldSet to 51 entries, indexes 0 to 50, all False, so every group starts as not
        ''' supplied. A flag index above 50 would raise an out-of-range error.
        ''' </summary>
        Public Sub New()
            ReDim Me.fieldSet(50)
            For i As Integer = 0 To 50
                fieldSet(i) = False
            Next
        End Sub
        Public fieldSet() As Boolean
        ''' <summary>
        ''' No flag covers CoID: UpdateOrCreateContact copies it onto the record every time, even
        ''' when blank.
        ''' </summary>
        Public CoID As String
        Public CoName As String
        Public CoAccountNum As String
        Public CoStatus As String
        Public CoContactNum As String
        Public CoAddressType As String
        Public CoAttentionTo As String
        Public CoAdd1 As String
        Public CoAdd2 As String
        Public CoAdd3 As String
        Public CoAdd4 As String
        Public CoCity As String
        Public CoRegion As String
        Public CoPostalCode As String
        Public CoCountry As String
        Public CoStAddressType As String
        Public CoStAttentionTo As String
        Public CoStAdd1 As String
        Public CoStAdd2 As String
        Public CoStAdd3 As String
        Public CoStAdd4 As String
        Public CoStCity As String
        Public CoStRegion As String
        Public CoStPostalCode As String
        Public CoStCountry As String
        Public CoFirstName As String
        Public CoLastName As String
        Public CoEmailAddress As String
        Public CoFirstName1 As String
        Public CoLastName1 As String
        Public CoEmailAddress1 As String
        Public CoEmailInc1 As String
        Public CoFirstName2 As String
        Public CoLastName2 As String
        Public CoEmailAddress2 As String
        Public CoEmailInc2 As String
        Public CoFirstName3 As String
        Public CoLastName3 As String
        Public CoEmailAddress3 As String
        Public CoFirstName4 As String
        Public CoLastName4 As String
        Public CoEmailInc3 As String
        Public CoEmailAddress4 As String
        Public CoEmailInc4 As String
        Public CoFirstName5 As String
        Public CoLastName5 As String
        Public CoEmailAddress5 As String
        Public CoEmailInc5 As String
        Public CoSkypeUserName As String
        Public CoTaxNumber As String
        Public CoPhoneContry As String
        Public CoPhoneArea As String
        Public CoPhonePhone As String
        Public CoFaxContry As String
        Public CoFaxArea As String
        Public CoFaxPhone As String
        Public CoMobContry As String
        Public CoMobArea As String
        Public CoMobPhone As String
        Public CoDDContry As String
        Public CoDDArea As String
        Public CoDDPhone As String
    End Class
    ''' <summary>
    ''' The one shared record for the contact being processed. The import methods write into it and
    ''' UpdateOrCreateContact reads it. Nothing in this class replaces it or clears its flags, so
    ''' values from earlier calls stay until they are overwritten.
    ''' </summary>
    Public rec As ContactClass = New ContactClass

    ''' <summary>
    ''' Label for the current mode. Any value other than 2 or 3, including 1 and 4, is shown as Read
    ''' Only.
    ''' </summary>
    Public Function getModeText() As String
        Select Case Header_THContactUpdateMode
            Case 2
                Return "Update"
            Case 3
                Return "Create/Update"
            Case Else
                Return "Read Only"
        End Select
    End Function

    ''' <summary>
    ''' Passes the import type to xeroTransCommon. The contact settings keep their zero defaults
    ''' until init runs, and mode 0 with no columns skips most of the logic, so call init before the
    ''' import methods.
    ''' </summary>
    Public Sub New(_importType As zXeroimportType)
        MyBase.New(_importType)
    End Sub
    ''' <summary>
    ''' Stores the mode, the five column numbers and the two switches without checking them. A
    ''' column number of zero means that tag has no column in the template.
    ''' </summary>
    Public Sub init(Header_THContactUpdateMode_ As Long, Header_THContactCol_ As Long, Header_CoIDCol_ As Long, Header_CoNameCol_ As Long, Header_CoAccountNumCol_ As Long, Header_CoContactNumCol_ As Long, SW_silent_ As Boolean, isMultipleTransactions_ As Boolean)
        Me.Header_THContactUpdateMode = Header_THContactUpdateMode_
        Me.Header_THContactCol = Header_THContactCol_
        Me.Header_CoIDCol = Header_CoIDCol_
        Me.Header_CoNameCol = Header_CoNameCol_
        Me.Header_CoAccountNumCol = Header_CoAccountNumCol_
        Me.Header_CoContactNumCol = Header_CoContactNumCol_
        Me.SW_silent = SW_silent_
        Me.isMultipleTransactions = isMultipleTransactions_
    End Sub


    ''' <summary>
    ''' Resolves the header's contact before any fields are read. Returns False to stop the import
    ''' in three cases: a required tag is missing, doHeaderError asks to stop on an invalid contact,
    ''' or the user declines a question. Otherwise it sets THContactID and AddUpdateMode from the
    ''' lookup and returns True.
    ''' </summary>
    Public Function ImportHeaderValues_A(transHeader As xeroTrans.transHeaderObj, ImportHeaderValues As Boolean) As Boolean
        ' Single-transaction templates in modes above 1 must place the CoID tag in the header.
        ' UpdateOrCreateContact later writes the saved contact's ID into that cell, so without it
        ' the ID would have nowhere to go.
        If Me.Header_THContactUpdateMode > 1 Then
            If Not isMultipleTransactions Then
                If Not transHeaderMappings.IsHeaderTagIDinHeader(4001) Then
                    MsgBox("For Single Transaction template, with Contact Update or Create turned on, in [Setup] >> 'Defaults' tab." & vbCrLf & vbCrLf & _
                           "Tag CoID must be inserted in the header using the [Tags] button." & vbCrLf & vbCrLf & _
                           "This is used track the current contact for update.", MsgBoxStyle.Critical, ApplicationName)
                    Return False
                End If
            End If
        End If

        ' In modes 0 and 1, an ID already on the header is enough to mark the contact for update.
        ' The block below can still change that choice when a contact value is present.
        If Me.Header_THContactUpdateMode <= 1 Then '----------------------------------- READ Only Contacts
            If Not IsNothing(transHeader.THContactID) Then
                If transHeader.THContactID <> "" Then
                    AddUpdateMode = func.update
                End If
            End If
        End If
        If Not IsNothing(transHeader.THContact) Then
            ' Modes below 3 accept only existing contacts. An unknown one goes to doHeaderError. A
            ' found one sets the ID: mode 1 picks read, while modes 0 and 2 pick update.
            If Me.Header_THContactUpdateMode < 3 Then '------------------------------------------- READ/UPDATE MODE
                If Not xeroOnLine.curDB.contact.getRecByAnyThing(transHeader.THContact) Then
                    ' doHeaderError gets the ImportHeaderValues flag. Only when it returns True
                    ' does the import stop here; otherwise the method goes on and still records
                    ' the override.
                    If doHeaderError(ImportHeaderValues, "Contact '" & transHeader.THContact & "' is invalid") Then Return False
                Else
                    ' After a successful getRecByAnyThing, curDB.contact.rec holds the match.
                    ' Import_HeaderLogic later reads that cached record for its display text.
                    transHeader.THContactID = xeroOnLine.curDB.contact.rec.ContactID
                    If Me.Header_THContactUpdateMode = 1 Then
                        AddUpdateMode = func.read
                    Else
                        AddUpdateMode = func.update
                    End If
                End If
                ' Records the contact ID as the read override for tag 102, on both the found and
                ' the not-found path.
                Import_ReadOverideHeaderValuesHaveChanged_Set(102, transHeader.THContactID)
            Else
                ' Create/update mode: a match on any key picks update. With no match,
                ' single-transaction runs that are not silent try the name in the 4002 cell and
                ' then question the user. Multi-transaction or silent runs accept the unknown
                ' contact without asking, and AddUpdateMode stays at its current value, normally
                ' create.
                If xeroOnLine.curDB.contact.getRecByAnyThing(transHeader.THContact) Then '--------------------------- CREATE OR UPDATE MODE ------
                    transHeader.THContactID = xeroOnLine.curDB.contact.rec.ContactID
                    AddUpdateMode = func.update
                    Import_ReadOverideHeaderValuesHaveChanged_Set(102, transHeader.THContactID)
                Else
                    If Not isMultipleTransactions Then
                        ' The name is read straight from the tag 4002 header cell, which can
                        ' differ from the contact cell that failed to match.
                        Dim CoName As String = transHeaderMappings.GetHeaderCellValueByTagID(4002)
                        If Not SW_silent Then
                            ' Found by name: Yes takes that contact's ID and chooses update. No
                            ' shows the uniqueness note and stops the import, so this prompt never
                            ' creates a second contact with the same name.
                            If xeroOnLine.curDB.contact.getRecByName(CoName) Then
                                If MsgBox("Cell " & transHeaderMappings.GetHeaderCellRefByTagID(4002) & " contains an unkown contact." & vbCrLf & vbCrLf & _
                                          "But Contact '" & CoName & "' does exist, from cell " & transHeaderMappings.GetHeaderCellRefByTagID(4002) & "." & vbCrLf & vbCrLf & _
                                          "Use that Contact?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, ApplicationName) = MsgBoxResult.No Then
                                    MsgBox("NOTE: In Xero Conact Company Name must be unique.", MsgBoxStyle.Information, ApplicationName)
                                    Return False
                                Else
                                    AddUpdateMode = func.update
                                    transHeader.THContactID = xeroOnLine.curDB.contact.rec.ContactID
                                End If
                            Else
                                ' No match by any key or by name: No stops the import. Yes returns
                                ' True with AddUpdateMode unchanged, which is create unless an
                                ' earlier step set it.
                                If MsgBox("Cell " & transHeaderMappings.GetHeaderCellRefByTagID(102) & " contains an unkown contact." & vbCrLf & vbCrLf & _
                                          "Create a new Contact '" & CoName & "' from cell " & transHeaderMappings.GetHeaderCellRefByTagID(4002) & "?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, ApplicationName) = MsgBoxResult.No Then
                                    Return False
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Runs only in modes above 1. Copies every mapped header cell into rec and raises the flag for
    ''' its group. For example, a mapped 4011 cell fills CoAdd1 and sets flag 4.
    ''' UpdateOrCreateContact then copies the whole postal group, including lines with no mapped
    ''' cell, which carry whatever rec already held (Nothing at first).
    ''' </summary>
    Public Sub ImportHeaderValues_B()
        If Me.Header_THContactUpdateMode > 1 Then
            If transHeaderMappings.IsHeaderTagIDMapped(4001) Then
                ' CoID is read without a flag because UpdateOrCreateContact copies CoID every
                ' time.
                rec.CoID = transHeaderMappings.GetHeaderCellValueByTagID(4001)
            End If
            ' Name, account number and contact number each have their own flag. A mapped cell is
            ' therefore applied to the record even when it holds nothing.
            If transHeaderMappings.IsHeaderTagIDMapped(4002) Then
                rec.CoName = transHeaderMappings.GetHeaderCellValueByTagID(4002)
                rec.fieldSet(1) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4069) Then
                rec.CoAccountNum = transHeaderMappings.GetHeaderCellValueByTagID(4069)
                rec.fieldSet(2) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4070) Then
                rec.CoContactNum = transHeaderMappings.GetHeaderCellValueByTagID(4070)
                rec.fieldSet(3) = True
            End If
            ' Tags 4010 to 4016, 4072 and 4073 share flag 4. UpdateOrCreateContact copies them
            ' into Addresses(1), the POBOX slot.
            If transHeaderMappings.IsHeaderTagIDMapped(4010) Then
                rec.CoAttentionTo = transHeaderMappings.GetHeaderCellValueByTagID(4010)
                rec.fieldSet(4) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4011) Then
                rec.CoAdd1 = transHeaderMappings.GetHeaderCellValueByTagID(4011)
                rec.fieldSet(4) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4012) Then
                rec.CoAdd2 = transHeaderMappings.GetHeaderCellValueByTagID(4012)
                rec.fieldSet(4) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4072) Then
                rec.CoAdd3 = transHeaderMappings.GetHeaderCellValueByTagID(4072)
                rec.fieldSet(4) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4073) Then
                rec.CoAdd4 = transHeaderMappings.GetHeaderCellValueByTagID(4073)
                rec.fieldSet(4) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4013) Then
                rec.CoCity = transHeaderMappings.GetHeaderCellValueByTagID(4013)
                rec.fieldSet(4) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4014) Then
                rec.CoRegion = transHeaderMappings.GetHeaderCellValueByTagID(4014)
                rec.fieldSet(4) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4015) Then
                rec.CoPostalCode = transHeaderMappings.GetHeaderCellValueByTagID(4015)
                rec.fieldSet(4) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4016) Then
                rec.CoCountry = transHeaderMappings.GetHeaderCellValueByTagID(4016)
                rec.fieldSet(4) = True
            End If
            ' The street address tags share flag 5 and go into Addresses(0), the STREET slot.
            If transHeaderMappings.IsHeaderTagIDMapped(4019) Then
                rec.CoStAttentionTo = transHeaderMappings.GetHeaderCellValueByTagID(4019)
                rec.fieldSet(5) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4020) Then
                rec.CoStAdd1 = transHeaderMappings.GetHeaderCellValueByTagID(4020)
                rec.fieldSet(5) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4021) Then
                rec.CoStAdd2 = transHeaderMappings.GetHeaderCellValueByTagID(4021)
                rec.fieldSet(5) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4074) Then
                rec.CoStAdd3 = transHeaderMappings.GetHeaderCellValueByTagID(4074)
                rec.fieldSet(5) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4075) Then
                rec.CoStAdd4 = transHeaderMappings.GetHeaderCellValueByTagID(4075)
                rec.fieldSet(5) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4022) Then
                rec.CoStCity = transHeaderMappings.GetHeaderCellValueByTagID(4022)
                rec.fieldSet(5) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4023) Then
                rec.CoStRegion = transHeaderMappings.GetHeaderCellValueByTagID(4023)
                rec.fieldSet(5) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4024) Then
                rec.CoStPostalCode = transHeaderMappings.GetHeaderCellValueByTagID(4024)
                rec.fieldSet(5) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4025) Then
                rec.CoStCountry = transHeaderMappings.GetHeaderCellValueByTagID(4025)
                rec.fieldSet(5) = True
            End If
            ' The main person's first name, last name and email each have their own flag, 6 to 8,
            ' so each can be supplied on its own.
            If transHeaderMappings.IsHeaderTagIDMapped(4027) Then
                rec.CoFirstName = transHeaderMappings.GetHeaderCellValueByTagID(4027)
                rec.fieldSet(6) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4028) Then
                rec.CoLastName = transHeaderMappings.GetHeaderCellValueByTagID(4028)
                rec.fieldSet(7) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4029) Then
                rec.CoEmailAddress = transHeaderMappings.GetHeaderCellValueByTagID(4029)
                rec.fieldSet(8) = True
            End If
            ' Each extra person's four tags share one flag: 9 for the first person up to 13 for
            ' the fifth. A person is added online only if its first or last name ends up
            ' non-empty.
            If transHeaderMappings.IsHeaderTagIDMapped(4076) Then
                rec.CoFirstName1 = transHeaderMappings.GetHeaderCellValueByTagID(4076)
                rec.fieldSet(9) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4077) Then
                rec.CoLastName1 = transHeaderMappings.GetHeaderCellValueByTagID(4077)
                rec.fieldSet(9) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4078) Then
                rec.CoEmailAddress1 = transHeaderMappings.GetHeaderCellValueByTagID(4078)
                rec.fieldSet(9) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4079) Then
                rec.CoEmailInc1 = transHeaderMappings.GetHeaderCellValueByTagID(4079)
                rec.fieldSet(9) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4031) Then
                rec.CoFirstName2 = transHeaderMappings.GetHeaderCellValueByTagID(4031)
                rec.fieldSet(10) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4032) Then
                rec.CoLastName2 = transHeaderMappings.GetHeaderCellValueByTagID(4032)
                rec.fieldSet(10) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4033) Then
                rec.CoEmailAddress2 = transHeaderMappings.GetHeaderCellValueByTagID(4033)
                rec.fieldSet(10) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4080) Then
                rec.CoEmailInc2 = transHeaderMappings.GetHeaderCellValueByTagID(4080)
                rec.fieldSet(10) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4034) Then
                rec.CoFirstName3 = transHeaderMappings.GetHeaderCellValueByTagID(4034)
                rec.fieldSet(11) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4035) Then
                rec.CoLastName3 = transHeaderMappings.GetHeaderCellValueByTagID(4035)
                rec.fieldSet(11) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4036) Then
                rec.CoEmailAddress3 = transHeaderMappings.GetHeaderCellValueByTagID(4036)
                rec.fieldSet(11) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4081) Then
                rec.CoEmailInc3 = transHeaderMappings.GetHeaderCellValueByTagID(4081)
                rec.fieldSet(11) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4084) Then
                rec.CoFirstName4 = transHeaderMappings.GetHeaderCellValueByTagID(4084)
                rec.fieldSet(12) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4085) Then
                rec.CoLastName4 = transHeaderMappings.GetHeaderCellValueByTagID(4085)
                rec.fieldSet(12) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4086) Then
                rec.CoEmailAddress4 = transHeaderMappings.GetHeaderCellValueByTagID(4086)
                rec.fieldSet(12) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4082) Then
                rec.CoEmailInc4 = transHeaderMappings.GetHeaderCellValueByTagID(4082)
                rec.fieldSet(12) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4087) Then
                rec.CoFirstName5 = transHeaderMappings.GetHeaderCellValueByTagID(4087)
                rec.fieldSet(13) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4088) Then
                rec.CoLastName5 = transHeaderMappings.GetHeaderCellValueByTagID(4088)
                rec.fieldSet(13) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4089) Then
                rec.CoEmailAddress5 = transHeaderMappings.GetHeaderCellValueByTagID(4089)
                rec.fieldSet(13) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4083) Then
                rec.CoEmailInc5 = transHeaderMappings.GetHeaderCellValueByTagID(4083)
                rec.fieldSet(13) = True
            End If

            ' Skype name uses flag 14. The tax number below uses flag 15.
            If transHeaderMappings.IsHeaderTagIDMapped(4038) Then
                rec.CoSkypeUserName = transHeaderMappings.GetHeaderCellValueByTagID(4038)
                rec.fieldSet(14) = True
            End If

            If transHeaderMappings.IsHeaderTagIDMapped(4039) Then
                rec.CoTaxNumber = transHeaderMappings.GetHeaderCellValueByTagID(4039)
                rec.fieldSet(15) = True
            End If
            ' Phone, fax, mobile and DD numbers use flags 21 to 24. Each flag covers country code,
            ' area code and number together.
            If transHeaderMappings.IsHeaderTagIDMapped(4046) Then
                rec.CoPhoneContry = transHeaderMappings.GetHeaderCellValueByTagID(4046)
                rec.fieldSet(21) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4047) Then
                rec.CoPhoneArea = transHeaderMappings.GetHeaderCellValueByTagID(4047)
                rec.fieldSet(21) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4048) Then
                rec.CoPhonePhone = transHeaderMappings.GetHeaderCellValueByTagID(4048)
                rec.fieldSet(21) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4049) Then
                rec.CoFaxContry = transHeaderMappings.GetHeaderCellValueByTagID(4049)
                rec.fieldSet(22) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4050) Then
                rec.CoFaxArea = transHeaderMappings.GetHeaderCellValueByTagID(4050)
                rec.fieldSet(22) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4051) Then
                rec.CoFaxPhone = transHeaderMappings.GetHeaderCellValueByTagID(4051)
                rec.fieldSet(22) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4052) Then
                rec.CoMobContry = transHeaderMappings.GetHeaderCellValueByTagID(4052)
                rec.fieldSet(23) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4053) Then
                rec.CoMobArea = transHeaderMappings.GetHeaderCellValueByTagID(4053)
                rec.fieldSet(23) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4054) Then
                rec.CoMobPhone = transHeaderMappings.GetHeaderCellValueByTagID(4054)
                rec.fieldSet(23) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4055) Then
                rec.CoDDContry = transHeaderMappings.GetHeaderCellValueByTagID(4055)
                rec.fieldSet(24) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4056) Then
                rec.CoDDArea = transHeaderMappings.GetHeaderCellValueByTagID(4056)
                rec.fieldSet(24) = True
            End If
            If transHeaderMappings.IsHeaderTagIDMapped(4057) Then
                rec.CoDDPhone = transHeaderMappings.GetHeaderCellValueByTagID(4057)
                rec.fieldSet(24) = True
            End If
            ' Snapshot for Import_HeaderLogic. NullToBlank with a blank fallback gives the string
            ' tests there a value even when a tag was not mapped.
            Me.New_CoName = NullToBlank(rec.CoName, "")
            Me.New_CoAccountNum = NullToBlank(rec.CoAccountNum, "")
            Me.New_CoContactNum = NullToBlank(rec.CoContactNum, "")

        End If

    End Sub

    ''' <summary>
    ''' Row-level contact lookup: takes values from template columns instead of header cells. It
    ''' tries, in order, the contact column, the CoID column, then contact number, account number
    ''' and name. A match sets THContactID, rec.CoID and the mode. Returns False, with
    ''' DataErrorText, only for an unknown contact in modes below 3; every other path returns True.
    ''' </summary>
    Public Function OverideHeaderValues(transHeader As xeroTrans.transHeaderObj, ByRef DataErrorText As String) As Boolean
        ' Set once any column resolves the contact. The number, account and name columns then only
        ' record their values as overrides and do not search again.
        Dim contactInList As Boolean = False
        If Me.Header_THContactCol > 0 Then
            ' Reads this row's value in the tag 102 column through the tag definition. The other
            ' columns are read by tag ID directly.
            Dim tag As zTag = templateStructure.tagDefinitions.GetTagByID(102)
            Dim v As Object = templateStructure.TagRowImportGet(tag, False, False, True, False, True)
            If v <> "" Then
                transHeader.THContact = v
                ' Modes 0 to 2 require an existing contact. As in ImportHeaderValues_A, mode 1
                ' picks read and the others pick update. The override here is recorded with the
                ' contact text itself, not the ID.
                If Me.Header_THContactUpdateMode < 3 Then
                    If Not xeroOnLine.curDB.contact.getRecByAnyThing(transHeader.THContact) Then
                        DataErrorText = "Contact '" & transHeader.THContact & "' is invalid.  [Setup] >> Defaults tab allows Contact Create/Update"
                        Return False
                    End If

                    transHeader.THContactID = xeroOnLine.curDB.contact.rec.ContactID
                    If Me.Header_THContactUpdateMode = 1 Then
                        AddUpdateMode = func.read
                    Else
                        AddUpdateMode = func.update
                    End If
                    Import_ReadOverideHeaderValuesHaveChanged_Set(102, transHeader.THContact)
                    contactInList = True
                Else
                    ' Create/update mode: an unknown contact is not an error here. contactInList
                    ' stays False, so the following columns may still find it; if none do,
                    ' AddUpdateMode keeps its value.
                    If xeroOnLine.curDB.contact.getRecByAnyThing(transHeader.THContact) Then
                        transHeader.THContactID = xeroOnLine.curDB.contact.rec.ContactID
                        AddUpdateMode = func.update
                        Import_ReadOverideHeaderValuesHaveChanged_Set(102, transHeader.THContact)
                        contactInList = True
                    End If
                End If
            End If
        End If
        ' The CoID column is searched whatever contactInList holds, so an ID that resolves
        ' replaces a match from the contact column. Example: the contact column finds contact A
        ' and the CoID column holds B's ID; THContactID ends as B's ID and rec.CoID is set to it.
        If Me.Header_CoIDCol > 0 Then
            Dim v As Object = templateStructure.TagRowImportGet(4001, False)
            If v <> "" Then
                If xeroOnLine.curDB.contact.getRecByAnyThing(v) Then
                    transHeader.THContactID = xeroOnLine.curDB.contact.rec.ContactID
                    rec.CoID = transHeader.THContactID
                    AddUpdateMode = func.update
                    Import_ReadOverideHeaderValuesHaveChanged_Set(4001, transHeader.THContactID)
                    contactInList = True
                End If
            End If
        End If

        ' Contact number, then account number, then name are searched only while nothing has
        ' matched. A match also refreshes the matching New_ display value. When a contact is
        ' already known, their values are only recorded as overrides.
        If Me.Header_CoContactNumCol > 0 Then
            Dim v As Object = templateStructure.TagRowImportGet(4070, False)
            If v <> "" Then
                If Not contactInList Then
                    If xeroOnLine.curDB.contact.getRecByAnyThing(v) Then
                        transHeader.THContactID = xeroOnLine.curDB.contact.rec.ContactID
                        rec.CoID = transHeader.THContactID
                        AddUpdateMode = func.update
                        Import_ReadOverideHeaderValuesHaveChanged_Set(4070, v)
                        New_CoContactNum = v
                        contactInList = True
                    End If
                Else
                    Import_ReadOverideHeaderValuesHaveChanged_Set(4070, v)

                End If
            End If

        End If
        ' Same precedence rule as the contact number column, one step later in the order.
        If Me.Header_CoAccountNumCol > 0 Then
            Dim v As Object = templateStructure.TagRowImportGet(4069, False)
            If v <> "" Then
                If Not contactInList Then
                    If xeroOnLine.curDB.contact.getRecByAnyThing(v) Then
                        transHeader.THContactID = xeroOnLine.curDB.contact.rec.ContactID
                        rec.CoID = transHeader.THContactID
                        AddUpdateMode = func.update
                        Import_ReadOverideHeaderValuesHaveChanged_Set(4069, v)
                        New_CoAccountNum = v
                        contactInList = True
                    End If
                Else
                    Import_ReadOverideHeaderValuesHaveChanged_Set(4069, v)

                End If
            End If
        End If
        ' Name is the last fallback, tried only when the contact, CoID, number and account columns
        ' all failed or were blank.
        If Me.Header_CoNameCol > 0 Then
            Dim v As Object = templateStructure.TagRowImportGet(4002, False)
            If v <> "" Then
                If Not contactInList Then
                    If xeroOnLine.curDB.contact.getRecByAnyThing(v) Then
                        transHeader.THContactID = xeroOnLine.curDB.contact.rec.ContactID
                        rec.CoID = transHeader.THContactID
                        AddUpdateMode = func.update
                        Import_ReadOverideHeaderValuesHaveChanged_Set(4002, v)
                        New_CoName = v
                        contactInList = True
                    End If
                Else
                    Import_ReadOverideHeaderValuesHaveChanged_Set(4002, v)

                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Stores one tagged cell value from a transaction line in rec with its group flag, using the
    ''' same tag-to-field mapping as ImportHeaderValues_B. Values that ShouldUseValue rejects are
    ''' ignored, and tags not listed fall through the Select with no effect.
    ''' </summary>
    Public Sub Import_Line(TagID, CellValue)


        ' Mode 1 is read only, so line values never reach rec. Every other mode, including 0,
        ' collects them, whereas ImportHeaderValues_B needs a mode above 1.
        If Me.Header_THContactUpdateMode = 1 Then Return

        Select Case TagID
            ' CoID is stored without a flag. The name, account and contact number cases below also
            ' refresh the New_ display values used by Import_HeaderLogic.
            Case 4001
                If ShouldUseValue(CellValue) Then
                    rec.CoID = CellValue
                End If
            Case 4002
                If ShouldUseValue(CellValue) Then
                    rec.CoName = CellValue
                    Me.New_CoName = CellValue
                    rec.fieldSet(1) = True
                End If
            Case 4069
                If ShouldUseValue(CellValue) Then
                    rec.CoAccountNum = CellValue
                    New_CoAccountNum = CellValue
                    rec.fieldSet(2) = True
                End If
            Case 4070
                If ShouldUseValue(CellValue) Then
                    rec.CoContactNum = CellValue
                    Me.New_CoContactNum = CellValue
                    rec.fieldSet(3) = True
                End If
            ' All postal address tags raise flag 4, so one supplied line causes the whole postal
            ' group to be copied.
            Case 4010
                If ShouldUseValue(CellValue) Then
                    rec.CoAttentionTo = CellValue
                    rec.fieldSet(4) = True
                End If
            Case 4011
                If ShouldUseValue(CellValue) Then
                    rec.CoAdd1 = CellValue
                    rec.fieldSet(4) = True
                End If
            Case 4012
                If ShouldUseValue(CellValue) Then
                    rec.CoAdd2 = CellValue
                    rec.fieldSet(4) = True
                End If
            Case 4072
                If ShouldUseValue(CellValue) Then
                    rec.CoAdd3 = CellValue
                    rec.fieldSet(4) = True
                End If
            Case 4073
                If ShouldUseValue(CellValue) Then
                    rec.CoAdd4 = CellValue
                    rec.fieldSet(4) = True
                End If
            Case 4013
                If ShouldUseValue(CellValue) Then
                    rec.CoCity = CellValue
                    rec.fieldSet(4) = True
                End If
            Case 4014
                If ShouldUseValue(CellValue) Then
                    rec.CoRegion = CellValue
                    rec.fieldSet(4) = True
                End If
            Case 4015
                If ShouldUseValue(CellValue) Then
                    rec.CoPostalCode = CellValue
                    rec.fieldSet(4) = True
                End If
            Case 4016
                If ShouldUseValue(CellValue) Then
                    rec.CoCountry = CellValue
                    rec.fieldSet(4) = True
                End If
            ' All street address tags raise flag 5, applied to Addresses(0).
            Case 4019
                If ShouldUseValue(CellValue) Then
                    rec.CoStAttentionTo = CellValue
                    rec.fieldSet(5) = True
                End If
            Case 4020
                If ShouldUseValue(CellValue) Then
                    rec.CoStAdd1 = CellValue
                    rec.fieldSet(5) = True
                End If
            Case 4021
                If ShouldUseValue(CellValue) Then
                    rec.CoStAdd2 = CellValue
                    rec.fieldSet(5) = True
                End If
            Case 4074
                If ShouldUseValue(CellValue) Then
                    rec.CoStAdd3 = CellValue
                    rec.fieldSet(5) = True
                End If
            Case 4075
                If ShouldUseValue(CellValue) Then
                    rec.CoStAdd4 = CellValue
                    rec.fieldSet(5) = True
                End If
            Case 4022
                If ShouldUseValue(CellValue) Then
                    rec.CoStCity = CellValue
                    rec.fieldSet(5) = True
                End If
            Case 4023
                If ShouldUseValue(CellValue) Then
                    rec.CoStRegion = CellValue
                    rec.fieldSet(5) = True
                End If
            Case 4024
                If ShouldUseValue(CellValue) Then
                    rec.CoStPostalCode = CellValue
                    rec.fieldSet(5) = True
                End If
            Case 4025
                If ShouldUseValue(CellValue) Then
                    rec.CoStCountry = CellValue
                    rec.fieldSet(5) = True
                End If
            Case 4027
                If ShouldUseValue(CellValue) Then
                    rec.CoFirstName = CellValue
                    rec.fieldSet(6) = True
                End If
            Case 4028
                If ShouldUseValue(CellValue) Then
                    rec.CoLastName = CellValue
                    rec.fieldSet(7) = True
                End If
            Case 4029
                If ShouldUseValue(CellValue) Then
                    rec.CoEmailAddress = CellValue
                    rec.fieldSet(8) = True
                End If
            ' Tags for extra persons one to five raise flags 9 to 13, one flag per person.
            Case 4076
                If ShouldUseValue(CellValue) Then
                    rec.CoFirstName1 = CellValue
                    rec.fieldSet(9) = True
                End If
            Case 4077
                If ShouldUseValue(CellValue) Then
                    rec.CoLastName1 = CellValue
                    rec.fieldSet(9) = True
                End If
            Case 4078
                If ShouldUseValue(CellValue) Then
                    rec.CoEmailAddress1 = CellValue
                    rec.fieldSet(9) = True
                End If
            Case 4079
                If ShouldUseValue(CellValue) Then
                    rec.CoEmailInc1 = CellValue
                    rec.fieldSet(9) = True
                End If
            Case 4031
                If ShouldUseValue(CellValue) Then
                    rec.CoFirstName2 = CellValue
                    rec.fieldSet(10) = True
                End If
            Case 4032
                If ShouldUseValue(CellValue) Then
                    rec.CoLastName2 = CellValue
                    rec.fieldSet(10) = True
                End If
            Case 4033
                If ShouldUseValue(CellValue) Then
                    rec.CoEmailAddress2 = CellValue
                    rec.fieldSet(10) = True
                End If
            Case 4080
                If ShouldUseValue(CellValue) Then
                    rec.CoEmailInc2 = CellValue
                    rec.fieldSet(10) = True
                End If
            Case 4034
                If ShouldUseValue(CellValue) Then
                    rec.CoFirstName3 = CellValue
                    rec.fieldSet(11) = True
                End If
            Case 4035
                If ShouldUseValue(CellValue) Then
                    rec.CoLastName3 = CellValue
                    rec.fieldSet(11) = True
                End If
            Case 4036
                If ShouldUseValue(CellValue) Then
                    rec.CoEmailAddress3 = CellValue
                    rec.fieldSet(11) = True
                End If
            Case 4081
                If ShouldUseValue(CellValue) Then
                    rec.CoEmailInc3 = CellValue
                    rec.fieldSet(11) = True
                End If
            Case 4084
                If ShouldUseValue(CellValue) Then
                    rec.CoFirstName4 = CellValue
                    rec.fieldSet(12) = True
                End If
            Case 4085
                If ShouldUseValue(CellValue) Then
                    rec.CoLastName4 = CellValue
                    rec.fieldSet(12) = True
                End If
            Case 4086
                If ShouldUseValue(CellValue) Then
                    rec.CoEmailAddress4 = CellValue
                    rec.fieldSet(12) = True
                End If
            Case 4082
                If ShouldUseValue(CellValue) Then
                    rec.CoEmailInc4 = CellValue
                    rec.fieldSet(12) = True
                End If
            Case 4087
                If ShouldUseValue(CellValue) Then
                    rec.CoFirstName5 = CellValue
                    rec.fieldSet(13) = True
                End If
            Case 4088
                If ShouldUseValue(CellValue) Then
                    rec.CoLastName5 = CellValue
                    rec.fieldSet(13) = True
                End If
            Case 4089
                If ShouldUseValue(CellValue) Then
                    rec.CoEmailAddress5 = CellValue
                    rec.fieldSet(13) = True
                End If
            Case 4083
                If ShouldUseValue(CellValue) Then
                    rec.CoEmailInc5 = CellValue
                    rec.fieldSet(13) = True
                End If
            Case 4038
                If ShouldUseValue(CellValue) Then
                    rec.CoSkypeUserName = CellValue
                    rec.fieldSet(14) = True
                End If
            Case 4039
                If ShouldUseValue(CellValue) Then
                    rec.CoTaxNumber = CellValue
                    rec.fieldSet(15) = True
                End If

            ' Phone tags use flags 21 to 24, matching Phones slots 1, 2, 3 and 0 in
            ' UpdateOrCreateContact.
            Case 4046
                If ShouldUseValue(CellValue) Then
                    rec.CoPhoneContry = CellValue
                    rec.fieldSet(21) = True
                End If
            Case 4047
                If ShouldUseValue(CellValue) Then
                    rec.CoPhoneArea = CellValue
                    rec.fieldSet(21) = True
                End If
            Case 4048
                If ShouldUseValue(CellValue) Then
                    rec.CoPhonePhone = CellValue
                    rec.fieldSet(21) = True
                End If
            Case 4049
                If ShouldUseValue(CellValue) Then
                    rec.CoFaxContry = CellValue
                    rec.fieldSet(22) = True
                End If
            Case 4050
                If ShouldUseValue(CellValue) Then
                    rec.CoFaxArea = CellValue
                    rec.fieldSet(22) = True
                End If
            Case 4051
                If ShouldUseValue(CellValue) Then
                    rec.CoFaxPhone = CellValue
                    rec.fieldSet(22) = True
                End If
            Case 4052
                If ShouldUseValue(CellValue) Then
                    rec.CoMobContry = CellValue
                    rec.fieldSet(23) = True
                End If
            Case 4053
                If ShouldUseValue(CellValue) Then
                    rec.CoMobArea = CellValue
                    rec.fieldSet(23) = True
                End If
            Case 4054
                If ShouldUseValue(CellValue) Then
                    rec.CoMobPhone = CellValue
                    rec.fieldSet(23) = True
                End If
            Case 4055
                If ShouldUseValue(CellValue) Then
                    rec.CoDDContry = CellValue
                    rec.fieldSet(24) = True
                End If
            Case 4056
                If ShouldUseValue(CellValue) Then
                    rec.CoDDArea = CellValue
                    rec.fieldSet(24) = True
                End If
            Case 4057
                If ShouldUseValue(CellValue) Then
                    rec.CoDDPhone = CellValue
                    rec.fieldSet(24) = True
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Builds the title and text shown for the contact before posting, and applies the mode 4
    ''' downgrade. Always returns True. The title prefix is taken from AddUpdateMode before the
    ''' downgrade. So under mode 4 an update still gets the Update prefix, even though
    ''' UpdateOrCreateContact will then return without saving.
    ''' </summary>
    Public Function Import_HeaderLogic(ByRef createOrUpdatetxt As String, ByRef createOrUpdatetxtTitle As String, transHeader As xeroTrans.transHeaderObj) As Boolean
        Dim updateText As String = ""
        ' Read mode gets no prefix, leaving only "Customer:" or "Supplier:", chosen from
        ' THTransType_IsSales.
        Select Case AddUpdateMode
            Case func.create
                updateText = "<strong>Create </strong>"
            Case func.update
                updateText = "<strong>Update </strong>"
        End Select
        ' Mode 4 never saves an update to an existing contact. This method changes AddUpdateMode,
        ' so it must run before UpdateOrCreateContact for the setting to take effect.
        If Me.Header_THContactUpdateMode = 4 And AddUpdateMode = func.update Then
            AddUpdateMode = func.read
        End If

        If transHeader.THTransType_IsSales Then
            createOrUpdatetxtTitle = updateText & "Customer:"
        Else
            createOrUpdatetxtTitle = updateText & "Supplier:"
        End If
        ' Uses the contact cached by the last successful lookup when there is one. Otherwise
        ' builds text from the sheet values: account "C100" and name "Hill" give "C100, Hill"; a
        ' blank account gives just "Hill".
        If Not IsNothing(xeroOnLine.curDB.contact.rec) Then
            createOrUpdatetxt = xeroOnLine.curDB.contact.rec.getCodeAndName()
        Else
            If New_CoAccountNum <> "" Then
                createOrUpdatetxt = New_CoAccountNum & ", " & New_CoName
            Else
                createOrUpdatetxt = New_CoName
            End If

        End If
        Return True
    End Function

    ''' <summary>
    ''' Applies rec to the online contact and saves it. Returns True straight away in read mode.
    ''' Also returns True without saving when an update changes nothing. Otherwise posts through
    ''' contactGetPOST. Shows a message and returns False for invalid payment terms, a rejected
    ''' record, a failed saveAll or validation errors. SW_ContactSearchMode only chooses the display
    ''' text written back.
    ''' </summary>
    Public Function UpdateOrCreateContact(transHeader As xeroTrans.transHeaderObj, createAllowed As Boolean, SW_ContactSearchMode As Long, postingSingleTransaction As Boolean) As Boolean

        If AddUpdateMode = func.read Then Return True
        Dim msg As String = ""

        Dim contactToAddUpdate As xeroContactRecord.Contact
        ' Key used to find the existing record, and in update mode to reload it after the cache
        ' reset. It is the first non-blank of CoID, contact number, account number and name.
        ' Example: CoID blank and contact number "C-17" give "C-17", even if an account number is
        ' also present.
        Dim originalID As String = NullToBlank(rec.CoID, "")
        If originalID = "" Then originalID = NullToBlank(rec.CoContactNum, "")
        If originalID = "" Then originalID = NullToBlank(rec.CoAccountNum, "")
        If originalID = "" Then originalID = NullToBlank(rec.CoName, "")

        ' Five scratch persons, one per extra-person group. Only those that end up with a name are
        ' copied onto the record after the field copy.
        Dim aPerson As xeroContactRecord.ContactPerson() = New xeroContactRecord.ContactPerson(4) {}


        For i As Integer = 0 To 4
            aPerson(i) = New xeroContactRecord.ContactPerson
        Next

        Dim isNewRecord As Boolean = False
        Dim oldRecSum As String = ""

        ' If getRecByID cannot find the key, the contact is new: a new record is built and
        ' createBlankSubRecords runs before fields are copied. For an existing contact,
        ' getDataSummaryForCompare is called before any edit. That summary is compared after
        ' editing to detect an update that changes nothing.
        isNewRecord = Not xeroOnLine.curDB.contact.getRecByID(originalID)
        If isNewRecord And Not createAllowed Then Return True
        If isNewRecord Then
            contactToAddUpdate = New xeroContactRecord.Contact
            contactToAddUpdate.createBlankSubRecords()
        Else
            contactToAddUpdate = xeroOnLine.curDB.contact.rec
            oldRecSum = contactToAddUpdate.getDataSummaryForCompare()
        End If

        ' Only flagged groups are copied. Fields the sheet did not supply keep their online values
        ' on update and stay blank on create. ContactID is always copied from CoID, and a blank ID
        ' becomes Nothing further down.
        With contactToAddUpdate
            .ContactID = rec.CoID
            If rec.fieldSet(1) Then .Name = rec.CoName
            If rec.fieldSet(2) Then .AccountNumber = rec.CoAccountNum
            If rec.fieldSet(3) Then .ContactNumber = rec.CoContactNum

            ' The address types are set on every run whatever the flags: index 1 becomes POBOX and
            ' index 0 STREET. The write-back methods read those same indexes as postal and street.
            .Addresses(1).AddressType = "POBOX"
            If rec.fieldSet(4) Then .Addresses(1).AttentionTo = rec.CoAttentionTo
            If rec.fieldSet(4) Then .Addresses(1).AddressLine1 = rec.CoAdd1
            If rec.fieldSet(4) Then .Addresses(1).AddressLine2 = rec.CoAdd2
            If rec.fieldSet(4) Then .Addresses(1).AddressLine3 = rec.CoAdd3
            If rec.fieldSet(4) Then .Addresses(1).AddressLine4 = rec.CoAdd4
            If rec.fieldSet(4) Then .Addresses(1).City = rec.CoCity
            If rec.fieldSet(4) Then .Addresses(1).Region = rec.CoRegion
            If rec.fieldSet(4) Then .Addresses(1).PostalCode = rec.CoPostalCode
            If rec.fieldSet(4) Then .Addresses(1).Country = rec.CoCountry

            .Addresses(0).AddressType = "STREET"
            If rec.fieldSet(5) Then .Addresses(0).AttentionTo = rec.CoStAttentionTo
            If rec.fieldSet(5) Then .Addresses(0).AddressLine1 = rec.CoStAdd1
            If rec.fieldSet(5) Then .Addresses(0).AddressLine2 = rec.CoStAdd2
            If rec.fieldSet(5) Then .Addresses(0).AddressLine3 = rec.CoStAdd3
            If rec.fieldSet(5) Then .Addresses(0).AddressLine4 = rec.CoStAdd4
            If rec.fieldSet(5) Then .Addresses(0).City = rec.CoStCity
            If rec.fieldSet(5) Then .Addresses(0).Region = rec.CoStRegion
            If rec.fieldSet(5) Then .Addresses(0).PostalCode = rec.CoStPostalCode
            If rec.fieldSet(5) Then .Addresses(0).Country = rec.CoStCountry
            ' The main person's fields apply one by one, each under its own flag.
            If rec.fieldSet(6) Then .FirstName = rec.CoFirstName
            If rec.fieldSet(7) Then .LastName = rec.CoLastName
            If rec.fieldSet(8) Then .EmailAddress = rec.CoEmailAddress
            ' Extra persons go into the scratch array, not the record, so nameless entries can be
            ' dropped below.
            If rec.fieldSet(9) Then aPerson(0).FirstName = rec.CoFirstName1
            If rec.fieldSet(9) Then aPerson(0).LastName = rec.CoLastName1
            If rec.fieldSet(9) Then aPerson(0).EmailAddress = rec.CoEmailAddress1
            If rec.fieldSet(9) Then aPerson(0).IncludeInEmails = rec.CoEmailInc1
            If rec.fieldSet(10) Then aPerson(1).FirstName = rec.CoFirstName2
            If rec.fieldSet(10) Then aPerson(1).LastName = rec.CoLastName2
            If rec.fieldSet(10) Then aPerson(1).EmailAddress = rec.CoEmailAddress2
            If rec.fieldSet(10) Then aPerson(1).IncludeInEmails = rec.CoEmailInc2
            If rec.fieldSet(11) Then aPerson(2).FirstName = rec.CoFirstName3
            If rec.fieldSet(11) Then aPerson(2).LastName = rec.CoLastName3
            If rec.fieldSet(11) Then aPerson(2).EmailAddress = rec.CoEmailAddress3
            If rec.fieldSet(11) Then aPerson(2).IncludeInEmails = rec.CoEmailInc3
            If rec.fieldSet(12) Then aPerson(3).FirstName = rec.CoFirstName4
            If rec.fieldSet(12) Then aPerson(3).LastName = rec.CoLastName4
            If rec.fieldSet(12) Then aPerson(3).EmailAddress = rec.CoEmailAddress4
            If rec.fieldSet(12) Then aPerson(3).IncludeInEmails = rec.CoEmailInc4
            If rec.fieldSet(13) Then aPerson(4).FirstName = rec.CoFirstName5
            If rec.fieldSet(13) Then aPerson(4).LastName = rec.CoLastName5
            If rec.fieldSet(13) Then aPerson(4).EmailAddress = rec.CoEmailAddress5
            If rec.fieldSet(13) Then aPerson(4).IncludeInEmails = rec.CoEmailInc5
            If rec.fieldSet(14) Then .SkypeUserName = rec.CoSkypeUserName
            If rec.fieldSet(15) Then .TaxNumber = rec.CoTaxNumber
            ' Phone slots follow a fixed layout: 1 takes the phone group, 2 fax, 3 mobile and 0
            ' the DD group. Both write-back methods read the same indexes.
            If rec.fieldSet(21) Then .Phones(1).PhoneCountryCode = rec.CoPhoneContry
            If rec.fieldSet(21) Then .Phones(1).PhoneAreaCode = rec.CoPhoneArea
            If rec.fieldSet(21) Then .Phones(1).PhoneNumber = rec.CoPhonePhone
            If rec.fieldSet(22) Then .Phones(2).PhoneCountryCode = rec.CoFaxContry
            If rec.fieldSet(22) Then .Phones(2).PhoneAreaCode = rec.CoFaxArea
            If rec.fieldSet(22) Then .Phones(2).PhoneNumber = rec.CoFaxPhone
            If rec.fieldSet(23) Then .Phones(3).PhoneCountryCode = rec.CoMobContry
            If rec.fieldSet(23) Then .Phones(3).PhoneAreaCode = rec.CoMobArea
            If rec.fieldSet(23) Then .Phones(3).PhoneNumber = rec.CoMobPhone
            If rec.fieldSet(24) Then .Phones(0).PhoneCountryCode = rec.CoDDContry
            If rec.fieldSet(24) Then .Phones(0).PhoneAreaCode = rec.CoDDArea
            If rec.fieldSet(24) Then .Phones(0).PhoneNumber = rec.CoDDPhone

        End With

        ' Named persons are added to ContactPersons alongside any already there, unless a person
        ' with the same first and last name is already present. A person needs a
        ' first or last name; an email alone is dropped. Example: group 10 with only an email
        ' leaves aPerson(1) without a name, so it is skipped.
        For i As Integer = 0 To 4

            Dim personExists As Boolean = False
            If aPerson(i).FirstName <> "" Or aPerson(i).LastName <> "" Then
                For Each existingPerson As xeroContactRecord.ContactPerson In contactToAddUpdate.ContactPersons
                    If NullToBlank(existingPerson.FirstName, "") = NullToBlank(aPerson(i).FirstName, "") And NullToBlank(existingPerson.LastName, "") = NullToBlank(aPerson(i).LastName, "") Then personExists = True
                Next
            End If

            If (aPerson(i).FirstName <> "" Or aPerson(i).LastName <> "") And Not personExists Then

                Dim newPerson As New xeroContactRecord.ContactPerson
                newPerson.FirstName = aPerson(i).FirstName
                newPerson.LastName = aPerson(i).LastName
                newPerson.IncludeInEmails = aPerson(i).IncludeInEmails
                newPerson.EmailAddress = aPerson(i).EmailAddress
                contactToAddUpdate.ContactPersons.Add(newPerson)
            End If
        Next
        With contactToAddUpdate
            ' Clears the status left by any earlier response, and turns a blank ID into Nothing,
            ' so the record carries no ID instead of an empty one.
            .StatusAttributeString = Nothing

            If .ContactID = "" Then .ContactID = Nothing
            ' Payment terms are checked as a Type and Day pair, where a Day of -9999 counts as not
            ' given. With neither given, the Bills terms are dropped. With exactly one given, msg
            ' is set and control jumps to Finished. With both given, the terms pass unchanged.
            ' Examples: Type blank with Day 20 is rejected; a Type with Day -9999 is also
            ' rejected.
            If Not IsNothing(.PaymentTerms) Then
                If Not IsNothing(.PaymentTerms.Bills) Then
                    If (.PaymentTerms.Bills.Type = "" And .PaymentTerms.Bills.Day = -9999) Then
                        .PaymentTerms.Bills = Nothing
                    Else
                        If (Tools.Text.NullToBlank(.PaymentTerms.Bills.Type, "") = "" And Not .PaymentTerms.Bills.Day = -9999) Or
                        (Tools.Text.NullToBlank(.PaymentTerms.Bills.Type, "") <> "" And .PaymentTerms.Bills.Day = -9999) Then
                            ' The message adds the sheet column of the CoPuDueType tag when it has
                            ' one, or says it is in no column.
                            msg = "Purchase Payment Terms type is not set, but days are.  Both values must be set" & templateStructure.tagDefinitions.getTagExcelColumnTextByWelneNexName("CoPuDueType", " (column _x_)", " (not in any columns)")
                            GoTo Finished
                        Else
                            If .PaymentTerms.Bills.Day = -9999 Then
                                .PaymentTerms.Bills.Day = 0
                            End If
                        End If
                    End If
                End If
            End If
            ' Same pair rule for the Sales terms. Its message names the column of the CoSaDueDay
            ' tag.
            If Not IsNothing(.PaymentTerms) Then
                If Not IsNothing(.PaymentTerms.Sales) Then
                    If (.PaymentTerms.Sales.Type = "" And .PaymentTerms.Sales.Day = -9999) Then
                        .PaymentTerms.Sales = Nothing
                    Else
                        If (Tools.Text.NullToBlank(.PaymentTerms.Sales.Type, "") = "" And Not .PaymentTerms.Sales.Day = -9999) Or
                        (Tools.Text.NullToBlank(.PaymentTerms.Sales.Type, "") <> "" And .PaymentTerms.Sales.Day = -9999) Then
                            msg = "Sales Payment Terms type is not set, but days are.  Both values must be set" & templateStructure.tagDefinitions.getTagExcelColumnTextByWelneNexName("CoSaDueDay", " (column _x_)", " (not in any columns)")
                            GoTo Finished
                        Else
                            If .PaymentTerms.Sales.Day = -9999 Then
                                .PaymentTerms.Sales.Day = 0
                            End If
                        End If
                    End If
                End If
            End If

        End With

' Validation failures arrive here by GoTo, as does the normal path. A non-empty msg is shown and
' the method returns False before anything is queued or sent.
Finished:

        If msg <> "" Then
            MsgBox("Contact Error:" & msg, MsgBoxStyle.Critical, ApplicationName)
            Return False
        End If

        ' Shared GET/POST object for contacts. Everything queued, saved and read back below goes
        ' through it.
        Dim pContact As xeroContactGET_POST = xeroOnLine.curDB.contactGetPOST

        ' A fresh tracking object is made for each call and handed to addRecordToUpdate with the
        ' record.
        Dim trackExcelInfo As New trackExcelUpdateClass

        ' Both the cached contact and the GET/POST cache are cleared before the lookup below that
        ' the comparison relies on.
        xeroOnLine.curDB.contact.rec = Nothing
        pContact.ResetAllCache()

        ' Skip for an update that changes nothing. The reloaded contact must still exist, and the
        ' edited record's summary must equal the one taken before editing. Then nothing is posted:
        ' THContactID is refreshed, single-transaction sheets get their cells rewritten, and True
        ' is returned. contactWasUpdated is not set on this path.
        If AddUpdateMode = func.update Then
            If xeroOnLine.curDB.contact.getRecByAnyThing(originalID) Then

                If oldRecSum = contactToAddUpdate.getDataSummaryForCompare() Then


                    With contactToAddUpdate
                        ' Takes the ID from the edited record, which came from rec.CoID, so the
                        ' header keeps the value the sheet supplied.
                        transHeader.THContactID = .ContactID

                        If Not isMultipleTransactions Then

                            Dim TransRowRow As Long = 0
                            Dim TransRowCol As Long = 0

                            ' Finds the row and column of the CoID header cell. In modes above 1,
                            ' ImportHeaderValues_A has already required that tag on
                            ' single-transaction templates.
                            transHeaderMappings.GetHeaderCell_RC_ByTagID(4001, TransRowRow, TransRowCol)
                            excelHelper.ActiveSheetSetCellTextRef(TransRowRow, TransRowCol, transHeader.THContactID)
                            ' Search mode 2 writes just the name into the contact cell. Other
                            ' modes write "account, name" when an account number exists. Example:
                            ' account "C100" and name "Hill" give "C100, Hill"; no account gives
                            ' "Hill".
                            If transHeaderMappings.IsHeaderTagIDMapped(102) Then
                                transHeaderMappings.GetHeaderCell_RC_ByTagID(102, TransRowRow, TransRowCol)
                                Dim text As String = ""
                                If SW_ContactSearchMode = 2 Then
                                    text = .Name
                                Else
                                    If NullToBlank(.AccountNumber, "") = "" Then
                                        text = .Name
                                    Else
                                        text = .AccountNumber & ", " & .Name

                                    End If
                                End If
                                excelHelper.ActiveSheetSetCellTextRef(TransRowRow, TransRowCol, text)
                            End If
                        End If
                    End With

                    Return True

                End If

            End If
        End If

        ' Queues the record for saving. If it is refused, the reason comes back in msg and is
        ' shown before returning False.
        If Not pContact.addRecordToUpdate(contactToAddUpdate, trackExcelInfo, msg) Then
            MsgBox(msg, MsgBoxStyle.Critical, ApplicationName)
            Return False
        End If

        ' After saveAll succeeds, the result is read from the first contact in jsonBulkGETData;
        ' only that entry is checked. OK and WARNING both count as saved. ERROR joins all
        ' validation messages with " + " and returns False. Any other status, or a missing first
        ' entry, falls through to the cache reset and True.
        If pContact.saveAll Then   '********************************** SAVE DATA
            If isNewRecord Then
                If Not IsNothing(xeroOnLine.curDB.contactGetPOST.jsonBulkGETData.Contacts(0)) Then
                    With xeroOnLine.curDB.contactGetPOST.jsonBulkGETData.Contacts(0)
                        Select Case .StatusAttributeString
                            Case Is = "OK"
                                ' For a new contact, the ID assigned online is taken from the
                                ' response. It is the only source of that ID, since the posted
                                ' record had none.
                                transHeader.THContactID = .ContactID
                                Me.contactWasUpdated = True
                                If Not isMultipleTransactions Then
                                    Dim TransRowRow As Long = 0
                                    Dim TransRowCol As Long = 0
                                    ' Single-transaction sheets get the new ID in the CoID cell
                                    ' and the display text in the contact cell, using the same
                                    ' search mode rule as the skip path above.
                                    transHeaderMappings.GetHeaderCell_RC_ByTagID(4001, TransRowRow, TransRowCol)
                                    excelHelper.ActiveSheetSetCellTextRef(TransRowRow, TransRowCol, transHeader.THContactID)
                                    If transHeaderMappings.IsHeaderTagIDMapped(102) Then
                                        transHeaderMappings.GetHeaderCell_RC_ByTagID(102, TransRowRow, TransRowCol)
                                        Dim text As String = ""
                                        If SW_ContactSearchMode = 2 Then
                                            text = .Name
                                        Else
                                            If NullToBlank(.AccountNumber, "") = "" Then
                                                text = .Name
                                            Else
                                                text = .AccountNumber & ", " & .Name

                                            End If
                                        End If
                                        excelHelper.ActiveSheetSetCellTextRef(TransRowRow, TransRowCol, text)
                                    End If
                                End If

                            Case Is = "WARNING"   ' - receive warning, no info needed -
                                transHeader.THContactID = .ContactID
                                Me.contactWasUpdated = True
                                If Not isMultipleTransactions Then
                                    Dim TransRowRow As Long = 0
                                    Dim TransRowCol As Long = 0
                                    transHeaderMappings.GetHeaderCell_RC_ByTagID(4001, TransRowRow, TransRowCol)
                                    excelHelper.ActiveSheetSetCellTextRef(TransRowRow, TransRowCol, transHeader.THContactID)

                                    If transHeaderMappings.IsHeaderTagIDMapped(102) Then
                                        transHeaderMappings.GetHeaderCell_RC_ByTagID(102, TransRowRow, TransRowCol)
                                        Dim text As String = ""
                                        If SW_ContactSearchMode = 2 Then
                                            text = .Name
                                        Else
                                            If NullToBlank(.AccountNumber, "") = "" Then
                                                text = .Name
                                            Else
                                                text = .AccountNumber & ", " & .Name

                                            End If
                                        End If
                                        excelHelper.ActiveSheetSetCellTextRef(TransRowRow, TransRowCol, text)
                                    End If
                                End If
                            ' Validation messages are joined in response order. Example: two
                            ' messages "A" and "B" give "A + B" inside the error box.
                            Case Is = "ERROR"
                                Dim temp As String = ""
                                For Each validationError As xeroContactRecord.ValidationErrorsClass In .ValidationErrors
                                    If temp <> "" Then temp &= " + "
                                    temp &= validationError.Message
                                Next
                                MsgBox("ERROR Saving Contact:" & temp & " when trying to update/create Conatact.   Update/create has been turned on in Defaults tab of the WelneNex setup window.  ", MsgBoxStyle.Critical, ApplicationName)
                                Return False
                        End Select
                    End With
                End If
            Else

                ' For an existing contact, the response only decides between the success flag and
                ' an error. THContactID and the sheet keep the values they had before saving.
                If Not IsNothing(xeroOnLine.curDB.contactGetPOST.jsonBulkGETData.Contacts(0)) Then
                    With xeroOnLine.curDB.contactGetPOST.jsonBulkGETData.Contacts(0)
                        Select Case .StatusAttributeString
                            Case Is = "OK"
                                Me.contactWasUpdated = True
                            Case Is = "WARNING"   ' - receive warning, no info needed -
                                Me.contactWasUpdated = True
                            Case Is = "ERROR"
                                Dim temp As String = ""
                                For Each validationError As xeroContactRecord.ValidationErrorsClass In .ValidationErrors
                                    If temp <> "" Then temp &= " + "
                                    temp &= validationError.Message
                                Next
                                MsgBox("ERROR Saving Contact:" & temp, MsgBoxStyle.Critical, ApplicationName)
                                Return False
                        End Select

                    End With
                End If
            End If
            ' Empties the GET/POST cache again once a save has completed without an error.
            pContact.ResetAllCache()

        Else
            ' saveAll itself failed, so no response detail is available and only a generic message
            ' is shown.
            MsgBox("ERROR Saving Contact " & "SaveAll()", MsgBoxStyle.Critical, ApplicationName)

            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Lookup write-back for header templates. Finds the contact from ReturnCode, fetches its full
    ''' record through contactGetPOST, and writes each field into the header cell of its tag via
    ''' lookupClass. If the contact is unknown or the fetch fails and written is still False, every
    ''' contact tag is blanked.
    ''' </summary>
    Public Sub AndFillInOtherHeaderValues(ByRef lookupClass As xeroLookupClass, ByRef written As Boolean, SW_ClearFirst As Boolean, ByRef ReturnCode As String, row As Long, col As Long)
        Dim tempPerson As xeroContactRecord.ContactPerson = Nothing
        If xeroOnLine.curDB.contact.getRecByAnyThing(ReturnCode) Then
            ' Optional wipe of template data before filling. It runs only after the contact is
            ' found, so an unknown ReturnCode never wipes anything.
            If SW_ClearFirst Then
                Dim cdm As New zClearData
                cdm.ClearData(False, zClearData.clearDataOtion.All, 0, False, -1)
                cdm = Nothing
            End If
            ' Contact type from the tag 101 header cell, upper-cased. IsPurchase ends True for
            ' every value not starting with P, including blank; only a type starting with P leaves
            ' it False. When True, the code below writes the receivable balances, receivable tax
            ' type and sales account; when False, the payable ones.
            Dim type As String = UCase(transHeaderMappings.GetHeaderCellValueStringDirectByTagID(101, False))
            Dim IsPurchase As Boolean = False
            If Not type.StartsWith("P") Then
                ' if contact is bill/purchase -- then allow access to bank, supplier Balances
                IsPurchase = True
            End If
            If type = "" Then
                ' if no contact type is selected assume purchase contact.
                IsPurchase = True
            End If
            ' Empties the cache and queues only this contact's ID, so after LoadRecs the first
            ' entry of jsonBulkGETData is this contact.
            xeroOnLine.curDB.contactGetPOST.ResetAllCache()
            xeroOnLine.curDB.contactGetPOST.addToGetList(xeroOnLine.curDB.contact.rec.ContactID)

            If xeroOnLine.curDB.contactGetPOST.LoadRecs Then
                ' Tells the caller the lookup filled the cells. It also stops the blanking at the
                ' end of this method.
                written = True
                With xeroOnLine.curDB.contactGetPOST.jsonBulkGETData.Contacts(0)
                    lookupClass.WriteBackToHeaderTagData(4001, .ContactID)
                    lookupClass.WriteBackToHeaderTagData(4002, .Name)
                    lookupClass.WriteBackToHeaderTagData(4069, .AccountNumber)
                    lookupClass.WriteBackToHeaderTagData(4070, .ContactNumber)
                    lookupClass.WriteBackToHeaderTagData(4071, .ContactStatus)
                    If IsPurchase Then
                        ' Balances are written only when the record reports the matching balance
                        ' details. Otherwise both balance tags get 0, so amounts from another
                        ' contact do not remain.
                        If .isSalesBalDetails Then
                            lookupClass.WriteBackToHeaderTagData(4005, .Balances.AccountsReceivable.Outstanding)
                            lookupClass.WriteBackToHeaderTagData(4006, .Balances.AccountsReceivable.Overdue)
                        Else
                            lookupClass.WriteBackToHeaderTagData(4005, 0)
                            lookupClass.WriteBackToHeaderTagData(4006, 0)
                        End If

                    Else
                        If .isPurchaseBalDetails Then
                            lookupClass.WriteBackToHeaderTagData(4005, .Balances.AccountsPayable.Outstanding)
                            lookupClass.WriteBackToHeaderTagData(4006, .Balances.AccountsPayable.Overdue)
                        Else
                            lookupClass.WriteBackToHeaderTagData(4005, 0)
                            lookupClass.WriteBackToHeaderTagData(4006, 0)
                        End If
                    End If
                    ' Addresses(1) fills the postal tags and Addresses(0) the street tags: the
                    ' same indexes UpdateOrCreateContact fills from them.
                    With .Addresses(1)
                        lookupClass.WriteBackToHeaderTagData(4009, .AddressType)
                        lookupClass.WriteBackToHeaderTagData(4010, .AttentionTo)
                        lookupClass.WriteBackToHeaderTagData(4011, .AddressLine1)
                        lookupClass.WriteBackToHeaderTagData(4012, .AddressLine2)
                        lookupClass.WriteBackToHeaderTagData(4072, .AddressLine3)
                        lookupClass.WriteBackToHeaderTagData(4073, .AddressLine4)
                        lookupClass.WriteBackToHeaderTagData(4013, .City)
                        lookupClass.WriteBackToHeaderTagData(4014, .Region)
                        lookupClass.WriteBackToHeaderTagData(4015, .PostalCode)
                        lookupClass.WriteBackToHeaderTagData(4016, .Country)
                    End With
                    With .Addresses(0)
                        lookupClass.WriteBackToHeaderTagData(4018, .AddressType)
                        lookupClass.WriteBackToHeaderTagData(4019, .AttentionTo)
                        lookupClass.WriteBackToHeaderTagData(4020, .AddressLine1)
                        lookupClass.WriteBackToHeaderTagData(4021, .AddressLine2)
                        lookupClass.WriteBackToHeaderTagData(4074, .AddressLine3)
                        lookupClass.WriteBackToHeaderTagData(4075, .AddressLine4)
                        lookupClass.WriteBackToHeaderTagData(4022, .City)
                        lookupClass.WriteBackToHeaderTagData(4023, .Region)
                        lookupClass.WriteBackToHeaderTagData(4024, .PostalCode)
                        lookupClass.WriteBackToHeaderTagData(4025, .Country)
                    End With
                    ' Main person fields come straight from the contact record, not from
                    ' ContactPersons.
                    lookupClass.WriteBackToHeaderTagData(4027, .FirstName)
                    lookupClass.WriteBackToHeaderTagData(4028, .LastName)
                    lookupClass.WriteBackToHeaderTagData(4029, .EmailAddress)
                    ' isPersonExists is called with person numbers 1 to 5 and, when it returns
                    ' True, returns the person in tempPerson. A missing person blanks its four
                    ' tags, so names from an earlier contact do not stay in the sheet.
                    If .isPersonExists(1, tempPerson) Then
                        With tempPerson
                            lookupClass.WriteBackToHeaderTagData(4076, .FirstName)
                            lookupClass.WriteBackToHeaderTagData(4077, .LastName)
                            lookupClass.WriteBackToHeaderTagData(4078, .EmailAddress)
                            lookupClass.WriteBackToHeaderTagData(4079, .IncludeInEmails)
                        End With
                    Else
                        lookupClass.WriteBackToHeaderTagData(4076, "")
                        lookupClass.WriteBackToHeaderTagData(4077, "")
                        lookupClass.WriteBackToHeaderTagData(4078, "")
                        lookupClass.WriteBackToHeaderTagData(4079, "")
                    End If
                    If .isPersonExists(2, tempPerson) Then
                        With tempPerson
                            lookupClass.WriteBackToHeaderTagData(4031, .FirstName)
                            lookupClass.WriteBackToHeaderTagData(4032, .LastName)
                            lookupClass.WriteBackToHeaderTagData(4033, .EmailAddress)
                            lookupClass.WriteBackToHeaderTagData(4080, .IncludeInEmails)
                        End With
                    Else
                        lookupClass.WriteBackToHeaderTagData(4031, "")
                        lookupClass.WriteBackToHeaderTagData(4032, "")
                        lookupClass.WriteBackToHeaderTagData(4033, "")
                        lookupClass.WriteBackToHeaderTagData(4080, "")
                    End If
                    If .isPersonExists(3, tempPerson) Then
                        With tempPerson
                            lookupClass.WriteBackToHeaderTagData(4034, .FirstName)
                            lookupClass.WriteBackToHeaderTagData(4035, .LastName)
                            lookupClass.WriteBackToHeaderTagData(4036, .EmailAddress)
                            lookupClass.WriteBackToHeaderTagData(4081, .IncludeInEmails)
                        End With
                    Else
                        lookupClass.WriteBackToHeaderTagData(4034, "")
                        lookupClass.WriteBackToHeaderTagData(4035, "")
                        lookupClass.WriteBackToHeaderTagData(4036, "")
                        lookupClass.WriteBackToHeaderTagData(4081, "")
                    End If
                    ' tempPerson is cleared between the later person lookups so an earlier person
                    ' cannot be reused.
                    tempPerson = Nothing
                    If .isPersonExists(4, tempPerson) Then
                        With tempPerson
                            lookupClass.WriteBackToHeaderTagData(4084, .FirstName)
                            lookupClass.WriteBackToHeaderTagData(4085, .LastName)
                            lookupClass.WriteBackToHeaderTagData(4086, .EmailAddress)
                            lookupClass.WriteBackToHeaderTagData(4082, .IncludeInEmails)
                        End With
                    Else
                        lookupClass.WriteBackToHeaderTagData(4084, "")
                        lookupClass.WriteBackToHeaderTagData(4085, "")
                        lookupClass.WriteBackToHeaderTagData(4086, "")
                        lookupClass.WriteBackToHeaderTagData(4082, "")
                    End If
                    tempPerson = Nothing
                    If .isPersonExists(5, tempPerson) Then
                        With tempPerson
                            lookupClass.WriteBackToHeaderTagData(4087, .FirstName)
                            lookupClass.WriteBackToHeaderTagData(4088, .LastName)
                            lookupClass.WriteBackToHeaderTagData(4089, .EmailAddress)
                            lookupClass.WriteBackToHeaderTagData(4083, .IncludeInEmails)
                        End With
                    Else
                        lookupClass.WriteBackToHeaderTagData(4087, "")
                        lookupClass.WriteBackToHeaderTagData(4088, "")
                        lookupClass.WriteBackToHeaderTagData(4089, "")
                        lookupClass.WriteBackToHeaderTagData(4083, "")
                    End If
                    tempPerson = Nothing
                    ' Writes the Skype name, and the tax number under tag 4039.
                    lookupClass.WriteBackToHeaderTagData(4038, .SkypeUserName)
                    lookupClass.WriteBackToHeaderTagData(4039, .TaxNumber)
                    If IsPurchase Then
                        ' Tax type and default account are shown as code and name through the tax
                        ' and account lists, chosen by IsPurchase.
                        lookupClass.WriteBackToHeaderTagData(4043, xeroOnLine.curDB.tax.GetCodeAndNameByCode(.AccountsReceivableTaxType))
                    Else
                        lookupClass.WriteBackToHeaderTagData(4043, xeroOnLine.curDB.tax.GetCodeAndNameByCode(.AccountsPayableTaxType))
                    End If
                    lookupClass.WriteBackToHeaderTagData(4044, .DefaultCurrency)
                    ' Phone slots are read back with the layout UpdateOrCreateContact writes: 1
                    ' phone, 2 fax, 3 mobile, 0 DD.
                    With .Phones(1)
                        lookupClass.WriteBackToHeaderTagData(4046, .PhoneCountryCode)
                        lookupClass.WriteBackToHeaderTagData(4047, .PhoneAreaCode)
                        lookupClass.WriteBackToHeaderTagData(4048, .PhoneNumber)
                    End With
                    With .Phones(2)
                        lookupClass.WriteBackToHeaderTagData(4049, .PhoneCountryCode)
                        lookupClass.WriteBackToHeaderTagData(4050, .PhoneAreaCode)
                        lookupClass.WriteBackToHeaderTagData(4051, .PhoneNumber)
                    End With
                    With .Phones(3)
                        lookupClass.WriteBackToHeaderTagData(4052, .PhoneCountryCode)
                        lookupClass.WriteBackToHeaderTagData(4053, .PhoneAreaCode)
                        lookupClass.WriteBackToHeaderTagData(4054, .PhoneNumber)
                    End With

                    With .Phones(0)
                        lookupClass.WriteBackToHeaderTagData(4055, .PhoneCountryCode)
                        lookupClass.WriteBackToHeaderTagData(4056, .PhoneAreaCode)
                        lookupClass.WriteBackToHeaderTagData(4057, .PhoneNumber)
                    End With
                    ' Groups come from getGroups on the record. The discount is written as
                    ' returned.
                    lookupClass.WriteBackToHeaderTagData(4059, .getGroups())
                    lookupClass.WriteBackToHeaderTagData(4064, .Discount)
                    If IsPurchase Then
                        lookupClass.WriteBackToHeaderTagData(4068, xeroOnLine.curDB.account.GetCodeAndNameByCode(.SalesDefaultAccountCode))
                    Else
                        lookupClass.WriteBackToHeaderTagData(4068, xeroOnLine.curDB.account.GetCodeAndNameByCode(.PurchasesDefaultAccountCode))
                    End If
                    ' Empties the cache after the record has been read, so the next GET starts
                    ' from an empty list.
                    xeroOnLine.curDB.contactGetPOST.ResetAllCache()

                End With

            End If
        End If
        ' Blanks every contact tag when nothing was written. This blanking list is separate from
        ' the success list above, so a tag added to one must be added to the other by hand.
        If Not written Then
            lookupClass.WriteBackToHeaderTagData(4001, "")
            lookupClass.WriteBackToHeaderTagData(4002, "")
            lookupClass.WriteBackToHeaderTagData(4069, "")
            lookupClass.WriteBackToHeaderTagData(4071, "")
            lookupClass.WriteBackToHeaderTagData(4070, "")
            lookupClass.WriteBackToHeaderTagData(4005, "")
            lookupClass.WriteBackToHeaderTagData(4006, "")
            lookupClass.WriteBackToHeaderTagData(4064, "")


            lookupClass.WriteBackToHeaderTagData(4009, "")
            lookupClass.WriteBackToHeaderTagData(4010, "")
            lookupClass.WriteBackToHeaderTagData(4011, "")
            lookupClass.WriteBackToHeaderTagData(4012, "")
            lookupClass.WriteBackToHeaderTagData(4072, "")
            lookupClass.WriteBackToHeaderTagData(4073, "")
            lookupClass.WriteBackToHeaderTagData(4013, "")
            lookupClass.WriteBackToHeaderTagData(4014, "")
            lookupClass.WriteBackToHeaderTagData(4015, "")
            lookupClass.WriteBackToHeaderTagData(4016, "")
            lookupClass.WriteBackToHeaderTagData(4018, "")
            lookupClass.WriteBackToHeaderTagData(4019, "")
            lookupClass.WriteBackToHeaderTagData(4020, "")
            lookupClass.WriteBackToHeaderTagData(4021, "")
            lookupClass.WriteBackToHeaderTagData(4074, "")
            lookupClass.WriteBackToHeaderTagData(4075, "")
            lookupClass.WriteBackToHeaderTagData(4022, "")
            lookupClass.WriteBackToHeaderTagData(4023, "")
            lookupClass.WriteBackToHeaderTagData(4024, "")
            lookupClass.WriteBackToHeaderTagData(4025, "")
            lookupClass.WriteBackToHeaderTagData(4027, "")
            lookupClass.WriteBackToHeaderTagData(4028, "")
            lookupClass.WriteBackToHeaderTagData(4029, "")
            lookupClass.WriteBackToHeaderTagData(4076, "")
            lookupClass.WriteBackToHeaderTagData(4077, "")
            lookupClass.WriteBackToHeaderTagData(4078, "")
            lookupClass.WriteBackToHeaderTagData(4079, "")
            lookupClass.WriteBackToHeaderTagData(4031, "")
            lookupClass.WriteBackToHeaderTagData(4032, "")
            lookupClass.WriteBackToHeaderTagData(4033, "")
            lookupClass.WriteBackToHeaderTagData(4080, "")
            lookupClass.WriteBackToHeaderTagData(4034, "")
            lookupClass.WriteBackToHeaderTagData(4035, "")
            lookupClass.WriteBackToHeaderTagData(4036, "")
            lookupClass.WriteBackToHeaderTagData(4081, "")
            lookupClass.WriteBackToHeaderTagData(4084, "")
            lookupClass.WriteBackToHeaderTagData(4085, "")
            lookupClass.WriteBackToHeaderTagData(4086, "")
            lookupClass.WriteBackToHeaderTagData(4082, "")
            lookupClass.WriteBackToHeaderTagData(4087, "")
            lookupClass.WriteBackToHeaderTagData(4088, "")
            lookupClass.WriteBackToHeaderTagData(4089, "")
            lookupClass.WriteBackToHeaderTagData(4083, "")
            lookupClass.WriteBackToHeaderTagData(4038, "")
            lookupClass.WriteBackToHeaderTagData(4039, "")
            lookupClass.WriteBackToHeaderTagData(4041, "")
            lookupClass.WriteBackToHeaderTagData(4042, "")
            lookupClass.WriteBackToHeaderTagData(4043, "")
            lookupClass.WriteBackToHeaderTagData(4044, "")
            lookupClass.WriteBackToHeaderTagData(4046, "")
            lookupClass.WriteBackToHeaderTagData(4047, "")
            lookupClass.WriteBackToHeaderTagData(4048, "")
            lookupClass.WriteBackToHeaderTagData(4049, "")
            lookupClass.WriteBackToHeaderTagData(4050, "")
            lookupClass.WriteBackToHeaderTagData(4051, "")
            lookupClass.WriteBackToHeaderTagData(4052, "")
            lookupClass.WriteBackToHeaderTagData(4053, "")
            lookupClass.WriteBackToHeaderTagData(4054, "")
            lookupClass.WriteBackToHeaderTagData(4055, "")
            lookupClass.WriteBackToHeaderTagData(4056, "")
            lookupClass.WriteBackToHeaderTagData(4057, "")
            lookupClass.WriteBackToHeaderTagData(4059, "")
            lookupClass.WriteBackToHeaderTagData(4066, "")
            lookupClass.WriteBackToHeaderTagData(4067, "")
            lookupClass.WriteBackToHeaderTagData(4068, "")
        End If

    End Sub

    ''' <summary>
    ''' Same fill for line templates. Fields go into the tag columns of the given row through
    ''' writeAssociatedColumn instead of header cells, and written works the same way. cellHasData
    ''' is passed by reference to every call, and this method does not read it afterwards.
    ''' </summary>
    Public Sub AndFillInOtherLineValues(ByRef lookupClass As xeroLookupClass, ByRef written As Boolean, SW_ClearFirst As Boolean, ByRef ReturnCode As String, row As Long, col As Long)
        Dim type As String = ""
        Dim cellHasData As Boolean = False
        Dim tempPerson As xeroContactRecord.ContactPerson = Nothing
        If xeroOnLine.curDB.contact.getRecByAnyThing(ReturnCode) Then
            ' The contact type comes from the tag 101 column of this row when the template has
            ' that column, otherwise from the header cell, so each line can carry its own type.
            Dim TransRowCol As Long = templateStructure.tagDefinitions.GetTagColumnByID(101)
            If TransRowCol > 0 Then
                type = UCase(excelHelper.ActiveSheetGetCellTextByRef(row, TransRowCol))
            Else
                type = UCase(transHeaderMappings.GetHeaderCellValueStringDirectByTagID(101, False))
            End If
            Dim IsPurchase As Boolean = False
            ' Same rule as the header method: any type not starting with P, including blank, sets
            ' IsPurchase, and that picks the receivable balances, tax type and sales account.
            If Not type.StartsWith("P") Then
                ' if contact is bill/purchase -- then allow access to bank, supplier Balances
                IsPurchase = True
            End If
            If type = "" Then
                ' if no contact type is selected assume purchase contact.
                IsPurchase = True
            End If
            ' Queues only this contact, so Contacts(0) is this contact after LoadRecs succeeds.
            xeroOnLine.curDB.contactGetPOST.ResetAllCache()
            xeroOnLine.curDB.contactGetPOST.addToGetList(xeroOnLine.curDB.contact.rec.ContactID)

            If xeroOnLine.curDB.contactGetPOST.LoadRecs Then
                written = True
                ' Each value goes to this row's column for its tag through lookupClass, which
                ' decides what to do when the template has no such column.
                With xeroOnLine.curDB.contactGetPOST.jsonBulkGETData.Contacts(0)
                    lookupClass.writeAssociatedColumn(cellHasData, row, 4001, .ContactID, False)
                    lookupClass.writeAssociatedColumn(cellHasData, row, 4001, .ContactID, False)
                    lookupClass.writeAssociatedColumn(cellHasData, row, 4002, .Name, False)
                    lookupClass.writeAssociatedColumn(cellHasData, row, 4069, .AccountNumber, False)
                    lookupClass.writeAssociatedColumn(cellHasData, row, 4070, .ContactNumber, False)
                    lookupClass.writeAssociatedColumn(cellHasData, row, 4071, .ContactStatus, False)
                    If IsPurchase Then
                        ' Balances are written only when the matching details exist; otherwise 0
                        ' replaces any older amount in the row.
                        If .isSalesBalDetails Then
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4005, .Balances.AccountsReceivable.Outstanding, False)
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4006, .Balances.AccountsReceivable.Overdue, False)
                        Else
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4005, 0, False)
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4006, 0, False)
                        End If

                    Else
                        If .isPurchaseBalDetails Then
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4005, .Balances.AccountsPayable.Outstanding, False)
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4006, .Balances.AccountsPayable.Overdue, False)
                        Else
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4005, 0, False)
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4006, 0, False)
                        End If
                    End If
                    With .Addresses(1)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4009, .AddressType, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4010, .AttentionTo, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4011, .AddressLine1, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4012, .AddressLine2, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4072, .AddressLine3, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4073, .AddressLine4, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4013, .City, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4014, .Region, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4015, .PostalCode, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4016, .Country, False)
                    End With
                    With .Addresses(0)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4018, .AddressType, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4019, .AttentionTo, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4020, .AddressLine1, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4021, .AddressLine2, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4074, .AddressLine3, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4075, .AddressLine4, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4022, .City, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4023, .Region, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4024, .PostalCode, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4025, .Country, False)
                    End With
                    lookupClass.writeAssociatedColumn(cellHasData, row, 4027, .FirstName, False)
                    lookupClass.writeAssociatedColumn(cellHasData, row, 4028, .LastName, False)
                    lookupClass.writeAssociatedColumn(cellHasData, row, 4029, .EmailAddress, False)
                    ' Missing persons write blanks into their four columns so the row shows
                    ' nothing from a previous contact.
                    If .isPersonExists(1, tempPerson) Then
                        With tempPerson
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4076, .FirstName, False)
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4077, .LastName, False)
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4078, .EmailAddress, False)
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4079, .IncludeInEmails, False)
                        End With
                    Else
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4076, "", False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4077, "", False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4078, "", False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4079, "", False)
                    End If
                    If .isPersonExists(2, tempPerson) Then
                        With tempPerson
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4031, .FirstName, False)
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4032, .LastName, False)
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4033, .EmailAddress, False)
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4080, .IncludeInEmails, False)
                        End With
                    Else
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4031, "", False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4032, "", False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4033, "", False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4080, "", False)
                    End If
                    If .isPersonExists(3, tempPerson) Then
                        With tempPerson
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4034, .FirstName, False)
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4035, .LastName, False)
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4036, .EmailAddress, False)
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4081, .IncludeInEmails, False)
                        End With
                    Else
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4034, "", False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4035, "", False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4036, "", False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4081, "", False)
                    End If
                    tempPerson = Nothing
                    If .isPersonExists(4, tempPerson) Then
                        With tempPerson
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4084, .FirstName, False)
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4085, .LastName, False)
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4086, .EmailAddress, False)
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4082, .IncludeInEmails, False)
                        End With
                    Else
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4084, "", False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4085, "", False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4086, "", False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4082, "", False)
                    End If
                    tempPerson = Nothing
                    If .isPersonExists(5, tempPerson) Then
                        With tempPerson
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4087, .FirstName, False)
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4088, .LastName, False)
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4089, .EmailAddress, False)
                            lookupClass.writeAssociatedColumn(cellHasData, row, 4083, .IncludeInEmails, False)
                        End With
                    Else
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4087, "", False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4088, "", False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4089, "", False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4083, "", False)
                    End If
                    tempPerson = Nothing
                    lookupClass.writeAssociatedColumn(cellHasData, row, 4038, .SkypeUserName, False)
                    ' The tax number is written under tag 4039, as in the header method.
                    lookupClass.writeAssociatedColumn(cellHasData, row, 4039, .TaxNumber, False)
                    If IsPurchase Then
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4043, xeroOnLine.curDB.tax.GetCodeAndNameByCode(.AccountsReceivableTaxType), False)
                    Else
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4043, xeroOnLine.curDB.tax.GetCodeAndNameByCode(.AccountsPayableTaxType), False)
                    End If
                    lookupClass.writeAssociatedColumn(cellHasData, row, 4044, .DefaultCurrency, False)
                    With .Phones(1)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4046, .PhoneCountryCode, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4047, .PhoneAreaCode, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4048, .PhoneNumber, False)
                    End With
                    With .Phones(2)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4049, .PhoneCountryCode, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4050, .PhoneAreaCode, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4051, .PhoneNumber, False)
                    End With
                    With .Phones(3)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4052, .PhoneCountryCode, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4053, .PhoneAreaCode, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4054, .PhoneNumber, False)
                    End With

                    With .Phones(0)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4055, .PhoneCountryCode, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4056, .PhoneAreaCode, False)
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4057, .PhoneNumber, False)
                    End With
                    ' Groups, discount and the default account follow, the account chosen by
                    ' IsPurchase.
                    lookupClass.writeAssociatedColumn(cellHasData, row, 4059, .getGroups(), False)
                    lookupClass.writeAssociatedColumn(cellHasData, row, 4064, .Discount, False)
                    If IsPurchase Then
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4068, xeroOnLine.curDB.account.GetCodeAndNameByCode(.SalesDefaultAccountCode), False)
                    Else
                        lookupClass.writeAssociatedColumn(cellHasData, row, 4068, xeroOnLine.curDB.account.GetCodeAndNameByCode(.PurchasesDefaultAccountCode), False)
                    End If
                    xeroOnLine.curDB.contactGetPOST.ResetAllCache()

                End With

            End If
        End If
        ' Blanks the row's contact columns when the lookup or fetch did not succeed and written
        ' was not already True.
        If Not written Then
            lookupClass.writeAssociatedColumn(cellHasData, row, 4001, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4002, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4069, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4071, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4070, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4005, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4006, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4064, "", False)


            lookupClass.writeAssociatedColumn(cellHasData, row, 4009, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4010, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4011, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4012, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4072, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4073, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4013, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4014, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4015, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4016, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4018, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4019, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4020, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4021, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4074, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4075, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4022, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4023, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4024, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4025, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4027, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4028, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4029, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4076, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4077, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4078, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4079, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4031, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4032, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4033, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4080, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4034, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4035, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4036, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4081, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4084, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4085, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4086, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4082, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4087, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4088, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4089, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4083, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4038, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4039, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4041, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4042, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4043, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4044, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4046, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4047, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4048, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4049, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4050, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4051, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4052, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4053, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4054, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4055, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4056, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4057, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4059, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4066, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4067, "", False)
            lookupClass.writeAssociatedColumn(cellHasData, row, 4068, "", False)
        End If
    End Sub

    ''' <summary>
    ''' Checks contact fields in a fixed order and returns True at the first one
    ''' hasContactFieldChanged reports as different, or False when none do. Addresses and phones are
    ''' compared both by type and by index 0 to 4, using the record's lookup helpers.
    ''' </summary>
    Private Function hasContactRecordChanged(contactToAddUpdate As xeroContactRecord.Contact, oldRec As xeroContactRecord.Contact) As Boolean

        If hasContactFieldChanged(contactToAddUpdate.ContactNumber, oldRec.ContactNumber, fieldTypes.tString) Then Return True
        If hasContactFieldChanged(contactToAddUpdate.ContactID, oldRec.ContactID, fieldTypes.tString) Then Return True
        If hasContactFieldChanged(contactToAddUpdate.Name, oldRec.Name, fieldTypes.tString) Then Return True
        If hasContactFieldChanged(contactToAddUpdate.AccountNumber, oldRec.AccountNumber, fieldTypes.tString) Then Return True
        If hasContactFieldChanged(contactToAddUpdate.ContactNumber, oldRec.ContactNumber, fieldTypes.tString) Then Return True
        If hasContactFieldChanged(contactToAddUpdate.SkypeUserName, oldRec.SkypeUserName, fieldTypes.tString) Then Return True
        If hasContactFieldChanged(contactToAddUpdate.FirstName, oldRec.FirstName, fieldTypes.tString) Then Return True
        If hasContactFieldChanged(contactToAddUpdate.LastName, oldRec.LastName, fieldTypes.tString) Then Return True
        If hasContactFieldChanged(contactToAddUpdate.EmailAddress, oldRec.EmailAddress, fieldTypes.tString) Then Return True
        If hasContactFieldChanged(contactToAddUpdate.getAddressByType("POBOX"), oldRec.getAddressByType("POBOX"), fieldTypes.tString) Then Return True
        If hasContactFieldChanged(contactToAddUpdate.getAddressByType("STREET"), oldRec.getAddressByType("STREET"), fieldTypes.tString) Then Return True
        If hasContactFieldChanged(contactToAddUpdate.getPhoneByType("DDI"), oldRec.getPhoneByType("DDI"), fieldTypes.tString) Then Return True
        If hasContactFieldChanged(contactToAddUpdate.getPhoneByType("DEFAULT"), oldRec.getPhoneByType("DEFAULT"), fieldTypes.tString) Then Return True
        If hasContactFieldChanged(contactToAddUpdate.getPhoneByType("FAX"), oldRec.getPhoneByType("FAX"), fieldTypes.tString) Then Return True
        If hasContactFieldChanged(contactToAddUpdate.getPhoneByType("MOBILE"), oldRec.getPhoneByType("MOBILE"), fieldTypes.tString) Then Return True
        If hasContactFieldChanged(contactToAddUpdate.getPhoneByIndex(0), oldRec.getPhoneByIndex(0), fieldTypes.tString) Then Return True
        If hasContactFieldChanged(contactToAddUpdate.getPhoneByIndex(1), oldRec.getPhoneByIndex(1), fieldTypes.tString) Then Return True
        If hasContactFieldChanged(contactToAddUpdate.getPhoneByIndex(2), oldRec.getPhoneByIndex(2), fieldTypes.tString) Then Return True
        If hasContactFieldChanged(contactToAddUpdate.getPhoneByIndex(3), oldRec.getPhoneByIndex(3), fieldTypes.tString) Then Return True
        If hasContactFieldChanged(contactToAddUpdate.getPhoneByIndex(4), oldRec.getPhoneByIndex(4), fieldTypes.tString) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' A Nothing new value counts as unchanged, so only supplied fields can count as changes.
    ''' Otherwise the text of the new value is compared with the old one, using NullToBlank with a
    ''' blank fallback for the old value. Example: new "A1" against old "A2" is a change. When the
    ''' values match, the function result is never set, so Visual Basic returns False.
    ''' </summary>
    Private Function hasContactFieldChanged(newValue As Object, oldValue As Object, dataType As Object) As Boolean
        If Not IsNothing(newValue) Then
            If CStr(newValue) <> NullToBlank(oldValue, "") Then
                hasContactFieldChanged = True
            Else
            End If
        Else
        End If
    End Function
End Class
