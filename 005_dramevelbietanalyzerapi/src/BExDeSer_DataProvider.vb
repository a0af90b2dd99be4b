''' <summary>
''' A data provider in the stored design: its name, what is assigned to it (a query with its
''' InfoProvider, or a query view), its options and the navigation state of its request.
''' </summary>
Public Structure BExDeSer_DataProvider
    Public NAME As String
    Public QueryCompID As String
    Public InfoCube As String
    Public InfoCubeText As String
    Public GenUniID As String
    Public VIEW As String
    Public ReferenceQueryView As String
    Public PROFF As String
    Public CELL_LIMIT As String
    Public POSITION As Integer
    Public Request As BExDeSer_Request

    Friend Shared Function FromDataProvider(ByVal iDataProvider As BExDataProvider) As BExDeSer_DataProvider
        Dim lDeSer As New BExDeSer_DataProvider
        lDeSer.NAME = iDataProvider.Name
        lDeSer.QueryCompID = iDataProvider.Query
        lDeSer.InfoCube = iDataProvider.InfoCube
        lDeSer.InfoCubeText = iDataProvider.InfoCubeText
        lDeSer.GenUniID = iDataProvider.GenUniId
        lDeSer.VIEW = iDataProvider.View
        ' Flags are stored as "X" for True and "" for False. ToDataProvider reads them back by
        ' comparing with "X".
        lDeSer.ReferenceQueryView = If(iDataProvider.ReferenceQueryView, "X", "")
        lDeSer.PROFF = If(iDataProvider.ProvideResultOffline, "X", "")
        lDeSer.CELL_LIMIT = iDataProvider.CellLimit
        lDeSer.POSITION = iDataProvider.Position
        ' This step sets the handle, the properties and the input mode directly. The request's own
        ' Serialize and its conditions' Serialize then fill the dimensions, members, drill lines,
        ' conditions and the other parts of the same Request record.
        Dim lRequest As BExRequest = iDataProvider.Request
        lDeSer.Request.HANDLE = lRequest.Handle
        lDeSer.Request.Properties = lRequest.Properties.Serialize
        lDeSer.Request.STATE.INPUT = lRequest.State.Input
        lRequest.Serialize(lDeSer.Request)
        lRequest.Conditions.Serialize(lDeSer.Request)
        Return lDeSer
    End Function

    ''' <summary>Creates the data provider (offline) in the application and hands it the stored state.</summary>
    Friend Sub ToDataProvider(ByVal iApplication As BExApplication)
        ' Add returns the existing provider when the name is already present. Reading a page into
        ' an application that already has that name therefore overwrites that provider's state.
        Dim lDataProvider As BExDataProvider = iApplication.DataProviders.Add(NAME)
        ' A query, given by component ID or generated ID, wins over a view. With neither set, the
        ' provider stays unassigned but still gets the remaining settings.
        If QueryCompID <> "" OrElse GenUniID <> "" Then
            lDataProvider.AssignQuery(QueryCompID, InfoCube, "", GenUniID)
        ElseIf VIEW <> "" Then
            lDataProvider.AssignView(VIEW)
        End If
        lDataProvider.SetReferenceQueryView(ReferenceQueryView = "X")
        lDataProvider.SetProvideResultOffline(PROFF = "X")
        lDataProvider.SetCellLimit(CELL_LIMIT)
        lDataProvider.Position = POSITION
        lDataProvider.InfoCubeText = InfoCubeText
        Dim lRequest As BExRequest = lDataProvider.Request
        ' The parts are restored in the same order FromDataProvider wrote them: properties first,
        ' then the request's own state, then its conditions.
        lRequest.Properties.Deserialize(Request.Properties)
        lRequest.Deserialize(Request)
        lRequest.Conditions.Deserialize(Request)
        ' Var is Nothing when the page holds no variable lines; the variable container then keeps
        ' its current values.
        If Request.Var IsNot Nothing Then lDataProvider.VariableContainer.Deserialize(Request.Var)
    End Sub
End Structure
