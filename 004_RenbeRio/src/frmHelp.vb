''' <summary>
''' The form is hidden rather than closed by both Cancel and a successful double-click. The fields
''' below carry state from the SelectedIndexChanged handlers to the DoubleClick handlers, so a
''' double-click acts on whatever the preceding selection left in them.
''' </summary>
Public Class frmHelp
  Dim LastSelectedFilename As String = ""
  Dim LastSelectedURL As String = ""
  Dim LastSelectedsheetname As String = ""
  Dim ValidHelpSelected As Boolean = False
  Dim ValidExampleSelected As Boolean = False
  ''' <summary>
  ''' Hiding keeps the form instance and its filled lists, unlike Close, which would dispose them.
  ''' </summary>
  Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
    Me.Hide()
  End Sub
  Public Sub populateWithData()
    ' Errors here do not stop the method, including exceptions raised inside populateHelpFromTags.
    ' For example, if the tags file for CellA1 is missing, execution resumes at populateExamples,
    ' so the examples list is still filled.
    On Error Resume Next
    ListBox2.Items.Clear()
    Dim PagePath As String = templateStructControl.scanForHelpWebPage(False)
    Dim PageSupportsThisSheet As Boolean = False
    Dim CellA1 As String = a1SheetSettings.GetTemplateTypeInCellA1()
    Dim IndexFilename As String = settings.LocalTagsDirectory & "\AHelp.xml"
    Dim Code As String = "zzzExportHelp"
    Dim RowCount As Long = 0
    Dim xmlDoc As New System.Xml.XmlDocument()
    xmlDoc.Load(IndexFilename)
    Dim NodeList As System.Xml.XmlNodeList = xmlDoc.DocumentElement.SelectNodes("/dataroot/" & Code)
    Dim LineTrxCat As String = ""
    Dim lineCustomerName As String = ""
    Dim lineOrderRef As String = ""

    For Each myNode As System.Xml.XmlNode In NodeList
      'Cycle thru each line in index file...
      Dim TYPEId As String = myNode.SelectSingleNode("TYPEId").InnerText
      Dim DisplayOrder As Long = Val(myNode.SelectSingleNode("DisplayOrder").InnerText)
      Dim UseThisHelpItem As Boolean = False
      ' Index rows for transactional templates come from ALLTRANS and rows for static templates
      ' from ALLSTATIC. In both cases a row is also shown when its TYPEId equals the A1 value. The
      ' shared rows need DisplayOrder of 0 or more, so an ALLTRANS row with DisplayOrder -1 is
      ' skipped and one with 0 is shown.
      If templateStructControl.IsTransactionTemplate() Then
        'Transactional templates...A2=? and matches TYPEid or A2=ALLTRANS and displayorder <> -1
        If (TYPEId = CellA1) Or ((TYPEId = "ALLTRANS") And (DisplayOrder > -1)) Then UseThisHelpItem = True

      Else
        'Static Templates
        If (TYPEId = CellA1) Or ((TYPEId = "ALLSTATIC") And (DisplayOrder > -1)) Then UseThisHelpItem = True
      End If
      If UseThisHelpItem = True Then
        Dim GroupHeading As Long = Val(myNode.SelectSingleNode("GroupHeading").InnerText)
        Dim ID As Long = Val(myNode.SelectSingleNode("ID").InnerText)
        Dim URL As String = myNode.SelectSingleNode("URL").InnerText
        Dim Title As String = myNode.SelectSingleNode("Title").InnerText
        Dim linetext As String = ""

        If GroupHeading <> 0 Then
          linetext = Title

        Else
          If URL <> "" Then
            ' Only URL is upper-cased, so a match needs PagePath in upper case too.
            If UCase(URL) = PagePath Then
              PageSupportsThisSheet = True
            End If
            ' The long run of spaces pushes the "|ID" suffix far to the right of the visible text.
            ' The selection handler later turns this line back into the ID to look up in
            ' AHelp.xml.
            linetext = "    " & Title & "                                                                                                                                                                  |" & CStr(ID)
            ' RowCount counts every added row, headings included. The default URL is therefore set
            ' only when the very first row shown is a linked topic. If a group heading comes
            ' first, nothing is preselected.
            If RowCount = 0 Then
              LastSelectedURL = URL
              ValidHelpSelected = True

            End If

          End If

        End If

        ' A non-heading row with an empty URL still adds an empty line.
        ListBox2.Items.Add(linetext)
        RowCount += 1
      End If
    Next
    ' The sheet's own page gets a top entry only when no listed topic pointed to it and its path
    ' contains "/b/". The "|-1" suffix is the marker that ListBox2_SelectedIndexChanged checks
    ' for. This default replaces any URL chosen from the first row.
    If PageSupportsThisSheet = False Then
      If InStr(PagePath, "/b/") > 0 Then
        ListBox2.Items.Insert(0, "    Explanation Of this specific sheet                                                                                 |" & (-1))
        LastSelectedURL = PagePath
        ValidHelpSelected = True

      End If

    End If


    populateHelpFromTags(CellA1)
    populateExamples()

  End Sub
  ''' <summary>
  ''' There is no error handler here, so a missing file or a missing CellCommentWebSite node throws
  ''' to the caller.
  ''' </summary>
  Public Sub populateHelpFromTags(CellA1 As String)
    Dim TagsFilename As String = settings.LocalTagsDirectory + "\" + CellA1 + ".xml"

    Dim Code As String = "zzzExportTags"
    Dim RowCount As Long = 0
    Dim tempString As String = ""
    Dim PrevCatList As String = ""
    Dim xmlDoc As New System.Xml.XmlDocument()
    xmlDoc.Load(TagsFilename)
    Dim NodeList As System.Xml.XmlNodeList = xmlDoc.DocumentElement.SelectNodes("/dataroot/" + Code)
    Dim LineTrxCat As String = ""
    Dim lineCustomerName As String = ""
    Dim lineOrderRef As String = ""
    For Each xmlTagsLine As System.Xml.XmlNode In NodeList


      ' The "Related blogs" heading is added before the first tag row only, so it is absent when
      ' the file has no rows.
      If RowCount = 0 Then
        'This should be the Type
        ListBox2.Items.Add("Related blogs for " & CellA1)
      End If

      tempString = xmlTagsLine.SelectSingleNode("CellCommentWebSite").InnerText
      Dim CatCode As String = Trim(Tools.Text.ExtractCode(tempString, True, "|"))

      ' Seen codes are kept as one comma-joined string and tested as whole comma-delimited
      ' entries, ignoring case.
      If InStr(PrevCatList & ",", "," & CatCode & ",", CompareMethod.Text) = 0 Then
        ' Codes of 10 characters or fewer are recorded as seen but never listed. Listed lines
        ' carry the full CellCommentWebSite text after the "|".
        If Len(CatCode) > 10 Then
          tempString = "    " & CatCode & "                                                                                                                                                                  |" & tempString
          ListBox2.Items.Add(tempString)

        End If
        PrevCatList += "," & CatCode
      End If


      RowCount += 1




    Next

  End Sub
  ''' <summary>
  ''' The list is cleared and rebuilt from AExamples.xml on every call. The search box calls this on
  ''' each key release.
  ''' </summary>
  Public Sub populateExamples(Optional TextFilter As String = "")
    ListBox1.Items.Clear()

    Dim SearchFilter As String = UCase(TextFilter)

    Dim IndexFilename As String = settings.LocalTagsDirectory + "\AExamples.xml"

    Dim Code As String = "zzzExportExamples"
    Dim RowCount As Long = 0
    Dim tempString As String = ""
    Dim xmlDoc As New System.Xml.XmlDocument()
    xmlDoc.Load(IndexFilename)
    Dim NodeList As System.Xml.XmlNodeList = xmlDoc.DocumentElement.SelectNodes("/dataroot/" & Code)
    Dim LineTrxCat As String = ""
    Dim lineCustomerName As String = ""
    Dim lineOrderRef As String = ""

    For Each myNode As System.Xml.XmlNode In NodeList
      Dim DisplayOrder As Long = Val(myNode.SelectSingleNode("DisplayOrder").InnerText)
      ' Rows with DisplayOrder 0 or below are never shown, with or without a filter.
      If DisplayOrder > 0 Then
        Dim GroupHeading As Long = Val(myNode.SelectSingleNode("GroupHeading").InnerText)
        Dim ID As Long = Val(myNode.SelectSingleNode("ID").InnerText)

        Dim Title As String = myNode.SelectSingleNode("Title").InnerText

        ' With no filter, group headings appear unindented with no ID suffix, and items appear
        ' indented with "|ID".
        If SearchFilter = "" Then
          If GroupHeading <> 0 Then
            tempString = Title

          Else
            tempString = "    " & Title & "                                                                                                                                                                  |" & (ID)


          End If
          ListBox1.Items.Add(tempString)

        Else
          ' While filtering, headings are dropped. An item matches when the filter appears in its
          ' Title or its searchWord, ignoring case. For example, typing "inv" matches a Title of
          ' "Sales Invoice".
          If GroupHeading = 0 Then
            Dim searchWord As String = UCase(myNode.SelectSingleNode("searchWord").InnerText)
            If (InStr(UCase(Title), SearchFilter, CompareMethod.Text) > 0) Or (InStr(searchWord, SearchFilter, CompareMethod.Text) > 0) Then
              tempString = "    " & Title & "                                                                                                                                                                  |" & (ID)
              ListBox1.Items.Add(tempString)


            End If
          End If
        End If

      End If
    Next
  End Sub

  ''' <summary>
  ''' Each selection re-reads AExamples.xml and looks up the row whose ID equals the number parsed
  ''' from the selected line. That row's Notes, Filename and Sheet are then copied into the form's
  ''' fields.
  ''' </summary>
  Private Sub ListBox1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
    Dim tempstring As String = ListBox1.Text
    Dim extractedcode As String = ""
    Dim idNumber As Long = 0
    extractedcode = Tools.Text.ExtractCode(tempstring, True, "|")
    idNumber = ConvertStringToDouble(tempstring)
    Dim IndexFilename As String = settings.LocalTagsDirectory + "\AExamples.xml"

    ValidExampleSelected = False
    LastSelectedFilename = ""
    LastSelectedsheetname = ""
    ' The notes label is cleared first, so an example without Notes leaves it blank.
    txtLine2.Text = ""
    Dim Code As String = "zzzExportExamples"
    Dim RowCount As Long = 0

    Dim xmlDoc As New System.Xml.XmlDocument()
    xmlDoc.Load(IndexFilename)
    Dim NodeList As System.Xml.XmlNodeList = xmlDoc.DocumentElement.SelectNodes("/dataroot/" & Code)
    Dim LineTrxCat As String = ""
    Dim lineCustomerName As String = ""
    Dim lineOrderRef As String = ""
    For Each myNode As System.Xml.XmlNode In NodeList
      Dim ID As Long = Val(myNode.SelectSingleNode("ID").InnerText)
      If ID = idNumber Then
        LastSelectedFilename = ""

        Dim Notes As String = myNode.SelectSingleNode("Notes").InnerText
        Dim Filename As String = myNode.SelectSingleNode("Filename").InnerText
        Dim Sheet As String = myNode.SelectSingleNode("Sheet").InnerText
        If Notes <> "" Then txtLine2.Text = Notes
        If Filename <> "" Then LastSelectedFilename = Filename
        If Sheet <> "" Then LastSelectedsheetname = Sheet
      End If
    Next
    ' A double-click on ListBox1 opens an example only when this sets ValidExampleSelected, which
    ' requires a non-empty Filename.
    If LastSelectedFilename <> "" Then
      ValidExampleSelected = True

    Else
      ValidExampleSelected = False


    End If

  End Sub

  Private Sub ListBox2_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ListBox2.SelectedIndexChanged
    Dim tempstring As String = ListBox2.Text
    Dim extractedcode As String = ""
    Dim idNumber As Long = 0
    extractedcode = Tools.Text.ExtractCode(tempstring, True, "|")
    Dim IndexFilename As String
    Dim Code As String
    Dim RowCount As Long
    Dim xmlDoc As System.Xml.XmlDocument
    Dim NodeList As System.Xml.XmlNodeList

    ' Lines longer than 10 characters that contain "/" take the base-URL branch instead of an ID
    ' lookup.
    If Len(tempstring) > 10 And InStr(tempstring, "/", CompareMethod.Text) > 0 Then
      'IF more than us...use
      LastSelectedURL = settings.webSiteBaseURL & tempstring

    Else
      idNumber = ConvertStringToDouble(tempstring)

      ' For the "|-1" line, Exit Sub skips the validity check at the end, so ValidHelpSelected
      ' is set here instead.
      If idNumber = -1 Then
        'Hack to bring up explanation of specific sheet
        Dim PagePath As String = templateStructControl.scanForHelpWebPage(False)
        LastSelectedURL = PagePath
        ValidHelpSelected = (LastSelectedURL <> "")
        Exit Sub

      End If

      ' The flag and URL are reset before the lookup. If no row matches, both stay cleared and a
      ' double-click does nothing.
      ValidHelpSelected = False

      LastSelectedURL = ""
      IndexFilename = settings.LocalTagsDirectory + "\AHelp.xml"
      Code = "zzzExportHelp"
      RowCount = 0

      xmlDoc = New System.Xml.XmlDocument()
      xmlDoc.Load(IndexFilename)
      NodeList = xmlDoc.DocumentElement.SelectNodes("/dataroot/" & Code)
      Dim LineTrxCat As String = ""
      Dim lineCustomerName As String = ""
      Dim lineOrderRef As String = ""
      For Each myNode As System.Xml.XmlNode In NodeList
        Dim ID As Long = Val(myNode.SelectSingleNode("ID").InnerText)
        ' The search stops at the first row with a matching ID and a non-empty URL. A matching row
        ' with an empty URL lets the search continue to later rows.
        If ID = idNumber Then
          Dim URL As String = myNode.SelectSingleNode("URL").InnerText
          LastSelectedURL = ""

          If URL <> "" Then
            LastSelectedURL = URL
            ' A URL wrapped in "#" loses its first and last characters. For example, "#page#"
            ' becomes "#page" after the Left call and "page" after the Right call.
            If Strings.Left(LastSelectedURL, 1) = "#" Then
              LastSelectedURL = Strings.Left(LastSelectedURL, Len(LastSelectedURL) - 1)
              LastSelectedURL = Strings.Right(LastSelectedURL, Len(LastSelectedURL) - 1)

            End If
            Exit For
          End If
        End If
      Next

    End If
    If LastSelectedURL <> "" Then
      ValidHelpSelected = True
    Else
      ValidHelpSelected = False

    End If
  End Sub


  ''' <summary>
  ''' This acts only when the latest ListBox2 selection left a valid URL. The form is then hidden
  ''' after opening it.
  ''' </summary>
  Private Sub ListBox2_DoubleClick(sender As System.Object, e As System.EventArgs) Handles ListBox2.DoubleClick
    If ValidHelpSelected Then
      OpenHelp()
      Me.Hide()
    End If
  End Sub

  Private Sub ListBox1_DoubleClick(sender As System.Object, e As System.EventArgs) Handles ListBox1.DoubleClick
    If ValidExampleSelected Then
      ' The filename and sheet are the values stored by the last ListBox1 selection.
      windowManager.OpenExample(LastSelectedFilename, LastSelectedsheetname)
      Me.Hide()
    End If
  End Sub

  Private Sub Button3_Click(sender As System.Object, e As System.EventArgs)
    OpenHelp()
  End Sub
  Private Sub TextBox1_KeyUp(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles inpSearch.KeyUp
    ' Errors such as a missing AExamples.xml are swallowed so that typing is never interrupted.
    ' Every key release, including arrow keys, rebuilds the list.
    On Error Resume Next
    populateExamples(inpSearch.Text)
  End Sub


  Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
    ' The timer is disabled first so that the focus is set only once per enabling.
    Timer1.Enabled = False
    inpSearch.Focus()
  End Sub

  Private Sub PictureBox1_Click(sender As System.Object, e As System.EventArgs) Handles PictureBox1.Click
    On Error Resume Next

    ' Clearing the text raises TextChanged, not KeyUp, so the list has to be rebuilt explicitly to
    ' show all examples again.
    inpSearch.Clear()
    populateExamples(inpSearch.Text)
  End Sub

  Private Sub frmHelp_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    ' The caption is built from the application version passed through RemoveLastWord with "." as
    ' the separator.
    Me.Text = "Examples - V" & Tools.Text.RemoveLastWord(My.Application.Info.Version.ToString, ".")
  End Sub

  Private Sub inpSearch_TextChanged(sender As Object, e As EventArgs) Handles inpSearch.TextChanged

  End Sub
  ''' <summary>
  ''' Any exception from opening the browser is discarded, so a bad or empty URL fails silently.
  ''' </summary>
  Public Sub OpenHelp()
    Try
      Tools.Internet.OpenURLInBrowser(LastSelectedURL)
    Catch ex As Exception

    End Try

  End Sub
End Class
