''' <summary>Function group RSR_XLS_RFC: the net interface, which runs the XML commands of the add-in (APPLICATION and CMD in the parameter string).</summary>
Public Interface IRSR_XLS_RFC
    Property SAPConnection() As BExSAPConnection
    Sub InitPrepare()
    Sub RSR_NET_INTERFACE(ByVal iParameter As String, ByRef eString As String, ByRef cBinary() As Byte, ByRef etMessages As RSR_XLS_RFC.BICS_PROV_T_MESSAGE, ByVal iStatisticInfo As Object)
    Sub StatisticStepClose(ByVal iStatisticInfo As Object, ByVal iOther As Object)
End Interface
