''' <summary>
''' One entry of templateStructure.PointerToTagsOverideHeader: the header value last taken for a
''' header tag that rows can override. A row whose value differs from HeaderValue starts a new
''' transaction (xeroTransCommon.Import_ReadOverideHeaderValuesHaveChanged).
''' </summary>
Public Class zTagOverideHeader
    Public Property HeaderValue As String = ""
End Class
