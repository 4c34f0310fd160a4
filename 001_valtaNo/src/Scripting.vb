Imports System.IO
Imports System.Reflection
Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.VisualBasic

''' <summary>
''' Compiles VB source in memory into an assembly. Each compiler error is reported through
''' ErrorLog.WriteDLLError, and Nothing is returned then.
''' </summary>
Public Class Scripting

    Public Shared Function CreateAssemblyFromFile(ByVal strPath As String) As [Assembly]
        ' File.ReadAllText detects a byte-order mark and otherwise reads the text as UTF-8.
        Return CreateAssemblyFromCode(File.ReadAllText(strPath))
    End Function

    Public Shared Function CreateAssemblyFromCode(ByVal strCode As String) As [Assembly]
        Dim refs As New List(Of MetadataReference)
        ' The script can use only these assemblies: the core library and the ones holding Uri,
        ' Form, Bitmap and the Visual Basic runtime.
        For Each t As Type In New Type() {GetType(Object), GetType(Uri), GetType(Form), GetType(Bitmap), GetType(Microsoft.VisualBasic.Constants)}
            refs.Add(MetadataReference.CreateFromFile(t.Assembly.Location))
        Next
        ' A fresh GUID gives each compilation its own assembly name, so repeated loads in one
        ' process don't clash.
        Dim compilation As VisualBasicCompilation = VisualBasicCompilation.Create( _
            "Script" & Guid.NewGuid().ToString("N"), _
            New SyntaxTree() {VisualBasicSyntaxTree.ParseText(strCode)}, refs, _
            New VisualBasicCompilationOptions(OutputKind.DynamicallyLinkedLibrary))
        Using ms As New MemoryStream()
            Dim result As Emit.EmitResult = compilation.Emit(ms)
            If Not result.Success Then
                For Each d As Diagnostic In result.Diagnostics
                    ' Warnings and infos are skipped; each error is passed to
                    ' ErrorLog.WriteDLLError on its own, in diagnostic order.
                    If d.Severity = DiagnosticSeverity.Error Then ErrorLog.WriteDLLError = d.ToString()
                Next
                Return Nothing
            End If
            ' ToArray copies the emitted image before the stream is disposed, and the assembly is
            ' loaded from those bytes with no file on disk.
            Return [Assembly].Load(ms.ToArray())
        End Using
    End Function

End Class
