' Converts images to and from byte arrays and shrinks bitmaps to fit a requested size, saving the
' result as JPEG. The path overload of ShrinkImage loads a Bitmap and hands it to the Bitmap
' overload, which takes ownership and disposes it. Errors in conversion and shrinking are logged
' to the console and rethrown as a plain Exception with a Spanish message.
Imports System
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging

Namespace BusinessLayer
    Public Class CLS_Image
#Region "Conversiones de imagenes"
        Public Shared Function ConvertImageToByteArray(ByVal ImageToConvert As Image, ByVal FormatOfImage As ImageFormat) As Byte()
            Dim Result As Byte() = Nothing
            Try
                Using MS As New System.IO.MemoryStream()
                    ' Result is the image encoded in FormatOfImage, e.g. PNG file bytes for
                    ' ImageFormat.Png.
                    ImageToConvert.Save(MS, FormatOfImage)
                    Result = MS.ToArray
                End Using
            Catch ex As Exception
                Dim msgError As String = String.Format("Error convirtiendo imagen a arreglo de bytes: {0}", ex.Message)
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try

            Return Result
        End Function

        Public Shared Function GetImageFromByteArray(ByVal ByteArray() As Byte) As Image
            Dim Result As Image

            If ByteArray IsNot Nothing Then
                ' The stream is not disposed here, because GDI+ requires the stream behind
                ' Image.FromStream to stay open while the image is used.
                Dim MS As MemoryStream = New System.IO.MemoryStream(ByteArray)
                Result = Image.FromStream(MS)
            Else
                Result = Nothing
            End If

            Return Result
        End Function
#End Region

#Region "Shrink imagenes"
        Public Shared Function ShrinkImage(ByVal SourceImageFileFullPath As String,
                                           ByVal TargetImageFileFullPath As String,
                                           ByVal DesiredWidth As Integer,
                                           ByVal DesiredHeight As Integer) As Boolean
            ' The other overload disposes the Bitmap built from the file once it has been copied.
            Return ShrinkImage(New System.Drawing.Bitmap(SourceImageFileFullPath),
                               TargetImageFileFullPath,
                               DesiredWidth,
                               DesiredHeight)
        End Function

        ''' <summary>
        ''' Shrink a image from the bitmap
        ''' </summary>
        ''' <param name="SourceImage"></param>
        ''' <param name="TargetImageFileFullPath"></param>
        ''' <param name="DesiredWidth"></param>
        ''' <param name="DesiredHeight"></param>
        ''' <returns></returns>
        Public Shared Function ShrinkImage(ByVal SourceImage As System.Drawing.Bitmap,
                                           ByVal TargetImageFileFullPath As String,
                                           ByVal DesiredWidth As Integer,
                                           ByVal DesiredHeight As Integer) As Boolean

            Try
                ' Copying into a fresh bitmap lets SourceImage be disposed at once, which also
                ' releases any file it was loaded from before the target is saved. The caller's
                ' bitmap cannot be used afterwards.
                Dim SourceBitmap As Bitmap = New Bitmap(SourceImage.Width, SourceImage.Height)

                Dim Grafics As Graphics = Graphics.FromImage(SourceBitmap)
                Grafics.DrawImage(SourceImage, 0, 0, SourceBitmap.Width, SourceBitmap.Height)
                Grafics.Dispose()
                SourceImage.Dispose()

                ' The flags are named inversely: ResizeHeight selects the width ratio and
                ' ResizeWidth selects the height ratio. The branches below never set both.
                Dim ResizeHeight, ResizeWidth As Boolean
                ResizeHeight = False
                ResizeWidth = False

                ' Portrait images, or images narrower than DesiredWidth and taller than
                ' DesiredHeight, are scaled to DesiredHeight; other images wider than DesiredWidth
                ' are scaled to DesiredWidth. Anything else keeps its size.
                If SourceBitmap.Height > SourceBitmap.Width Then
                    ResizeHeight = False
                    ResizeWidth = True
                ElseIf SourceBitmap.Width > DesiredWidth Then
                    ResizeHeight = True
                End If

                If SourceBitmap.Width < DesiredWidth Then
                    ResizeHeight = False
                    If SourceBitmap.Height > DesiredHeight Then
                        ResizeWidth = True
                    End If
                End If


                'Compute factor to shrink the image
                Dim dPercentage As Single = 1
                If SourceBitmap.Width > 0 Then
                    If ResizeHeight Then
                        ' For example, 1600x1200 with DesiredWidth 800 is landscape and wider, so
                        ' the factor is 0.5 and the output is 800x600.
                        dPercentage = CSng(DesiredWidth / SourceBitmap.Width)
                    End If
                End If

                If SourceBitmap.Height > 0 Then
                    If ResizeWidth Then
                        ' For example, 600x900 with DesiredHeight 600 is portrait, so the factor
                        ' is 0.667 and the output is 400x600. A portrait image shorter than
                        ' DesiredHeight is enlarged.
                        dPercentage = CSng(DesiredHeight / SourceBitmap.Height)
                    End If

                End If

                ' CInt rounds to the nearest integer, so 1000x333 at 0.8 gives 800x266. A size
                ' that rounds to 0 makes the Bitmap constructor throw, and that error surfaces
                ' through the catch below.
                Dim TargetBitmap As Bitmap = New Bitmap(CInt(SourceBitmap.Width * dPercentage), CInt(SourceBitmap.Height * dPercentage))
                Dim TargetGrafic As Graphics = Graphics.FromImage(TargetBitmap)
                TargetGrafic.DrawImage(SourceBitmap, 0, 0, TargetBitmap.Width, TargetBitmap.Height)
                Dim Params As New EncoderParameters(1)
                ' Quality 80 on the 0-100 JPEG scale trades some fidelity for a smaller file.
                Params.Param(0) = New EncoderParameter(Imaging.Encoder.Quality, 80L)
                Dim DefaultCodec As ImageCodecInfo = Nothing

                Dim AllCodecs() As ImageCodecInfo = ImageCodecInfo.GetImageEncoders()

                For J As Integer = 0 To AllCodecs.Length - 1
                    ' The encoder is picked by MIME type, so the file is JPEG whatever extension
                    ' TargetImageFileFullPath has.
                    If AllCodecs(J).MimeType = "image/jpeg" Then
                        DefaultCodec = AllCodecs(J)
                        Exit For
                    End If
                Next

                TargetBitmap.Save(TargetImageFileFullPath, DefaultCodec, Params)


                Dim DestBitmap As Bitmap = New Bitmap(TargetImageFileFullPath)
                Dim TargetDestBitmap As Bitmap = New Bitmap(DestBitmap.Width, DestBitmap.Height)

                Dim DestGrafics As Graphics = Graphics.FromImage(TargetDestBitmap)
                DestGrafics.DrawImage(DestBitmap, 0, 0, TargetDestBitmap.Width, TargetDestBitmap.Height)
                DestGrafics.Dispose()

                DestBitmap.Dispose()
                TargetGrafic.Dispose()

                ' The function only ever returns True; every failure leaves through the catch as
                ' an Exception.
                ShrinkImage = True

            Catch ex As Exception
                Dim msgError As String = String.Format("Error redimensionando imagen: {0}", ex.Message)
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try
        End Function
#End Region
    End Class
End Namespace
