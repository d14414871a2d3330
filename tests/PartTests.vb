Imports System.Drawing.Imaging

' The C# helper part (003) and the library's string and file helpers that need no host.
Public Class PartTests

    <Fact>
    Public Sub ReplaceColorWithTransparentClearsOnlyTheKeyColour()
        ' A 32-bit ARGB bitmap is used so that alpha exists. Pixel 0 holds the key colour and
        ' pixel 1 holds a control colour that must come through unchanged.
        Using bmp As New Bitmap(2, 1, PixelFormat.Format32bppArgb)
            bmp.SetPixel(0, 0, Color.Red)
            bmp.SetPixel(1, 0, Color.Blue)
            BitmapColorReplacer.ReplaceColorWithTransparent(bmp, Color.Red)
            ' For the cleared pixel only alpha is asserted. The untouched pixel is compared by its
            ' whole ARGB value.
            Assert.Equal(0, bmp.GetPixel(0, 0).A)
            Assert.Equal(Color.Blue.ToArgb(), bmp.GetPixel(1, 0).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub GetPrefixedValueMatchesNameIgnoringCaseAndFallsBack()
        Assert.Equal(10, StringListUtils.GetPrefixedValue(Of Integer)({"size:10"}, "SIZE", 0))
        ' The first entry named size does not parse as Integer, and the test expects the default 7
        ' rather than the later parsable 3.
        Assert.Equal(7, StringListUtils.GetPrefixedValue(Of Integer)({"size:x", "size:3"}, "size", 7))
        Assert.True(StringListUtils.ContainsIgnoreCase({"/Startup"}, "/startup"))
    End Sub

    <Fact>
    Public Sub FileAttributeEditorAppliesAndReverts()
        Dim f As String = Path.GetTempFileName()
        Try
            Dim editor As New FileAttributeEditor(f)
            editor.SetAttribute(FileAttributes.ReadOnly, True)
            editor.Apply()
            Assert.True((File.GetAttributes(f) And FileAttributes.ReadOnly) <> 0)
            editor.Revert()
            Assert.False((File.GetAttributes(f) And FileAttributes.ReadOnly) <> 0)
        Finally
            ' Normal is set first so that the delete still works if an assertion fails while the
            ' file is read-only.
            File.SetAttributes(f, FileAttributes.Normal)
            File.Delete(f)
        End Try
    End Sub

End Class
