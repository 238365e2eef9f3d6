#Region "Imports"

Imports System.Data.SqlClient
Imports GenericParsing
Imports System.Xml.XPath
Imports System.Xml.Xsl


#End Region

''' <summary>
''' Each validation and import hook here returns False whatever its arguments, cacheProcess returns
''' True, and the two Subs do nothing, so no call on this class posts a payment.
''' </summary>
Public Class xeroTransPay

    Public PostingTypeToUsage As String = ""
    Public TLCRCCol As Long = 0

    Private importType As zXeroimportType

    ''' <summary>
    ''' The import type is kept only in this private field, and no other member here reads it.
    ''' </summary>
    Public Sub New(ByVal _importType As zXeroimportType)
        importType = _importType
    End Sub

    ''' <summary>
    ''' Functions declared without an As clause return Object, so each result here is a boxed
    ''' Boolean.
    ''' </summary>
    Public Function startByGettingsSettings()
        Return False
    End Function

    Public Sub StartTransaction()

    End Sub

    Public Function ValidateHeaderValues(ByVal TransactionStaus As zSage200TransactionStatus)
        Return False
    End Function

    Public Function ImportHeaderValues(ByVal TransactionStaus As zSage200TransactionStatus)
        Return False
    End Function

    Public Function shouldIncludeLine()
        Return False
    End Function

    Public Function Import_Line(ByVal TransactionStaus As zSage200TransactionStatus, ByVal ApplEvalToLine As Boolean)
        Return False
    End Function

    Public Function Import_ReadOverideHeaderValuesHaveChanged()
        Return False
    End Function

    Public Function validateAndConfirm(ByVal TransactionStaus As zSage200TransactionStatus, ByVal EvaluationMsg As String)
        Return False
    End Function

    ''' <summary>
    ''' Returns True for any status, error text or forceCommit value.
    ''' </summary>
    Public Function cacheProcess(ByVal TransactionStaus As zSage200TransactionStatus, _
                                 ByVal DataErrorText As String, _
                                 ByVal forceCommit As Boolean)
        Return True
    End Function


    Public Sub finishAnthingElse()

    End Sub


End Class
