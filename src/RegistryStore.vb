Imports System.Drawing.Imaging
Imports System.IO

''' <summary>
''' Converts pictures to and from bytes, and takes pictures of the screen.
''' </summary>
Public NotInheritable Class RegistryStore

    ''' <summary>
    ''' Returns the picture as PNG bytes.
    ''' </summary>
    Public Function ImageToBytes(ByVal img As Image) As Byte()
        Using ms As New MemoryStream()
            img.Save(ms, ImageFormat.Png)
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Returns the picture held in the bytes.
    ''' </summary>
    Public Function BytesToImage(ByVal data As Byte()) As Image
        Return Image.FromStream(New MemoryStream(data))
    End Function

    ''' <summary>
    ''' Returns a picture of the primary screen.
    ''' </summary>
    Public Function CaptureScreen() As Bitmap
        Dim bounds As Rectangle = Screen.PrimaryScreen.Bounds
        Dim bmp As New Bitmap(bounds.Width, bounds.Height)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.CopyFromScreen(bounds.Location, Point.Empty, bounds.Size)
        End Using
        Return bmp
    End Function

End Class
