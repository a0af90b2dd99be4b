Imports System.Windows.Forms
''' <summary>
''' Dialog for one exception rule; its controls are built in the designer partial.
''' </summary>
Friend Class BExHWINDException
    Inherits System.Windows.Forms.Form

End Class
