Imports System.Net.IPAddress

''' <summary>
''' Modulo de utilidades 
''' </summary>
Public Module General
    ''' <summary>
    ''' Sistema del que forma parte el equipo
    ''' </summary>
    Public WithEvents Sistema As Sys

End Module
