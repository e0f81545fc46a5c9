Option Strict On
Option Explicit On

Imports System

Namespace My.Resources

    Partial Public Class StringResources

        '''<summary>
        '''  Looks up a localized string similar to El sistema &apos;{0}&apos; con S/N &apos;{1}&apos; no se encuentra conectado en Notify2Cloud ahora. ¿Quiere continuar configurando?.
        '''</summary>
        Public Shared ReadOnly Property VlanAvisoCambioDatosLocalMaster() As String
            Get
                Return ResourceManager.GetString("VlanAvisoCambioDatosLocalMaster", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to El sistema &apos;{0}&apos; con S/N &apos;{1}&apos; no por lo que se requiere su configuración.
        '''</summary>
        Public Shared ReadOnly Property VlanAvisoCambioDatosSistema() As String
            Get
                Return ResourceManager.GetString("VlanAvisoCambioDatosSistema", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to El sistema &apos;{0}&apos; con S/N &apos;{1}&apos; se encuentra desconectado.
        '''</summary>
        Public Shared ReadOnly Property VlanAvisoCambioDatosSistemaNoAck() As String
            Get
                Return ResourceManager.GetString("VlanAvisoCambioDatosSistemaNoAck", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to El sistema &apos;{0}&apos; con S/N &apos;{1}&apos; no tiene cargados los valores de fábrica.
        '''</summary>
        Public Shared ReadOnly Property VlanAvisoEditorConfigurarSistemaEnControlador() As String
            Get
                Return ResourceManager.GetString("VlanAvisoEditorConfigurarSistemaEnControlador", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to El sistema &apos;{0}&apos; con S/N &apos;{1}&apos; no se encuentra conectado en Notify2Cloud ahora. ¿Quiere continuar exportando?.
        '''</summary>
        Public Shared ReadOnly Property VlanAvisoExportación() As String
            Get
                Return ResourceManager.GetString("VlanAvisoExportación", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Configuración.
        '''</summary>
        Public Shared ReadOnly Property VlanConfiguracion() As String
            Get
                Return ResourceManager.GetString("VlanConfiguracion", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to La configuración del sistema ha sido exportada al proyecto correctamente.
        '''</summary>
        Public Shared ReadOnly Property VlanConfiguracionEstablecidaCorrectamente() As String
            Get
                Return ResourceManager.GetString("VlanConfiguracionEstablecidaCorrectamente", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No se ha podido exportar la configuración del sistema al proyecto.
        '''</summary>
        Public Shared ReadOnly Property VlanConfiguracionNoEstablecida() As String
            Get
                Return ResourceManager.GetString("VlanConfiguracionNoEstablecida", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Configurando sistemas....
        '''</summary>
        Public Shared ReadOnly Property VlanConfigurando() As String
            Get
                Return ResourceManager.GetString("VlanConfigurando", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Datos.
        '''</summary>
        Public Shared ReadOnly Property VLANdatos() As String
            Get
                Return ResourceManager.GetString("VLANdatos", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Se han definido más de un dato de audio con el mismo valor.
        '''</summary>
        Public Shared ReadOnly Property VlanErrorDatosAudioRepetido() As String
            Get
                Return ResourceManager.GetString("VlanErrorDatosAudioRepetido", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No se ha exportado la configuración del sistema al proyecto.
        '''</summary>
        Public Shared ReadOnly Property VlanErrorExportacionConfiguracionSistema() As String
            Get
                Return ResourceManager.GetString("VlanErrorExportacionConfiguracionSistema", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No se ha exportado la configuración de la red VLAN al proyecto.
        '''</summary>
        Public Shared ReadOnly Property VlanErrorExportacionConfiguracionVlan() As String
            Get
                Return ResourceManager.GetString("VlanErrorExportacionConfiguracionVlan", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Volumen.
        '''</summary>
        Public Shared ReadOnly Property Volumen() As String
            Get
                Return ResourceManager.GetString("Volumen", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Volumen absoluto.
        '''</summary>
        Public Shared ReadOnly Property VolumenAbsoluto() As String
            Get
                Return ResourceManager.GetString("VolumenAbsoluto", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Volumen de salida.
        '''</summary>
        Public Shared ReadOnly Property VolumenDeSalida() As String
            Get
                Return ResourceManager.GetString("VolumenDeSalida", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Volumen de zona.
        '''</summary>
        Public Shared ReadOnly Property VolumenDeZona() As String
            Get
                Return ResourceManager.GetString("VolumenDeZona", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Volúmenes VA.
        '''</summary>
        Public Shared ReadOnly Property VolumenesVA() As String
            Get
                Return ResourceManager.GetString("VolumenesVA", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Copiar volúmenes de PA.
        '''</summary>
        Public Shared ReadOnly Property VolumenesVACopiarVolumenesPA() As String
            Get
                Return ResourceManager.GetString("VolumenesVACopiarVolumenesPA", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Deshabilitar todos los volúmenes VA.
        '''</summary>
        Public Shared ReadOnly Property VolumenesVADeshabilitarTodos() As String
            Get
                Return ResourceManager.GetString("VolumenesVADeshabilitarTodos", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Habilitar todos los volúmenes VA.
        '''</summary>
        Public Shared ReadOnly Property VolumenesVAHabilitarTodos() As String
            Get
                Return ResourceManager.GetString("VolumenesVAHabilitarTodos", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Volumen personalizado de suscripición.
        '''</summary>
        Public Shared ReadOnly Property VolumenPA() As String
            Get
                Return ResourceManager.GetString("VolumenPA", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Volumen relativo.
        '''</summary>
        Public Shared ReadOnly Property VolumenRelativo() As String
            Get
                Return ResourceManager.GetString("VolumenRelativo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Volumen total.
        '''</summary>
        Public Shared ReadOnly Property VolumenTotal() As String
            Get
                Return ResourceManager.GetString("VolumenTotal", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Volumen VA.
        '''</summary>
        Public Shared ReadOnly Property VolumenVA() As String
            Get
                Return ResourceManager.GetString("VolumenVA", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Volver.
        '''</summary>
        Public Shared ReadOnly Property Volver() As String
            Get
                Return ResourceManager.GetString("Volver", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Vumetro.
        '''</summary>
        Public Shared ReadOnly Property Vumetro() As String
            Get
                Return ResourceManager.GetString("Vumetro", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Uno o más equipos todavía no se encuentran conectados remotamente. ¿Desea continuar?.
        '''</summary>
        Public Shared ReadOnly Property WarningEquiposSinConexion() As String
            Get
                Return ResourceManager.GetString("WarningEquiposSinConexion", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Hay equipos sin conexión en el proyecto. No se ejecutarán todas las operaciones correctamente.
        '''</summary>
        Public Shared ReadOnly Property WarningHayEquiposSinConexion() As String
            Get
                Return ResourceManager.GetString("WarningHayEquiposSinConexion", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Zona.
        '''</summary>
        Public Shared ReadOnly Property Zona() As String
            Get
                Return ResourceManager.GetString("Zona", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to La zona debe estar vacía.
        '''</summary>
        Public Shared ReadOnly Property ZonaDebeEstarVacia() As String
            Get
                Return ResourceManager.GetString("ZonaDebeEstarVacia", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Descripción.
        '''</summary>
        Public Shared ReadOnly Property ZonaDescripcion() As String
            Get
                Return ResourceManager.GetString("ZonaDescripcion", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Fuente en zona.
        '''</summary>
        Public Shared ReadOnly Property ZonaFuente() As String
            Get
                Return ResourceManager.GetString("ZonaFuente", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Atenuación.
        '''</summary>
        Public Shared ReadOnly Property ZonaGanancia() As String
            Get
                Return ResourceManager.GetString("ZonaGanancia", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Mute en zona.
        '''</summary>
        Public Shared ReadOnly Property ZonaMute() As String
            Get
                Return ResourceManager.GetString("ZonaMute", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Ninguna. Vuelve a establecer una zona adecuada.
        '''</summary>
        Public Shared ReadOnly Property ZonaNoAsignada() As String
            Get
                Return ResourceManager.GetString("ZonaNoAsignada", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Nombre.
        '''</summary>
        Public Shared ReadOnly Property ZonaNombre() As String
            Get
                Return ResourceManager.GetString("ZonaNombre", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Zonas.
        '''</summary>
        Public Shared ReadOnly Property Zonas() As String
            Get
                Return ResourceManager.GetString("Zonas", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Zonas PA.
        '''</summary>
        Public Shared ReadOnly Property ZonasPA() As String
            Get
                Return ResourceManager.GetString("ZonasPA", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Zonas seleccionadas.
        '''</summary>
        Public Shared ReadOnly Property ZonasSeleccionadas() As String
            Get
                Return ResourceManager.GetString("ZonasSeleccionadas", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Zonas VA.
        '''</summary>
        Public Shared ReadOnly Property ZonasVA() As String
            Get
                Return ResourceManager.GetString("ZonasVA", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
