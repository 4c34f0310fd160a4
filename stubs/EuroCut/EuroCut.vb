' Stand-in for the COM classes of the CAD host program that WorkflowManager drives (a host program,
' not rebuilt). CreateObject finds them by their ProgIds. There is no dongle and no host window
' here: DoMenuCmd("10"), the dongle query, always answers "0" (none), so the licence check stays in
' force, and "11", the host's window, answers 0 (none).
Imports System.Runtime.InteropServices

Namespace EuroCut

    <ProgId("EuroCut.EcJob")> Public Class EcJob
        Public Function DoMenuCmd(ByVal cmd As String) As String
            Return "0"
        End Function
    End Class

    <ProgId("EuroCut.EcApp")> Public Class EcApp
        ''' <summary>No menu of the host is active here.</summary>
        Public Function GetState(ByVal fnct As String, ByVal id As String) As String
            Return "0"
        End Function
    End Class

End Namespace
