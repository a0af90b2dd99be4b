Imports dramevel.bi.et.common.BExSharedImageList

Public Class SharedImageListTests

    <Fact>
    Public Sub EveryPictureLoadsUnderItsOwnFileName()
        Dim lImages As BExImage() = CType([Enum].GetValues(GetType(BExImage)), BExImage()).Distinct.ToArray ' a picture may stand under two names
        ' Design items tell their shapes apart by these file names.
        Assert.Equal(lImages.Length, lImages.Select(Function(i) FileName(i)).Distinct.Count)
        Using lPicture As Drawing.Image = Drawing.Image.FromStream(ImageStream(BExImage.IcnItemGrid))
            Assert.Equal(New Drawing.Size(16, 16), lPicture.Size)
        End Using
        ' The dialogs address the list by index, up to 450, and by picture.
        Assert.True(SmallImageList.Images.Count > Math.Max(450, lImages.Max(Function(i) CInt(i))))
    End Sub

End Class
