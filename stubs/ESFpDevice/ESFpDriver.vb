' Stand-in for the fingerprint reader's driver (CoESFpDriverLib), a device that is not here.
' What lies on the reader is chosen by the run through environment variables, read at every call:
'   ESFP_READER=off    the reader is unplugged: BindDevice gives 0 and a read gives -1.
'   ESFP_FINGER=name   the finger on the glass; every read is a new press of it. While it is empty
'                      a read waits for a finger, until CancelReadFpImage ends it (result 1).
'   ESFP_PRESS=light   the finger touches the glass with its tip only (a bad press).
Namespace CoESFpDriverLib

    Public Interface IESFpDriver
        Function BindDevice() As Integer
        Function ReadFpImage(ByRef image() As Byte) As Integer
        Sub CancelReadFpImage()
    End Interface

    <ProgId("CoESFpDriverLib.ESFpDriver")>
    Public Class ESFpDriver
        Implements IESFpDriver

        Public Const ImageX As Integer = 256
        Public Const ImageY As Integer = 360

        ' Every object made from the progId drives the one reader, so a cancel sent through any of
        ' them ends the read that is waiting.
        Private Shared cancels As Integer
        Private Shared ReadOnly hand As New Random()

        Private Shared Function Connected() As Boolean
            Return Environment.GetEnvironmentVariable("ESFP_READER") <> "off"
        End Function

        Public Function BindDevice() As Integer Implements IESFpDriver.BindDevice
            Return If(Connected(), 1, 0)
        End Function

        ''' <summary>Fills image with ImageX * ImageY grey bytes, row by row: 0 done, -1 no reader, 1 cancelled.</summary>
        Public Function ReadFpImage(ByRef image() As Byte) As Integer Implements IESFpDriver.ReadFpImage
            Dim started As Integer = cancels
            Do
                If Not Connected() Then Return -1
                Dim finger As String = Environment.GetEnvironmentVariable("ESFP_FINGER")
                If finger <> "" Then
                    Press(finger, Environment.GetEnvironmentVariable("ESFP_PRESS") = "light", image)
                    Return 0
                End If
                If cancels <> started Then Return 1
                Threading.Thread.Sleep(20)
            Loop
        End Function

        Public Sub CancelReadFpImage() Implements IESFpDriver.CancelReadFpImage
            Threading.Interlocked.Increment(cancels)
        End Sub

        ''' <summary>
        ''' Draws the ridges of the named finger: ellipses around a core whose place and shape follow
        ''' from the name. Each press lies a few pixels off and carries its own noise.
        ''' </summary>
        Private Shared Sub Press(ByVal finger As String, ByVal light As Boolean, ByVal image() As Byte)
            Dim seed As Integer = 0
            For Each ch As Char In finger
                seed = (seed * 31 + AscW(ch)) And &HFFFFFF
            Next
            Dim shape As New Random(seed)
            Dim cx As Double = ImageX * (0.3 + 0.4 * shape.NextDouble())
            Dim cy As Double = ImageY * (0.3 + 0.4 * shape.NextDouble())
            Dim a As Double = 0.3 + 1.4 * shape.NextDouble()
            Dim b As Double = 0.3 + 1.4 * shape.NextDouble()
            Dim c As Double = (shape.NextDouble() - 0.5) * Math.Sqrt(a * b)
            cx += hand.Next(-3, 4)
            cy += hand.Next(-3, 4)
            For y As Integer = 0 To ImageY - 1
                For x As Integer = 0 To ImageX - 1
                    Dim u As Double = x - cx, v As Double = y - cy
                    Dim onGlass As Boolean
                    If light Then
                        onGlass = u * u + v * v < 30 * 30
                    Else
                        onGlass = ((x - ImageX / 2) / (ImageX * 0.45)) ^ 2 + ((y - ImageY / 2) / (ImageY * 0.47)) ^ 2 < 1
                    End If
                    Dim grey As Double = 255
                    If onGlass Then
                        Dim r As Double = Math.Sqrt(a * u * u + b * v * v + c * u * v)
                        grey = 128 + 100 * Math.Sin(2 * Math.PI * r / 9) + hand.Next(-25, 26)
                    End If
                    image(y * ImageX + x) = CByte(Math.Max(0, Math.Min(255, grey)))
                Next
            Next
        End Sub
    End Class
End Namespace
