' Defines an exception for missing numerical data; constructors forward message and optional inner
' exception to Exception.
Namespace Exceptions
    Public Class NoNumericalData
        Inherits Exception

        Sub New()
            ' Without a message, the class name itself becomes the message text.
            Me.New("NoNumericalData")
        End Sub
        Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub
        Sub New(ByVal Message As String, ByVal inner As Exception)
            MyBase.New(Message, inner)
        End Sub

    End Class
End Namespace
