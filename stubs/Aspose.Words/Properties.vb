' Replacement for Aspose.Words written for this project: the members its callers use, handing the work
' on to DocumentFormat.OpenXml. Only Office Open XML (.docx/.docm/.dotx/.dotm) is handled: the legacy
' binary .doc format is not supported (loading a non-OOXML file, or Save with SaveFormat.Doc, throws).
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports EP = DocumentFormat.OpenXml.ExtendedProperties

Namespace Properties
    Public Enum DocumentSecurity
        None = 0
        PasswordProtected = 1
        ReadOnlyRecommended = 2
        ReadOnlyEnforced = 4
        ReadOnlyExceptAnnotations = 8
    End Enum

    ' Core (docProps/core.xml) and extended (docProps/app.xml) properties, read when first
    ' asked for and written back by Document.Save; an empty value removes the property.
    Public Class BuiltInDocumentProperties
        Private ReadOnly _pkg As WordprocessingDocument
        ''' <summary>
        ''' Only these fourteen properties are kept; the Aspose.Words class also has dates and
        ''' statistics such as CreatedTime, RevisionNumber and Pages, and a by-name indexer from
        ''' DocumentPropertyCollection, none of which this stub exposes or changes.
        ''' </summary>
        Public Property Title As String
        Public Property Subject As String
        Public Property Author As String
        Public Property Keywords As String
        Public Property Comments As String
        Public Property LastSavedBy As String
        Public Property Category As String
        Public Property ContentStatus As String
        Public Property ContentType As String
        Public Property Company As String
        Public Property Manager As String
        Public Property NameOfApplication As String
        Public Property Template As String
        Public Property Security As DocumentSecurity

        Friend Sub New(pkg As WordprocessingDocument)
            _pkg = pkg
            Dim c = pkg.PackageProperties
            Title = c.Title : Subject = c.Subject : Author = c.Creator : Keywords = c.Keywords
            Comments = c.Description : LastSavedBy = c.LastModifiedBy : Category = c.Category
            ContentStatus = c.ContentStatus : ContentType = c.ContentType
            Company = App(Of EP.Company)() : Manager = App(Of EP.Manager)()
            NameOfApplication = App(Of EP.Application)() : Template = App(Of EP.Template)()
            Integer.TryParse(App(Of EP.DocumentSecurity)(), Security)
        End Sub

        ' Empties every property here (statistics such as Pages stay).
        Public Sub Clear()
            Title = "" : Subject = "" : Author = "" : Keywords = "" : Comments = "" : LastSavedBy = ""
            Category = "" : ContentStatus = "" : ContentType = "" : Company = "" : Manager = ""
            NameOfApplication = "" : Template = "" : Security = DocumentSecurity.None
        End Sub

        Private Function App(Of T As OpenXmlLeafTextElement)() As String
            Return _pkg.ExtendedFilePropertiesPart?.Properties?.GetFirstChild(Of T)()?.Text
        End Function

        Private Sub SetApp(Of T As {OpenXmlLeafTextElement, New})(v As String)
            Dim ep = _pkg.ExtendedFilePropertiesPart
            If ep Is Nothing Then
                If String.IsNullOrEmpty(v) Then Return
                ep = _pkg.AddExtendedFilePropertiesPart()
            End If
            If ep.Properties Is Nothing Then ep.Properties = New EP.Properties()
            Dim e = ep.Properties.GetFirstChild(Of T)()
            If String.IsNullOrEmpty(v) Then
                If e IsNot Nothing Then e.Remove()
            Else
                If e Is Nothing Then e = ep.Properties.AppendChild(New T())
                e.Text = v
            End If
        End Sub

        Private Shared Function N(v As String) As String
            Return If(String.IsNullOrEmpty(v), Nothing, v)
        End Function

        Friend Sub Flush()
            Dim c = _pkg.PackageProperties
            c.Title = N(Title) : c.Subject = N(Subject) : c.Creator = N(Author) : c.Keywords = N(Keywords)
            c.Description = N(Comments) : c.LastModifiedBy = N(LastSavedBy) : c.Category = N(Category)
            c.ContentStatus = N(ContentStatus) : c.ContentType = N(ContentType)
            SetApp(Of EP.Company)(Company) : SetApp(Of EP.Manager)(Manager)
            SetApp(Of EP.Application)(NameOfApplication) : SetApp(Of EP.Template)(Template)
            SetApp(Of EP.DocumentSecurity)(If(Security = DocumentSecurity.None AndAlso App(Of EP.DocumentSecurity)() Is Nothing, "", CInt(Security).ToString()))
        End Sub
    End Class
End Namespace
