Imports System
Imports System.Drawing.Bitmap
Imports System.IO
Imports System.Windows.Forms.AxHost
Imports dramevel.bi.et.common
''' <summary>
''' Only has shared members and a private constructor. Its shared constructor makes sure every image
''' of BExSharedImageList exists as a PNG file in the images folder. GetPicture hands the in-memory
''' images to COM callers as IPictureDisp.
''' </summary>
Friend NotInheritable Class BExPictureService

    ''' <summary>
    ''' Groups a picture's file name, pixel size and internal name in one value.
    ''' </summary>
    Friend Structure BExPictureInformation


        Public FileName As String

        Public Width As Integer

        Public Height As Integer

        Public InternalName As String


    End Structure


    ''' <summary>
    ''' Returns the same file name that SavePictureToDisk appends to the images folder path, so
    ''' callers can locate the written file.
    ''' </summary>
    Public Shared ReadOnly Property Name(ByVal iImage As BExSharedImageList.BExImage) As String
        Get
            Return BExSharedImageList.FileName(iImage)
        End Get
    End Property


    ''' <summary>
    ''' Delegates straight to SavePictureToDisk, so adding a picture here means making sure its PNG
    ''' file exists on disk.
    ''' </summary>
    Private Shared Sub AddPictureToDictionary(ByVal iPicture As BExSharedImageList.BExImage)
        SavePictureToDisk(iPicture)
    End Sub


    ''' <summary>
    ''' Runs once, before the first use of any shared member. If it throws, the runtime reports a
    ''' TypeInitializationException, and every later use of the class fails the same way.
    ''' </summary>
    Shared Sub New()
        InitiliazePictureInformation()
    End Sub


    ''' <summary>
    ''' Private, so the class cannot be instantiated and is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub


    ''' <summary>
    ''' Works from the in-memory image in BExSharedImageList, not from the file on disk, and
    ''' converts it with the nested AxHost helper.
    ''' </summary>
    Friend Shared Function GetPicture(ByVal iPicture As BExSharedImageList.BExImage) As stdole.IPictureDisp
        Dim oBExAxHost As BExAxHost = New BExAxHost
        Return BExAxHost.IPictureDisp(BExSharedImageList.Image(iPicture))
    End Function

    ''' <summary>
    ''' Has no body. Calling it still forces the shared constructor to run if it has not yet, so
    ''' callers can choose when the pictures are written.
    ''' </summary>
    Public Shared Sub Init()
    End Sub

    ''' <summary>
    ''' Writes the named images first, in this order, and then walks every value of the enum. Wraps
    ''' any failure in a CriticalProgramError exception that keeps the cause as its InnerException.
    ''' </summary>
    Private Shared Sub InitiliazePictureInformation()
        Try
            AddPictureToDictionary(BExSharedImageList.BExImage.FavoriteBook)
            AddPictureToDictionary(BExSharedImageList.BExImage.BezugswertAnzeigen)
            AddPictureToDictionary(BExSharedImageList.BExImage.Dokumentweb)
            AddPictureToDictionary(BExSharedImageList.BExImage.Dokumentbibliotheksweb)
            AddPictureToDictionary(BExSharedImageList.BExImage.Einstellungen)
            AddPictureToDictionary(BExSharedImageList.BExImage.BezugswertSetzen)
            AddPictureToDictionary(BExSharedImageList.BExImage.Sperren)
            AddPictureToDictionary(BExSharedImageList.BExImage.BezugswertKopieren)
            AddPictureToDictionary(BExSharedImageList.BExImage.FreigabeSperre)
            AddPictureToDictionary(BExSharedImageList.BExImage.Suchen)
            AddPictureToDictionary(BExSharedImageList.BExImage.Hilfe)
            AddPictureToDictionary(BExSharedImageList.BExImage.Hinzufügen)
            AddPictureToDictionary(BExSharedImageList.BExImage.LoginoffMenu)
            AddPictureToDictionary(BExSharedImageList.BExImage.Externesmodell)
            AddPictureToDictionary(BExSharedImageList.BExImage.Daten_lokal_speichern)
            AddPictureToDictionary(BExSharedImageList.BExImage.Datenoffline_speichern)
            AddPictureToDictionary(BExSharedImageList.BExImage.Filter)
            AddPictureToDictionary(BExSharedImageList.BExImage.Navimodus_beenden)
            AddPictureToDictionary(BExSharedImageList.BExImage.Variablebearbeiten_Excel)
            AddPictureToDictionary(BExSharedImageList.BExImage.Variablebearbeiten)
            AddPictureToDictionary(BExSharedImageList.BExImage.AlleVariablenzuruecks)
            AddPictureToDictionary(BExSharedImageList.BExImage.SteckbrieflisteausBW)
            AddPictureToDictionary(BExSharedImageList.BExImage.Tabellen_und_Formatvorlagen)
            AddPictureToDictionary(BExSharedImageList.BExImage.Variable_Setzen)
            AddPictureToDictionary(BExSharedImageList.BExImage.vorherige_Variable)
            AddPictureToDictionary(BExSharedImageList.BExImage.Vorherige_Maßnahme)
            AddPictureToDictionary(BExSharedImageList.BExImage.Navigieren_an)
            AddPictureToDictionary(BExSharedImageList.BExImage.Value_Selector)
            AddPictureToDictionary(BExSharedImageList.BExImage.Bearbeiten_Navibarinhalt)
            AddPictureToDictionary(BExSharedImageList.BExImage.Works)
            AddPictureToDictionary(BExSharedImageList.BExImage.Info)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappBookmarkTab)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappNavigationStepSelectEnabled)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappBookmarkOptionNewTabChecked)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappWorkThreadOpenBookChecked)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappWorkThreadSaveBookEnabled)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappWorkThreadSaveBookAsEnabled)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappWorkThreadCloseBookEnabled)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappWorkThreadTemplateOpenNewTabEnabled)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappAnalysisToolbarNoChecked)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappAnalysisToolbarYesChecked)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappAnalysisToolbarFileChecked)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappAnalysisToolbarImportExportChecked)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappAnalysisToolbarExportDataTargetChecked)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappAnalysisToolbarHelpChecked)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappAnalysisToolbarExtrasChecked)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappLoginOffEnabled)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappBack)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappNewBookmark)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappFavouriteBook)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappAppendBookmarks)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappBookmarkOptionNewTab)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappWorkWithBook)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappWorkThreadSaveBook)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappWorkThreadSaveBookAs)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappWorkThreadCloseBook)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappWorkThreadTemplateOpenNewTab)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappSapMenu)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappHelp)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappBackWithMap)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappNext)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappStepBack)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappJumpTo)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappZoomOut)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappInsertRow)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappAppendRow)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappControlCross)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappControlCross2)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappControlCross3)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappControlCross4)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappControlCross5)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappFitToPage)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappSetDefault)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappChangeLocal)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappInfo)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappInfoNotAvailable)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappGraphic)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappInsertMapARS)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappChangePrimaryObservableAttributeGroup)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappRearrangeObservationUnitScope)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappAddObservationUnitConditions)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappChangeObservationUnit)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappChangeObservationUnitArrangeDimensions)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappChangeObservationUnitFilter)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappChangeObservationUnitFilterCharacteristics)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappChangeObservationUnitFilterMeasures)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappChangeObservationUnitAttributeDetails)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappClearObservationUnitFilter)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappMasterData)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappAppendCharacteristicrelationships)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappExpandLevelwise)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappChangePrimaryObservationUnit)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappDataview)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappEnableCrosstabView)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappEnableGraphicView)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappBarChart)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappLineChart)
            AddPictureToDictionary(BExSharedImageList.BExImage.msappPieChart)
            ' The design shapes and item icons (skItem, GridSortASC, ...) are inserted from the same folder.
            For Each lImage As BExSharedImageList.BExImage In [Enum].GetValues(GetType(BExSharedImageList.BExImage))
                ' Values already written by the explicit list are passed over here, because
                ' SavePictureToDisk finds their files and does nothing.
                AddPictureToDictionary(lImage)
            Next

        Catch exception1 As Exception
            ' A failure raised by SavePictureToDisk arrives already wrapped. It is wrapped a
            ' second time here, so the root cause sits two InnerException levels down, inside the
            ' TypeInitializationException when this runs from the shared constructor.
            Throw New Exception("CriticalProgramError", exception1)
        End Try
    End Sub


    ''' <summary>
    ''' Builds the path as the images folder, a backslash and the image's file name. It writes the
    ''' file only when nothing exists at that path yet, so a file that is already there is kept as
    ''' it is, whatever its content.
    ''' </summary>
    Private Shared Sub SavePictureToDisk(ByVal iImage As BExSharedImageList.BExImage)
        Dim oBExAxHost As BExAxHost = New BExPictureService.BExAxHost
        Try
            Dim oImageName As String = BExSharedImageList.FileName(iImage)
            Dim oImageFileName As String = (BExFileUtilities.Images & "\" & oImageName)
            If (Not File.Exists(oImageFileName)) Then
                Dim oImage As Drawing.Image = BExSharedImageList.Image(iImage)
                ' A null image means the enum value has no embedded resource behind it. The
                ' exception thrown here names the file, and the Catch below wraps it.
                If (oImage Is Nothing) Then Throw New Exception("BExPictureService.SavePictureToDisk: " & oImageName & " is not an embedded resource.")
                Using oFile As Stream = File.Create(oImageFileName) ' a stream: the file name goes through the runtime's path mapping
                    ' The bitmap is always encoded as PNG, whatever extension the file name
                    ' carries. The Using block closes the stream even if Save throws.
                    oImage.Save(oFile, Drawing.Imaging.ImageFormat.Png)
                End Using
            End If
        Catch ex As Exception
            ' Every failure, including the missing-resource case above, reaches the caller as a
            ' CriticalProgramError exception with the original as its InnerException.
            Throw New Exception("CriticalProgramError", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Derives from AxHost because GetIPictureDispFromPicture is a protected shared member of that
    ''' class, and a subclass can call it.
    ''' </summary>
    Private Class BExAxHost
        Inherits AxHost

        Public Sub New()
            ' The base AxHost constructor requires a class ID string, and this one is passed as
            ' given.
            MyBase.New("5C962D71-870D-4F50-A951-9836048CB72A")
        End Sub

        Public Shared Function IPictureDisp(ByVal Image As Drawing.Image) As stdole.IPictureDisp
            ' The helper returns a plain Object. It is cast to the stdole IPictureDisp interface
            ' so COM code can use the result as a picture.
            Return CType(AxHost.GetIPictureDispFromPicture(Image), stdole.IPictureDisp)
        End Function
    End Class

End Class
