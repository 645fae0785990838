''' <summary>
''' Turns the host application's current image into a colour halftone of round dots and writes the
''' result back to it. DoHalftone fetches the red, green and blue planes through a late-bound COM
''' object, fills three output planes with white, and samples the source on a grid spaced by the
''' chosen dot size. For each sample it calls drawcircle, which paints a dot of that sample's colour
''' into the shared output planes. Darker samples produce larger dots. The output planes are then
''' sent back to the host, and the host refreshes its display.
''' </summary>
Public Class Form1
    Public MainRBuffer(,) As Byte = New Byte(0, 0) {}
    Public MainGBuffer(,) As Byte = New Byte(0, 0) {}
    Public MainBBuffer(,) As Byte = New Byte(0, 0) {}
    Public mainrbuffer2(,) As Byte = New Byte(0, 0) {}
    Public maingbuffer2(,) As Byte = New Byte(0, 0) {}
    Public mainbbuffer2(,) As Byte = New Byte(0, 0) {}
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        DoHalftone()
    End Sub
    Sub DoHalftone()
        Dim dotsize As Single
        dotsize = Convert.ToSingle(NumericUpDown1.Value)
        ' CInt rounds, so a size of 0.4 gives 0 and exits here; this keeps the loop step below
        ' from being zero.
        If CInt(dotsize) < 1 Then Exit Sub

        Dim dogwaffle As Object
        ' The object is late bound, so every Dog_ call is resolved only at runtime.
        dogwaffle = CreateObject("Dogwaffle.Dogwaffle_Class")

        Dim bufferh As Long
        Dim bufferw As Long

        bufferh = dogwaffle.Dog_BufferHeight()
        bufferw = dogwaffle.Dog_BufferWidth()

        ' VB bounds are upper indices, so each plane holds bufferw+1 by bufferh+1 entries; the
        ' three source planes are replaced by the host's arrays just below.
        ReDim MainRBuffer(bufferw, bufferh)
        ReDim MainGBuffer(bufferw, bufferh)
        ReDim MainBBuffer(bufferw, bufferh)
        ReDim mainrbuffer2(bufferw, bufferh)
        ReDim maingbuffer2(bufferw, bufferh)
        ReDim mainbbuffer2(bufferw, bufferh)
        MainRBuffer = dogwaffle.Dog_GetRBuffer
        MainGBuffer = dogwaffle.Dog_GetGBuffer
        MainBBuffer = dogwaffle.Dog_GetBBuffer

        ' Start the output as white, so pixels that no dot reaches stay white.
        For y As Integer = 0 To bufferh - 1
            For x As Integer = 0 To bufferw - 1
                mainrbuffer2(x, y) = 255
                maingbuffer2(x, y) = 255
                mainbbuffer2(x, y) = 255
            Next
        Next


        Dim tempr As Single
        Dim tempg As Single
        Dim tempb As Single
        Dim darkness As Single
        For y As Integer = 0 To bufferh - 1 Step CInt(dotsize)
            For x As Integer = 0 To bufferw - 1 Step CInt(dotsize)
                tempr = MainRBuffer(x, y)
                tempg = MainGBuffer(x, y)
                tempb = MainBBuffer(x, y)

                ' For example, the sample (0, 0, 0) gives darkness 1 and a full dotsize diameter,
                ' while (255, 255, 255) gives 0 and leaves only a faint ring of the sample's own
                ' colour.
                darkness = (tempr + tempg + tempb) / 3 / 255
                darkness = 1 - darkness
                drawcircle(x, y, darkness * dotsize, 2, tempr, tempg, tempb, CInt(bufferw), CInt(bufferh))
            Next
        Next

        ' The host displays nothing new until Dog_Refresh runs after all three planes are set.
        dogwaffle.Dog_SetRbuffer(mainrbuffer2)
        dogwaffle.Dog_SetGbuffer(maingbuffer2)
        dogwaffle.Dog_SetBbuffer(mainbbuffer2)
        dogwaffle.Dog_Refresh()
    End Sub

    ''' <summary>
    ''' The solid disc reaches diameter/2 from (cx, cy), and a feather-wide ring fades into the output
    ''' buffers.
    ''' </summary>
    Sub drawcircle(ByVal cx As Single, ByVal cy As Single, ByVal diameter As Single, ByVal feather As Single, ByVal r As Single, ByVal g As Single, ByVal b As Single, ByVal bufferw As Integer, ByVal bufferh As Integer)

        Dim x1 As Single
        Dim y1 As Single
        ' The box spans the radius plus the feather on each side; for example, centre 10, diameter
        ' 8 and feather 2 gives x from 4 to 17.
        x1 = Int(cx - diameter / 2 - feather)
        y1 = Int(cy - diameter / 2 - feather)
        Dim x2 As Single
        Dim y2 As Single
        x2 = Int(cx + diameter / 2 + feather) + 1.0F
        y2 = Int(cy + diameter / 2 + feather) + 1.0F

        Dim innerR As Single
        Dim innerG As Single
        Dim innerB As Single
        Dim distance As Single
        Dim alpha As Single
        Dim dx As Single
        Dim dy As Single
        For y = y1 To y2
            For x = x1 To x2
                ' Box pixels that fall off the image are skipped, so dots at the edges are
                ' clipped.
                If x >= 0 And x < bufferw And y >= 0 And y < bufferh Then
                    dx = x - cx
                    dy = y - cy
                    distance = Math.Sqrt(dx * dx + dy * dy)
                    If distance <= diameter / 2 Then 'inside the circle
                        innerR = r
                        innerG = g
                        innerB = b
                    Else                             'outside the circle
                        innerR = mainrbuffer2(x, y)
                        innerG = maingbuffer2(x, y)
                        innerB = mainbbuffer2(x, y)
                    End If
                    ' Beyond the ring, the pixel keeps its existing output value, so neighbouring
                    ' dots are not erased.
                    If distance > diameter / 2 And distance < diameter / 2 + feather Then
                        ' Alpha falls from 1 at the disc edge to 0 at diameter/2 + feather; for
                        ' example, feather 2 at 1 pixel past the edge gives (2 - 1) / 2 = 0.5.
                        alpha = (feather - (distance - diameter / 2)) / feather
                        innerR = r * alpha + innerR * (1.0F - alpha)
                        innerG = g * alpha + innerG * (1.0F - alpha)
                        innerB = b * alpha + innerB * (1.0F - alpha)
                    End If
                    ' Assigning a Single to a Byte rounds to the nearest integer.
                    mainrbuffer2(x, y) = innerR
                    maingbuffer2(x, y) = innerG
                    mainbbuffer2(x, y) = innerB
                End If
            Next
        Next
    End Sub
End Class
