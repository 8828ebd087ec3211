''' <summary>
''' The answer to a status query (option E) as written into the .out file.
''' </summary>
Public Class ClsEstado
    Public codigoEstatus As String
    Public esCancelable As String
    Public estado As String
    Public estatusCancelacion As String
End Class
