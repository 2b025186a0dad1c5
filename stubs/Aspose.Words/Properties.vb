' Replacement for Aspose.Words, written for this project: the members its callers use, handing the
' work on to DocumentFormat.OpenXml. Only Office Open XML is handled; the legacy binary .doc format is
' not supported (loading a non-OOXML file, or Save with SaveFormat.Doc, throws).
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

    ''' <summary>Core properties (docProps/core.xml) and extended ones (docProps/app.xml).
    ''' Setting an empty string removes the property.</summary>
    Public Class BuiltInDocumentProperties
        Private ReadOnly _d As Document
        Friend Sub New(d As Document)
            _d = d
        End Sub

        Private ReadOnly Property Core As IPackageProperties
            Get
                Return _d.Pkg.PackageProperties
            End Get
        End Property

        Private Shared Function N(v As String) As String
            Return If(String.IsNullOrEmpty(v), Nothing, v)
        End Function

        Private Function GetApp(Of T As OpenXmlLeafTextElement)() As String
            Dim ep = _d.Pkg.ExtendedFilePropertiesPart
            If ep Is Nothing OrElse ep.Properties Is Nothing Then Return ""
            Dim e = ep.Properties.GetFirstChild(Of T)()
            Return If(e Is Nothing, "", e.Text)
        End Function

        Private Sub SetApp(Of T As {OpenXmlLeafTextElement, New})(v As String)
            Dim ep = _d.Pkg.ExtendedFilePropertiesPart
            If ep Is Nothing Then
                If String.IsNullOrEmpty(v) Then Return
                ep = _d.Pkg.AddExtendedFilePropertiesPart()
            End If
            If ep.Properties Is Nothing Then ep.Properties = New EP.Properties()
            Dim e = ep.Properties.GetFirstChild(Of T)()
            If String.IsNullOrEmpty(v) Then
                If e IsNot Nothing Then e.Remove()
                Return
            End If
            If e Is Nothing Then
                e = New T()
                ep.Properties.AppendChild(e)
            End If
            e.Text = v
        End Sub

        ''' <summary>Removes the descriptive properties (core ones, and Company, Manager, Template,
        ''' HyperlinkBase, Security); statistics such as Pages stay.</summary>
        Public Sub Clear()
            Dim c = Core
            c.Title = Nothing : c.Subject = Nothing : c.Creator = Nothing : c.Keywords = Nothing
            c.Description = Nothing : c.LastModifiedBy = Nothing : c.Category = Nothing
            c.ContentStatus = Nothing : c.ContentType = Nothing : c.Identifier = Nothing
            c.Language = Nothing : c.Version = Nothing : c.Revision = Nothing
            SetApp(Of EP.Company)("") : SetApp(Of EP.Manager)("") : SetApp(Of EP.Template)("")
            SetApp(Of EP.HyperlinkBase)("") : SetApp(Of EP.DocumentSecurity)("")
        End Sub

        Public Property Title As String
            Get
                Return If(Core.Title, "")
            End Get
            Set(v As String)
                Core.Title = N(v)
            End Set
        End Property
        Public Property Subject As String
            Get
                Return If(Core.Subject, "")
            End Get
            Set(v As String)
                Core.Subject = N(v)
            End Set
        End Property
        Public Property Author As String
            Get
                Return If(Core.Creator, "")
            End Get
            Set(v As String)
                Core.Creator = N(v)
            End Set
        End Property
        Public Property Keywords As String
            Get
                Return If(Core.Keywords, "")
            End Get
            Set(v As String)
                Core.Keywords = N(v)
            End Set
        End Property
        Public Property Comments As String
            Get
                Return If(Core.Description, "")
            End Get
            Set(v As String)
                Core.Description = N(v)
            End Set
        End Property
        Public Property LastSavedBy As String
            Get
                Return If(Core.LastModifiedBy, "")
            End Get
            Set(v As String)
                Core.LastModifiedBy = N(v)
            End Set
        End Property
        Public Property Category As String
            Get
                Return If(Core.Category, "")
            End Get
            Set(v As String)
                Core.Category = N(v)
            End Set
        End Property
        Public Property ContentStatus As String
            Get
                Return If(Core.ContentStatus, "")
            End Get
            Set(v As String)
                Core.ContentStatus = N(v)
            End Set
        End Property
        Public Property ContentType As String
            Get
                Return If(Core.ContentType, "")
            End Get
            Set(v As String)
                Core.ContentType = N(v)
            End Set
        End Property
        Public Property Company As String
            Get
                Return GetApp(Of EP.Company)()
            End Get
            Set(v As String)
                SetApp(Of EP.Company)(v)
            End Set
        End Property
        Public Property Manager As String
            Get
                Return GetApp(Of EP.Manager)()
            End Get
            Set(v As String)
                SetApp(Of EP.Manager)(v)
            End Set
        End Property
        Public Property NameOfApplication As String
            Get
                Return GetApp(Of EP.Application)()
            End Get
            Set(v As String)
                SetApp(Of EP.Application)(v)
            End Set
        End Property
        Public Property Template As String
            Get
                Return GetApp(Of EP.Template)()
            End Get
            Set(v As String)
                SetApp(Of EP.Template)(v)
            End Set
        End Property
        Public Property HyperlinkBase As String
            Get
                Return GetApp(Of EP.HyperlinkBase)()
            End Get
            Set(v As String)
                SetApp(Of EP.HyperlinkBase)(v)
            End Set
        End Property
        Public Property Security As DocumentSecurity
            Get
                Dim n As Integer
                Integer.TryParse(GetApp(Of EP.DocumentSecurity)(), n)
                Return CType(n, DocumentSecurity)
            End Get
            Set(v As DocumentSecurity)
                SetApp(Of EP.DocumentSecurity)(CInt(v).ToString())
            End Set
        End Property
        Public ReadOnly Property Pages As Integer
            Get
                Return _d.PageCount
            End Get
        End Property
    End Class
End Namespace
