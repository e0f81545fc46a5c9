Namespace My.Resources

    Partial Public Class StringResources

        Public Shared ReadOnly Property AvisoCargaPreset() As String
            Get
                Return ResourceManager.GetString("AvisoCargaPreset", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoConexionDispositivo() As String
            Get
                Return ResourceManager.GetString("AvisoConexionDispositivo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoConfigACSInoCompatibleConV240() As String
            Get
                Return ResourceManager.GetString("AvisoConfigACSInoCompatibleConV240", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoConfiguracionDeFabrica() As String
            Get
                Return ResourceManager.GetString("AvisoConfiguracionDeFabrica", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoConfiguracionMasterBackupSoloOffline() As String
            Get
                Return ResourceManager.GetString("AvisoConfiguracionMasterBackupSoloOffline", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoConfiguracionZonasPorDefecto() As String
            Get
                Return ResourceManager.GetString("AvisoConfiguracionZonasPorDefecto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoCopiarVolumenesPAaVA() As String
            Get
                Return ResourceManager.GetString("AvisoCopiarVolumenesPAaVA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoDesenlazarDatosNoSincronizado() As String
            Get
                Return ResourceManager.GetString("AvisoDesenlazarDatosNoSincronizado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoDiscoverCambiarIP() As String
            Get
                Return ResourceManager.GetString("AvisoDiscoverCambiarIP", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoEliminarControladorBackupDelSistema() As String
            Get
                Return ResourceManager.GetString("AvisoEliminarControladorBackupDelSistema", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoEliminarControladorDelSistema() As String
            Get
                Return ResourceManager.GetString("AvisoEliminarControladorDelSistema", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoEnvioFicherosAudioEnCurso() As String
            Get
                Return ResourceManager.GetString("AvisoEnvioFicherosAudioEnCurso", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoEventosAccionesEnUso() As String
            Get
                Return ResourceManager.GetString("AvisoEventosAccionesEnUso", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoEventosAccionesSonVA() As String
            Get
                Return ResourceManager.GetString("AvisoEventosAccionesSonVA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoEventosBorrarTodo() As String
            Get
                Return ResourceManager.GetString("AvisoEventosBorrarTodo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoEventosCondicionesEnUso() As String
            Get
                Return ResourceManager.GetString("AvisoEventosCondicionesEnUso", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoEventosDeshabilitarRestantes() As String
            Get
                Return ResourceManager.GetString("AvisoEventosDeshabilitarRestantes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoEventosDisparadoresEnUso() As String
            Get
                Return ResourceManager.GetString("AvisoEventosDisparadoresEnUso", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoEventosEliminarlas() As String
            Get
                Return ResourceManager.GetString("AvisoEventosEliminarlas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoEventosEliminarlos() As String
            Get
                Return ResourceManager.GetString("AvisoEventosEliminarlos", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoEventosEliminarRestantes() As String
            Get
                Return ResourceManager.GetString("AvisoEventosEliminarRestantes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoEventosEnUso() As String
            Get
                Return ResourceManager.GetString("AvisoEventosEnUso", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoEventosHabilitados() As String
            Get
                Return ResourceManager.GetString("AvisoEventosHabilitados", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoEventosHabilitarRestantes() As String
            Get
                Return ResourceManager.GetString("AvisoEventosHabilitarRestantes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoEventosNoSePuedenBorrarElementosSeleccionados() As String
            Get
                Return ResourceManager.GetString("AvisoEventosNoSePuedenBorrarElementosSeleccionados", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoEventosNoSePuedenEditarElementosSeleccionados() As String
            Get
                Return ResourceManager.GetString("AvisoEventosNoSePuedenEditarElementosSeleccionados", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoEventosSonVA() As String
            Get
                Return ResourceManager.GetString("AvisoEventosSonVA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoExportarSistema() As String
            Get
                Return ResourceManager.GetString("AvisoExportarSistema", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoExportarSistemaOpcionResetFabrica() As String
            Get
                Return ResourceManager.GetString("AvisoExportarSistemaOpcionResetFabrica", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoFirmwareDelEquipo() As String
            Get
                Return ResourceManager.GetString("AvisoFirmwareDelEquipo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoFirmwareEsperado() As String
            Get
                Return ResourceManager.GetString("AvisoFirmwareEsperado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoFrecuenciaMuestreo48KHz() As String
            Get
                Return ResourceManager.GetString("AvisoFrecuenciaMuestreo48KHz", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoGruposDeZonasImportacionCorrecta() As String
            Get
                Return ResourceManager.GetString("AvisoGruposDeZonasImportacionCorrecta", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoGruposDeZonasImportacionIncorrecta() As String
            Get
                Return ResourceManager.GetString("AvisoGruposDeZonasImportacionIncorrecta", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoGruposDeZonasPerderConfigActual() As String
            Get
                Return ResourceManager.GetString("AvisoGruposDeZonasPerderConfigActual", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoGruposExportacionCorrecta() As String
            Get
                Return ResourceManager.GetString("AvisoGruposExportacionCorrecta", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoGruposExportacionIncorrecta() As String
            Get
                Return ResourceManager.GetString("AvisoGruposExportacionIncorrecta", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoGruposPerderCambios() As String
            Get
                Return ResourceManager.GetString("AvisoGruposPerderCambios", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoImportarDesdeBackup() As String
            Get
                Return ResourceManager.GetString("AvisoImportarDesdeBackup", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoImportarPreferencias() As String
            Get
                Return ResourceManager.GetString("AvisoImportarPreferencias", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoImportarSistema() As String
            Get
                Return ResourceManager.GetString("AvisoImportarSistema", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoModeloEquipoDistinto() As String
            Get
                Return ResourceManager.GetString("AvisoModeloEquipoDistinto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoModoEdicionEventosActivo() As String
            Get
                Return ResourceManager.GetString("AvisoModoEdicionEventosActivo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoSIMEcontrol() As String
            Get
                Return ResourceManager.GetString("AvisoSIMEcontrol", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoSobreescribirBackupProyecto() As String
            Get
                Return ResourceManager.GetString("AvisoSobreescribirBackupProyecto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AvisoVersionFirmwareMayorQueEsperada() As String
            Get
                Return ResourceManager.GetString("AvisoVersionFirmwareMayorQueEsperada", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Ayuda() As String
            Get
                Return ResourceManager.GetString("Ayuda", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Backup() As String
            Get
                Return ResourceManager.GetString("Backup", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Bajar() As String
            Get
                Return ResourceManager.GetString("Bajar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Bajo() As String
            Get
                Return ResourceManager.GetString("Bajo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property BaudRate() As String
            Get
                Return ResourceManager.GetString("BaudRate", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property BetaVersion() As String
            Get
                Return ResourceManager.GetString("BetaVersion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property BitsDeParada() As String
            Get
                Return ResourceManager.GetString("BitsDeParada", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property BorrandoPreset() As String
            Get
                Return ResourceManager.GetString("BorrandoPreset", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Boton() As String
            Get
                Return ResourceManager.GetString("Boton", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property BotonAñadeTrigger() As String
            Get
                Return ResourceManager.GetString("BotonAñadeTrigger", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property BotonAND() As String
            Get
                Return ResourceManager.GetString("BotonAND", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Botonera() As String
            Get
                Return ResourceManager.GetString("Botonera", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Botones() As String
            Get
                Return ResourceManager.GetString("Botones", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property BotonesDeZona() As String
            Get
                Return ResourceManager.GetString("BotonesDeZona", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property BotonNOT() As String
            Get
                Return ResourceManager.GetString("BotonNOT", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property BotonOR() As String
            Get
                Return ResourceManager.GetString("BotonOR", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property BotonParentesis() As String
            Get
                Return ResourceManager.GetString("BotonParentesis", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property BotonValidarEXpresion() As String
            Get
                Return ResourceManager.GetString("BotonValidarEXpresion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Bucle() As String
            Get
                Return ResourceManager.GetString("Bucle", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Bundle() As String
            Get
                Return ResourceManager.GetString("Bundle", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property BundleDeTransmision() As String
            Get
                Return ResourceManager.GetString("BundleDeTransmision", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property BuscarEquipos() As String
            Get
                Return ResourceManager.GetString("BuscarEquipos", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property BuscarSoloEstaIP() As String
            Get
                Return ResourceManager.GetString("BuscarSoloEstaIP", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Busy() As String
            Get
                Return ResourceManager.GetString("Busy", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Bytes() As String
            Get
                Return ResourceManager.GetString("Bytes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CA() As String
            Get
                Return ResourceManager.GetString("CA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CalibracionLineaEnCurso() As String
            Get
                Return ResourceManager.GetString("CalibracionLineaEnCurso", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CalibracionLineaEnEspera() As String
            Get
                Return ResourceManager.GetString("CalibracionLineaEnEspera", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CalibracionLineaFueraRangoA() As String
            Get
                Return ResourceManager.GetString("CalibracionLineaFueraRangoA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CalibracionLineaFueraRangoAB() As String
            Get
                Return ResourceManager.GetString("CalibracionLineaFueraRangoAB", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CalibracionLineaFueraRangoB() As String
            Get
                Return ResourceManager.GetString("CalibracionLineaFueraRangoB", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CalibracionLineaFueraRangoVI() As String
            Get
                Return ResourceManager.GetString("CalibracionLineaFueraRangoVI", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CalibracionLineaMedidaNoCoherente() As String
            Get
                Return ResourceManager.GetString("CalibracionLineaMedidaNoCoherente", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CalibracionLineaOK() As String
            Get
                Return ResourceManager.GetString("CalibracionLineaOK", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CalibracionLineaReposo() As String
            Get
                Return ResourceManager.GetString("CalibracionLineaReposo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CalibracionResultado() As String
            Get
                Return ResourceManager.GetString("CalibracionResultado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CalibrarPantallaTactil() As String
            Get
                Return ResourceManager.GetString("CalibrarPantallaTactil", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CalibrarSeleccionadas() As String
            Get
                Return ResourceManager.GetString("CalibrarSeleccionadas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CambiarIP() As String
            Get
                Return ResourceManager.GetString("CambiarIP", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CambioDeVolumen() As String
            Get
                Return ResourceManager.GetString("CambioDeVolumen", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Canal() As String
            Get
                Return ResourceManager.GetString("Canal", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CanalDeReservaNo() As String
            Get
                Return ResourceManager.GetString("CanalDeReservaNo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CanalDeReservaSi() As String
            Get
                Return ResourceManager.GetString("CanalDeReservaSi", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CanalDescripcion() As String
            Get
                Return ResourceManager.GetString("CanalDescripcion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Canales() As String
            Get
                Return ResourceManager.GetString("Canales", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CanalesDeAmplificación() As String
            Get
                Return ResourceManager.GetString("CanalesDeAmplificación", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CanalFuente() As String
            Get
                Return ResourceManager.GetString("CanalFuente", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CanalGanancia() As String
            Get
                Return ResourceManager.GetString("CanalGanancia", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CanalMute() As String
            Get
                Return ResourceManager.GetString("CanalMute", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CanalNombre() As String
            Get
                Return ResourceManager.GetString("CanalNombre", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CanalReserva() As String
            Get
                Return ResourceManager.GetString("CanalReserva", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CanalReservaAsignado() As String
            Get
                Return ResourceManager.GetString("CanalReservaAsignado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CanalZona() As String
            Get
                Return ResourceManager.GetString("CanalZona", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Cancelado() As String
            Get
                Return ResourceManager.GetString("Cancelado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Cancelar() As String
            Get
                Return ResourceManager.GetString("Cancelar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CancelarFirmwareUpdatesPendientes() As String
            Get
                Return ResourceManager.GetString("CancelarFirmwareUpdatesPendientes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Caracteres() As String
            Get
                Return ResourceManager.GetString("Caracteres", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CargandoPreset() As String
            Get
                Return ResourceManager.GetString("CargandoPreset", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Cargar() As String
            Get
                Return ResourceManager.GetString("Cargar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CargarConfiguracionDeFabrica() As String
            Get
                Return ResourceManager.GetString("CargarConfiguracionDeFabrica", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CargarSistema() As String
            Get
                Return ResourceManager.GetString("CargarSistema", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CC() As String
            Get
                Return ResourceManager.GetString("CC", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CerrandoProyecto() As String
            Get
                Return ResourceManager.GetString("CerrandoProyecto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Cerrar() As String
            Get
                Return ResourceManager.GetString("Cerrar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CerrarSesion() As String
            Get
                Return ResourceManager.GetString("CerrarSesion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChimeOff() As String
            Get
                Return ResourceManager.GetString("ChimeOff", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ChimeOn() As String
            Get
                Return ResourceManager.GetString("ChimeOn", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CircuitoAbierto() As String
            Get
                Return ResourceManager.GetString("CircuitoAbierto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Cobranet() As String
            Get
                Return ResourceManager.GetString("Cobranet", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CobranetAbr() As String
            Get
                Return ResourceManager.GetString("CobranetAbr", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CobranetDifusion() As String
            Get
                Return ResourceManager.GetString("CobranetDifusion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CobranetEntradas() As String
            Get
                Return ResourceManager.GetString("CobranetEntradas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Codigo() As String
            Get
                Return ResourceManager.GetString("Codigo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Cogido() As String
            Get
                Return ResourceManager.GetString("Cogido", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Cola() As String
            Get
                Return ResourceManager.GetString("Cola", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Comando() As String
            Get
                Return ResourceManager.GetString("Comando", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property compatibleDevices() As String
            Get
                Return ResourceManager.GetString("compatibleDevices", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property compilacion() As String
            Get
                Return ResourceManager.GetString("compilacion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Completado() As String
            Get
                Return ResourceManager.GetString("Completado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Completados() As String
            Get
                Return ResourceManager.GetString("Completados", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Completo() As String
            Get
                Return ResourceManager.GetString("Completo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ConConexion() As String
            Get
                Return ResourceManager.GetString("ConConexion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Condicion() As String
            Get
                Return ResourceManager.GetString("Condicion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Condiciones() As String
            Get
                Return ResourceManager.GetString("Condiciones", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CondicionesEvento() As String
            Get
                Return ResourceManager.GetString("CondicionesEvento", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CondicionFin() As String
            Get
                Return ResourceManager.GetString("CondicionFin", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CondicionFinVirtual() As String
            Get
                Return ResourceManager.GetString("CondicionFinVirtual", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CondicionInicio() As String
            Get
                Return ResourceManager.GetString("CondicionInicio", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CondicionInicioVirtual() As String
            Get
                Return ResourceManager.GetString("CondicionInicioVirtual", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CondIn() As String
            Get
                Return ResourceManager.GetString("CondIn", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CondOut() As String
            Get
                Return ResourceManager.GetString("CondOut", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Configuracion() As String
            Get
                Return ResourceManager.GetString("Configuracion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ConfiguracionAvanzada() As String
            Get
                Return ResourceManager.GetString("ConfiguracionAvanzada", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ConfiguracionFabricante() As String
            Get
                Return ResourceManager.GetString("ConfiguracionFabricante", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ConfiguracionMicrofonoPTT() As String
            Get
                Return ResourceManager.GetString("ConfiguracionMicrofonoPTT", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ConfiguracionPA() As String
            Get
                Return ResourceManager.GetString("ConfiguracionPA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ConfiguraciónPorDefecto() As String
            Get
                Return ResourceManager.GetString("ConfiguraciónPorDefecto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ConfiguracionVA() As String
            Get
                Return ResourceManager.GetString("ConfiguracionVA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ConfigurandoEcualización() As String
            Get
                Return ResourceManager.GetString("ConfigurandoEcualización", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Configurar() As String
            Get
                Return ResourceManager.GetString("Configurar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ConfirmacionBorrarAccion() As String
            Get
                Return ResourceManager.GetString("ConfirmacionBorrarAccion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ConfirmacionBorrarCondición() As String
            Get
                Return ResourceManager.GetString("ConfirmacionBorrarCondición", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ConfirmacionBorrarEvento() As String
            Get
                Return ResourceManager.GetString("ConfirmacionBorrarEvento", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ConfirmacionBorrarInfoContacto() As String
            Get
                Return ResourceManager.GetString("ConfirmacionBorrarInfoContacto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ConfirmacionBorrarTodasLasZonas() As String
            Get
                Return ResourceManager.GetString("ConfirmacionBorrarTodasLasZonas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ConfirmacionBorrarTrigger() As String
            Get
                Return ResourceManager.GetString("ConfirmacionBorrarTrigger", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ConfirmacionBorrarUsuario() As String
            Get
                Return ResourceManager.GetString("ConfirmacionBorrarUsuario", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ConfirmacionBorrarZona() As String
            Get
                Return ResourceManager.GetString("ConfirmacionBorrarZona", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ConfirmacionBorrarZonas() As String
            Get
                Return ResourceManager.GetString("ConfirmacionBorrarZonas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Confirmar() As String
            Get
                Return ResourceManager.GetString("Confirmar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ConfirmarContraseña() As String
            Get
                Return ResourceManager.GetString("ConfirmarContraseña", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Contraseña() As String
            Get
                Return ResourceManager.GetString("Contraseña", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Controlador() As String
            Get
                Return ResourceManager.GetString("Controlador", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ControladorBackup() As String
            Get
                Return ResourceManager.GetString("ControladorBackup", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ControladorDelSistema() As String
            Get
                Return ResourceManager.GetString("ControladorDelSistema", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ControladorDelSistemaNoVinculado() As String
            Get
                Return ResourceManager.GetString("ControladorDelSistemaNoVinculado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Controladores() As String
            Get
                Return ResourceManager.GetString("Controladores", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ControladoresZonasPA() As String
            Get
                Return ResourceManager.GetString("ControladoresZonasPA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ControladorPrincipal() As String
            Get
                Return ResourceManager.GetString("ControladorPrincipal", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ControladorZonasPA() As String
            Get
                Return ResourceManager.GetString("ControladorZonasPA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ControlDeAcceso() As String
            Get
                Return ResourceManager.GetString("ControlDeAcceso", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Controller() As String
            Get
                Return ResourceManager.GetString("Controller", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Copia() As String
            Get
                Return ResourceManager.GetString("Copia", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Copiar() As String
            Get
                Return ResourceManager.GetString("Copiar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Corto() As String
            Get
                Return ResourceManager.GetString("Corto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CortoCircuito() As String
            Get
                Return ResourceManager.GetString("CortoCircuito", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CreandoProyecto() As String
            Get
                Return ResourceManager.GetString("CreandoProyecto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Cualquiera() As String
            Get
                Return ResourceManager.GetString("Cualquiera", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property de() As String
            Get
                Return ResourceManager.GetString("de", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Decibelios() As String
            Get
                Return ResourceManager.GetString("Decibelios", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DecibeliosAbr() As String
            Get
                Return ResourceManager.GetString("DecibeliosAbr", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property deletePresetQuestion() As String
            Get
                Return ResourceManager.GetString("deletePresetQuestion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Desarmada() As String
            Get
                Return ResourceManager.GetString("Desarmada", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Desarmado() As String
            Get
                Return ResourceManager.GetString("Desarmado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DesarmadoDesc() As String
            Get
                Return ResourceManager.GetString("DesarmadoDesc", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Desarmar() As String
            Get
                Return ResourceManager.GetString("Desarmar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DescargandoArchivo() As String
            Get
                Return ResourceManager.GetString("DescargandoArchivo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DescargandoLog() As String
            Get
                Return ResourceManager.GetString("DescargandoLog", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Descargar() As String
            Get
                Return ResourceManager.GetString("Descargar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DescargarBackupDeProyecto() As String
            Get
                Return ResourceManager.GetString("DescargarBackupDeProyecto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Descripcion() As String
            Get
                Return ResourceManager.GetString("Descripcion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Descubrir() As String
            Get
                Return ResourceManager.GetString("Descubrir", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property desde() As String
            Get
                Return ResourceManager.GetString("desde", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeseaIntentarloDeNuevo() As String
            Get
                Return ResourceManager.GetString("DeseaIntentarloDeNuevo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DesenlazarSistema() As String
            Get
                Return ResourceManager.GetString("DesenlazarSistema", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Deshabilitada() As String
            Get
                Return ResourceManager.GetString("Deshabilitada", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Deshabilitado() As String
            Get
                Return ResourceManager.GetString("Deshabilitado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Deshabilitar() As String
            Get
                Return ResourceManager.GetString("Deshabilitar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeshabilitarPitidoDelSistema() As String
            Get
                Return ResourceManager.GetString("DeshabilitarPitidoDelSistema", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeshabilitarSupervisionPTT() As String
            Get
                Return ResourceManager.GetString("DeshabilitarSupervisionPTT", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeshacerCambios() As String
            Get
                Return ResourceManager.GetString("DeshacerCambios", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Desvincular() As String
            Get
                Return ResourceManager.GetString("Desvincular", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DetenerEmergencia() As String
            Get
                Return ResourceManager.GetString("DetenerEmergencia", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Detenido() As String
            Get
                Return ResourceManager.GetString("Detenido", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Device() As String
            Get
                Return ResourceManager.GetString("Device", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DeviceDesc() As String
            Get
                Return ResourceManager.GetString("DeviceDesc", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property deX() As String
            Get
                Return ResourceManager.GetString("deX", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Dia() As String
            Get
                Return ResourceManager.GetString("Dia", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property dias() As String
            Get
                Return ResourceManager.GetString("dias", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DifusionDeFuentesLocales() As String
            Get
                Return ResourceManager.GetString("DifusionDeFuentesLocales", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Direccion() As String
            Get
                Return ResourceManager.GetString("Direccion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Direccion2() As String
            Get
                Return ResourceManager.GetString("Direccion2", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DirecciónAbreviatura() As String
            Get
                Return ResourceManager.GetString("DirecciónAbreviatura", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DireccionACSIocupada() As String
            Get
                Return ResourceManager.GetString("DireccionACSIocupada", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DireccionIP() As String
            Get
                Return ResourceManager.GetString("DireccionIP", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DireccionMAC() As String
            Get
                Return ResourceManager.GetString("DireccionMAC", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DIS() As String
            Get
                Return ResourceManager.GetString("DIS", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Disparador() As String
            Get
                Return ResourceManager.GetString("Disparador", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Disparadores() As String
            Get
                Return ResourceManager.GetString("Disparadores", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Dispositivo() As String
            Get
                Return ResourceManager.GetString("Dispositivo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Duplicado() As String
            Get
                Return ResourceManager.GetString("Duplicado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Duplicar() As String
            Get
                Return ResourceManager.GetString("Duplicar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Duracion() As String
            Get
                Return ResourceManager.GetString("Duracion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DuracionDias() As String
            Get
                Return ResourceManager.GetString("DuracionDias", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ECIAutoReset() As String
            Get
                Return ResourceManager.GetString("ECIAutoReset", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ECIentrada() As String
            Get
                Return ResourceManager.GetString("ECIentrada", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ECIgeneralPuntoEntrada() As String
            Get
                Return ResourceManager.GetString("ECIgeneralPuntoEntrada", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ECIqueueVAmsgs() As String
            Get
                Return ResourceManager.GetString("ECIqueueVAmsgs", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloud() As String
            Get
                Return ResourceManager.GetString("eCloud", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudAtras() As String
            Get
                Return ResourceManager.GetString("eCloudAtras", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudAutenticandoUsuario() As String
            Get
                Return ResourceManager.GetString("eCloudAutenticandoUsuario", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudAutenticar() As String
            Get
                Return ResourceManager.GetString("eCloudAutenticar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudBannerTitulo() As String
            Get
                Return ResourceManager.GetString("eCloudBannerTitulo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudBotonNuevaEtiqueta() As String
            Get
                Return ResourceManager.GetString("eCloudBotonNuevaEtiqueta", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudCambiarModoDeTrabajo() As String
            Get
                Return ResourceManager.GetString("eCloudCambiarModoDeTrabajo", resourceCulture)
            End Get
        End Property

    End Class
End Namespace
