Namespace Global.dramevel.bi.et.BExOpenSaveServices

    ''' <summary>The folder views of the open and save dialogs: the user's history and favourites, the roles, the InfoAreas.</summary>
    Public Enum OSFolderView
        eHistory
        eFavorites
        eQueryRole
        eInfoArea
    End Enum

End Namespace
