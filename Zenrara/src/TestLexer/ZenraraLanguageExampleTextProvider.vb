' Gives the language fixed sample text through IExampleTextProvider, returning the same string on
' every read.
Option Strict On
Option Explicit On
Option Infer Off
Imports System
Imports System.CodeDom.Compiler
Imports System.ComponentModel


Namespace Zenrara.TestLexer
	<GeneratedCode("LanguageDesigner", "18.1.672.0")> _
	Public Class ZenraraLanguageExampleTextProvider
		Implements ActiproSoftware.Text.IExampleTextProvider
		
		Public ReadOnly Property ExampleText() As String Implements ActiproSoftware.Text.IExampleTextProvider.ExampleText
			Get
				' The leading and trailing spaces are part of the returned value.
				Return ("  Zenrara Model  ")
			End Get
		End Property
		
	End Class
End Namespace
