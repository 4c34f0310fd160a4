' Stand-in for Internet Explorer's ActiveX browser control and its interop assemblies (AxSHDocVw,
' mshtml): a browser can't be had here and is not rebuilt. Only what WorkflowManager calls.
' Navigate reads the page from the path given (a file URL, as the browser reports it, is handed to
' DocumentComplete); the document's body is the page's <body> element; setting the window's status
' raises StatusTextChange as the browser does when a script sets window.status; and, with no
' script engine, execScript writes the script to standard output.
Imports System.IO
Imports System.Windows.Forms

Namespace AxSHDocVw

    Public Class DWebBrowserEvents2_DocumentCompleteEvent
        Public pDisp As Object
        Public uRL As Object
        Public Sub New(ByVal pDisp As Object, ByVal uRL As Object)
            Me.pDisp = pDisp
            Me.uRL = uRL
        End Sub
    End Class

    Public Class DWebBrowserEvents2_StatusTextChangeEvent
        Public text As String
        Public Sub New(ByVal text As String)
            Me.text = text
        End Sub
    End Class

    Public Class AxWebBrowser
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        Public Event DocumentComplete(ByVal sender As Object, ByVal e As DWebBrowserEvents2_DocumentCompleteEvent)
        Public Event StatusTextChange(ByVal sender As Object, ByVal e As DWebBrowserEvents2_StatusTextChangeEvent)

        Private m_document As mshtml.HTMLDocument

        Public Property ContainingControl As ContainerControl
        Public Property OcxState As AxHost.State

        Public ReadOnly Property Document As Object
            Get
                Return m_document
            End Get
        End Property

        Public Sub Navigate(ByVal URL As String)
            Dim strPath As String = URL.Replace("\", "/")
            m_document = New mshtml.HTMLDocument(File.ReadAllText(strPath), Sub(text) RaiseEvent StatusTextChange(Me, New DWebBrowserEvents2_StatusTextChangeEvent(text)))
            RaiseEvent DocumentComplete(Me, New DWebBrowserEvents2_DocumentCompleteEvent(m_document, "file://" & strPath))
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

Namespace mshtml

    Public Class HTMLDocument
        Private ReadOnly m_body As IHTMLElement
        Private ReadOnly m_window As HTMLWindow2

        Public Sub New(ByVal html As String, ByVal onStatus As Action(Of String))
            Dim start As Integer = html.IndexOf("<body", StringComparison.OrdinalIgnoreCase)
            Dim last As Integer = html.LastIndexOf("</body>", StringComparison.OrdinalIgnoreCase)
            m_body = New IHTMLElement(If(start >= 0 AndAlso last > start, html.Substring(start, last - start + 7), "<body></body>"))
            m_window = New HTMLWindow2(onStatus)
        End Sub

        Public ReadOnly Property body As IHTMLElement
            Get
                Return m_body
            End Get
        End Property

        Public ReadOnly Property parentWindow As HTMLWindow2
            Get
                Return m_window
            End Get
        End Property
    End Class

    Public Class IHTMLElement
        Private ReadOnly m_outerHTML As String
        Public Sub New(ByVal outerHTML As String)
            m_outerHTML = outerHTML
        End Sub
        Public ReadOnly Property outerHTML As String
            Get
                Return m_outerHTML
            End Get
        End Property
    End Class

    Public Class HTMLWindow2
        Private ReadOnly m_onStatus As Action(Of String)
        Private m_status As String = ""

        Public Sub New(ByVal onStatus As Action(Of String))
            m_onStatus = onStatus
        End Sub

        Public Property status As String
            Get
                Return m_status
            End Get
            Set(ByVal value As String)
                m_status = value
                m_onStatus(value)
            End Set
        End Property

        Public Function execScript(ByVal code As String, ByVal language As String) As Object
            Console.WriteLine(code)
            Return Nothing
        End Function
    End Class

End Namespace
