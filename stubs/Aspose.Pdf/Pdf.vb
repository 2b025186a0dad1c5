' Replaces Aspose.Pdf: a replacement written for this project, holding only the members
' WelroRa (FPre.vb) calls: open a PDF, count its pages, and render one page to a JPEG.
' No renderer is built here: pdfinfo and pdftoppm (Debian's poppler-utils) do the work.
Imports System.IO

Public Class Document
    Implements IDisposable

    Friend ReadOnly FileName As String
    Public ReadOnly Property Pages As PageCollection

    Public Sub New(filename As String)
        Me.FileName = Tool.FullPath(filename)
        If Not File.Exists(Me.FileName) Then Throw New FileNotFoundException("PDF file not found.", Me.FileName)
        Dim info = Tool.Run("pdfinfo", Tool.Quote(Me.FileName))
        For Each line In info.Split(ChrW(10))
            If line.StartsWith("Pages:") Then Pages = New PageCollection(Me, CInt(line.Substring(6).Trim()))
        Next
        If Pages Is Nothing Then Throw New InvalidDataException("Not a readable PDF: " & Me.FileName)
    End Sub

    ''' <summary>
    ''' Dispose does nothing in this stub, because no document stays open between calls;
    ''' Aspose.Pdf's Document releases its loaded resources here.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class PageCollection
    Private ReadOnly Doc As Document
    Public ReadOnly Property Count As Integer

    Friend Sub New(doc As Document, count As Integer)
        Me.Doc = doc
        Me.Count = count
    End Sub

    ''' <summary>Pages are numbered from 1.</summary>
    Default Public ReadOnly Property Item(index As Integer) As Page
        Get
            If index < 1 OrElse index > Count Then Throw New IndexOutOfRangeException("Page " & index & " of " & Count)
            Return New Page(Doc, index)
        End Get
    End Property
End Class

Public Class Page
    Private ReadOnly Doc As Document
    Public ReadOnly Property Number As Integer

    Friend Sub New(doc As Document, number As Integer)
        Me.Doc = doc
        Me.Number = number
    End Sub

    ''' <summary>Renders this page with device into the file outputFileName (overwritten).</summary>
    Public Sub SendTo(device As Devices.JpegDevice, outputFileName As String)
        Dim target = Tool.FullPath(outputFileName)
        Dim prefix = Path.Combine(Path.GetTempPath(), "pdfpage" & Guid.NewGuid().ToString("N"))
        Try
            ' Only Resolution.X reaches pdftoppm, whose -r option sets both axes, so this stub
            ' ignores Resolution.Y; Aspose.Pdf renders each axis at its own resolution.
            Tool.Run("pdftoppm", String.Format("-jpeg -r {0} -jpegopt quality={1} -f {2} -l {2} -singlefile {3} {4}",
                     device.Resolution.X, device.Quality, Number, Tool.Quote(Doc.FileName), Tool.Quote(prefix)))
            If Not File.Exists(prefix & ".jpg") Then Throw New IOException("Page " & Number & " was not rendered.")
            File.Copy(prefix & ".jpg", target, True)
        Finally
            If File.Exists(prefix & ".jpg") Then File.Delete(prefix & ".jpg")
        End Try
    End Sub
End Class

Friend Module Tool
    Function FullPath(p As String) As String
        If Path.DirectorySeparatorChar = "/"c Then p = p.Replace("\"c, "/"c)
        Return Path.GetFullPath(p)
    End Function

    Function Quote(s As String) As String
        Return """" & s.Replace("""", "\""") & """"
    End Function

    ' Runs a poppler tool and returns its standard output; a non-zero exit throws.
    Function Run(exe As String, args As String) As String
        Dim psi As New ProcessStartInfo(exe, args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .CreateNoWindow = True}
        Using p = Process.Start(psi)
            Dim errTask = p.StandardError.ReadToEndAsync()
            Dim out = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New IOException(exe & " failed: " & errTask.Result.Trim())
            Return out
        End Using
    End Function
End Module

Namespace Devices
    Public Class Resolution
        Public Property X As Integer
        Public Property Y As Integer

        Public Sub New(value As Integer)
            X = value : Y = value
        End Sub
    End Class

    Public Class JpegDevice
        Public ReadOnly Property Resolution As Resolution
        Public ReadOnly Property Quality As Integer

        Public Sub New(resolution As Resolution, quality As Integer)
            Me.Resolution = resolution
            Me.Quality = quality
        End Sub
    End Class
End Namespace
