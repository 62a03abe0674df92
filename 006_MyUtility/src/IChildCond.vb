''' <summary>
''' Declares two read/write string properties, sHeader and sRegKey, for implementers to supply.
''' </summary>
Public Interface IChildCond
    Property sHeader() As String
    Property sRegKey() As String
End Interface
