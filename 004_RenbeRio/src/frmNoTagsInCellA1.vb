Imports System.Xml

''' <summary>
''' Neither list is filled when the form loads, so the caller must call populateWithData (or
''' populateExamples) before showing it, then read ret_A1Code once the form hides.
''' </summary>
Public Class frmNoTagsInCellA1


    ''' <summary>
    ''' Set by ListBox2_SelectedIndexChanged and checked by ListBox2_DoubleClick, so a double click
    ''' opens an example only if the last selection found a row with a filename.
    ''' </summary>
    Dim ValidExampleSelected As Boolean = False
    Dim LastSelectedFilename As String = ""
    Dim LastSelectedsheetname As String = ""

    Dim LookupInhibitEvent As Boolean
    ''' <summary>
    ''' Tag code picked on the new-template tab. Selected sets it; Cancel and opening an example
    ''' leave it unchanged.
    ''' </summary>
    Public ret_A1Code As String = ""


    Private Sub frmNoTagsInCellA1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub




    ''' <summary>
    ''' Reloads ATemplateType.xml on every call and rebuilds the type list. A row is listed when
    ''' DisplayOrder &gt; 0 and Hide is 0. With a filter, its TypeName or SearchWords must also
    ''' contain the upper-cased filter. For example, a row with DisplayOrder 3 and Hide 1 appears
    ''' only when Ctrl is held at the moment of the call.
    ''' </summary>
    Public Sub populateWithData(Optional ByVal TextFilter As String = "")


        Me.ListViewBox.Items.Clear()
        TextFilter = UCase(TextFilter)


        Dim Include As Boolean
        Dim ListItem As System.Windows.Forms.ListViewItem


        Dim ShowHiddenTypes As Boolean = False
        ' The Ctrl key is read when the list is rebuilt, not when the form opens, so holding Ctrl
        ' while typing a search also reveals hidden types.
        If My.Computer.Keyboard.CtrlKeyDown Then ShowHiddenTypes = True
        Dim filename As String
        Dim tagname As String
        filename = Globals.settings.LocalTagsDirectory & "\ATemplateType.xml"
        tagname = "zzzExportTemplateType"

        Dim SortOrder As Long
        Dim HideValue As Long


        Dim ID As Long = 0
        Dim TypeID As Long
        Dim TypeCode As String
        Dim TypeName As String
        Dim SearchWords As String
        Dim keys As String


        Dim xmlDom As New Xml.XmlDocument
        xmlDom.Load(filename)
        Dim nodeList As XmlNodeList
        nodeList = xmlDom.DocumentElement.SelectNodes("/dataroot/" & tagname)


        For Each node As XmlNode In nodeList

            ' Val gives 0 for blank or non-numeric text, so such rows are skipped like
            ' DisplayOrder 0. A missing child element throws, and the callers' On Error Resume
            ' Next leaves the list only partly filled.
            SortOrder = Val(node.SelectSingleNode("DisplayOrder").InnerText)

            If SortOrder > 0 Then

                HideValue = Val(node.SelectSingleNode("Hide").InnerText)
                Include = False

                If ShowHiddenTypes Then
                    Include = True
                Else
                    If HideValue = 0 Then Include = True
                End If

                If Include Then

                    TypeID = Val(node.SelectSingleNode("TypeID").InnerText)
                    TypeCode = node.SelectSingleNode("TypeCode").InnerText
                    TypeName = node.SelectSingleNode("TypeName").InnerText
                    SearchWords = node.SelectSingleNode("SearchWords").InnerText
                    keys = ""

                    If TextFilter = "" Then
                        keys = TypeCode & ", " & TypeName

                        ListItem = New System.Windows.Forms.ListViewItem

                        ListItem.Text = TypeCode
                        If Me.ListViewBox.Items.Count = 0 Then ListItem.Selected = True
                        ListItem.SubItems.Add(TypeName)
                        Me.ListViewBox.Items.Add(ListItem)

                    Else
                        ' CompareMethod.Text already ignores case. SearchWords is compared without
                        ' upper-casing.
                        If InStr(UCase(TypeName), TextFilter, CompareMethod.Text) > 0 Or InStr(SearchWords, TextFilter, CompareMethod.Text) > 0 Then
                            keys = TypeCode & ", " & TypeName

                            ListItem = New System.Windows.Forms.ListViewItem

                            ListItem.Text = TypeCode
                            If Me.ListViewBox.Items.Count = 0 Then ListItem.Selected = True
                            ListItem.SubItems.Add(TypeName)
                            Me.ListViewBox.Items.Add(ListItem)

                        End If

                    End If

                End If

            End If

        Next

        ' The examples list is rebuilt only for an empty filter. Typing in the type search leaves
        ' it alone, but clearing that search also clears any example filter.
        If TextFilter = "" Then
            Call populateExamples()
        End If


    End Sub


    ''' <summary>
    ''' Fills ListBox2 from AExamples.xml. Without a filter, group headings (GroupHeading not 0)
    ''' appear as bare titles. Other rows are indented and padded with spaces, then "|" and the row
    ''' ID, so the ID sits out of view but stays in the item text. For example, Title "Sales" with
    ''' ID 7 becomes "    Sales&lt;spaces&gt;|7". With a filter, headings are dropped and rows match
    ''' on Title or searchWord.
    ''' </summary>
    Public Sub populateExamples(Optional ByVal TextFilter As String = "")
        Me.ListBox2.Items.Clear()
        TextFilter = UCase(TextFilter)

        Dim filename As String
        Dim tagname As String
        filename = Globals.settings.LocalTagsDirectory & "\AExamples.xml"
        tagname = "zzzExportExamples"

        Dim SortOrder As Long


        Dim ID As Long = 0
        Dim ProductCode As String


        Dim xmlDom As New Xml.XmlDocument
        xmlDom.Load(filename)
        Dim nodeList As XmlNodeList
        nodeList = xmlDom.DocumentElement.SelectNodes("/dataroot/" & tagname)


        Dim GroupHeading As Long
        Dim keystring As String = ""


        For Each node As XmlNode In nodeList

            SortOrder = Val(node.SelectSingleNode("DisplayOrder").InnerText)

            If SortOrder > 0 Then

                GroupHeading = Val(node.SelectSingleNode("GroupHeading").InnerText)

                ID = Val(node.SelectSingleNode("ID").InnerText)
                ProductCode = node.SelectSingleNode("Title").InnerText

                If TextFilter = "" Then

                    If GroupHeading <> 0 Then
                        keystring = ProductCode
                    Else
                        keystring = "    " & ProductCode & "                                                                                                                                                      |" & ID
                    End If

                    Me.ListBox2.Items.Add(keystring)

                Else
                    If GroupHeading = 0 Then
                        Dim searchWord As String
                        searchWord = UCase(node.SelectSingleNode("searchWord").InnerText)

                        If InStr(UCase(ProductCode), TextFilter, CompareMethod.Text) > 0 Or InStr(searchWord, TextFilter, CompareMethod.Text) > 0 Then
                            keystring = "    " & ProductCode & "                                                                                                                                                                                                                         |" & ID
                            Me.ListBox2.Items.Add(keystring)
                        End If
                    End If

                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Button1 is also the form's CancelButton, so Esc comes here too.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' OpenExample gets the filename and sheet that the selection handler stored for the
    ''' highlighted row.
    ''' </summary>
    Private Sub ListBox2_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox2.DoubleClick
        If ValidExampleSelected Then
            Globals.windowManager.OpenExample(LastSelectedFilename, LastSelectedsheetname)
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Takes the ID from the selected line's text and rescans AExamples.xml for the row with that
    ''' ID. That row's Notes replace the hint under the list, and its Filename and Sheet are kept
    ''' for the double click. The hint is cleared first, so a row with empty Notes leaves it blank.
    ''' </summary>
    Private Sub ListBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox2.SelectedIndexChanged

        Dim simpleTextLine1 As String
        simpleTextLine1 = ListBox2.Text

        Dim ProductCode As String = ""
        Dim ID As Long = 0


        ProductCode = Globals.Tools.Text.ExtractCode(simpleTextLine1, True, "|")
        ID = Globals.ConvertStringToDouble(simpleTextLine1)

        ValidExampleSelected = False
        LastSelectedFilename = ""
        LastSelectedsheetname = ""
        Me.txtLine2.Text = ""
        Dim filename As String
        Dim tagname As String
        filename = Globals.settings.LocalTagsDirectory & "\AExamples.xml"
        tagname = "zzzExportExamples"


        Dim xmlDom As New Xml.XmlDocument
        xmlDom.Load(filename)
        Dim nodeList As XmlNodeList
        nodeList = xmlDom.DocumentElement.SelectNodes("/dataroot/" & tagname)


        Dim tempID As Long
        Dim Notes As String
        Dim Filename1 As String
        Dim Sheet As String

        For Each node As XmlNode In nodeList

            tempID = Val(node.SelectSingleNode("ID").InnerText)

            If tempID = ID Then
                LastSelectedFilename = ""


                Notes = node.SelectSingleNode("Notes").InnerText
                Filename1 = node.SelectSingleNode("Filename").InnerText
                Sheet = node.SelectSingleNode("Sheet").InnerText

                If Notes <> "" Then
                    Me.txtLine2.Text = Notes
                End If

                If Filename1 <> "" Then
                    LastSelectedFilename = Filename1
                End If

                ' An empty Sheet leaves the sheet name blank for this selection.
                If Sheet <> "" Then
                    LastSelectedsheetname = Sheet
                End If

            End If

        Next

        ' Only a non-empty filename after the scan makes the selection openable.
        If Not LastSelectedFilename = "" Then
            ValidExampleSelected = True
        Else
            ValidExampleSelected = False
        End If

    End Sub

    Private Sub ListViewBox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewBox.DoubleClick
        Call Selected()
    End Sub

    Private Sub inpSearch_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub


    ''' <summary>
    ''' Returns the tag code from the first column of the selected row in ret_A1Code and hides the
    ''' form. With no row selected, ret_A1Code becomes "". MultiSelect is off, so the loop sees at
    ''' most one item.
    ''' </summary>
    Public Sub Selected()

        Dim listViewSelectedItemCollection As ListView.SelectedListViewItemCollection = Me.ListViewBox.SelectedItems

        Dim item As ListViewItem
        Dim ProductCode As String = ""
        Dim TypeID As String = ""


        ' The global inhibit flag is set here and is not switched back off anywhere in this form.
        Globals.SetInhibitEvent(True)

        For Each item In listViewSelectedItemCollection
            ProductCode = item.SubItems(0).Text
            TypeID = item.SubItems(1).Text
        Next

        ret_A1Code = ProductCode
        Me.Hide()

    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub


    ''' <summary>
    ''' Every text change reloads the XML file and rebuilds the type list. Errors from loading or
    ''' missing elements are swallowed, leaving whatever was listed so far.
    ''' </summary>
    Private Sub InpSearch2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InpSearch2.TextChanged
        On Error Resume Next

        Call populateWithData(InpSearch2.Text)
    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        ' Clear fires InpSearch2_TextChanged when the box had text, so the list may be rebuilt
        ' twice. The explicit call still refreshes it when the box was already empty.
        Me.InpSearch2.Clear()
        On Error Resume Next
        Call populateWithData(InpSearch2.Text)

    End Sub

    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        ' inpSearch has no TextChanged handler, so Clear alone does not refresh the examples list,
        ' and this explicit call is needed.
        Me.inpSearch.Clear()
        On Error Resume Next
        Call populateExamples(inpSearch.Text)
    End Sub

    Private Sub ListViewBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListViewBox.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Refreshes on key release, so any key (including arrows) re-filters the list, while changes
    ''' made in code, such as Clear, do not.
    ''' </summary>
    Private Sub inpSearch_KeyUp_1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles inpSearch.KeyUp
        On Error Resume Next
        Call populateExamples(inpSearch.Text)
    End Sub
End Class
