Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Partial Public Class StringResources
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Devuelve la instancia de ResourceManager almacenada en caché utilizada por esta clase.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("NEOc.StringResources", GetType(StringResources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Reemplaza la propiedad CurrentUICulture del subproceso actual para todas las
        '''  búsquedas de recursos mediante esta clase de recurso fuertemente tipado.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Public Shared ReadOnly Property _24KHz() As String
            Get
                Return ResourceManager.GetString("_24KHz", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property _48KHz() As String
            Get
                Return ResourceManager.GetString("_48KHz", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property _On() As String
            Get
                Return ResourceManager.GetString("_On", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property a_Hacia() As String
            Get
                Return ResourceManager.GetString("a_Hacia", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Abierto() As String
            Get
                Return ResourceManager.GetString("Abierto", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Abortado() As String
            Get
                Return ResourceManager.GetString("Abortado", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AbortadoPorEMG() As String
            Get
                Return ResourceManager.GetString("AbortadoPorEMG", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Abortados() As String
            Get
                Return ResourceManager.GetString("Abortados", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Abortar() As String
            Get
                Return ResourceManager.GetString("Abortar", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AbortarYQuitarTodos() As String
            Get
                Return ResourceManager.GetString("AbortarYQuitarTodos", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AbortarYQuitarTodosAviso() As String
            Get
                Return ResourceManager.GetString("AbortarYQuitarTodosAviso", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AbriendoProyecto() As String
            Get
                Return ResourceManager.GetString("AbriendoProyecto", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Abrir() As String
            Get
                Return ResourceManager.GetString("Abrir", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AbrirProyecto() As String
            Get
                Return ResourceManager.GetString("AbrirProyecto", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AbrirProyectoError() As String
            Get
                Return ResourceManager.GetString("AbrirProyectoError", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AbrirProyectoIncorrecto() As String
            Get
                Return ResourceManager.GetString("AbrirProyectoIncorrecto", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AbrirProyectoSeleccionado() As String
            Get
                Return ResourceManager.GetString("AbrirProyectoSeleccionado", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AbrirProyectoVersionMasReciente() As String
            Get
                Return ResourceManager.GetString("AbrirProyectoVersionMasReciente", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AbrirSeleccionado() As String
            Get
                Return ResourceManager.GetString("AbrirSeleccionado", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Accesorios() As String
            Get
                Return ResourceManager.GetString("Accesorios", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Accion() As String
            Get
                Return ResourceManager.GetString("Accion", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AccionALERTzonal() As String
            Get
                Return ResourceManager.GetString("AccionALERTzonal", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AccionEMGzonal() As String
            Get
                Return ResourceManager.GetString("AccionEMGzonal", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AccionErrorExterno() As String
            Get
                Return ResourceManager.GetString("AccionErrorExterno", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AccionErrorExternoAbrv() As String
            Get
                Return ResourceManager.GetString("AccionErrorExternoAbrv", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Acciones() As String
            Get
                Return ResourceManager.GetString("Acciones", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AccionesEvento() As String
            Get
                Return ResourceManager.GetString("AccionesEvento", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AccionEVACzonal() As String
            Get
                Return ResourceManager.GetString("AccionEVACzonal", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AccionNoPermitidaModoOffline() As String
            Get
                Return ResourceManager.GetString("AccionNoPermitidaModoOffline", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Aceptar() As String
            Get
                Return ResourceManager.GetString("Aceptar", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AcercaDe() As String
            Get
                Return ResourceManager.GetString("AcercaDe", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIO() As String
            Get
                Return ResourceManager.GetString("ZALROVIO", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIbotonesConfigPorDefecto() As String
            Get
                Return ResourceManager.GetString("ACSIbotonesConfigPorDefecto", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIbotonesEliminarAsignaciones() As String
            Get
                Return ResourceManager.GetString("ACSIbotonesEliminarAsignaciones", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIbotonesNoAsignados() As String
            Get
                Return ResourceManager.GetString("ACSIbotonesNoAsignados", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIbotonesTitulo() As String
            Get
                Return ResourceManager.GetString("ACSIbotonesTitulo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIbotonesTodosGrupo() As String
            Get
                Return ResourceManager.GetString("ACSIbotonesTodosGrupo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIbotonesTodosZona() As String
            Get
                Return ResourceManager.GetString("ACSIbotonesTodosZona", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIbusEnablePnP() As String
            Get
                Return ResourceManager.GetString("ACSIbusEnablePnP", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIOBusLocal() As String
            Get
                Return ResourceManager.GetString("ZALROVIOBusLocal", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIOBusLocalBoton() As String
            Get
                Return ResourceManager.GetString("ZALROVIOBusLocalBoton", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIbusMode() As String
            Get
                Return ResourceManager.GetString("ACSIbusMode", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIbusModeAutodetect() As String
            Get
                Return ResourceManager.GetString("ACSIbusModeAutodetect", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIbusModeVersion1() As String
            Get
                Return ResourceManager.GetString("ACSIbusModeVersion1", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIbusModeVersion2() As String
            Get
                Return ResourceManager.GetString("ACSIbusModeVersion2", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIcustomPrio() As String
            Get
                Return ResourceManager.GetString("ACSIcustomPrio", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIdevicesConfiguracion() As String
            Get
                Return ResourceManager.GetString("ACSIdevicesConfiguracion", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIdir() As String
            Get
                Return ResourceManager.GetString("ACSIdir", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIdirprio() As String
            Get
                Return ResourceManager.GetString("ACSIdirprio", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIdispositivo() As String
            Get
                Return ResourceManager.GetString("ACSIdispositivo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIdispositivos() As String
            Get
                Return ResourceManager.GetString("ACSIdispositivos", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIeditarConfiguracion() As String
            Get
                Return ResourceManager.GetString("ACSIeditarConfiguracion", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIidBoton() As String
            Get
                Return ResourceManager.GetString("ACSIidBoton", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIidZonaGrupo() As String
            Get
                Return ResourceManager.GetString("ACSIidZonaGrupo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIinstalado() As String
            Get
                Return ResourceManager.GetString("ACSIinstalado", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIloadFromFile() As String
            Get
                Return ResourceManager.GetString("ACSIloadFromFile", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetBotonDesvincular() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetBotonDesvincular", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetBotonesPerfilTitulo() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetBotonesPerfilTitulo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetBotonVincular() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetBotonVincular", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetConfiguracionBusLocalYPerfiles() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetConfiguracionBusLocalYPerfiles", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDeviceID() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDeviceID", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDeviceLockedUID() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDeviceLockedUID", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDeviceModel() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDeviceModel", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDeviceUID() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDeviceUID", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDispositivoEstadoErrorEnlace() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDispositivoEstadoErrorEnlace", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDispositivoEstadoErrorFlags() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDispositivoEstadoErrorFlags", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDispositivoEstadoFalloLocal() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDispositivoEstadoFalloLocal", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDispositivoEstadoFalloSistemaLocal() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDispositivoEstadoFalloSistemaLocal", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDispositivoEstadoModoEnlaceSimple() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDispositivoEstadoModoEnlaceSimple", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDispositivoEstadoModoMantenimiento() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDispositivoEstadoModoMantenimiento", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDispositivoEstadoModoSeguro() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDispositivoEstadoModoSeguro", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDispositivoEstadoNoEnlace() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDispositivoEstadoNoEnlace", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDispositivoEstadoOk() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDispositivoEstadoOk", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDispositivoEstadoOkFlags() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDispositivoEstadoOkFlags", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDominio() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDominio", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDominioBoton() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDominioBoton", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDominioConcurrencia() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDominioConcurrencia", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDominioConcurrenciaDescripcion() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDominioConcurrenciaDescripcion", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDominioConfiguracionGeneral() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDominioConfiguracionGeneral", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDominioDeshabilitado() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDominioDeshabilitado", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDominioDispositivos() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDominioDispositivos", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDominioHabilitado() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDominioHabilitado", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDominioNombre() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDominioNombre", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDominioUID() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDominioUID", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetDominioUIDcoment() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetDominioUIDcoment", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetEditarConfiguracionBusLocalYPerfiles() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetEditarConfiguracionBusLocalYPerfiles", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetEditarConfiguracionDominio() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetEditarConfiguracionDominio", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetEmisor() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetEmisor", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetEstado() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetEstado", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetIdFuente() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetIdFuente", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetLock() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetLock", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetMicPalabra() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetMicPalabra", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetMicPalabraDetalle() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetMicPalabraDetalle", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetNumeroEmisores() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetNumeroEmisores", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetNumeroMics() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetNumeroMics", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetPalabra() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetPalabra", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetPerfilesBoton() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetPerfilesBoton", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetPerfilesColumn() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetPerfilesColumn", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetPerfilesMic() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetPerfilesMic", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetReceptor() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetReceptor", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZALROVIONetSupervision() As String
            Get
                Return ResourceManager.GetString("ZALROVIONetSupervision", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIprio() As String
            Get
                Return ResourceManager.GetString("ACSIprio", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIsaveToFile() As String
            Get
                Return ResourceManager.GetString("ACSIsaveToFile", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIsoloEspacioParaNdispositivos() As String
            Get
                Return ResourceManager.GetString("ACSIsoloEspacioParaNdispositivos", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSItotalDevices() As String
            Get
                Return ResourceManager.GetString("ACSItotalDevices", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSItotalPAdevices() As String
            Get
                Return ResourceManager.GetString("ACSItotalPAdevices", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSItotalVAdevices() As String
            Get
                Return ResourceManager.GetString("ACSItotalVAdevices", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ACSIyACSINET() As String
            Get
                Return ResourceManager.GetString("ACSIyACSINET", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Activacion() As String
            Get
                Return ResourceManager.GetString("Activacion", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Activar() As String
            Get
                Return ResourceManager.GetString("Activar", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Activo() As String
            Get
                Return ResourceManager.GetString("Activo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizacionDeFirmware() As String
            Get
                Return ResourceManager.GetString("ActualizacionDeFirmware", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Actualizando() As String
            Get
                Return ResourceManager.GetString("Actualizando", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoConfiguracionAES67() As String
            Get
                Return ResourceManager.GetString("ActualizandoConfiguracionAES67", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoConfiguracionCobranet() As String
            Get
                Return ResourceManager.GetString("ActualizandoConfiguracionCobranet", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoConfiguraciónGeneralVA() As String
            Get
                Return ResourceManager.GetString("ActualizandoConfiguraciónGeneralVA", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoConfiguracionPTT() As String
            Get
                Return ResourceManager.GetString("ActualizandoConfiguracionPTT", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoConfiguracionSalvapantallas() As String
            Get
                Return ResourceManager.GetString("ActualizandoConfiguracionSalvapantallas", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoConfiguracionVLAN() As String
            Get
                Return ResourceManager.GetString("ActualizandoConfiguracionVLAN", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoControlAcceso() As String
            Get
                Return ResourceManager.GetString("ActualizandoControlAcceso", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoEntradasDeAudio() As String
            Get
                Return ResourceManager.GetString("ActualizandoEntradasDeAudio", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoEntradasDeEstado() As String
            Get
                Return ResourceManager.GetString("ActualizandoEntradasDeEstado", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoInfoEquipo() As String
            Get
                Return ResourceManager.GetString("ActualizandoInfoEquipo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoLineasDeAltavoces() As String
            Get
                Return ResourceManager.GetString("ActualizandoLineasDeAltavoces", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoListaAcciones() As String
            Get
                Return ResourceManager.GetString("ActualizandoListaAcciones", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoListaCondiciones() As String
            Get
                Return ResourceManager.GetString("ActualizandoListaCondiciones", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoListaDeGPIO() As String
            Get
                Return ResourceManager.GetString("ActualizandoListaDeGPIO", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoListaEventos() As String
            Get
                Return ResourceManager.GetString("ActualizandoListaEventos", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoListaFuentesAudio() As String
            Get
                Return ResourceManager.GetString("ActualizandoListaFuentesAudio", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoListaPregrabados() As String
            Get
                Return ResourceManager.GetString("ActualizandoListaPregrabados", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoListaPresets() As String
            Get
                Return ResourceManager.GetString("ActualizandoListaPresets", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoListaTriggers() As String
            Get
                Return ResourceManager.GetString("ActualizandoListaTriggers", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoListaZonas() As String
            Get
                Return ResourceManager.GetString("ActualizandoListaZonas", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoMasterBackupConfig() As String
            Get
                Return ResourceManager.GetString("ActualizandoMasterBackupConfig", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoMatriz() As String
            Get
                Return ResourceManager.GetString("ActualizandoMatriz", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoPrioConfig() As String
            Get
                Return ResourceManager.GetString("ActualizandoPrioConfig", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoSalidasDeAmplificacion() As String
            Get
                Return ResourceManager.GetString("ActualizandoSalidasDeAmplificacion", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizandoSistema() As String
            Get
                Return ResourceManager.GetString("ActualizandoSistema", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Actualizar() As String
            Get
                Return ResourceManager.GetString("Actualizar", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizarEquipos() As String
            Get
                Return ResourceManager.GetString("ActualizarEquipos", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ActualizarInfo() As String
            Get
                Return ResourceManager.GetString("ActualizarInfo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Administrador() As String
            Get
                Return ResourceManager.GetString("Administrador", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Advertencia() As String
            Get
                Return ResourceManager.GetString("Advertencia", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AES67Abr() As String
            Get
                Return ResourceManager.GetString("AES67Abr", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AES67CustomStreams() As String
            Get
                Return ResourceManager.GetString("AES67CustomStreams", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AES67DetalleStream() As String
            Get
                Return ResourceManager.GetString("AES67DetalleStream", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AES67Entradas() As String
            Get
                Return ResourceManager.GetString("AES67Entradas", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AES67HabilitarAnuncioSAP() As String
            Get
                Return ResourceManager.GetString("AES67HabilitarAnuncioSAP", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AES67HabilitarEncriptacionDeAudioMELDAREL() As String
            Get
                Return ResourceManager.GetString("AES67HabilitarEncriptacionDeAudioMELDAREL", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AES67IdentificadorStream() As String
            Get
                Return ResourceManager.GetString("AES67IdentificadorStream", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AES67IdStreamTransmision() As String
            Get
                Return ResourceManager.GetString("AES67IdStreamTransmision", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AES67IdStreamTransValorDesahabilita() As String
            Get
                Return ResourceManager.GetString("AES67IdStreamTransValorDesahabilita", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AES67Modulo() As String
            Get
                Return ResourceManager.GetString("AES67Modulo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AES67NuevaEntrada() As String
            Get
                Return ResourceManager.GetString("AES67NuevaEntrada", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AES67NuevaEntradaModoAvanzado() As String
            Get
                Return ResourceManager.GetString("AES67NuevaEntradaModoAvanzado", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AES67RxStreamDetailsFormat() As String
            Get
                Return ResourceManager.GetString("AES67RxStreamDetailsFormat", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AES67RxStreamIdLocal() As String
            Get
                Return ResourceManager.GetString("AES67RxStreamIdLocal", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AES67RxStreamPreLinked() As String
            Get
                Return ResourceManager.GetString("AES67RxStreamPreLinked", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AES67Transmision() As String
            Get
                Return ResourceManager.GetString("AES67Transmision", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AES67TransmisionDireccionIPdeStream() As String
            Get
                Return ResourceManager.GetString("AES67TransmisionDireccionIPdeStream", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Aleman() As String
            Get
                Return ResourceManager.GetString("Aleman", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AlmacenamientoParaPregrabados() As String
            Get
                Return ResourceManager.GetString("AlmacenamientoParaPregrabados", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Alto() As String
            Get
                Return ResourceManager.GetString("Alto", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Ambos() As String
            Get
                Return ResourceManager.GetString("Ambos", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Añadir() As String
            Get
                Return ResourceManager.GetString("Añadir", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AñadirAccesorio() As String
            Get
                Return ResourceManager.GetString("AñadirAccesorio", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AñadirControlador() As String
            Get
                Return ResourceManager.GetString("AñadirControlador", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AñadirEquipo() As String
            Get
                Return ResourceManager.GetString("AñadirEquipo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AñadirExtension() As String
            Get
                Return ResourceManager.GetString("AñadirExtension", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AñadirFP() As String
            Get
                Return ResourceManager.GetString("AñadirFP", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AñadirMicrofono() As String
            Get
                Return ResourceManager.GetString("AñadirMicrofono", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AñadirMicrofonoE() As String
            Get
                Return ResourceManager.GetString("AñadirMicrofonoE", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AñadirMicrofonoPA() As String
            Get
                Return ResourceManager.GetString("AñadirMicrofonoPA", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AñadirN() As String
            Get
                Return ResourceManager.GetString("AñadirN", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AñadirPAZC() As String
            Get
                Return ResourceManager.GetString("AñadirPAZC", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AñadirRCP() As String
            Get
                Return ResourceManager.GetString("AñadirRCP", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AñadirZonas() As String
            Get
                Return ResourceManager.GetString("AñadirZonas", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Año() As String
            Get
                Return ResourceManager.GetString("Año", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Anual() As String
            Get
                Return ResourceManager.GetString("Anual", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AP() As String
            Get
                Return ResourceManager.GetString("AP", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Apilable() As String
            Get
                Return ResourceManager.GetString("Apilable", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AplicacionYaEjecutandose() As String
            Get
                Return ResourceManager.GetString("AplicacionYaEjecutandose", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Aplicar() As String
            Get
                Return ResourceManager.GetString("Aplicar", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AppVersion() As String
            Get
                Return ResourceManager.GetString("AppVersion", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ArbolDelSistemaMostrar() As String
            Get
                Return ResourceManager.GetString("ArbolDelSistemaMostrar", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ArbolDelSistemaOcultar() As String
            Get
                Return ResourceManager.GetString("ArbolDelSistemaOcultar", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Archivo() As String
            Get
                Return ResourceManager.GetString("Archivo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ArchivoErroneoString() As String
            Get
                Return ResourceManager.GetString("ArchivoErroneoString", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Archivos() As String
            Get
                Return ResourceManager.GetString("Archivos", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ArchivosBinarios() As String
            Get
                Return ResourceManager.GetString("ArchivosBinarios", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ArchivosDeAudio() As String
            Get
                Return ResourceManager.GetString("ArchivosDeAudio", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ArchivosDeEcualización() As String
            Get
                Return ResourceManager.GetString("ArchivosDeEcualización", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ArchivosDePreferencias() As String
            Get
                Return ResourceManager.GetString("ArchivosDePreferencias", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ArchivosDePreset() As String
            Get
                Return ResourceManager.GetString("ArchivosDePreset", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ArchivosDeProyecto() As String
            Get
                Return ResourceManager.GetString("ArchivosDeProyecto", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Argumento() As String
            Get
                Return ResourceManager.GetString("Argumento", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ASCII() As String
            Get
                Return ResourceManager.GetString("ASCII", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Avanzado() As String
            Get
                Return ResourceManager.GetString("Avanzado", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AvisoACSIexportacionCorrecta() As String
            Get
                Return ResourceManager.GetString("AvisoACSIexportacionCorrecta", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AvisoACSIexportacionIncorrecta() As String
            Get
                Return ResourceManager.GetString("AvisoACSIexportacionIncorrecta", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AvisoACSIimportacionCorrecta() As String
            Get
                Return ResourceManager.GetString("AvisoACSIimportacionCorrecta", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AvisoACSIimportacionIncorrecta() As String
            Get
                Return ResourceManager.GetString("AvisoACSIimportacionIncorrecta", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AvisoACSImodoV1maximoExcedido() As String
            Get
                Return ResourceManager.GetString("AvisoACSImodoV1maximoExcedido", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AvisoZalrovioPerderCambios() As String
            Get
                Return ResourceManager.GetString("AvisoZalrovioPerderCambios", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AvisoACSIperderConfigActual() As String
            Get
                Return ResourceManager.GetString("AvisoACSIperderConfigActual", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AvisoAplicarValorAExtensions() As String
            Get
                Return ResourceManager.GetString("AvisoAplicarValorAExtensions", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AvisoBackupExportacionCorrecta() As String
            Get
                Return ResourceManager.GetString("AvisoBackupExportacionCorrecta", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AvisoBorraPreset() As String
            Get
                Return ResourceManager.GetString("AvisoBorraPreset", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AvisoCambioFechaHoraNEO() As String
            Get
                Return ResourceManager.GetString("AvisoCambioFechaHoraNEO", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AvisoCambioFormatoFecha() As String
            Get
                Return ResourceManager.GetString("AvisoCambioFormatoFecha", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AvisoCambioIdioma() As String
            Get
                Return ResourceManager.GetString("AvisoCambioIdioma", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AvisoCanalAsignadoZona() As String
            Get
                Return ResourceManager.GetString("AvisoCanalAsignadoZona", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
