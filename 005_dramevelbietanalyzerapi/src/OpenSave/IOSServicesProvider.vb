Imports dramevel.bi.et.common

Namespace Global.dramevel.bi.et.BExOpenSaveServices

    ''' <summary>The open and save services on the backend's object tree.</summary>
    Public Interface IOSServicesProvider

        ''' <summary>Whether the front end talks to a backend in its in-memory mode (sent with the tree's initialisation).</summary>
        Property B4HANA As Boolean

        ReadOnly Property UserHasAssignedPFCGRoles As Boolean

        ''' <summary>Shows the open dialog for objects of the type; Nothing when the user cancels.</summary>
        Function OpenObject(ByVal iObjectType As BExObjects.BExObjectType, ByVal iOwner As Object, ByVal iObjectInformation As Object, ByVal iTitle As String, ByVal iFilter As Object) As OSOpenResult

        ''' <summary>Puts a reference to the object into a folder: a role (the user picks one when iFolder is empty) or the favourites.</summary>
        Sub CreateObjectRefInFolder(ByVal iObjectType As BExObjects.BExObjectType, ByVal iObjectKey As String, ByVal iText As String, ByVal iFolderView As OSFolderView, ByVal iOwner As Object, ByVal iFolder As String, ByRef eMessages As Object)

    End Interface

End Namespace
