' Calls a delegate on the thread that owns a Windows Forms control, marshalling through
' Control.Invoke only when needed, and returns its result.
Option Explicit On

Imports System.Windows.Forms

Public Module Extensions
    Public Function InvokeIfRequired(ByVal Control As Control, ByVal Method As [Delegate], ByVal ParamArray Parameters() As Object) As Object
        ' An empty argument list becomes Nothing, so the delegate gets no arguments.
        If Parameters IsNot Nothing AndAlso Parameters.Length = 0 Then
            Parameters = Nothing

        End If

        Dim Outcome As Object

        If Control.InvokeRequired Then
            Outcome = Control.Invoke(Method, Parameters)

        Else
            Outcome = Method.DynamicInvoke(Parameters)

        End If

        Return Outcome

    End Function
End Module
