Namespace My.Resources

    Partial Public Class StringResources

        Public Shared ReadOnly Property Nuevo() As String
            Get
                Return ResourceManager.GetString("Nuevo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NuevoDisparador() As String
            Get
                Return ResourceManager.GetString("NuevoDisparador", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NuevoEquipo() As String
            Get
                Return ResourceManager.GetString("NuevoEquipo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NuevoEvento() As String
            Get
                Return ResourceManager.GetString("NuevoEvento", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NuevoPreset() As String
            Get
                Return ResourceManager.GetString("NuevoPreset", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NuevoProyecto() As String
            Get
                Return ResourceManager.GetString("NuevoProyecto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NumeroCanales() As String
            Get
                Return ResourceManager.GetString("NumeroCanales", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NumeroDeCopias() As String
            Get
                Return ResourceManager.GetString("NumeroDeCopias", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NumeroDeSerie() As String
            Get
                Return ResourceManager.GetString("NumeroDeSerie", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NúmeroDeSerie() As String
            Get
                Return ResourceManager.GetString("NúmeroDeSerie", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NumeroDeZonas() As String
            Get
                Return ResourceManager.GetString("NumeroDeZonas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NúmeroPin() As String
            Get
                Return ResourceManager.GetString("NúmeroPin", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Off() As String
            Get
                Return ResourceManager.GetString("Off", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OhmAbrv() As String
            Get
                Return ResourceManager.GetString("OhmAbrv", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Ohmio() As String
            Get
                Return ResourceManager.GetString("Ohmio", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Ohmios() As String
            Get
                Return ResourceManager.GetString("Ohmios", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Ok() As String
            Get
                Return ResourceManager.GetString("Ok", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OperacionNoPermitida() As String
            Get
                Return ResourceManager.GetString("OperacionNoPermitida", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Operador() As String
            Get
                Return ResourceManager.GetString("Operador", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OSVersion() As String
            Get
                Return ResourceManager.GetString("OSVersion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Override() As String
            Get
                Return ResourceManager.GetString("Override", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PA() As String
            Get
                Return ResourceManager.GetString("PA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Página() As String
            Get
                Return ResourceManager.GetString("Página", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Panel() As String
            Get
                Return ResourceManager.GetString("Panel", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PanelDeBomberos() As String
            Get
                Return ResourceManager.GetString("PanelDeBomberos", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Par() As String
            Get
                Return ResourceManager.GetString("Par", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Parametro() As String
            Get
                Return ResourceManager.GetString("Parametro", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Parcial() As String
            Get
                Return ResourceManager.GetString("Parcial", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Paridad() As String
            Get
                Return ResourceManager.GetString("Paridad", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PAS() As String
            Get
                Return ResourceManager.GetString("PAS", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PAVA() As String
            Get
                Return ResourceManager.GetString("PAVA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PAVAsystem() As String
            Get
                Return ResourceManager.GetString("PAVAsystem", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Perfil() As String
            Get
                Return ResourceManager.GetString("Perfil", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Periodo() As String
            Get
                Return ResourceManager.GetString("Periodo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PermitirAudioPuertoXemg() As String
            Get
                Return ResourceManager.GetString("PermitirAudioPuertoXemg", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PermitirDatosPuertoXemg() As String
            Get
                Return ResourceManager.GetString("PermitirDatosPuertoXemg", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Pin() As String
            Get
                Return ResourceManager.GetString("Pin", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Preferencias() As String
            Get
                Return ResourceManager.GetString("Preferencias", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PrefsContrasenaConfirmacionMaxCaracteres() As String
            Get
                Return ResourceManager.GetString("PrefsContrasenaConfirmacionMaxCaracteres", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PrefsContrasenaMaxCaracteres() As String
            Get
                Return ResourceManager.GetString("PrefsContrasenaMaxCaracteres", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PrefsUsuarioNombreArroba() As String
            Get
                Return ResourceManager.GetString("PrefsUsuarioNombreArroba", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PrefsUsuarioNombreEspacios() As String
            Get
                Return ResourceManager.GetString("PrefsUsuarioNombreEspacios", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PrefsUsuarioNombreMaxCaracteres() As String
            Get
                Return ResourceManager.GetString("PrefsUsuarioNombreMaxCaracteres", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PreguntaDeseaIntentarloDeNuevo() As String
            Get
                Return ResourceManager.GetString("PreguntaDeseaIntentarloDeNuevo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PresetActual() As String
            Get
                Return ResourceManager.GetString("PresetActual", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PresetAvisoIdentificadorEnUso() As String
            Get
                Return ResourceManager.GetString("PresetAvisoIdentificadorEnUso", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PresetDeFabrica() As String
            Get
                Return ResourceManager.GetString("PresetDeFabrica", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PresetExportarAFichero() As String
            Get
                Return ResourceManager.GetString("PresetExportarAFichero", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PresetIdentificadorParaAsignar() As String
            Get
                Return ResourceManager.GetString("PresetIdentificadorParaAsignar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PresetImportarDesdeFichero() As String
            Get
                Return ResourceManager.GetString("PresetImportarDesdeFichero", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Presets() As String
            Get
                Return ResourceManager.GetString("Presets", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PresetsEqDisponibles() As String
            Get
                Return ResourceManager.GetString("PresetsEqDisponibles", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PrimerDiaSemana() As String
            Get
                Return ResourceManager.GetString("PrimerDiaSemana", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Principal() As String
            Get
                Return ResourceManager.GetString("Principal", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PrioConfig() As String
            Get
                Return ResourceManager.GetString("PrioConfig", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PrioConfigOutputs() As String
            Get
                Return ResourceManager.GetString("PrioConfigOutputs", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PrioMuteOverride() As String
            Get
                Return ResourceManager.GetString("PrioMuteOverride", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Prioridad() As String
            Get
                Return ResourceManager.GetString("Prioridad", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PrioVolEntrada() As String
            Get
                Return ResourceManager.GetString("PrioVolEntrada", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PrioVolOffset() As String
            Get
                Return ResourceManager.GetString("PrioVolOffset", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PrioVolOverride() As String
            Get
                Return ResourceManager.GetString("PrioVolOverride", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Procesando() As String
            Get
                Return ResourceManager.GetString("Procesando", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProcesandoFichero() As String
            Get
                Return ResourceManager.GetString("ProcesandoFichero", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Progreso() As String
            Get
                Return ResourceManager.GetString("Progreso", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProgresoEnvioFicherosAudio() As String
            Get
                Return ResourceManager.GetString("ProgresoEnvioFicherosAudio", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Proyecto() As String
            Get
                Return ResourceManager.GetString("Proyecto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProyectoAbierto() As String
            Get
                Return ResourceManager.GetString("ProyectoAbierto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProyectoCambiosSinGuardar1() As String
            Get
                Return ResourceManager.GetString("ProyectoCambiosSinGuardar1", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProyectoCambiosSinGuardar2() As String
            Get
                Return ResourceManager.GetString("ProyectoCambiosSinGuardar2", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProyectosRecientes() As String
            Get
                Return ResourceManager.GetString("ProyectosRecientes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PTTEnableAllCallPA() As String
            Get
                Return ResourceManager.GetString("PTTEnableAllCallPA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PTTEnableAllCallVA() As String
            Get
                Return ResourceManager.GetString("PTTEnableAllCallVA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PuertaEnlace() As String
            Get
                Return ResourceManager.GetString("PuertaEnlace", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Puerto() As String
            Get
                Return ResourceManager.GetString("Puerto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PuertoA() As String
            Get
                Return ResourceManager.GetString("PuertoA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PuertoB() As String
            Get
                Return ResourceManager.GetString("PuertoB", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PuertoSeriePA() As String
            Get
                Return ResourceManager.GetString("PuertoSeriePA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PuertoSerieVA() As String
            Get
                Return ResourceManager.GetString("PuertoSerieVA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PuertosSerie() As String
            Get
                Return ResourceManager.GetString("PuertosSerie", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PuertoX() As String
            Get
                Return ResourceManager.GetString("PuertoX", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PuntosSuspensivos() As String
            Get
                Return ResourceManager.GetString("PuntosSuspensivos", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Q() As String
            Get
                Return ResourceManager.GetString("Q", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Quitar() As String
            Get
                Return ResourceManager.GetString("Quitar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property QuitarAbortados() As String
            Get
                Return ResourceManager.GetString("QuitarAbortados", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property QuitarCompletados() As String
            Get
                Return ResourceManager.GetString("QuitarCompletados", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property QuitarFallidos() As String
            Get
                Return ResourceManager.GetString("QuitarFallidos", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property QuitarNoEnviados() As String
            Get
                Return ResourceManager.GetString("QuitarNoEnviados", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property QuitarNoValidos() As String
            Get
                Return ResourceManager.GetString("QuitarNoValidos", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property QuitarSeleccionados() As String
            Get
                Return ResourceManager.GetString("QuitarSeleccionados", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property QuitarTodos() As String
            Get
                Return ResourceManager.GetString("QuitarTodos", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RangoIP() As String
            Get
                Return ResourceManager.GetString("RangoIP", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RecOutActiveHigh() As String
            Get
                Return ResourceManager.GetString("RecOutActiveHigh", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RecuperandoLog() As String
            Get
                Return ResourceManager.GetString("RecuperandoLog", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Red() As String
            Get
                Return ResourceManager.GetString("Red", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Reemplazar() As String
            Get
                Return ResourceManager.GetString("Reemplazar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Reiniciar() As String
            Get
                Return ResourceManager.GetString("Reiniciar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ReiniciarEquipos() As String
            Get
                Return ResourceManager.GetString("ReiniciarEquipos", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Reintentando() As String
            Get
                Return ResourceManager.GetString("Reintentando", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Reintentar() As String
            Get
                Return ResourceManager.GetString("Reintentar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Remota() As String
            Get
                Return ResourceManager.GetString("Remota", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Remoto() As String
            Get
                Return ResourceManager.GetString("Remoto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Repeticiones() As String
            Get
                Return ResourceManager.GetString("Repeticiones", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Reposo() As String
            Get
                Return ResourceManager.GetString("Reposo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Reproductor() As String
            Get
                Return ResourceManager.GetString("Reproductor", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Request() As String
            Get
                Return ResourceManager.GetString("Request", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Reserva() As String
            Get
                Return ResourceManager.GetString("Reserva", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ReservaActivo() As String
            Get
                Return ResourceManager.GetString("ReservaActivo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Reset() As String
            Get
                Return ResourceManager.GetString("Reset", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ResetDeFrabrica() As String
            Get
                Return ResourceManager.GetString("ResetDeFrabrica", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ResetearConfiguracionEthernetNo() As String
            Get
                Return ResourceManager.GetString("ResetearConfiguracionEthernetNo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ResetearConfiguracionEthernetSi() As String
            Get
                Return ResourceManager.GetString("ResetearConfiguracionEthernetSi", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ResetSoftware() As String
            Get
                Return ResourceManager.GetString("ResetSoftware", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Resultado() As String
            Get
                Return ResourceManager.GetString("Resultado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Retardo() As String
            Get
                Return ResourceManager.GetString("Retardo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RS232() As String
            Get
                Return ResourceManager.GetString("RS232", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RS485() As String
            Get
                Return ResourceManager.GetString("RS485", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RS4851puertoPA() As String
            Get
                Return ResourceManager.GetString("RS4851puertoPA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RS4851puertoVA() As String
            Get
                Return ResourceManager.GetString("RS4851puertoVA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RST_EMG() As String
            Get
                Return ResourceManager.GetString("RST_EMG", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Ruso() As String
            Get
                Return ResourceManager.GetString("Ruso", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RutaDelFichero() As String
            Get
                Return ResourceManager.GetString("RutaDelFichero", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Rutado() As String
            Get
                Return ResourceManager.GetString("Rutado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Rutar() As String
            Get
                Return ResourceManager.GetString("Rutar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Salida() As String
            Get
                Return ResourceManager.GetString("Salida", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SalidaDeAmplificación() As String
            Get
                Return ResourceManager.GetString("SalidaDeAmplificación", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SalidaMonitorDeEstadoConfig() As String
            Get
                Return ResourceManager.GetString("SalidaMonitorDeEstadoConfig", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SalidaMonitorDeEstadoConfigDISsteadyFLTblink() As String
            Get
                Return ResourceManager.GetString("SalidaMonitorDeEstadoConfigDISsteadyFLTblink", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SalidaMonitorDeEstadoConfigDISsteadyFLToff() As String
            Get
                Return ResourceManager.GetString("SalidaMonitorDeEstadoConfigDISsteadyFLToff", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SalidaMonitorDeEstadoConfigFLTsteadyDISblink() As String
            Get
                Return ResourceManager.GetString("SalidaMonitorDeEstadoConfigFLTsteadyDISblink", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SalidaMonitorDeEstadoConfigFLTsteadyDISoff() As String
            Get
                Return ResourceManager.GetString("SalidaMonitorDeEstadoConfigFLTsteadyDISoff", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SalidaMonitorDeEstadoModoNC() As String
            Get
                Return ResourceManager.GetString("SalidaMonitorDeEstadoModoNC", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SalidaRetardoBloques24ms() As String
            Get
                Return ResourceManager.GetString("SalidaRetardoBloques24ms", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SalidaRetardoMs() As String
            Get
                Return ResourceManager.GetString("SalidaRetardoMs", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SalidaRetardos() As String
            Get
                Return ResourceManager.GetString("SalidaRetardos", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SalidaRetardosBloques() As String
            Get
                Return ResourceManager.GetString("SalidaRetardosBloques", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SalidaRetardosEditar() As String
            Get
                Return ResourceManager.GetString("SalidaRetardosEditar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SalidaRetardosTotalBloques24ms() As String
            Get
                Return ResourceManager.GetString("SalidaRetardosTotalBloques24ms", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SalidaRetardosTotalMilisegundos() As String
            Get
                Return ResourceManager.GetString("SalidaRetardosTotalMilisegundos", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Salidas() As String
            Get
                Return ResourceManager.GetString("Salidas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SalidasDeAmplificacion() As String
            Get
                Return ResourceManager.GetString("SalidasDeAmplificacion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SalidasDeEstado() As String
            Get
                Return ResourceManager.GetString("SalidasDeEstado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SalidasEstadoSistema() As String
            Get
                Return ResourceManager.GetString("SalidasEstadoSistema", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Salir() As String
            Get
                Return ResourceManager.GetString("Salir", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Salvapantallas() As String
            Get
                Return ResourceManager.GetString("Salvapantallas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SalvapantallasActivar() As String
            Get
                Return ResourceManager.GetString("SalvapantallasActivar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SalvapantallasNivelBrilloAlto() As String
            Get
                Return ResourceManager.GetString("SalvapantallasNivelBrilloAlto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SalvapantallasNivelBrilloBajo() As String
            Get
                Return ResourceManager.GetString("SalvapantallasNivelBrilloBajo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property savePresetQuestion() As String
            Get
                Return ResourceManager.GetString("savePresetQuestion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Seleccion() As String
            Get
                Return ResourceManager.GetString("Seleccion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Seleccionados() As String
            Get
                Return ResourceManager.GetString("Seleccionados", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Seleccionar() As String
            Get
                Return ResourceManager.GetString("Seleccionar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SelectFolder() As String
            Get
                Return ResourceManager.GetString("SelectFolder", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Semanal() As String
            Get
                Return ResourceManager.GetString("Semanal", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Si() As String
            Get
                Return ResourceManager.GetString("Si", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SinConexion() As String
            Get
                Return ResourceManager.GetString("SinConexion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SincronizandoDatos() As String
            Get
                Return ResourceManager.GetString("SincronizandoDatos", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SistemaNeoConfiguradoCorrectamente() As String
            Get
                Return ResourceManager.GetString("SistemaNeoConfiguradoCorrectamente", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SistemaNoConectado() As String
            Get
                Return ResourceManager.GetString("SistemaNoConectado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SistemaNoEnlazado() As String
            Get
                Return ResourceManager.GetString("SistemaNoEnlazado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SN() As String
            Get
                Return ResourceManager.GetString("SN", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SO() As String
            Get
                Return ResourceManager.GetString("SO", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Soporte() As String
            Get
                Return ResourceManager.GetString("Soporte", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Standalone() As String
            Get
                Return ResourceManager.GetString("Standalone", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SubiendoActualizacionFirmwareA() As String
            Get
                Return ResourceManager.GetString("SubiendoActualizacionFirmwareA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SubiendoArchivo() As String
            Get
                Return ResourceManager.GetString("SubiendoArchivo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Subir() As String
            Get
                Return ResourceManager.GetString("Subir", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SubirBackupDeProyecto() As String
            Get
                Return ResourceManager.GetString("SubirBackupDeProyecto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Subtipo() As String
            Get
                Return ResourceManager.GetString("Subtipo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Superadmin() As String
            Get
                Return ResourceManager.GetString("Superadmin", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Supervision() As String
            Get
                Return ResourceManager.GetString("Supervision", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SupervisionAmplificador() As String
            Get
                Return ResourceManager.GetString("SupervisionAmplificador", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SystemController() As String
            Get
                Return ResourceManager.GetString("SystemController", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SystemExtension() As String
            Get
                Return ResourceManager.GetString("SystemExtension", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Talk() As String
            Get
                Return ResourceManager.GetString("Talk", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Tamaño() As String
            Get
                Return ResourceManager.GetString("Tamaño", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TecnicosDisponibles() As String
            Get
                Return ResourceManager.GetString("TecnicosDisponibles", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Telefono() As String
            Get
                Return ResourceManager.GetString("Telefono", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Tiempo() As String
            Get
                Return ResourceManager.GetString("Tiempo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TiempoRestante() As String
            Get
                Return ResourceManager.GetString("TiempoRestante", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TiempoTranscurrido() As String
            Get
                Return ResourceManager.GetString("TiempoTranscurrido", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Timeout() As String
            Get
                Return ResourceManager.GetString("Timeout", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Tipo() As String
            Get
                Return ResourceManager.GetString("Tipo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TipoIncorrecto() As String
            Get
                Return ResourceManager.GetString("TipoIncorrecto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TipoLog() As String
            Get
                Return ResourceManager.GetString("TipoLog", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Tlf() As String
            Get
                Return ResourceManager.GetString("Tlf", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TodasLasFuentes() As String
            Get
                Return ResourceManager.GetString("TodasLasFuentes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TodasLasZonas() As String
            Get
                Return ResourceManager.GetString("TodasLasZonas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Todos() As String
            Get
                Return ResourceManager.GetString("Todos", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TodosLosArchivos() As String
            Get
                Return ResourceManager.GetString("TodosLosArchivos", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Token() As String
            Get
                Return ResourceManager.GetString("Token", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Total() As String
            Get
                Return ResourceManager.GetString("Total", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TransferenciaArchivoAbortada() As String
            Get
                Return ResourceManager.GetString("TransferenciaArchivoAbortada", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TransferenciaArchivoCorrecta() As String
            Get
                Return ResourceManager.GetString("TransferenciaArchivoCorrecta", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TransferenciaArchivoCorrectaReinicie30sg() As String
            Get
                Return ResourceManager.GetString("TransferenciaArchivoCorrectaReinicie30sg", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TransferenciaArchivoDenegada() As String
            Get
                Return ResourceManager.GetString("TransferenciaArchivoDenegada", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TransferenciaArchivoFallida() As String
            Get
                Return ResourceManager.GetString("TransferenciaArchivoFallida", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TransferenciaDeMensajes() As String
            Get
                Return ResourceManager.GetString("TransferenciaDeMensajes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Turco() As String
            Get
                Return ResourceManager.GetString("Turco", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TxBundle() As String
            Get
                Return ResourceManager.GetString("TxBundle", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Ubicación() As String
            Get
                Return ResourceManager.GetString("Ubicación", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property UDP() As String
            Get
                Return ResourceManager.GetString("UDP", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Uid() As String
            Get
                Return ResourceManager.GetString("Uid", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property UltimaEjecucion() As String
            Get
                Return ResourceManager.GetString("UltimaEjecucion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property UltimaRespuesta() As String
            Get
                Return ResourceManager.GetString("UltimaRespuesta", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Unica() As String
            Get
                Return ResourceManager.GetString("Unica", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Unico() As String
            Get
                Return ResourceManager.GetString("Unico", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property update() As String
            Get
                Return ResourceManager.GetString("update", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property UpdateComprobandoNuevaVersion() As String
            Get
                Return ResourceManager.GetString("UpdateComprobandoNuevaVersion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property updateFirmwareCorrecto() As String
            Get
                Return ResourceManager.GetString("updateFirmwareCorrecto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property updateFirmwareError() As String
            Get
                Return ResourceManager.GetString("updateFirmwareError", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property updateFirmwareInProgress() As String
            Get
                Return ResourceManager.GetString("updateFirmwareInProgress", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property updateFirmwareQuestion() As String
            Get
                Return ResourceManager.GetString("updateFirmwareQuestion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property UpdateIrSitioDescarga() As String
            Get
                Return ResourceManager.GetString("UpdateIrSitioDescarga", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property UpdateNoConexion() As String
            Get
                Return ResourceManager.GetString("UpdateNoConexion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property UpdateNoHayNuevaVersión() As String
            Get
                Return ResourceManager.GetString("UpdateNoHayNuevaVersión", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property UpdateNuevaVersion() As String
            Get
                Return ResourceManager.GetString("UpdateNuevaVersion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Usado() As String
            Get
                Return ResourceManager.GetString("Usado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property UsarVolumenVA() As String
            Get
                Return ResourceManager.GetString("UsarVolumenVA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Usuario() As String
            Get
                Return ResourceManager.GetString("Usuario", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Usuarios() As String
            Get
                Return ResourceManager.GetString("Usuarios", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property UsuariosDisponibles() As String
            Get
                Return ResourceManager.GetString("UsuariosDisponibles", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property VA() As String
            Get
                Return ResourceManager.GetString("VA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property VAConfigGeneralFuentesPaBattDesc() As String
            Get
                Return ResourceManager.GetString("VAConfigGeneralFuentesPaBattDesc", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property VAConfigGeneralFuentesPaDesc() As String
            Get
                Return ResourceManager.GetString("VAConfigGeneralFuentesPaDesc", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property VAConfigGeneralMicrofonosPaDesc() As String
            Get
                Return ResourceManager.GetString("VAConfigGeneralMicrofonosPaDesc", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Valor() As String
            Get
                Return ResourceManager.GetString("Valor", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ValoresPorDefecto() As String
            Get
                Return ResourceManager.GetString("ValoresPorDefecto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property VAPdesc() As String
            Get
                Return ResourceManager.GetString("VAPdesc", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property VAS() As String
            Get
                Return ResourceManager.GetString("VAS", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property VCCModoEspecial() As String
            Get
                Return ResourceManager.GetString("VCCModoEspecial", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property VelocidadMediaDeSubida() As String
            Get
                Return ResourceManager.GetString("VelocidadMediaDeSubida", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Ver() As String
            Get
                Return ResourceManager.GetString("Ver", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Versión() As String
            Get
                Return ResourceManager.GetString("Versión", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property VersionFirmware() As String
            Get
                Return ResourceManager.GetString("VersionFirmware", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Vincular() As String
            Get
                Return ResourceManager.GetString("Vincular", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Vista() As String
            Get
                Return ResourceManager.GetString("Vista", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property VLAN() As String
            Get
                Return ResourceManager.GetString("VLAN", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property VlanAplicarADispositivo() As String
            Get
                Return ResourceManager.GetString("VlanAplicarADispositivo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property VlanAplicarASistema() As String
            Get
                Return ResourceManager.GetString("VlanAplicarASistema", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property VLANaudio() As String
            Get
                Return ResourceManager.GetString("VLANaudio", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property VlanAvisoCambioDatosLocalExtension() As String
            Get
                Return ResourceManager.GetString("VlanAvisoCambioDatosLocalExtension", resourceCulture)
            End Get
        End Property

    End Class

End Namespace
