' Numbers image file formats consecutively from 0, with bmp first.
Namespace MineLor

    <CLSCompliant(True)>
    Public Enum ImageFormat As Integer
        bmp = 0
        png = 1
        jpg = 2
        gif = 3
        wmf = 4
        emf = 5
        exif = 6
        tiff = 7
    End Enum

End Namespace
