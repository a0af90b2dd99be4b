Imports dramevel.bi.et.Communication.RZX0
''' <summary>
''' Function group RZX0 without a backend: there are no components, no control texts and no
''' collected messages, so every call answers with empty tables.
''' </summary>
Friend Class RZX0standalone
    Implements IRZX0

    ''' <summary>
    ''' Per instance, unlike the Shared field of RZX0rfc; it is only stored and read back, never
    ''' used for a call.
    ''' </summary>
    Private mConnection As BExSAPConnection

    Public Property SAPConnection() As BExSAPConnection Implements IRZX0.SAPConnection
        Get
            Return mConnection
        End Get
        Set(ByVal value As BExSAPConnection)
            mConnection = value
        End Set
    End Property

    Public Sub InitPrepare() Implements IRZX0.InitPrepare
    End Sub

    Public Sub rszx_scsiGetSystemInfo(ByRef eSystemId As String, ByRef eClient As String, ByRef eHost As String, ByRef eRelease As String, ByRef eKernelRelease As String, ByRef eCodepage As String, ByRef etCVERS As CVERSTable) Implements IRZX0.rszx_scsiGetSystemInfo
        ' This is always a new empty table, replacing whatever the caller passed; the six string
        ' outputs keep their incoming values.
        etCVERS = New CVERSTable
    End Sub

    Public Sub rszxControlTextsGet(ByVal iObjectType As String, ByVal iObjectName As String, ByRef itIParams As RSZ_X_CTG_IPARAMSTable, ByVal iReserved1 As Object, ByVal iReserved2 As Object, ByVal iReserved3 As Object, ByVal iReserved4 As Object, ByVal iReserved5 As Object, ByVal iReserved6 As Object, ByRef eCaption As String, ByRef eShowFolders As String, ByRef eShowHistory As String, ByVal iReserved7 As Object, ByRef etEParams As RSZ_X_CTG_EPARAMSTable, ByRef etControlTexts As RSZ_X_CONTROL_TEXTTable, ByRef itOperators As BExTable, ByRef etTree As RSZ_X_TREESTRUCTURETable, ByRef eCount As Integer) Implements IRZX0.rszxControlTextsGet
        ' The three output tables are replaced by new empty ones. itIParams, itOperators, the
        ' reserved arguments, the caption and the show flags are left as they came.
        etEParams = New RSZ_X_CTG_EPARAMSTable
        etControlTexts = New RSZ_X_CONTROL_TEXTTable
        etTree = New RSZ_X_TREESTRUCTURETable
        ' Zero, matching the empty control text table.
        eCount = 0
    End Sub

    Public Sub rszxMessagesGet(ByVal iMode As String, ByRef etMessages As RRX_MESGTable, ByRef eSubrc As Integer) Implements IRZX0.rszxMessagesGet
        ' Every call gives an empty message table and return code 0, whatever iMode is.
        etMessages = New RRX_MESGTable
        eSubrc = 0
    End Sub

End Class
