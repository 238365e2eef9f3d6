Public Class Ztips

    ''' <summary>
    ''' Highest TipType value: the reset and suppress loops run 0 To MaxTips, which covers all six
    ''' enum members (values 0 through 5).
    ''' </summary>
    Const MaxTips = 5

    ''' <summary>
    ''' Builds an HTML message for the given tip and shows it in a non-modal frmShowTip, unless the
    ''' user has already turned that tip off.
    ''' </summary>
    Public Sub showTip(Tip As TipType)

        Dim URL = "http://www.vendor.example/Sage-Line-50/Training"

        Dim Msg = ""
        Dim Heading = ""

        Dim BigBtnText = ""
        Dim BigBtnLink = ""

        Dim OneBtn = False

        ' Per-user value read from the tip key, with the tip as the value name; "N" is written by
        ' the don't-show-again button and by SuppressAllTips.
        Dim TipAlreadyShown As String = Tools.Registry.getLocalUser("Software\" & settings.settingsInRegistery & "\Settings\tip", Tip, "")

        If TipAlreadyShown = "N" Then Exit Sub


        ' Each branch fills Heading, the HTML Msg and the training link; a tip type with no branch
        ' here (the two LineTagAdded members) leaves Msg empty, so nothing is shown for it.
        Select Case Tip

            Case TipType.Tags_FirstShownStatic
                Heading = "Tip:How to use Tags list for Static Data"

                Msg = "<font face='Arial'>"

                Msg = Msg & "<b>Define Data in columns:</b> For Static Data (Customer, Supplier, Stock etc.) the tags are placed in row 1.  These then define the Sage data in the column below.  <br><br>  "
                Msg = Msg & "<b>In Cell Searching:</b> Tags ending with ^, have in cell searching to help with code entry.  To disable searching withing cell simply remove the ^ manually.<br><br>"
                Msg = Msg & "<b>Required Tags:</b> Some Tags are required, and must be added to the template.<br><br>"

                BigBtnText = "Click here online template design training"
                BigBtnLink = URL


                Msg = Msg & "</font>"



            ' Both transaction tips share this text; the Sage 200 variant swaps the Required Tags
            ' paragraph for the list of transaction-type suffixes.
            Case TipType.Tags_FirstShownTransaction, TipType.Tags_Sage200TransactionIO
                Heading = "Tip:How to use Tags list for Transactions"

                Msg = "<font face='Arial'>"

                Msg = Msg & "<b>Transaction Tips:</b> Tags are added to the spreadsheet to define the mapping between Sage accounting fields and Excel cells. <br><br>"

                Msg = Msg & "<b>Transaction Header:</b> In the case of Transaction Header fields (prefixed with TH) these can be placed any where in header portion of the template, above row 28, and hidden if need be.<br><br>"
                Msg = Msg & "<b>Transaction lines:</b> The Transaction lines (below row 30) are defined by placing Tags in row 28, to define the data in the columns below.<br><br>"
                Msg = Msg & "<b>Header in lines:</b> Certain Transaction Header fields (prefixed with TH) can be placed in row 28 to define the column as Transaction Header data.<br><br>"

                Msg = Msg & "<b>In Cell Searching:</b> Tags ending with ^, have in cell searching to help with code entry.  To disable searching withing cell simply remove the ^ manually.<br><br>"

                If Tip = TipType.Tags_Sage200TransactionIO Then

                    Msg = Msg & "<b>Tip:</b> Sage 200 Transaction Tags cover both Invoice and Quotes/Performa and Orders.  So tags are only applicable to a certain type of transaction. <br><br>"
                    Msg = Msg & "These are denoted by:<br>"
                    Msg = Msg & "_I = Invoice Only<br>"
                    Msg = Msg & "_O = Order Only (Purchase and Sales)<br>"
                    Msg = Msg & "_S = Sales Order Only<br>"
                    Msg = Msg & "_IO = Invoice / Order<br><br>"

                Else

                    Msg = Msg & "<b>Required Tags:</b> Some Tags are required, and must be added to the template.<br><br>"

                End If

                BigBtnText = "Click here online template design training"
                BigBtnLink = URL


                Msg = Msg & "</font>"

            Case TipType.Tags_firstTransHeaderTagAdded
                Heading = "Tip:Header Tag"

                Msg = "<font face='Arial'>"

                Msg = Msg & "<b>Important Tip:</b> WelneNex uses the cell comment text to define the mapping.<br><br>"
                Msg = Msg & "The first line of the comment contains the Tag text.  Editing this first line may prevent WelneNex reading the cell as a WelneNex mapping.<br><br>  "
                Msg = Msg & "<b>In Cell Searching:</b> Tags ending with ^, have 'In Cell Searching' to help with code entry.  To disable searching withing cell simply remove the ^ manually.<br><br>"

                Msg = Msg & "<b>Disable WelneNex Tag:</b> Deleting the cell comment for the cell will disable the WelneNex mapping.<br><br>  "

                BigBtnText = "Click here online template design training"
                BigBtnLink = URL


                Msg = Msg & "</font>"

        End Select

        If Msg = "" Then
        Else


            ' Processes pending window messages before the tip form is created.
            System.Windows.Forms.Application.DoEvents()

            ' Every underscore in the message becomes five non-breaking spaces, so "_IO = Invoice
            ' / Order" renders indented as "IO = Invoice / Order"; an underscore added to any tip
            ' text is replaced the same way.
            Msg = Msg.Replace("_", "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")

            Dim ShowTip As New frmShowTip()

            With ShowTip
                .Text = Heading

                ' Msg is rendered as HTML in the embedded browser, so the tags built above format
                ' the text rather than appear in it.
                .WebBrowser1.DocumentText = Msg


                ' Label3 is styled blue and underlined and acts as the training link; it is hidden
                ' when no link text was set.
                If BigBtnText <> "" Then
                    .Label3.Visible = True
                    .Label3.Text = BigBtnText
                Else
                    .Label3.Visible = False
                End If


                ' With OneBtn set, only the single centred Button1 remains; otherwise OK and
                ' don't-show-again are shown and Button1 is hidden.
                If OneBtn Then
                    .ButtonOK.Visible = False
                    .ButtonDontShowAgain.Visible = False
                Else
                    .Button1.Visible = False
                End If

                ' The form needs the tip number to record don't-show-again, and the URL to open
                ' when Label3 is clicked.
                .tipno = Tip
                .LineURL = BigBtnLink


                ' Show is non-modal, so this returns at once and the user's choice in RetOK is not
                ' read here.
                .Show()

            End With

        End If



    End Sub


    ''' <summary>
    ''' Blanks the stored value for every tip, so showTip no longer finds "N" and each tip can
    ''' appear again.
    ''' </summary>
    Sub ClearAllTips()

        For loopIndex = 0 To MaxTips
            Tools.Registry.SaveLocalUser("Software\" & settings.settingsInRegistery & "\Settings\tip", loopIndex, "")
        Next

    End Sub

    ''' <summary>
    ''' Marks every tip "N", so showTip exits early for all of them.
    ''' </summary>
    Sub SuppressAllTips()
        For loopIndex = 0 To MaxTips
            Tools.Registry.SaveLocalUser("Software\" & settings.settingsInRegistery & "\Settings\tip", loopIndex, "N")

        Next
    End Sub

    ''' <summary>
    ''' ClearAllTips and SuppressAllTips rely on these members keeping values 0 through MaxTips;
    ''' adding a member means raising MaxTips.
    ''' </summary>
    Public Enum TipType
        Tags_FirstShownTransaction
        Tags_FirstShownStatic
        Tags_Sage200TransactionIO
        Tags_firstTransHeaderTagAdded
        Tags_firstTransLineTagAdded
        Tags_firstStaticLineTagAdded


    End Enum

End Class
