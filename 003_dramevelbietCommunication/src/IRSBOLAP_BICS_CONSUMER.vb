Imports dramevel.bi.et.Communication.RSBOLAP_BICS_CONSUMER

''' <summary>Function group RSBOLAP_BICS_CONSUMER: query view definitions.</summary>
Public Interface IRSBOLAP_BICS_CONSUMER
    Property SAPConnection() As BExSAPConnection
    Sub InitPrepare()
    ''' <summary>
    ''' The three flags come back as strings. In the generated proxy, eHasInputVariables comes
    ''' before eMaxMessageType, so an implementation has to match the arguments by name rather than
    ''' by position.
    ''' </summary>
    Sub BICS_CONS_GET_VIEW_DEFINITION(ByVal iApplySampleVariables As String, ByRef eDefinition() As Byte, ByRef eMaxMessageType As String, ByRef eHasInputVariables As String, ByRef eRequiresVariableInput As String, ByRef etMessage As BICS_PROV_MESSAGETable, ByRef itServiceDescProperties As RSBOLAP_S_NAME_VALUETable, ByRef itStatisticInfo As RSSTA_S_EVENTINPUTTable)
    ''' <summary>
    ''' Returns the query view as an XmlDocument. iReplaceMustVariables defaults to True, and the
    ''' two Boolean flags are optional ByRef outputs that default to False.
    ''' </summary>
    Function BICS_GET_Serialized_Queryview(ByVal iQueryname As String, ByVal iType As String, ByRef eMaxMessageType As String, ByRef etMessage As BICS_PROV_MESSAGETable, Optional ByVal iReplaceMustVariables As Boolean = True, Optional ByRef eHasInputVariables As Boolean = False, Optional ByRef eRequiresVariableInput As Boolean = False) As Xml.XmlDocument
End Interface
