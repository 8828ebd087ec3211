''' <summary>
''' The answer to a cancellation request (option S) as written into the .out file.
''' </summary>
Public Class ClsCancela
    Public acuse As String
    Public codEstatus As String
    Public folios() As folio
    Public mensaje As String
End Class

''' <summary>
''' A structure, so that the slots of New folio(0) {} can be filled in place.
''' </summary>
Public Structure folio
    Public estatusUUID As String
    Public mensaje As String
    Public uuid As String
End Structure
