''' <summary>
''' Numbering starts at 1, so an unassigned dataType variable holds 0, which matches no named
''' member.
''' </summary>
Public Enum dataType
  tHeading = 1
  tDate = 2
  tDouble = 3
  tYesNo10 = 4
  tInteger = 5
  tText = 6
  tCurrency = 7
  tMemo = 8
  tYesNoTF = 9
  tDateBlank = 10
  tYesNo_10 = 11
End Enum

''' <summary>
''' Numbering starts at 0 here, so an unassigned value reads as xeroContact.
''' </summary>
Public Enum zXeroimportType
  xeroContact = 0
  xeroAccount = 1
  xeroItem = 2
  xeroTransPay = 3
  xeroTransNom = 4
  xeroTrans = 5
  xeroTransReceipt = 6
End Enum
