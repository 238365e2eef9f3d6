''' <summary>
''' Client of the SimplyPostcode address service used by frmSimplyPostcode. Each call is one HTTP
''' GET that returns XML: a General section (credits_display_text, errormessage, accountadminpage),
''' and either Record elements (id, line) for a postcode's address list or one Address element
''' (Organisation, Line1, Line2, Line3, Town, County, Postcode, Country) for a chosen address.
''' </summary>
Public Class zSimplyPostcode

    Private Const ServiceURL As String = "http://www.simplypostcode.com/xmlservice/"
    Private Const SiteURL As String = "http://www.simplypostcode.com/"

    Public Address_Organisation As String = ""
    Public Address_Line1 As String = ""
    Public Address_Line2 As String = ""
    Public Address_Line3 As String = ""
    Public Address_Town As String = ""
    Public Address_County As String = ""
    Public Address_Postcode As String = ""
    Public Address_Country As String = ""

    Public General_credits_display_text As String = ""
    Public General_errormessage As String = ""
    Private General_accountadminpage As String = ""

    ''' <summary>
    ''' Sent with the account-opening page so the new account is linked to the reseller.
    ''' </summary>
    Public ResellerID As Integer = 0

    ''' <summary>
    ''' Record IDs in the order their lines were added to the list box.
    ''' </summary>
    Private recordIDs As New List(Of String)

    ''' <summary>
    ''' Fills the list box with one line per address at the postcode. False (with
    ''' General_errormessage set) when the service could not be reached or reported an error.
    ''' </summary>
    Public Function GetFullAddressToList(ByVal dataKey As String, ByVal postcode As String, ByVal list As ListBox) As Boolean
        recordIDs.Clear()
        Dim doc As Xml.XmlDocument = CallService("FullAddressList.aspx?datakey=" & Tools.Internet.URLEncode(dataKey) & "&postcode=" & Tools.Internet.URLEncode(Trim(postcode)))
        If doc Is Nothing Then Return False
        For Each rec As Xml.XmlNode In doc.SelectNodes("//Record")
            recordIDs.Add(NodeText(rec, "id"))
            list.Items.Add(NodeText(rec, "line"))
        Next
        Return True
    End Function

    ''' <summary>
    ''' Reads the address selected in the list box into the Address_ fields.
    ''' </summary>
    Public Function GetFullAddressRecord(ByVal dataKey As String, ByVal list As ListBox) As Boolean
        If list.SelectedIndex < 0 Or list.SelectedIndex >= recordIDs.Count Then
            General_errormessage = "No address selected"
            Return False
        End If
        Dim doc As Xml.XmlDocument = CallService("FullAddressRecord.aspx?datakey=" & Tools.Internet.URLEncode(dataKey) & "&id=" & Tools.Internet.URLEncode(recordIDs(list.SelectedIndex)))
        If doc Is Nothing Then Return False
        Dim address As Xml.XmlNode = doc.SelectSingleNode("//Address")
        If address Is Nothing Then
            General_errormessage = "No address returned"
            Return False
        End If
        Address_Organisation = NodeText(address, "Organisation")
        Address_Line1 = NodeText(address, "Line1")
        Address_Line2 = NodeText(address, "Line2")
        Address_Line3 = NodeText(address, "Line3")
        Address_Town = NodeText(address, "Town")
        Address_County = NodeText(address, "County")
        Address_Postcode = NodeText(address, "Postcode")
        Address_Country = NodeText(address, "Country")
        Return True
    End Function

    ''' <summary>
    ''' The account page named by the last reply, else the service's site.
    ''' </summary>
    Public Sub ShowAccountAdminPage()
        If General_accountadminpage <> "" Then
            Tools.Internet.OpenURLInBrowser(General_accountadminpage)
        Else
            Tools.Internet.OpenURLInBrowser(SiteURL)
        End If
    End Sub

    Public Sub OpenAnAccountAndLinkToResellerForInternalUse()
        Tools.Internet.OpenURLInBrowser(SiteURL & "?reseller=" & ResellerID)
    End Sub

    ''' <summary>
    ''' Nothing when the reply is missing, not XML or carries an error message.
    ''' </summary>
    Private Function CallService(ByVal query As String) As Xml.XmlDocument
        General_errormessage = ""
        ' The PostcodeServer setting (e.g. http://127.0.0.1:5591), beside XeroServer, replaces the service's scheme and host.
        Dim server As String = Tools.Registry.getLocalUser("Software\" & settings.settingsInRegistery & "\Settings", "PostcodeServer", "")
        Dim reply As String = Tools.Internet.GetURL(serverURL(ServiceURL, server) & query, 30)
        If reply = "" Or reply = "TimeOut" Then
            General_errormessage = "No reply from the postcode service"
            Return Nothing
        End If
        Dim doc As New Xml.XmlDocument
        Try
            doc.XmlResolver = Nothing
            doc.LoadXml(reply)
        Catch ex As Xml.XmlException
            General_errormessage = "Unreadable reply from the postcode service"
            Return Nothing
        End Try
        Dim general As Xml.XmlNode = doc.SelectSingleNode("//General")
        If general IsNot Nothing Then
            General_credits_display_text = NodeText(general, "credits_display_text")
            General_errormessage = NodeText(general, "errormessage")
            General_accountadminpage = NodeText(general, "accountadminpage")
        End If
        If General_errormessage <> "" Then Return Nothing
        Return doc
    End Function

    Private Function NodeText(ByVal parent As Xml.XmlNode, ByVal name As String) As String
        Dim n As Xml.XmlNode = parent.SelectSingleNode(name)
        If n Is Nothing Then Return ""
        Return n.InnerText
    End Function

End Class
