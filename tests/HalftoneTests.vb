''' <summary>
''' Tests the Halftone filter through Form1 and, in one test, through its drawcircle routine
''' directly. Render writes a 20 by 20 single-colour PNG and points DOGWAFFLE_CANVAS at it, the file
''' Dogwaffle_Class loads when constructed and overwrites in Dog_Refresh; it then clicks Form1's
''' controls and reads the saved canvas back.
''' </summary>
Public Class HalftoneTests
    <Fact>
    Public Sub StartMakesForm1TheMainForm()
        ' MyApplication is made by the VB application framework and is not public, so it is built
        ' by reflection; OnCreateMainForm is what fills MainForm.
        Dim start As Type = GetType(Form1).Assembly.GetType("WindowsApplication1.My.MyApplication")
        Dim application As Object = Activator.CreateInstance(start, True)
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        start.GetMethod("OnCreateMainForm", flags).Invoke(application, Nothing)
        Assert.IsType(Of Form1)(start.GetProperty("MainForm", flags).GetValue(application))
    End Sub

    ' Writes a canvas of one colour, shows Form1, sets the dot size, clicks Render and reads the canvas.
    Private Function Render(ByVal dotSize As Integer, ByVal colour As Color) As Bitmap
        Dim canvas As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".png")
        Using picture As New Bitmap(20, 20)
            Using paint As Graphics = Graphics.FromImage(picture)
                paint.Clear(colour)
            End Using
            picture.Save(canvas, Imaging.ImageFormat.Png)
        End Using
        Environment.SetEnvironmentVariable("DOGWAFFLE_CANVAS", canvas)
        Using window As New Form1()
            window.Show()
            CType(window.Controls("NumericUpDown1"), NumericUpDown).Value = dotSize
            CType(window.Controls("Button1"), Button).PerformClick()
        End Using
        Using result As New Bitmap(canvas)
            ' Copying into a new Bitmap lets the file-backed one be disposed, which releases
            ' GDI+'s lock on the file so File.Delete can succeed.
            Render = New Bitmap(result)
        End Using
        File.Delete(canvas)
    End Function

    <Fact>
    Public Sub RenderDrawsDotsOfTheSourceColourOnWhite()
        Using result As Bitmap = Render(10, Color.FromArgb(200, 0, 0))
            Assert.Equal(Color.FromArgb(200, 0, 0).ToArgb(), result.GetPixel(10, 10).ToArgb())
            Assert.Equal(Color.White.ToArgb(), result.GetPixel(5, 5).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub DotSizeZeroLeavesTheCanvasAsItWas()
        Using result As Bitmap = Render(0, Color.FromArgb(200, 0, 0))
            Assert.Equal(Color.FromArgb(200, 0, 0).ToArgb(), result.GetPixel(5, 5).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub DrawcircleFeathersTheEdgeAndClipsAtTheImageEdge()
        Dim filter As New Form1()
        filter.mainrbuffer2 = New Byte(9, 9) {}
        filter.maingbuffer2 = New Byte(9, 9) {}
        filter.mainbbuffer2 = New Byte(9, 9) {}
        filter.mainrbuffer2(8, 5) = 100
        filter.mainrbuffer2(9, 5) = 100
        ' The disc reaches 2 from (5, 5); the feather 2 more.
        filter.drawcircle(5, 5, 4, 2, 200, 0, 0, 10, 10)
        Assert.Equal(200, filter.mainrbuffer2(5, 5))
        ' (8, 5) lies 3 from the centre, halfway through the feather band from 2 to 4, so 100 +
        ' 0.5 × (200 − 100) gives 150; at distance 4 the weight is 0 and (9, 5) keeps 100.
        Assert.Equal(150, filter.mainrbuffer2(8, 5))
        Assert.Equal(100, filter.mainrbuffer2(9, 5))
        ' Centred on the corner, much of the disc falls outside the 10 by 10 buffers; those pixels
        ' are skipped, but the centre is still painted.
        filter.drawcircle(0, 9, 4, 2, 200, 0, 0, 10, 10)
        Assert.Equal(200, filter.mainrbuffer2(0, 9))
    End Sub
End Class
