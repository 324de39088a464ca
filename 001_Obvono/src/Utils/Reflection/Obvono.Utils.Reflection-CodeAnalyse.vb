Option Infer On
Option Strict On

Imports Obvono.Interfaces
Imports System.Reflection

Namespace Utils.Reflection


Module CodeAnalyse

    ''' <summary>
    ''' Die aufrufende <see cref="MethodBase">Methode</see> als MethodeBase zurückgeben.
    ''' </summary>
    ''' <returns>Aufrufende Methode als <see cref="MethodBase"/></returns>
    Public Function GetCallerMethod() As MethodBase
        ' Frame 0 is this function and frame 1 its caller, so frame 2 is the method that called
        ' the caller. A shallower stack returns Nothing.
        Dim Trace As New System.Diagnostics.StackTrace()
        If Trace.FrameCount > 2 Then Return Trace.GetFrame(2).GetMethod()
    End Function


End Module
End Namespace
