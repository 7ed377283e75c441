'''<summary>
'''Exception class for TelriNia
'''</summary>
'''<remarks>
'''Last Updated 11/15/10
'''</remarks>
Public Class TelriNiaException : Inherits System.Exception


    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal message As String)
        MyBase.New(message)

    End Sub
    Public Sub New(ByVal message As String, ByVal inner As System.Exception)
        MyBase.New(message, inner)
    End Sub

End Class
