' Stand-in for the fingerprint algorithm library (CoESFpAppLib) that comes with the reader.
' A feature is the ridge orientation of each 16 x 16 block of the image (1..180 degrees, 0 where
' no ridges lie); a template merges three features; a match compares orientations block by block.
Imports CoESFpDriverLib

Namespace CoESFpAppLib

    Public Interface IESFpApp
        Sub GetSize(ByRef imageX As Integer, ByRef imageY As Integer, ByRef templateSize As Integer)
        Sub SaveFpImageToFile(ByVal image() As Byte, ByVal path As String)
        Function GetFpFeatureFromImage(ByVal image() As Byte, ByVal feature() As Byte) As Integer
        Function GetFpTemplate(ByVal features() As Byte, ByVal template() As Byte) As Integer
        Function MatchFpFeatures(ByVal templates() As Byte, ByVal count As Integer, ByVal feature() As Byte) As Integer
    End Interface

    <ProgId("CoESFpAppLib.ESFpApp")>
    Public Class ESFpApp
        Implements IESFpApp

        Private Const TemplateSize As Integer = 512
        Private Const Block As Integer = 16
        Private Const Cols As Integer = ESFpDriver.ImageX \ Block
        Private Const Rows As Integer = ESFpDriver.ImageY \ Block
        ' A feature needs ridges in this many blocks; two agree where this share of their common
        ' blocks differs by no more than MaxTurn degrees.
        Private Const MinBlocks As Integer = 100
        Private Const MinShare As Double = 0.8
        Private Const MaxTurn As Integer = 15

        Public Sub GetSize(ByRef imageX As Integer, ByRef imageY As Integer, ByRef templateSize As Integer) Implements IESFpApp.GetSize
            imageX = ESFpDriver.ImageX
            imageY = ESFpDriver.ImageY
            templateSize = ESFpApp.TemplateSize
        End Sub

        ''' <summary>Writes the image as an 8-bit grey BMP.</summary>
        Public Sub SaveFpImageToFile(ByVal image() As Byte, ByVal path As String) Implements IESFpApp.SaveFpImageToFile
            Dim w As Integer = ESFpDriver.ImageX, h As Integer = ESFpDriver.ImageY
            Dim stride As Integer = (w + 3) And Not 3
            Using bw As New IO.BinaryWriter(IO.File.Create(path))
                bw.Write(New Byte() {66, 77})
                bw.Write(54 + 1024 + stride * h)
                bw.Write(0)
                bw.Write(54 + 1024)
                For Each n As Integer In {40, w, h}
                    bw.Write(n)
                Next
                bw.Write(CShort(1))
                bw.Write(CShort(8))
                For Each n As Integer In {0, stride * h, 2835, 2835, 256, 0}
                    bw.Write(n)
                Next
                For i As Integer = 0 To 255
                    bw.Write(New Byte() {CByte(i), CByte(i), CByte(i), 0})
                Next
                For y As Integer = h - 1 To 0 Step -1
                    bw.Write(image, y * w, w)
                    bw.Write(New Byte(stride - w - 1) {})
                Next
            End Using
        End Sub

        ''' <summary>1 when the image holds enough ridges, else 0.</summary>
        Public Function GetFpFeatureFromImage(ByVal image() As Byte, ByVal feature() As Byte) As Integer Implements IESFpApp.GetFpFeatureFromImage
            Dim w As Integer = ESFpDriver.ImageX
            Dim found As Integer = 0
            For i As Integer = 0 To Rows * Cols - 1
                Dim sum As Double = 0, sumSq As Double = 0, gxx As Double = 0, gxy As Double = 0
                For y As Integer = (i \ Cols) * Block To (i \ Cols) * Block + Block - 1
                    For x As Integer = (i Mod Cols) * Block To (i Mod Cols) * Block + Block - 1
                        Dim p As Double = image(y * w + x)
                        sum += p
                        sumSq += p * p
                        If x > 0 AndAlso x < w - 1 AndAlso y > 0 AndAlso y < ESFpDriver.ImageY - 1 Then
                            Dim gx As Double = CDbl(image(y * w + x + 1)) - image(y * w + x - 1)
                            Dim gy As Double = CDbl(image((y + 1) * w + x)) - image((y - 1) * w + x)
                            gxx += gx * gx - gy * gy
                            gxy += 2 * gx * gy
                        End If
                    Next
                Next
                Dim mean As Double = sum / (Block * Block)
                feature(i) = 0
                If sumSq / (Block * Block) - mean * mean > 900 Then
                    ' Ridges run across the mean gradient.
                    feature(i) = ToByte(Math.Atan2(gxy, gxx) * 90 / Math.PI + 90)
                    found += 1
                End If
            Next
            Return If(found >= MinBlocks, 1, 0)
        End Function

        ''' <summary>
        ''' Merges three features lying back to back in equal slots. 1 when the three presses agree
        ''' with the merged template, else 0.
        ''' </summary>
        Public Function GetFpTemplate(ByVal features() As Byte, ByVal template() As Byte) As Integer Implements IESFpApp.GetFpTemplate
            Dim slot As Integer = features.Length \ 3
            For i As Integer = 0 To Rows * Cols - 1
                Dim sx As Double = 0, sy As Double = 0, n As Integer = 0
                For k As Integer = 0 To 2
                    Dim d As Integer = features(k * slot + i) - 1
                    If d >= 0 Then
                        sx += Math.Cos(d * Math.PI / 90)
                        sy += Math.Sin(d * Math.PI / 90)
                        n += 1
                    End If
                Next
                template(i) = If(n >= 2, ToByte(Math.Atan2(sy, sx) * 90 / Math.PI), CByte(0))
            Next
            For k As Integer = 0 To 2
                If Not Agree(template, 0, features, k * slot) Then Return 0
            Next
            Return 1
        End Function

        ''' <summary>
        ''' Templates lie back to back in count equal slots. Gives the index of the first template
        ''' that the feature agrees with, or -1.
        ''' </summary>
        Public Function MatchFpFeatures(ByVal templates() As Byte, ByVal count As Integer, ByVal feature() As Byte) As Integer Implements IESFpApp.MatchFpFeatures
            For k As Integer = 0 To count - 1
                If Agree(templates, k * (templates.Length \ count), feature, 0) Then Return k
            Next
            Return -1
        End Function

        Private Shared Function Agree(ByVal a() As Byte, ByVal atA As Integer, ByVal b() As Byte, ByVal atB As Integer) As Boolean
            Dim common As Integer = 0, near As Integer = 0
            For i As Integer = 0 To Rows * Cols - 1
                If a(atA + i) > 0 AndAlso b(atB + i) > 0 Then
                    Dim turn As Integer = Math.Abs(CInt(a(atA + i)) - b(atB + i))
                    common += 1
                    If Math.Min(turn, 180 - turn) <= MaxTurn Then near += 1
                End If
            Next
            Return common >= MinBlocks AndAlso near >= MinShare * common
        End Function

        ''' <summary>An angle in degrees as 1..180.</summary>
        Private Shared Function ToByte(ByVal degrees As Double) As Byte
            Return CByte((CInt(Math.Round(degrees)) Mod 180 + 180) Mod 180 + 1)
        End Function
    End Class
End Namespace
