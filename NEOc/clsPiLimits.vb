''' <summary>
''' Límites de volumen (dB) de los micrófonos ZALROVIO: los mismos que usan las filas de la
''' lista de micrófonos (pAddZalrovioMicListEntry).
''' </summary>
Public Class clsPiLimits
    Public Const anEQ_MIC_VPA_MIN As Integer = -100
    Public Const anEQ_MIC_VPA_MAX As Integer = 10
    Public Const anEQ_MIC_VAV_MIN As Integer = -100
    Public Const anEQ_MIC_VAV_MAX As Integer = 10
End Class
