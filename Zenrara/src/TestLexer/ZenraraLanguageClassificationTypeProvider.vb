' Supplies the lexer's five classification types: comment, delimiter, identifier, number and
' operator. Each is built lazily, the first time its property is read. Each getter first looks up
' its key in the highlighting style registry chosen at construction. Only when that lookup returns
' Nothing does it create a ClassificationType and register it with a style, so a type already in
' the registry is reused rather than registered again. The result is cached in a private field, so
' later reads skip the registry, and RegisterAll forces all five lookups in one call.
Option Strict On
Option Explicit On
Option Infer Off
Imports System
Imports System.CodeDom.Compiler
Imports System.Collections.Generic
Imports System.ComponentModel

Imports ActiproSoftware.Text
Imports ActiproSoftware.Text.Implementation
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.Implementation

Imports System.Windows.Media

Namespace Zenrara.TestLexer
	''' <summary>Contains constants identifiers for a classification types provided by ZenraraLanguage.</summary>
	<GeneratedCode("LanguageDesigner", "18.1.672.0")> _
	Public Class ZenraraLanguageClassificationTypeProvider
		Implements IZenraraLanguageClassificationTypeProvider
		
		''' <summary>
		''' Set once by the constructor and then read by every property getter; the types are looked
		''' up in, and registered with, this registry.
		''' </summary>
		Private m_registry As IHighlightingStyleRegistry
		''' <summary>
		''' Each cached type stays Nothing until its property is first read, and it is then reused
		''' on every later read.
		''' </summary>
		Private m_comment As IClassificationType
		Private m_delimiter As IClassificationType
		Private m_identifier As IClassificationType
		Private m_number As IClassificationType
		Private m_operator As IClassificationType
		
		'(In|Con)structor
		Public Sub New()
			' Passing Nothing makes the other constructor fall back to the ambient registry.
			MyClass.New(Nothing)
		End Sub
		
		Public Sub New(targetRegistry As IHighlightingStyleRegistry)
			If targetRegistry IsNot Nothing Then
				m_registry = targetRegistry
			Else
				m_registry = AmbientHighlightingStyleRegistry.Instance
			End If
		End Sub
		
		Public ReadOnly Property Comment() As IClassificationType Implements IZenraraLanguageClassificationTypeProvider.Comment
			Get
				If m_comment Is Nothing Then
					Dim classificationTypeKey As String = ("White SmokeDark Green")
					' A type registered earlier under the same key, even by another provider, is
					' taken as is, and no new style is registered.
					m_comment = m_registry.GetClassificationType(classificationTypeKey)
					
					If m_comment Is Nothing Then
						m_comment = New ClassificationType(classificationTypeKey, ("White SmokeDark Green"))
						' Unlike the other four types, comments get a style with an opaque green
						' brush built from the ARGB values 255, 0, 128, 0.
						m_registry.Register(m_comment, New HighlightingStyle(New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 0, 128, 0))))
					End If
					
				End If
				
				Return m_comment
			End Get
		End Property
		
		Public ReadOnly Property Delimiter() As IClassificationType Implements IZenraraLanguageClassificationTypeProvider.Delimiter
			Get
				If m_delimiter Is Nothing Then
					Dim classificationTypeKey As String = ("Delimiter")
					m_delimiter = m_registry.GetClassificationType(classificationTypeKey)
					
					If m_delimiter Is Nothing Then
						m_delimiter = New ClassificationType(classificationTypeKey, ("Delimiter"))
						' A default HighlightingStyle is registered, so no brush is set here.
						m_registry.Register(m_delimiter, New HighlightingStyle())
					End If
					
				End If
				
				Return m_delimiter
			End Get
		End Property
		
		Public ReadOnly Property Identifier() As IClassificationType Implements IZenraraLanguageClassificationTypeProvider.Identifier
			Get
				If m_identifier Is Nothing Then
					Dim classificationTypeKey As String = ("Identifier")
					m_identifier = m_registry.GetClassificationType(classificationTypeKey)
					
					If m_identifier Is Nothing Then
						m_identifier = New ClassificationType(classificationTypeKey, ("Identifier"))
						m_registry.Register(m_identifier, New HighlightingStyle())
					End If
					
				End If
				
				Return m_identifier
			End Get
		End Property
		
		Public ReadOnly Property Number() As IClassificationType Implements IZenraraLanguageClassificationTypeProvider.Number
			Get
				If m_number Is Nothing Then
					Dim classificationTypeKey As String = ("Number")
					m_number = m_registry.GetClassificationType(classificationTypeKey)
					
					If m_number Is Nothing Then
						m_number = New ClassificationType(classificationTypeKey, ("Number"))
						m_registry.Register(m_number, New HighlightingStyle())
					End If
					
				End If
				
				Return m_number
			End Get
		End Property
		
		Public ReadOnly Property [Operator]() As IClassificationType Implements IZenraraLanguageClassificationTypeProvider.[Operator]
			Get
				If m_operator Is Nothing Then
					Dim classificationTypeKey As String = ("Operator")
					m_operator = m_registry.GetClassificationType(classificationTypeKey)
					
					If m_operator Is Nothing Then
						m_operator = New ClassificationType(classificationTypeKey, ("Operator"))
						m_registry.Register(m_operator, New HighlightingStyle())
					End If
					
				End If
				
				Return m_operator
			End Get
		End Property
		
		Public ReadOnly Property Registry() As IHighlightingStyleRegistry
			Get
				Return m_registry
			End Get
		End Property
		
		''' <summary>
		''' Reading each property in turn registers any type still missing, and the array always
		''' holds the five types in this fixed order.
		''' </summary>
		Public Function RegisterAll() As IEnumerable(Of IClassificationType)
			Return New IClassificationType(){Me.Comment, Me.Delimiter, Me.Identifier, Me.Number, Me.[Operator]}
		End Function
		
	End Class
End Namespace
