Option Strict On
Option Explicit On

Imports System
Imports System.CodeDom.Compiler
Imports ActiproSoftware.Text
Imports ActiproSoftware.Text.Tagging.Implementation

Namespace Zenrara.TestLexer
''' <summary>
''' An <see cref="ActiproSoftware.Text.Tagging.ITokenTag">token tagger</see> for the <c>ZenraraLanguage</c> language.
''' </summary>
<GeneratedCodeAttribute("LanguageDesigner", "18.1.672.0")> _
Public Class ZenraraLanguageTokenTagger
    Inherits TokenTagger

    Private m_classificationTypeProvider As IZenraraLanguageClassificationTypeProvider

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ZenraraLanguageTokenTagger"/> class.
    ''' </summary>
    ''' <param name="document">The document on which the tagger will operate.</param>
    ''' <param name="classificationTypeProvider">The classification types provider.</param>
    Public Sub New(ByVal document As ICodeDocument, ByVal classificationTypeProvider As IZenraraLanguageClassificationTypeProvider)
        ' The base constructor receives the document before the provider is checked, so a null
        ' provider throws only after base construction has run.
        MyBase.New(document)

        ' The field is assigned only here, so this check guarantees ClassificationTypeProvider
        ' never returns Nothing.
        If (classificationTypeProvider Is Nothing) Then
            Throw New ArgumentNullException("classificationTypeProvider")
        End If

        m_classificationTypeProvider = classificationTypeProvider
    End Sub

    ''' <summary>
    ''' Gets the classification type provider.
    ''' </summary>
    ''' <value>The classification type provider.</value>
    Public ReadOnly Property ClassificationTypeProvider() As IZenraraLanguageClassificationTypeProvider
        Get
            Return m_classificationTypeProvider
        End Get
    End Property
End Class
End Namespace
