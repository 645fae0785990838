' Stand-in for the paint program that the Halftone filter works in: not that program, only the
' members of its automation object that Form1.DoHalftone calls. Its open picture is the image file
' named by the environment variable DOGWAFFLE_CANVAS, and Dog_Refresh writes the result back there.
Public Class Dogwaffle_Class
    Private ReadOnly canvasPath As String = Environment.GetEnvironmentVariable("DOGWAFFLE_CANVAS")
    Private ReadOnly format As Imaging.ImageFormat
    Private ReadOnly width As Integer
    Private ReadOnly height As Integer
    Private red(,) As Byte
    Private green(,) As Byte
    Private blue(,) As Byte

    Public Sub New()
        Using picture As New Bitmap(canvasPath)
            format = picture.RawFormat
            width = picture.Width
            height = picture.Height
            ReDim red(width - 1, height - 1)
            ReDim green(width - 1, height - 1)
            ReDim blue(width - 1, height - 1)
            For y As Integer = 0 To height - 1
                For x As Integer = 0 To width - 1
                    Dim pixel As Color = picture.GetPixel(x, y)
                    red(x, y) = pixel.R
                    green(x, y) = pixel.G
                    blue(x, y) = pixel.B
                Next
            Next
        End Using
    End Sub

    Public Function Dog_BufferWidth() As Integer
        Return width
    End Function

    Public Function Dog_BufferHeight() As Integer
        Return height
    End Function

    Public Function Dog_GetRBuffer() As Byte(,)
        Return red
    End Function

    Public Function Dog_GetGBuffer() As Byte(,)
        Return green
    End Function

    Public Function Dog_GetBBuffer() As Byte(,)
        Return blue
    End Function

    Public Sub Dog_SetRbuffer(ByVal buffer(,) As Byte)
        red = buffer
    End Sub

    Public Sub Dog_SetGbuffer(ByVal buffer(,) As Byte)
        green = buffer
    End Sub

    Public Sub Dog_SetBbuffer(ByVal buffer(,) As Byte)
        blue = buffer
    End Sub

    ' Only x < width and y < height of the kept buffers count: DoHalftone hands larger ones.
    Public Sub Dog_Refresh()
        Using picture As New Bitmap(width, height)
            For y As Integer = 0 To height - 1
                For x As Integer = 0 To width - 1
                    picture.SetPixel(x, y, Color.FromArgb(red(x, y), green(x, y), blue(x, y)))
                Next
            Next
            picture.Save(canvasPath, format)
        End Using
    End Sub
End Class
