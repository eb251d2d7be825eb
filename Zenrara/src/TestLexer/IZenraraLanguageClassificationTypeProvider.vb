Option Strict On
Option Explicit On

Imports System.CodeDom.Compiler
Imports ActiproSoftware.Text

Namespace Zenrara.TestLexer
''' <summary>
''' Describes a classification type provider for the <c>ZenraraLanguage</c> language.
''' </summary>
<GeneratedCodeAttribute("LanguageDesigner", "18.1.672.0")> _
Public Interface IZenraraLanguageClassificationTypeProvider

    ''' <summary>
    ''' Gets the "Comment" classification type.
    ''' </summary>
    ReadOnly Property Comment() As IClassificationType

    ''' <summary>
    ''' Gets the "Delimiter" classification type.
    ''' </summary>
    ReadOnly Property Delimiter() As IClassificationType

    ''' <summary>
    ''' Gets the "Identifier" classification type.
    ''' </summary>
    ReadOnly Property Identifier() As IClassificationType

    ''' <summary>
    ''' Gets the "Number" classification type.
    ''' </summary>
    ReadOnly Property Number() As IClassificationType

    ''' <summary>
    ''' Gets the "Operator" classification type.
    ''' </summary>
    ReadOnly Property [Operator]() As IClassificationType
End Interface
End Namespace
