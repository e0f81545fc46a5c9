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
    ''' Clave nueva y única de equipo: un GUID ("xxxxxxxx-xxxx-xxxx-xxxx-xxxxxxxxxxxx"),
    ''' registrada en las claves del Sistema abierto (Sys.removeEquipment la quita de ellas).
    ''' </summary>
    Public Function GenerateKey() As String
        Dim key As String
        Do
            key = Guid.NewGuid().ToString()
        Loop Until Sistema Is Nothing OrElse Sistema.addKey(key)
        Return key
    End Function

End Module
