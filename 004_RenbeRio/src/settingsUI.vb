''' <summary>
''' IDs of the numbered A1 settings the setup window edits, named after the option they switch. The
''' value of each member is the number in its name, the ID the setup window stores it under (for
''' example a13 is "if ABOVE OFF don't show warnings SILENT", stored as A1 setting 13).
''' </summary>
Public Enum settingsUI
    a4_overrideSettingNominalCodeDeriviedFromStockItem = 4
    a6_overrideSettingImportAddsToExistingTransactionPaymentAmount = 6
    a8_overrideSettingTrackingCode1IsRequired = 8
    a9_overrideSettingTrackingCode2IsRequired = 9
    a10_overrideSettingValidationAcceptZeroValueItems = 10
    a11_overrideSettingValidationIsZeroValueItemsAcceptedWithErrors = 11
    a13_overrideSettingSilentMode = 13
    a15_overrideSettingShowNominal = 15
    a16_overrideSettingShowTracking = 16
    a17_overrideSettingShowProject = 17
    a18_overrideSettingShowProductItem = 18
    a34_overrideSettingParseCSVwithIncludeMargin = 34
    a63_overrideSettingTaxDefault = 63
    a64_overrideSettingContactInformationUpdateMode = 64
End Enum
