' Replaces the "Adodb.Stream" COM object (ADO Stream): a replacement written for this project,
' holding only what WelroRa (TiffOp.vb writeToFile, late bound through CreateObject) uses: a
' text stream written to a file in its Charset, with the charset's byte order mark (utf-8, unicode).
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

<ProgId("Adodb.Stream"), ComVisible(True)>
Public Class AdodbStream
    Public Property Type As Integer = 2       ' 1 binary, 2 text
    Public Property Mode As Integer = 0
    Public Property Charset As String = "unicode"
    Private Text As StringBuilder

    Public Sub Open(Optional source As Object = Nothing, Optional mode As Integer = 0, Optional options As Integer = 0, Optional user As String = "", Optional password As String = "")
        Text = New StringBuilder()
    End Sub

    ''' <summary>options 1 (adWriteLine) adds a line break.</summary>
    Public Sub WriteText(data As String, Optional options As Integer = 0)
        If Text Is Nothing Then Throw New InvalidOperationException("The stream is not open.")
        Text.Append(data)
        If options = 1 Then Text.Append(vbCrLf)
    End Sub

    ''' <summary>options 1 (adSaveCreateNotExist) fails on an existing file, 2 overwrites it.</summary>
    Public Sub SaveToFile(fileName As String, Optional options As Integer = 1)
        If Text Is Nothing Then Throw New InvalidOperationException("The stream is not open.")
        If Path.DirectorySeparatorChar = "/"c Then fileName = fileName.Replace("\"c, "/"c)
        If options <> 2 AndAlso File.Exists(fileName) Then Throw New IOException("File already exists: " & fileName)
        Dim enc = Encoding.GetEncoding(Charset)
        Using fs As New FileStream(fileName, FileMode.Create, FileAccess.Write)
            Dim bom = enc.GetPreamble(), data = enc.GetBytes(Text.ToString())
            fs.Write(bom, 0, bom.Length)
            fs.Write(data, 0, data.Length)
        End Using
    End Sub

    Public Sub Flush()
    End Sub

    Public Sub Close()
        Text = Nothing
    End Sub
End Class
