' Replaces ByteScout.TextRecognition: a replacement written for this project, and a plain
' stand-in that recognises nothing. WelroRa (FLogin.CmdCharge.vb, FLogin.GetSupply.vb) uses it
' only to read a payment screenshot in the self-service charge, a billing check; GetText always
' returns "", so every screenshot is refused. It holds only the members those callers use.
Imports System.IO

Public Class TextRecognizer
    Implements IDisposable

    Public Property OCRLanguageDataFolder As String = ""
    Public Property OCRLanguage As String = "eng"
    Private DocumentFile As String

    Public Sub New(registrationName As String, registrationKey As String)
    End Sub

    Public Sub LoadDocument(fileName As String)
        If Path.DirectorySeparatorChar = "/"c Then fileName = fileName.Replace("\"c, "/"c)
        If Not File.Exists(fileName) Then Throw New FileNotFoundException("Document not found.", fileName)
        DocumentFile = fileName
    End Sub

    ''' <summary>Recognises no text: always "".</summary>
    Public Function GetText() As String
        Return ""
    End Function

    Public Function GetText(pageIndex As Integer, pageCount As Integer) As String
        Return ""
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        DocumentFile = Nothing
    End Sub
End Class
