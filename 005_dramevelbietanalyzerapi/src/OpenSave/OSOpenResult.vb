Namespace Global.dramevel.bi.et.BExOpenSaveServices

    ''' <summary>What the user chose in an open dialog.</summary>
    Public Class OSOpenResult

        Private ReadOnly pSelectedObjectInfo As OSObjectInformation

        Friend Sub New(ByVal iSelectedObjectInfo As OSObjectInformation)
            pSelectedObjectInfo = iSelectedObjectInfo
        End Sub

        Public ReadOnly Property SelectedObjectInfo As OSObjectInformation
            Get
                Return pSelectedObjectInfo
            End Get
        End Property

    End Class

End Namespace
