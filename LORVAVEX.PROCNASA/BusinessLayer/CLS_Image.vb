Imports System.Drawing.Imaging
Imports System.IO

Namespace BusinessLayer

    ''' <summary>Image helpers (menu icons are stored as bytes).</summary>
    Public Class CLS_Image

        ''' <summary>The image encoded in the given format; Nothing for no image.</summary>
        Public Shared Function ConvertImageToByteArray(image As Image, format As ImageFormat) As Byte()
            If image Is Nothing Then Return Nothing
            Using stream As New MemoryStream()
                image.Save(stream, format)
                Return stream.ToArray()
            End Using
        End Function

    End Class

End Namespace
