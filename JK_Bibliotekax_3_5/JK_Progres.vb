''' <summary>
''' Progress of a long task. The program only creates it.
''' </summary>
Public Class JK_Progres
End Class
