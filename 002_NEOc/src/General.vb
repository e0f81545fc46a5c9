Imports System.Net.IPAddress

''' <summary>
''' Modulo de utilidades 
''' </summary>
Public Module General
    ''' <summary>
    ''' Sistema del que forma parte el equipo
    ''' </summary>
    Public WithEvents Sistema As Sys

    ''' <summary>
    ''' Clave nueva y única de equipo: un GUID ("xxxxxxxx-xxxx-xxxx-xxxx-xxxxxxxxxxxx").
    ''' </summary>
    Public Function GenerateKey() As String
        Return Guid.NewGuid().ToString()
    End Function

End Module
