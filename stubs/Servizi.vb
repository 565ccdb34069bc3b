' STAND-IN for the product database module and the customer password service of the original
' program, not available here. The database only opens and closes; the password service knows
' no customer and refuses every password.
Public Module mdlFunctions

    Public DB As New Database

    Public Class Database
        Public Aperto As Boolean
        Public Sub CloseConnection()
            Aperto = False
        End Sub
    End Class

    Public Sub Init()
        DB.Aperto = True
    End Sub

End Module

Public Module ModClienti

    ''' <summary>
    ''' Looks for the customer of a password: there is none, so it always returns False.
    ''' </summary>
    Public Function RitornoRecord(ByVal Password As String) As Boolean
        Return False
    End Function

End Module
