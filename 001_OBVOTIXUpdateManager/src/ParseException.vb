''' <summary>
''' Exception whose only constructor passes its message to Exception.
''' </summary>
Public Class ParseException
    Inherits Exception

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
End Class
