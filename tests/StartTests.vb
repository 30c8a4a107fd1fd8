''' <summary>
''' Checks that the main form opens with its title, its own icon, and four images that it shares
''' with tabControl3. It also checks that each tool and list button carries an image.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub MainWindowHasItsIconTabImagesAndButtonImages()
        Using frm As New frmMain()
            frm.Show()
            Assert.Equal("Outlook Contacts Grabber", frm.Text)
            ' Comparing with a new Form's default icon shows that the form sets its own icon.
            Assert.NotSame(New Form().Icon, frm.Icon)
            Assert.Equal(4, frm.ImageList1.Images.Count)
            Assert.Same(frm.ImageList1, frm.tabControl3.ImageList)
            For Each image As Image In {frm.btnSelect.Image, frm.btnPST.Image, frm.btnExtract.Image, frm.Label24.Image,
                                        frm.tlbSave.Image, frm.tlbRemoveSelected.Image, frm.tlbEmptyList.Image,
                                        frm.btnPSTSave.Image, frm.btnPSTRemove.Image, frm.btnPSTEmpty.Image,
                                        frm.btnFilter.Image, frm.btnRemoveFilter.Image}
                Assert.NotNull(image)
            Next
        End Using
    End Sub

End Class
