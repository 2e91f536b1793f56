' A plain stand-in for the DocuWorks host program: a document is a text file with one line per page naming the
' source image, its frame, pixel size, the create options (paper, zoom, fit, compress) and the page's rotation.
' Images are read and split through System.Drawing; an image PDF gives a page per "/Type /Page" object.
Imports System.Drawing.Imaging
Imports System.Text.RegularExpressions
Imports TechnoStyle.DocuWorksAPI

Namespace Global.TechnoStyle
    Public Class DocuWorks
        Friend Const DocumentHeader As String = "DocuWorks stand-in document"
        Private Const StandInVersion As String = "9.1.0"
        ' Standard papers for FITDEF, smallest first, as short × long side in 1/100 mm: A5 B5 A4 B4 A3.
        Private Shared ReadOnly mPapers As Integer()() = {New Integer() {14800, 21000}, New Integer() {18200, 25700}, _
            New Integer() {21000, 29700}, New Integer() {25700, 36400}, New Integer() {29700, 42000}}

        ''' <summary>Width and Height give the image's size in 1/100 mm from its pixels and the resolution set when they are read.</summary>
        Public Class ImageInfo
            Friend PixelWidth As Integer
            Friend PixelHeight As Integer
            Public HorizontalResolution As Single
            Public VerticalResolution As Single

            Public ReadOnly Property Width As XdwValue
                Get
                    Return New XdwValue(Nothing, CInt(PixelWidth * 2540 / Dpi(HorizontalResolution)))
                End Get
            End Property

            Public ReadOnly Property Height As XdwValue
                Get
                    Return New XdwValue(Nothing, CInt(PixelHeight * 2540 / Dpi(VerticalResolution)))
                End Get
            End Property
        End Class

        Public Shared ReadOnly Property IsInstalled As Boolean
            Get
                Return True
            End Get
        End Property

        Public Shared Function Version() As String
            Return StandInVersion
        End Function

        Public Shared Function CheckVersion(ByVal vMajor As Integer, ByVal vMinor As Integer, ByVal vBuild As Integer) As Boolean
            Return New System.Version(StandInVersion) >= New System.Version(vMajor, vMinor, vBuild)
        End Function

        Public Shared Function ImageInformation(ByVal vPath As String) As ImageInfo
            Using lImage As Image = OpenImage(vPath, "ImageInformation")
                Return New ImageInfo With {.HorizontalResolution = lImage.HorizontalResolution, .VerticalResolution = lImage.VerticalResolution, _
                                           .PixelWidth = lImage.Width, .PixelHeight = lImage.Height}
            End Using
        End Function

        ''' <summary>Writes each frame of the image as a single-frame TIFF into vFolder and returns their paths.</summary>
        Public Shared Function SplitImage(ByVal vPath As String, ByVal vFolder As String) As String()
            Dim lPaths As New List(Of String)
            Using lImage As Image = OpenImage(vPath, "SplitImage")
                For lFrame As Integer = 0 To FrameCount(lImage) - 1
                    If lFrame > 0 Then lImage.SelectActiveFrame(FrameDimension.Page, lFrame)
                    Dim lPath As String = Path.Combine(vFolder, Path.GetFileNameWithoutExtension(vPath) & "_" & (lFrame + 1).ToString("0000") & ".tif")
                    Using lPage As New Bitmap(lImage)
                        lPage.SetResolution(Dpi(lImage.HorizontalResolution), Dpi(lImage.VerticalResolution))
                        SaveTiff(lPath, {lPage})
                    End Using
                    lPaths.Add(lPath)
                Next
            End Using
            Return lPaths.ToArray
        End Function

        ''' <summary>Writes a document with a page per frame of the image (a page per page of an image PDF).</summary>
        Public Shared Sub CreateDocumentFromImageFile(ByVal vImage As String, ByVal vXdw As String, ByVal vOption As XDW_CREATE_OPTION_EX2)
            Dim lLines As New List(Of String)
            If Path.GetExtension(vImage).ToUpper = ".PDF" Then
                Dim lText As String = File.ReadAllText(vImage, Encoding.GetEncoding(28591))
                Dim lCount As Integer = Regex.Matches(lText, "/Type\s*/Page(?![A-Za-z])").Count
                Dim lBox As Match = Regex.Match(lText, "/MediaBox\s*\[\s*(-?[\d.]+)\s+(-?[\d.]+)\s+(-?[\d.]+)\s+(-?[\d.]+)")
                If lCount = 0 OrElse Not lBox.Success Then
                    Throw New DocuWorksException("イメージPDFのページを読み取れません。", vImage, "DocuWorks", "CreateDocumentFromImageFile")
                End If
                ' PDF points (1/72 inch) to 1/100 mm.
                Dim lW As Integer = CInt((Val(lBox.Groups(3).Value) - Val(lBox.Groups(1).Value)) * 2540 / 72)
                Dim lH As Integer = CInt((Val(lBox.Groups(4).Value) - Val(lBox.Groups(2).Value)) * 2540 / 72)
                For lPage As Integer = 0 To lCount - 1
                    lLines.Add(PageLine(vImage, lPage, 0, 0, lW, lH, vOption))
                Next
            Else
                Using lImage As Image = OpenImage(vImage, "CreateDocumentFromImageFile")
                    For lFrame As Integer = 0 To FrameCount(lImage) - 1
                        If lFrame > 0 Then lImage.SelectActiveFrame(FrameDimension.Page, lFrame)
                        lLines.Add(PageLine(vImage, lFrame, lImage.Width, lImage.Height, CInt(lImage.Width * 2540 / Dpi(lImage.HorizontalResolution)), _
                                            CInt(lImage.Height * 2540 / Dpi(lImage.VerticalResolution)), vOption))
                    Next
                End Using
            End If
            WriteDocument(vXdw, lLines)
        End Sub

        ''' <summary>Writes one document holding the pages of vFiles in order.</summary>
        Public Shared Sub MergeDocumentFiles(ByVal vFiles As String(), ByVal vOut As String)
            Dim lLines As New List(Of String)
            For Each lFile As String In vFiles
                lLines.AddRange(ReadDocument(lFile, "MergeDocumentFiles"))
            Next
            WriteDocument(vOut, lLines)
        End Sub

        ''' <summary>
        ''' This stub ignores vOpenMode, vOption and vPassword and opens any file that ReadDocument
        ''' accepts. The DocuWorks API opens a document in the given mode and needs the password to
        ''' open a protected one.
        ''' </summary>
        Public Function OpenDocument(ByVal vPath As String, ByVal vOpenMode As Object, ByVal vOption As Object, ByVal vPassword As String) As DocuWorksDocument
            Return New DocuWorksDocument(vPath, ReadDocument(vPath, "OpenDocument"))
        End Function

        ' Sizes the page: FIT keeps the image size, FITDEF takes the smallest standard paper in the image's
        ' orientation that holds it within 1 mm (else A3 with the image shrunk), USERDEF the given paper and zoom, USERDEF_FIT
        ' the given paper with the image zoomed to fit it. Images of 1/100 mm size vW × vH.
        Private Shared Function PageLine(ByVal vSource As String, ByVal vFrame As Integer, ByVal vPixelW As Integer, ByVal vPixelH As Integer, _
                                         ByVal vW As Integer, ByVal vH As Integer, ByVal vOption As XDW_CREATE_OPTION_EX2) As String
            Dim lPaperW As Integer = vW, lPaperH As Integer = vH, lZoom As Integer = 100000
            Select Case vOption.FitImage.Value
                Case XDW_CREATE.XDW_CREATE_FITDEF
                    Dim lLandscape As Boolean = vW > vH
                    Dim lPaper As Integer() = mPapers.FirstOrDefault(Function(p) p(0) + 100 >= Math.Min(vW, vH) AndAlso p(1) + 100 >= Math.Max(vW, vH))
                    If lPaper Is Nothing Then lPaper = mPapers(mPapers.Length - 1)
                    lPaperW = If(lLandscape, lPaper(1), lPaper(0))
                    lPaperH = If(lLandscape, lPaper(0), lPaper(1))
                    lZoom = CInt(Math.Min(100000, Math.Min(lPaperW / vW, lPaperH / vH) * 100000))
                Case XDW_CREATE.XDW_CREATE_USERDEF
                    lPaperW = vOption.Width.Value : lPaperH = vOption.Height.Value : lZoom = vOption.ZoomDetail.Value
                Case XDW_CREATE.XDW_CREATE_USERDEF_FIT
                    lPaperW = vOption.Width.Value : lPaperH = vOption.Height.Value
                    lZoom = CInt(Math.Min(lPaperW / vW, lPaperH / vH) * 100000)
            End Select
            Return String.Join(vbTab, "page", "source=" & vSource, "frame=" & vFrame, "pixels=" & vPixelW & "x" & vPixelH, _
                               "paper=" & lPaperW & "x" & lPaperH, "zoom=" & lZoom, "fit=" & vOption.FitImage.En, _
                               "compress=" & vOption.Compress.En, "rotation=0")
        End Function

        Private Shared Function OpenImage(ByVal vPath As String, ByVal vMethod As String) As Image
            Try
                Return Image.FromStream(New MemoryStream(File.ReadAllBytes(vPath)))
            Catch ex As Exception
                Throw New DocuWorksException("画像ファイルを読み込めません。", ex.Message, "DocuWorks", vMethod)
            End Try
        End Function

        ''' <summary>
        ''' Writes the frames as an uncompressed 24-bit RGB TIFF with their resolution (libgdiplus drops the
        ''' resolution when it saves a TIFF). Each frame: its IFD, bits per sample, resolutions, then its pixels.
        ''' </summary>
        Friend Shared Sub SaveTiff(ByVal vPath As String, ByVal vFrames As IList(Of Bitmap))
            Using lOut As New BinaryWriter(File.Create(vPath))
                lOut.Write(&H2A4949)
                lOut.Write(8)
                For lFrame As Integer = 0 To vFrames.Count - 1
                    Dim lBitmap As Bitmap = vFrames(lFrame)
                    Dim lW As Integer = lBitmap.Width, lH As Integer = lBitmap.Height, lAt As Integer = CInt(lOut.BaseStream.Position)
                    Dim lBits As BitmapData = lBitmap.LockBits(New Rectangle(0, 0, lW, lH), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
                    Dim lRows(lBits.Stride * lH - 1) As Byte
                    Runtime.InteropServices.Marshal.Copy(lBits.Scan0, lRows, 0, lRows.Length)
                    lBitmap.UnlockBits(lBits)
                    Dim lPixels(lW * lH * 3 - 1) As Byte
                    For lY As Integer = 0 To lH - 1
                        For lX As Integer = 0 To lW * 3 - 1
                            lPixels(lY * lW * 3 + lX) = lRows(lY * lBits.Stride + lX - (lX Mod 3) + 2 - (lX Mod 3))
                        Next
                    Next
                    Dim lEntries As Integer()() = {({256, 3, 1, lW}), ({257, 3, 1, lH}), ({258, 3, 3, lAt + 150}), ({259, 3, 1, 1}), _
                        ({262, 3, 1, 2}), ({273, 4, 1, lAt + 172}), ({277, 3, 1, 3}), ({278, 3, 1, lH}), ({279, 4, 1, lPixels.Length}), _
                        ({282, 5, 1, lAt + 156}), ({283, 5, 1, lAt + 164}), ({296, 3, 1, 2})}
                    lOut.Write(CShort(lEntries.Length))
                    For Each lEntry As Integer() In lEntries
                        lOut.Write(CShort(lEntry(0))) : lOut.Write(CShort(lEntry(1))) : lOut.Write(lEntry(2))
                        If lEntry(2) = 1 AndAlso lEntry(1) = 3 Then lOut.Write(CShort(lEntry(3))) : lOut.Write(CShort(0)) Else lOut.Write(lEntry(3))
                    Next
                    Dim lNext As Integer = lAt + 172 + lPixels.Length + (lPixels.Length Mod 2)
                    lOut.Write(If(lFrame < vFrames.Count - 1, lNext, 0))
                    lOut.Write(New Short() {8, 8, 8}.SelectMany(AddressOf BitConverter.GetBytes).ToArray)
                    lOut.Write(CInt(Math.Round(lBitmap.HorizontalResolution * 100))) : lOut.Write(100)
                    lOut.Write(CInt(Math.Round(lBitmap.VerticalResolution * 100))) : lOut.Write(100)
                    lOut.Write(lPixels)
                    If lPixels.Length Mod 2 = 1 Then lOut.Write(CByte(0))
                Next
            End Using
        End Sub

        ' An image that gives no resolution counts as 96 dpi.
        Private Shared Function Dpi(ByVal vResolution As Single) As Single
            Return If(vResolution > 0, vResolution, 96)
        End Function

        Private Shared Function FrameCount(ByVal vImage As Image) As Integer
            If vImage.FrameDimensionsList.Contains(FrameDimension.Page.Guid) Then Return vImage.GetFrameCount(FrameDimension.Page)
            Return 1
        End Function

        Friend Shared Function ReadDocument(ByVal vPath As String, ByVal vMethod As String) As List(Of String)
            Dim lLines As String() = If(File.Exists(vPath), File.ReadAllLines(vPath, Encoding.UTF8), New String() {})
            If lLines.Length = 0 OrElse lLines(0) <> DocumentHeader Then
                Throw New DocuWorksException("DocuWorks文書を開けません。", "DocuWorks文書ではありません。[" & vPath & "]", "DocuWorks", vMethod)
            End If
            Return lLines.Skip(1).ToList
        End Function

        Friend Shared Sub WriteDocument(ByVal vPath As String, ByVal vLines As IEnumerable(Of String))
            File.WriteAllLines(vPath, {DocumentHeader}.Concat(vLines), Encoding.UTF8)
        End Sub
    End Class

    Public Class DocuWorksDocument
        Private ReadOnly mPath As String
        Private ReadOnly mPages As DocuWorksPages

        Public Class DocumentInfo
            Public Pages As New XdwValue
        End Class

        Friend Sub New(ByVal vPath As String, ByVal vLines As List(Of String))
            mPath = vPath
            mPages = New DocuWorksPages(vLines.Select(Function(l) New DocuWorksPage With {.Line = l}).ToList)
        End Sub

        Public ReadOnly Property Info As DocumentInfo
            Get
                Dim lInfo As New DocumentInfo
                lInfo.Pages.Value = mPages.Count
                Return lInfo
            End Get
        End Property

        Public ReadOnly Property Pages As DocuWorksPages
            Get
                Return mPages
            End Get
        End Property

        Public Sub Save()
            DocuWorks.WriteDocument(mPath, mPages.Select(Function(p) p.Line))
        End Sub

        ''' <summary>
        ''' This does nothing in this stub, since no handle is held. With the DocuWorks API, an
        ''' opened document stays open until its handle is closed.
        ''' </summary>
        Public Sub Close()
        End Sub
    End Class

    Public Class DocuWorksPages
        Inherits ObjectModel.Collection(Of DocuWorksPage)

        Friend Sub New(ByVal vPages As IList(Of DocuWorksPage))
            MyBase.New(vPages)
        End Sub

        ''' <summary>Puts the pages of the document vPath before page vPageNo (Count + 1 appends).</summary>
        Public Overloads Sub Insert(ByVal vPageNo As Integer, ByVal vPath As String)
            If vPageNo < 1 OrElse vPageNo > Count + 1 Then
                Throw New DocuWorksException("ページを挿入できません。", "ページ番号が範囲外です。[" & vPageNo & "]", "DocuWorksPages", "Insert")
            End If
            For Each lLine As String In DocuWorks.ReadDocument(vPath, "Insert").AsEnumerable.Reverse
                Insert(vPageNo - 1, New DocuWorksPage With {.Line = lLine})
            Next
        End Sub
    End Class

    Public Class DocuWorksPage
        Friend Line As String

        ''' <summary>
        ''' Turns the page upright. The stand-in reads no text, so it turns by 90 degrees an image whose long side
        ''' lies across the paper's long side (a landscape image on portrait paper, or the reverse). A PDF page
        ''' (no pixels) stays as it is.
        ''' </summary>
        Public Sub RotateAuto()
            Dim lPixels As Match = Regex.Match(Line, "pixels=(\d+)x(\d+)")
            Dim lPaper As Match = Regex.Match(Line, "paper=(\d+)x(\d+)")
            Dim lImageW As Integer = CInt(lPixels.Groups(1).Value), lImageH As Integer = CInt(lPixels.Groups(2).Value)
            Dim lAcross As Boolean = lImageW > 0 AndAlso (lImageW > lImageH) <> (CInt(lPaper.Groups(1).Value) > CInt(lPaper.Groups(2).Value))
            Line = Regex.Replace(Line, "rotation=\d+", "rotation=" & If(lAcross, 90, 0))
        End Sub
    End Class

    Public Class DocuWorksException
        Inherits Exception
        Public ReadOnly Property ErrorMessageSituation As String
        Public ReadOnly Property ErrorMessage As String
        Public ReadOnly Property ClassName As String
        Public ReadOnly Property MethodName As String

        Public Sub New(ByVal vSituation As String, ByVal vMessage As String, ByVal vClassName As String, ByVal vMethodName As String)
            MyBase.New(vSituation & " " & vMessage)
            ErrorMessageSituation = vSituation
            ErrorMessage = vMessage
            ClassName = vClassName
            MethodName = vMethodName
        End Sub
    End Class
End Namespace
