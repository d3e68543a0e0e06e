' Splits a multi-page TIFF into one CCITT Group 4 TIFF file per frame, and runs that split for one
' document row read from an ODBC reader. ProcessMultipageFilesInAdvance reads the row's fields and
' looks up the document's ID and stored page count through SQL. It then creates a per-document
' folder and calls the startPage overload of SplitMultiPageTiff, so the new page files continue
' the existing numbering. Both overloads share the same load, select-frame, clone and save loop.
' The other overload names pages with a hyphen starting at 1, and lets an AnnotationHandler change
' each frame before it is saved.
Imports System.Drawing

Imports System.Drawing.Imaging
Imports System.IO
Imports System.Data.Odbc
Imports System.Data.SqlClient

Namespace ZENRATORImaging
Public Class TIFFUtility


    ''' <summary>
    ''' Writes each frame of multiPageFile into destinationPath as docNumber-0001.tif,
    ''' docNumber-0002.tif and so on, calling annHandler on the active frame first when one is
    ''' given. A missing file does nothing, and a file that cannot be decoded is only logged.
    ''' </summary>
    Public Sub SplitMultiPageTiff(ByVal multiPageFile As String, ByVal docNumber As String, ByVal destinationPath As String, annHandler As AnnotationHandler)
        Dim multiPageImage As Bitmap = Nothing
        Dim pageCount As Integer

        Dim eParams As New EncoderParameters(1)
        Dim tiffEncoder As ImageCodecInfo = Nothing

        ' The trailing backslash lets the loop join the folder and the file name by plain
        ' concatenation.
        If Not destinationPath.EndsWith("\") Then
            destinationPath = destinationPath & "\"
        End If

        For Each myCodec As ImageCodecInfo In ImageCodecInfo.GetImageEncoders()
            If myCodec.MimeType = "image/tiff" Then
                tiffEncoder = myCodec
                Exit For
            End If
        Next

        ' Every page saved below uses this single parameter, CCITT Group 4 compression, which is a
        ' bilevel scheme.
        eParams.Param(0) = New EncoderParameter(System.Drawing.Imaging.Encoder.Compression, CLng(EncoderValue.CompressionCCITT4))

        If File.Exists(multiPageFile) Then
            Try
                ' The whole file is read into a MemoryStream, so the decoded bitmap depends on
                ' that in-memory stream rather than on a handle to multiPageFile.
                multiPageImage = CType(Bitmap.FromStream(New MemoryStream(File.ReadAllBytes(multiPageFile))), Bitmap)
            Catch ex As Exception
                My.Forms.frmMain.WriteLogEntry(docNumber & "> could not open file " & multiPageFile & ". Unable to convert image.")
            End Try

            If Not multiPageImage Is Nothing Then

                Dim pageFileName As String

                pageCount = multiPageImage.GetFrameCount(FrameDimension.Page)
                Try
                    For imageCounter As Integer = 1 To pageCount
                        ' Page numbers are padded to four digits, so frame 3 of document 12345
                        ' becomes 12345-0003.tif; a number above 9999 simply grows wider.
                        pageFileName = docNumber & "-" & imageCounter.ToString.PadLeft(4, "0"c) & ".tif"
                        ' Frames are zero-based while imageCounter starts at 1. The frame selected
                        ' here is what both the handler and the Clone below see.
                        multiPageImage.SelectActiveFrame(FrameDimension.Page, imageCounter - 1)
                        If Not annHandler Is Nothing Then
                            ' Because the bitmap is passed ByRef, a handler may replace
                            ' multiPageImage itself. Later frames, the Clone and the final Dispose
                            ' then act on the replacement.
                            annHandler(multiPageImage, docNumber, imageCounter)
                        End If
                        ' A one-frame copy saved through a stream: libgdiplus (Mono) saves every frame of
                        ' multiPageImage and takes a "\" in a path literally.
                        Using pageStream As New FileStream(destinationPath & pageFileName, FileMode.Create), page As Bitmap = multiPageImage.Clone(New Rectangle(0, 0, multiPageImage.Width, multiPageImage.Height), multiPageImage.PixelFormat)
                            page.Save(pageStream, tiffEncoder, eParams)
                        End Using
                    Next
                Finally
                    ' The decoded image is freed even when a page save throws, and the exception
                    ' still reaches the caller.
                    multiPageImage.Dispose()
                End Try

            End If
        End If
    End Sub

    ''' <summary>
    ''' Same split as the annotating overload, with no handler and with page numbers offset by
    ''' startPage, so pages can follow ones already stored for the document.
    ''' </summary>
    Public Sub SplitMultiPageTiff(ByVal multiPageFile As String, ByVal docNumber As String, ByVal startPage As Integer, ByVal destinationPath As String)
        Dim multiPageImage As Bitmap = Nothing
        Dim pageCount As Integer

        Dim eParams As New EncoderParameters(1)
        Dim tiffEncoder As ImageCodecInfo = Nothing

        If Not destinationPath.EndsWith("\") Then
            destinationPath = destinationPath & "\"
        End If

        For Each myCodec As ImageCodecInfo In ImageCodecInfo.GetImageEncoders()
            If myCodec.MimeType = "image/tiff" Then
                tiffEncoder = myCodec
                Exit For
            End If
        Next

        eParams.Param(0) = New EncoderParameter(System.Drawing.Imaging.Encoder.Compression, CLng(EncoderValue.CompressionCCITT4))

        If File.Exists(multiPageFile) Then
            Try
                multiPageImage = CType(Bitmap.FromStream(New MemoryStream(File.ReadAllBytes(multiPageFile))), Bitmap)
            Catch ex As Exception
                My.Forms.frmMain.WriteLogEntry(docNumber & "> could not open file " & multiPageFile & ". Unable to convert image.")
            End Try

            If Not multiPageImage Is Nothing Then

                Dim pageFileName As String

                pageCount = multiPageImage.GetFrameCount(FrameDimension.Page)
                Try
                    For imageCounter As Integer = 1 To pageCount
                        ' This overload joins with an underscore and numbers from startPage, for
                        ' example 12345_0004.tif for the first frame with startPage 4, while the
                        ' annotating overload uses a hyphen.
                        pageFileName = docNumber & "_" & (startPage + imageCounter - 1).ToString.PadLeft(4, "0"c) & ".tif"
                        multiPageImage.SelectActiveFrame(FrameDimension.Page, imageCounter - 1)
                        ' A one-frame copy saved through a stream: libgdiplus (Mono) saves every frame of
                        ' multiPageImage and takes a "\" in a path literally.
                        Using pageStream As New FileStream(destinationPath & pageFileName, FileMode.Create), page As Bitmap = multiPageImage.Clone(New Rectangle(0, 0, multiPageImage.Width, multiPageImage.Height), multiPageImage.PixelFormat)
                            page.Save(pageStream, tiffEncoder, eParams)
                        End Using
                    Next
                Finally
                    multiPageImage.Dispose()
                End Try

            End If
        End If
    End Sub

    Public Delegate Sub AnnotationHandler(ByRef image As Bitmap, docNumber As String, page As Integer)


    ''' <summary>
    ''' Resolves the source TIFF and the target folder for one reader row, then splits the TIFF. Any
    ''' exception here only sets bImageFileSplitFailed, so the caller has to check that flag.
    ''' </summary>
    Public Sub ProcessMultipageFilesInAdvance(dr As OdbcDataReader, con As SqlConnection, imageFolder As String, Dept As String, iDept As Integer, status As Status)
        Dim sFile As String = String.Empty
        Dim sDocFolder As String = String.Empty
        Dim iDocID As Integer = 0
        Dim iFoundCount As Integer = 0
        Dim iNotFoundCount As Integer = 0
        Dim iStartPage As Integer = 0
        Dim sMultipart As String = String.Empty

        Try
            Dim newFileName As String
            Dim docNumber As String
            Dim bookReel As String
            Dim pageFrame As String
            Dim pages As Integer
            Dim imageDir As String

            newFileName = GetDataField(dr, "publicid")
            docNumber = GetDataField(dr, "instrumentnumber")
            bookReel = GetDataField(dr, "bookreel")
            pageFrame = GetDataField(dr, "pageframe")
            pages = CInt(Val(GetDataField(dr, "pages")))
            imageDir = GetDataField(dr, "imagedirectory")
            ' Joins instrument number, book/reel and page/frame; for example 2020, 12 and 7 give
            ' "202012-7". The same string names the new folder and prefixes every page file.
            Dim fullDocNumber = String.Format("{0}{1}-{2}", docNumber, bookReel, pageFrame)
            iDocID = GetDocID(con, fullDocNumber, iDept)
            ' With 3 pages already stored, startPage is 4, so the first split page is saved as
            ' _0004.tif.
            iStartPage = GetDocPages(con, iDocID) + 1

            sFile = newFileName & ".tif"
            ' imageFolder replaces the whole share prefix, including its trailing backslash, so it
            ' needs a trailing separator of its own.
            Dim sCurrDir As String = imageDir.Replace("\\192.168.1.5\", imageFolder)
            ' Cutting at the last backslash drops the file name and leaves the folder. A path with
            ' no backslash makes Substring throw, which lands in the Catch.
            sCurrDir = sCurrDir.Substring(0, sCurrDir.LastIndexOf("\"))

            ' An empty Dept puts the document folder directly under sCurrDir.
            If Not String.IsNullOrEmpty(Dept) Then Dept = Dept & "\"
            If Not Directory.Exists(sCurrDir & "\" & Dept & fullDocNumber) Then
                Directory.CreateDirectory(sCurrDir & "\" & Dept & fullDocNumber)
            End If
            status.UpdateStatus("Processing multi-page images for document " & fullDocNumber, False)
            ' When publicid.tif is absent, the folder created above stays empty and no flag is
            ' set.
            If File.Exists(sCurrDir & "\" & sFile) Then
                SplitMultiPageTiff(sCurrDir & "\" & sFile, fullDocNumber, iStartPage, sCurrDir & "\" & Dept & fullDocNumber)
            End If

        Catch ex As Exception
            bImageFileSplitFailed = True
        End Try

    End Sub

End Class
End Namespace
