''' <summary>Function group RZX0: system components, control texts and the messages the backend collected.</summary>
Public Interface IRZX0
    Property SAPConnection() As BExSAPConnection
    Sub InitPrepare()
    ''' <summary>
    ''' Returns the system id, client, host, both releases and the codepage as ByRef strings, and
    ''' the component versions in etCVERS.
    ''' </summary>
    Sub rszx_scsiGetSystemInfo(ByRef eSystemId As String, ByRef eClient As String, ByRef eHost As String, ByRef eRelease As String, ByRef eKernelRelease As String, ByRef eCodepage As String, ByRef etCVERS As RZX0.CVERSTable)
    ''' <summary>
    ''' The seven iReserved arguments are ByVal Objects. The results come back in eCaption, two
    ''' string flags, three tables and eCount, while itOperators is passed as a plain BExTable.
    ''' </summary>
    Sub rszxControlTextsGet(ByVal iObjectType As String, ByVal iObjectName As String, ByRef itIParams As RZX0.RSZ_X_CTG_IPARAMSTable, ByVal iReserved1 As Object, ByVal iReserved2 As Object, ByVal iReserved3 As Object, ByVal iReserved4 As Object, ByVal iReserved5 As Object, ByVal iReserved6 As Object, ByRef eCaption As String, ByRef eShowFolders As String, ByRef eShowHistory As String, ByVal iReserved7 As Object, ByRef etEParams As RZX0.RSZ_X_CTG_EPARAMSTable, ByRef etControlTexts As RZX0.RSZ_X_CONTROL_TEXTTable, ByRef itOperators As BExTable, ByRef etTree As RZX0.RSZ_X_TREESTRUCTURETable, ByRef eCount As Integer)
    ''' <summary>
    ''' iMode is a string, and eSubrc holds the return code that comes with the messages.
    ''' </summary>
    Sub rszxMessagesGet(ByVal iMode As String, ByRef etMessages As RZX0.RRX_MESGTable, ByRef eSubrc As Integer)
End Interface
