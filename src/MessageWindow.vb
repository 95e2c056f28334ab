''' <summary>
''' Keeps the form's window handle and, while HandlingEnabled is True, is attached to it. Every
''' message goes on to the form unchanged.
''' </summary>
Public Class MessageWindow
    Inherits NativeWindow

    ' Mono hands each message to the form's own window first and then to this one, so passing it
    ' on again here would run its default handling twice. Windows hands it here first.
    Private Shared ReadOnly PassesMessagesOn As Boolean = Type.GetType("Mono.Runtime") Is Nothing
    Private ReadOnly _handle As IntPtr

    Public Sub New(ByVal handle As IntPtr)
        _handle = handle
    End Sub

    Public Property HandlingEnabled As Boolean
        Get
            Return Handle <> IntPtr.Zero
        End Get
        Set(ByVal value As Boolean)
            If value Then
                AssignHandle(_handle)
            Else
                ReleaseHandle()
            End If
        End Set
    End Property

    Protected Overrides Sub WndProc(ByRef m As Message)
        If PassesMessagesOn Then
            DefWndProc(m)
        End If
    End Sub

End Class
