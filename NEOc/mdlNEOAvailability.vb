''' <summary>
''' Disponibilidad de un NEO conectado por USB (statusConnUSB), consultada al refrescar las
''' entradas de estado.
''' </summary>
Module mdlNEOAvailability

    Friend statusConnUSB As Boolean = False

    ''' <summary>
    ''' La consola sólo llega a los NEO por red (la librería del equipo no ofrece enlace USB), así
    ''' que nunca hay un NEO USB disponible.
    ''' </summary>
    Friend Sub pCheckUSBNEOavailability()
        statusConnUSB = False
    End Sub

End Module
