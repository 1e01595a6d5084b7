Option Strict On
Imports System.Drawing.Imaging
Imports System.IO

Namespace Common.VB.Classes
    ''' <summary>
    ''' Bilddateien bzw. Images verarbeiten und Eigenschaften ermitteln (z.B. Dauer, Bild-Abmessungen)
    ''' </summary>
    Public Class ImageHelper
        ''' <summary>
        ''' Dateiendung liefern
        ''' </summary>
        ''' <param name="pImageFormat">Format der Bildausgabedatei</param>
        ''' <returns>Endung inkl. Punkt</returns>
        Public Shared Function GetFileExt(pImageFormat As ImageFormat) As String
            Try
                ' Takes the first pattern of the matching encoder, so "*.BMP;*.DIB;*.RLE" gives
                ' ".bmp".
                Return ImageCodecInfo.GetImageEncoders _
                    .FirstOrDefault(Function(ici) ici.FormatID = pImageFormat.Guid).FilenameExtension _
                    .Split({";"c}, StringSplitOptions.RemoveEmptyEntries).First.Trim("*"c).ToLower
            Catch ex As Exception
                ' With no matching encoder, FirstOrDefault returns Nothing and the chain throws.
                ' The fallback is the format's ToString, lowercased, behind a dot.
                Return "." & pImageFormat.ToString.ToLower
            End Try
        End Function

        ''' <summary>
        ''' JPEGQualität
        ''' </summary>
        ''' <param name="pimgImage">Ausgangs-Bild</param>
        ''' <param name="pstrOutPutFile">Ausgabedatei</param>
        ''' <param name="pintQualitiy">Qualität zwischen 0 und 100</param>
        Public Shared Sub JPEGCompression(ByVal pimgImage As Image, ByVal pstrOutPutFile As String, ByVal pintQualitiy As Integer)
            ' Bild als JPEG mit Komprimierung speichern
            Dim jgpEncoder As ImageCodecInfo() = ImageCodecInfo.GetImageEncoders()
            Dim myEncoderParameters As New EncoderParameters(1)
            ' CLng selects the Long overload, which the quality parameter expects.
            myEncoderParameters.Param(0) = New EncoderParameter(Encoder.Quality, CLng(pintQualitiy))
            ' The encoder is picked by its position in the list from GetImageEncoders, not by
            ' format or file extension.
            pimgImage.Save(pstrOutPutFile, jgpEncoder(1), myEncoderParameters)
        End Sub

        ''' <summary>
        ''' Versucht die Datei auf Maxmimum zu komprimieren. Wenn das nicht gelingt, wird 0 zurückgegeben
        ''' </summary>
        ''' <param name="pstrFileName">Vollständiger Pfad inkl. Dateinamen, wenn Komprimierung erfolgreich, Dateiname der komprimierten Datei, sonst unverändert</param>
        ''' <param name="plngMaxByteSize">Maximum der Dateigröße in Bytes</param>
        ''' <returns>Dateigröße in Bytes, 0 bei Fehler</returns>
        Public Shared Function KompGraphFile(ByRef pstrFileName As String, ByVal plngMaxByteSize As Long, Optional ByVal pstrDestPath As String = "") As Long
            Dim strDestPath As String
            Dim strDestFile As String

            Dim objFileInfo As New System.IO.FileInfo(pstrFileName)

            If String.IsNullOrEmpty(pstrDestPath) Then
                strDestPath = objFileInfo.DirectoryName
            Else
                strDestPath = pstrDestPath
            End If

            ' A file already below the limit is returned untouched with its own length, and
            ' pstrFileName stays unchanged. A file exactly at the limit is still recompressed.
            If objFileInfo.Length < plngMaxByteSize Then
                ' Datei passt in das Maximum
                Return objFileInfo.Length
            Else
                Using bm As New Bitmap(pstrFileName)
                    ' Progressiv komprimieren, bis die Datei klein genug ist
                    For i As Integer = 100 To 10 Step -10
                        ' Each attempt gets a new GUID name in the target folder, so the source
                        ' file is never overwritten and stays in place.
                        strDestFile = strDestPath
                        If strDestFile.EndsWith("\") = False Then
                            strDestFile &= "\"
                        End If
                        strDestFile &= System.Guid.NewGuid().ToString & GetFileExt(ImageFormat.Jpeg)

                        ' Steps run at 100, 90 and on down to 10 percent of the original size,
                        ' always saved at quality 100. At step 70 an image of 2000 x 1500 becomes
                        ' 1400 x 1050.
                        Using imgResize As Bitmap = PicResizeByPercent(bm, CShort(i))
                            JPEGCompression(imgResize, strDestFile, 100)
                        End Using

                        If System.IO.File.Exists(strDestFile) Then
                            Dim objFileInfo2 As New System.IO.FileInfo(strDestFile)

                            ' The 10 percent step is accepted even if still too large, so the
                            ' returned length can exceed plngMaxByteSize.
                            If objFileInfo2.Length < plngMaxByteSize Or i <= 10 Then
                                ' Neue komprimierte Datei ist klein genug oder maximale Komprimierung erreicht: OK
                                pstrFileName = strDestFile
                                Return objFileInfo2.Length
                            Else
                                ' Neue komprimierte Datei noch zu groß: Komprimierte Datei löschen und nächste Komprimierungsstufe verwenden
                                System.IO.File.Delete(strDestFile)
                            End If
                        End If
                    Next
                End Using
                ' Reached only if no attempt produced a file. Exceptions from loading or saving
                ' are not caught and go to the caller.
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Vorhandenes Image skalieren
        ''' </summary>
        ''' <param name="pimgSourceImage">Vorhandenes Bild</param>
        ''' <param name="pshoPercent">Größe in Prozentvorgabe bezogen auf die Originalgröße</param>
        ''' <returns>Neues Image</returns>
        Public Shared Function PicResizeByPercent(ByVal pimgSourceImage As System.Drawing.Image, ByVal pshoPercent As Short) As System.Drawing.Bitmap
            ' Neue Breite und Höhe aus dem Prozentsatz berechnen
            Dim mfltWidthNew As Integer = CInt(pshoPercent / 100 * pimgSourceImage.Width)
            ' CInt rounds half to even, so 50 percent of 1001 pixels gives 500. A side that rounds
            ' to 0 makes the Bitmap constructor throw.
            Dim mfltHeightNew As Integer = CInt(pshoPercent / 100 * pimgSourceImage.Height)

            ' Neues Image mit berechneten Maßen erstellen
            Dim mbmpNewImage As New System.Drawing.Bitmap(mfltWidthNew, mfltHeightNew)

            ' Graphics erstellen
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(mbmpNewImage)
                ' Qualität austeigern
                g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic

                ' Image mit Graphics verändern
                g.DrawImage(pimgSourceImage, New System.Drawing.Rectangle(0, 0, mfltWidthNew, mfltHeightNew))
            End Using

            ' The caller owns the new bitmap and must dispose it.
            Return mbmpNewImage
        End Function

        ''' <summary>
        ''' Bild verkleinern
        ''' </summary>
        ''' <param name="pstrSrcImage">Vollständiger Pfad des Quell-Bildes</param>
        ''' <param name="pstrTargetImage">Vollständiger Pfad des Ziel-Bildes, Erweiterung wird auf pstrSrcImage standardisiert</param>
        ''' <param name="pintMaxWidth">Maximaler Breite des Ziel-Bildes in Pixeln</param>
        ''' <param name="pintMaxHeight">Maximale Höhe des Ziel-Bildes in Pixeln</param>
        ''' <param name="pImageFormat">Format des Ziel-Bildes</param>
        ''' <returns>Wenn ResizeImage() erfolgreich war, Inhalt des Strings ist pstrTargetImage mit der Endung des Quell-Bildes, sonst leerer String</returns>
        Public Shared Function ResizeImage(ByVal pstrSrcImage As String, ByVal pstrTargetImage As String, ByVal pintMaxWidth As Integer, ByVal pintMaxHeight As Integer, ByVal pImageFormat As ImageFormat) As String
            Dim strTargetImage As String = ""
            Using bm As New Bitmap(pstrSrcImage)
                ' Skalierungsverhältnis ermitteln
                Dim dblRatio As Double = 0.0R
                ' The smaller ratio of both limits wins, and a limit of 0 or less means no limit.
                ' An image of 4000 x 3000 with a max width of 1000 gives ratio 0.25 and 1000 x 750.
                If pintMaxWidth > 0 And bm.Width > pintMaxWidth Then
                    dblRatio = pintMaxWidth / bm.Width
                End If
                If pintMaxHeight > 0 And bm.Height * If(dblRatio = 0.0R, 1.0R, dblRatio) > pintMaxHeight Then
                    dblRatio = pintMaxHeight / bm.Height
                End If

                ' A ratio of 0 means no limit was exceeded, and the file is then copied unchanged.
                If Not dblRatio = 0.0R Then
                    Dim intWidth As Integer = CType(dblRatio * bm.Width, Integer)
                    Dim intHeight As Integer = CType(dblRatio * bm.Height, Integer)

                    ' Neue Grafik anlegen
                    Using resizedImage As Bitmap = New Bitmap(intWidth, intHeight)

                        ' Alte Grafik skalieren und auf neuer Grafik darstellen
                        Using g As Graphics = Graphics.FromImage(resizedImage)
                            g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                            g.DrawImage(bm, New Rectangle(0, 0, intWidth, intHeight), New Rectangle(0, 0, bm.Width, bm.Height), GraphicsUnit.Pixel)
                        End Using

                        ' Neue Grafik abspeichern
                        Dim strFileExt As String = GetFileExt(pImageFormat)
                        ' The resized file takes the extension of pImageFormat and the copy below
                        ' takes that of the source, so the returned path may differ from
                        ' pstrTargetImage.
                        strTargetImage = System.IO.Path.GetDirectoryName(pstrTargetImage) & "\" & System.IO.Path.GetFileNameWithoutExtension(pstrTargetImage) & strFileExt
                        resizedImage.Save(strTargetImage, pImageFormat)
                    End Using
                Else
                    ' Kopie vom Original erstellen.
                    Dim strFileExt As String = System.IO.Path.GetExtension(pstrSrcImage)
                    strTargetImage = System.IO.Path.GetDirectoryName(pstrTargetImage) & "\" & System.IO.Path.GetFileNameWithoutExtension(pstrTargetImage) & strFileExt
                    ' An existing target file is overwritten.
                    File.Copy(pstrSrcImage, strTargetImage, True)
                End If
            End Using
            Return strTargetImage
        End Function
    End Class
End Namespace
