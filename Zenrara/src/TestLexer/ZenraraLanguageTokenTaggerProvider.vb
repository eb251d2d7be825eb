Option Strict On
Option Explicit On

Imports System
Imports System.CodeDom.Compiler
Imports ActiproSoftware.Text
Imports ActiproSoftware.Text.Tagging
Imports ActiproSoftware.Text.Tagging.Implementation

Namespace Zenrara.TestLexer
''' <summary>
''' An <see cref="ActiproSoftware.Text.Tagging.ITagger">tagger provider</see> that provides a <see cref="ZenraraLanguageTokenTagger"/> instance.
''' </summary>
<GeneratedCodeAttribute("LanguageDesigner", "18.1.672.0")> _
Public Class ZenraraLanguageTokenTaggerProvider
    Inherits TaggerProviderBase(Of ZenraraLanguageTokenTagger)
    Implements ICodeDocumentTaggerProvider

    Private m_classificationTypeProvider As IZenraraLanguageClassificationTypeProvider

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ZenraraLanguageTokenTaggerProvider"/> class.
    ''' </summary>
    ''' <param name="classificationTypeProvider">The classification types provider.</param>
    Public Sub New(ByVal classificationTypeProvider As IZenraraLanguageClassificationTypeProvider)
        MyBase.New

        ' Rejected here so CreateTagger never hands Nothing to the tagger constructor, which would
        ' throw.
        If (classificationTypeProvider Is Nothing) Then
            Throw New ArgumentNullException("classificationTypeProvider")
        End If

        m_classificationTypeProvider = classificationTypeProvider
    End Sub

    ''' <summary>
    ''' Returns a <see cref="ITagger{T}"/> that tags the <see cref="ICodeDocument"/>.
    ''' </summary>
    ''' <typeparam name="T">The type of the <see cref="ITag"/>.</typeparam>
    ''' <param name="document">The <see cref="ICodeDocument"/>.</param>
    Public Function GetTagger(Of T As ITag)(ByVal document As ICodeDocument) As ITagger(Of T) Implements ICodeDocumentTaggerProvider.GetTagger
        ' For any T whose tagger interface this tagger does not implement, the method returns
        ' Nothing.
        If GetType(ITagger(Of T)).IsAssignableFrom(GetType(ZenraraLanguageTokenTagger)) Then
            ' Captures the document and this provider so the tagger can be built later by the
            ' creator delegate.
            Dim factory As New TaggerFactory(Me, document)
            ' Stored under the ITagger(Of ITokenTag) key whatever T is, so every request on the
            ' same document gets the one stored tagger; the factory runs only when no entry exists
            ' yet.
            Return DirectCast(document.Properties.GetOrCreateSingleton(Of ZenraraLanguageTokenTagger)(GetType(ITagger(Of ITokenTag)), New Utility.PropertyDictionary.Creator(Of ZenraraLanguageTokenTagger)(AddressOf factory.CreateTagger)), ITagger(Of T))
        End If

        ' We cannot tag the desired interface
        Return Nothing
    End Function

    ''' <summary>
    ''' A factory for creating tagger instances for the document.
    ''' </summary>
    Public Class TaggerFactory
        Private m_document As ICodeDocument
        Private m_taggerProvider As ZenraraLanguageTokenTaggerProvider

        ''' <summary>
        ''' Initializes a new instance of the <see cref="TaggerFactory"/> class.
        ''' </summary>
        ''' <param name="taggerProvider">The <see cref="ZenraraLanguageTokenTaggerProvider"/> that is creating the tagger.</param>
        ''' <param name="document">The <see cref="ICodeDocument"/> for which the tagger will be contained.</param>
        Friend Sub New(ByVal taggerProvider As ZenraraLanguageTokenTaggerProvider, ByVal document As ICodeDocument)
            m_taggerProvider = taggerProvider
            m_document = document
        End Sub

        ''' <summary>
        ''' Creates the tagger.
        ''' </summary>
        ''' <returns>An <see cref="ZenraraLanguageTokenTagger"/> instance.</returns>
        Public Function CreateTagger() As ZenraraLanguageTokenTagger
            ' Every tagger from this provider shares the provider's classification type provider
            ' instance.
            Return New ZenraraLanguageTokenTagger(m_document, Me.m_taggerProvider.m_classificationTypeProvider)
        End Function
    End Class
End Class
End Namespace
