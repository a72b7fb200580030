' Stand-in for the XnaFan.ImageComparison library, which no package registry serves: only the member
' the service calls (namespace XnaFan.ImageComparison comes from the RootNamespace).
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Runtime.CompilerServices

Public Module ExtensionMethods
    ''' <summary>
    ''' Share (0 to 1) of the pixels whose grey levels (0-255) differ by more than threshold when both
    ''' images are drawn over white and scaled to 16x16 greyscale.
    ''' </summary>
    <Extension()>
    Public Function PercentageDifference(img1 As Image, img2 As Image, Optional threshold As Byte = 3) As Single
        Dim a = GetGreys(img1), b = GetGreys(img2), n = 0
        For i = 0 To a.Length - 1
            If Math.Abs(a(i) - b(i)) > threshold Then n += 1
        Next
        Return CSng(n / a.Length)
    End Function

    Private Function GetGreys(img As Image) As Integer()
        Dim greys(255) As Integer
        Using full As New Bitmap(img.Width, img.Height), bmp As New Bitmap(16, 16)
            Using g = Graphics.FromImage(full)
                g.Clear(Color.White)
                g.DrawImage(img, 0, 0, img.Width, img.Height)
            End Using
            ' The drawing alone: the box around the pixels that are not near white.
            Dim x0 = full.Width, y0 = full.Height, x1 = -1, y1 = -1
            For y = 0 To full.Height - 1
                For x = 0 To full.Width - 1
                    If full.GetPixel(x, y).GetBrightness() < 0.8 Then
                        x0 = Math.Min(x0, x) : y0 = Math.Min(y0, y) : x1 = Math.Max(x1, x) : y1 = Math.Max(y1, y)
                    End If
                Next
            Next
            If x1 < 0 Then x0 = 0 : y0 = 0 : x1 = full.Width - 1 : y1 = full.Height - 1
            Using g = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                g.InterpolationMode = InterpolationMode.HighQualityBicubic
                g.DrawImage(full, New Rectangle(0, 0, 16, 16), New Rectangle(x0, y0, x1 - x0 + 1, y1 - y0 + 1), GraphicsUnit.Pixel)
            End Using
            For i = 0 To 255
                Dim c = bmp.GetPixel(i Mod 16, i \ 16)
                greys(i) = (c.R * 30 + c.G * 59 + c.B * 11) \ 100
            Next
        End Using
        Return greys
    End Function
End Module
