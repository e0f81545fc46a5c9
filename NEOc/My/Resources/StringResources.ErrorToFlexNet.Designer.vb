Namespace My.Resources
    
    Partial Public Class StringResources
        
        Public Shared ReadOnly Property ErrorEventoCicloInfinito() As String
            Get
                Return ResourceManager.GetString("ErrorEventoCicloInfinito", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorEventoCondicionesInvalidas() As String
            Get
                Return ResourceManager.GetString("ErrorEventoCondicionesInvalidas", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorEventoenEjecucion() As String
            Get
                Return ResourceManager.GetString("ErrorEventoenEjecucion", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorEventoInvalido() As String
            Get
                Return ResourceManager.GetString("ErrorEventoInvalido", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorEventosAccionDeshacerCambiosNoUso() As String
            Get
                Return ResourceManager.GetString("ErrorEventosAccionDeshacerCambiosNoUso", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorEventosCodificacion() As String
            Get
                Return ResourceManager.GetString("ErrorEventosCodificacion", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorEventosCondicionEntrada() As String
            Get
                Return ResourceManager.GetString("ErrorEventosCondicionEntrada", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorEventosEventoHabilitado() As String
            Get
                Return ResourceManager.GetString("ErrorEventosEventoHabilitado", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorEventosEventoHabilitadoConfirmación() As String
            Get
                Return ResourceManager.GetString("ErrorEventosEventoHabilitadoConfirmación", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorEventosItemEnEventosHabilitados() As String
            Get
                Return ResourceManager.GetString("ErrorEventosItemEnEventosHabilitados", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorEventosItemEnEventosHabilitadosConfirmacion() As String
            Get
                Return ResourceManager.GetString("ErrorEventosItemEnEventosHabilitadosConfirmacion", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorEventosMaximoAccionesAlcanzado() As String
            Get
                Return ResourceManager.GetString("ErrorEventosMaximoAccionesAlcanzado", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorEventosMaximoAccionesPorEventoAlcanzado() As String
            Get
                Return ResourceManager.GetString("ErrorEventosMaximoAccionesPorEventoAlcanzado", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorEventosMaximoCondicionesAlcanzado() As String
            Get
                Return ResourceManager.GetString("ErrorEventosMaximoCondicionesAlcanzado", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorEventosMaximoEventosAlcanzado() As String
            Get
                Return ResourceManager.GetString("ErrorEventosMaximoEventosAlcanzado", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorEventosMaximoTriggersAlcanzado() As String
            Get
                Return ResourceManager.GetString("ErrorEventosMaximoTriggersAlcanzado", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorExportandoArchivoPreferencias() As String
            Get
                Return ResourceManager.GetString("ErrorExportandoArchivoPreferencias", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorExportarProyecto() As String
            Get
                Return ResourceManager.GetString("ErrorExportarProyecto", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorExportarProyectoSeguirOnline() As String
            Get
                Return ResourceManager.GetString("ErrorExportarProyectoSeguirOnline", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorExpresionDemasiadoLarga() As String
            Get
                Return ResourceManager.GetString("ErrorExpresionDemasiadoLarga", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorExpresionNoValida() As String
            Get
                Return ResourceManager.GetString("ErrorExpresionNoValida", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorExtensionSinControlador() As String
            Get
                Return ResourceManager.GetString("ErrorExtensionSinControlador", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorFaltanParametros() As String
            Get
                Return ResourceManager.GetString("ErrorFaltanParametros", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorFicheroFirmwareModeloIncorrecto() As String
            Get
                Return ResourceManager.GetString("ErrorFicheroFirmwareModeloIncorrecto", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorFicheroFirmwareNoValido() As String
            Get
                Return ResourceManager.GetString("ErrorFicheroFirmwareNoValido", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorFicheroMuyGrande() As String
            Get
                Return ResourceManager.GetString("ErrorFicheroMuyGrande", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorFicheroNoExiste() As String
            Get
                Return ResourceManager.GetString("ErrorFicheroNoExiste", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorFicheroNombreLargo() As String
            Get
                Return ResourceManager.GetString("ErrorFicheroNombreLargo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorFicheroNoValido() As String
            Get
                Return ResourceManager.GetString("ErrorFicheroNoValido", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorFicherosBundleEquipoNoCompatible() As String
            Get
                Return ResourceManager.GetString("ErrorFicherosBundleEquipoNoCompatible", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorFicherosEnvioEnCursoOpNoValida() As String
            Get
                Return ResourceManager.GetString("ErrorFicherosEnvioEnCursoOpNoValida", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorFirmwareCancelarSoloZALROVIO() As String
            Get
                Return ResourceManager.GetString("ErrorFirmwareCancelarSoloZALROVIO", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorFirmwareDebeSeleccionarFichero() As String
            Get
                Return ResourceManager.GetString("ErrorFirmwareDebeSeleccionarFichero", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorFirmwareDebeSeleciconarDispositivo() As String
            Get
                Return ResourceManager.GetString("ErrorFirmwareDebeSeleciconarDispositivo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorFirmwareDispositivosIncompatibles() As String
            Get
                Return ResourceManager.GetString("ErrorFirmwareDispositivosIncompatibles", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorFirmwareNoCompatibleCorto() As String
            Get
                Return ResourceManager.GetString("ErrorFirmwareNoCompatibleCorto", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorFirmwareNoConexionEquipoRemoto() As String
            Get
                Return ResourceManager.GetString("ErrorFirmwareNoConexionEquipoRemoto", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorFirmwareNoRespuestaEquipoRemoto() As String
            Get
                Return ResourceManager.GetString("ErrorFirmwareNoRespuestaEquipoRemoto", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorFlexnetModelIncompatible() As String
            Get
                Return ResourceManager.GetString("ErrorFlexnetModelIncompatible", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorFormatoTimeoutIncorrecto() As String
            Get
                Return ResourceManager.GetString("ErrorFormatoTimeoutIncorrecto", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorFuentesAES67Maximo() As String
            Get
                Return ResourceManager.GetString("ErrorFuentesAES67Maximo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorFuentesCobranetMaximo() As String
            Get
                Return ResourceManager.GetString("ErrorFuentesCobranetMaximo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorGenerarInforme() As String
            Get
                Return ResourceManager.GetString("ErrorGenerarInforme", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorGruposCodificacionFallida() As String
            Get
                Return ResourceManager.GetString("ErrorGruposCodificacionFallida", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorGruposConfiguraciónNoValida() As String
            Get
                Return ResourceManager.GetString("ErrorGruposConfiguraciónNoValida", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorGruposDependenciaCíclica() As String
            Get
                Return ResourceManager.GetString("ErrorGruposDependenciaCíclica", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorGruposErrorCodificandoFichero() As String
            Get
                Return ResourceManager.GetString("ErrorGruposErrorCodificandoFichero", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorGruposIdentificadoresDuplicados() As String
            Get
                Return ResourceManager.GetString("ErrorGruposIdentificadoresDuplicados", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorGruposIdentificadoresNoValidos() As String
            Get
                Return ResourceManager.GetString("ErrorGruposIdentificadoresNoValidos", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorGruposMaximoNivelAnidamiento() As String
            Get
                Return ResourceManager.GetString("ErrorGruposMaximoNivelAnidamiento", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorGruposReferenciaIdirectaATodosLosGrupos() As String
            Get
                Return ResourceManager.GetString("ErrorGruposReferenciaIdirectaATodosLosGrupos", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorGruposReferenciaIndirectaATodasLasZonas() As String
            Get
                Return ResourceManager.GetString("ErrorGruposReferenciaIndirectaATodasLasZonas", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorGruposSeleccionConIdentificadoresNoValidos() As String
            Get
                Return ResourceManager.GetString("ErrorGruposSeleccionConIdentificadoresNoValidos", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorGruposSeleccionVacia() As String
            Get
                Return ResourceManager.GetString("ErrorGruposSeleccionVacia", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorGruposTamañoMaximoConfiguracion() As String
            Get
                Return ResourceManager.GetString("ErrorGruposTamañoMaximoConfiguracion", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorGruposTamañoMaximoTotal() As String
            Get
                Return ResourceManager.GetString("ErrorGruposTamañoMaximoTotal", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorInvalidFirmwareForExtension() As String
            Get
                Return ResourceManager.GetString("ErrorInvalidFirmwareForExtension", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorLeyendoPreferencias() As String
            Get
                Return ResourceManager.GetString("ErrorLeyendoPreferencias", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorLimiteEspacioFicherosAudio() As String
            Get
                Return ResourceManager.GetString("ErrorLimiteEspacioFicherosAudio", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorLimiteEspacioFicherosAudioCorto() As String
            Get
                Return ResourceManager.GetString("ErrorLimiteEspacioFicherosAudioCorto", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorLimiteNumeroFicherosAudio() As String
            Get
                Return ResourceManager.GetString("ErrorLimiteNumeroFicherosAudio", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorLimiteNumeroFicherosAudioCorto() As String
            Get
                Return ResourceManager.GetString("ErrorLimiteNumeroFicherosAudioCorto", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorMasterBackupBackupIpEnUso() As String
            Get
                Return ResourceManager.GetString("ErrorMasterBackupBackupIpEnUso", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorMasterBackupBackupIpMal() As String
            Get
                Return ResourceManager.GetString("ErrorMasterBackupBackupIpMal", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorMasterBackupConfiguracionIncorrecta() As String
            Get
                Return ResourceManager.GetString("ErrorMasterBackupConfiguracionIncorrecta", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorMasterBackupControladorActivoEsBackup() As String
            Get
                Return ResourceManager.GetString("ErrorMasterBackupControladorActivoEsBackup", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorMasterBackupDireccionesIguales() As String
            Get
                Return ResourceManager.GetString("ErrorMasterBackupDireccionesIguales", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorMasterBackupMasterIpEnUso() As String
            Get
                Return ResourceManager.GetString("ErrorMasterBackupMasterIpEnUso", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorMasterBackupMasterIpMal() As String
            Get
                Return ResourceManager.GetString("ErrorMasterBackupMasterIpMal", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorMasterBackupNoConexionBackup() As String
            Get
                Return ResourceManager.GetString("ErrorMasterBackupNoConexionBackup", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorMasterBackupSinExtensions() As String
            Get
                Return ResourceManager.GetString("ErrorMasterBackupSinExtensions", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorMaximoZonas() As String
            Get
                Return ResourceManager.GetString("ErrorMaximoZonas", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorMensajeVaNoSelec() As String
            Get
                Return ResourceManager.GetString("ErrorMensajeVaNoSelec", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorMinimoZonas() As String
            Get
                Return ResourceManager.GetString("ErrorMinimoZonas", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorModeloDeEquipoDesconocido() As String
            Get
                Return ResourceManager.GetString("ErrorModeloDeEquipoDesconocido", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorMostrarInforme() As String
            Get
                Return ResourceManager.GetString("ErrorMostrarInforme", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorNEOstandaloneExtensions() As String
            Get
                Return ResourceManager.GetString("ErrorNEOstandaloneExtensions", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorNoHaSeleccionadoNingunElemento() As String
            Get
                Return ResourceManager.GetString("ErrorNoHaSeleccionadoNingunElemento", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorNombreMuyLargo() As String
            Get
                Return ResourceManager.GetString("ErrorNombreMuyLargo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorNombreUsuarioVacio() As String
            Get
                Return ResourceManager.GetString("ErrorNombreUsuarioVacio", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorNombreUsuarioYaExiste() As String
            Get
                Return ResourceManager.GetString("ErrorNombreUsuarioYaExiste", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorNoOnDate() As String
            Get
                Return ResourceManager.GetString("ErrorNoOnDate", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorNoPermisosParaOperacion() As String
            Get
                Return ResourceManager.GetString("ErrorNoPermisosParaOperacion", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorNoPermitidoEnEMG() As String
            Get
                Return ResourceManager.GetString("ErrorNoPermitidoEnEMG", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorNumeroPin4digitos() As String
            Get
                Return ResourceManager.GetString("ErrorNumeroPin4digitos", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorOperaciónNoPermitidaEnEMG() As String
            Get
                Return ResourceManager.GetString("ErrorOperaciónNoPermitidaEnEMG", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorOperaciónNoValidaConExtensions() As String
            Get
                Return ResourceManager.GetString("ErrorOperaciónNoValidaConExtensions", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorOperandosInvalidos() As String
            Get
                Return ResourceManager.GetString("ErrorOperandosInvalidos", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorParametros() As String
            Get
                Return ResourceManager.GetString("ErrorParametros", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorPerfilIncorrecto() As String
            Get
                Return ResourceManager.GetString("ErrorPerfilIncorrecto", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorPlusModeloEquipoNoCompatibleConControlador() As String
            Get
                Return ResourceManager.GetString("ErrorPlusModeloEquipoNoCompatibleConControlador", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorProcesandoZALROVIO() As String
            Get
                Return ResourceManager.GetString("ErrorProcesandoZALROVIO", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorProcesandoConfiguracionFlexnet() As String
            Get
                Return ResourceManager.GetString("ErrorProcesandoConfiguracionFlexnet", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorProcesandoEventos() As String
            Get
                Return ResourceManager.GetString("ErrorProcesandoEventos", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorProcesandoGestorZonas() As String
            Get
                Return ResourceManager.GetString("ErrorProcesandoGestorZonas", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorPuertoGPIO() As String
            Get
                Return ResourceManager.GetString("ErrorPuertoGPIO", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorPuertoSerieOcupadoPorEventos() As String
            Get
                Return ResourceManager.GetString("ErrorPuertoSerieOcupadoPorEventos", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorPuertoSerieOcupadoPorVCC() As String
            Get
                Return ResourceManager.GetString("ErrorPuertoSerieOcupadoPorVCC", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorRutadoNoValidoModoACSIactivo() As String
            Get
                Return ResourceManager.GetString("ErrorRutadoNoValidoModoACSIactivo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorTimeout() As String
            Get
                Return ResourceManager.GetString("ErrorTimeout", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorTriggerInvalido() As String
            Get
                Return ResourceManager.GetString("ErrorTriggerInvalido", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorTriggerInvalidoEvacuacion() As String
            Get
                Return ResourceManager.GetString("ErrorTriggerInvalidoEvacuacion", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorUsuarioNoExiste() As String
            Get
                Return ResourceManager.GetString("ErrorUsuarioNoExiste", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorVCCsinControlador() As String
            Get
                Return ResourceManager.GetString("ErrorVCCsinControlador", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorVersionDeFirmwareNoCompatible() As String
            Get
                Return ResourceManager.GetString("ErrorVersionDeFirmwareNoCompatible", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorVersionesDeFirmwareDiferentes() As String
            Get
                Return ResourceManager.GetString("ErrorVersionesDeFirmwareDiferentes", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorVersionesDeFirmwareNoCompatibles() As String
            Get
                Return ResourceManager.GetString("ErrorVersionesDeFirmwareNoCompatibles", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorVersionFirmware() As String
            Get
                Return ResourceManager.GetString("ErrorVersionFirmware", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorVersionFirmwareNoCompatibleIgualOMayor() As String
            Get
                Return ResourceManager.GetString("ErrorVersionFirmwareNoCompatibleIgualOMayor", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorVersionFirmwareNoCompatibleMenor() As String
            Get
                Return ResourceManager.GetString("ErrorVersionFirmwareNoCompatibleMenor", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorVlanDatosV02251XX() As String
            Get
                Return ResourceManager.GetString("ErrorVlanDatosV02251XX", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorVolumenConflictoZonaCanal() As String
            Get
                Return ResourceManager.GetString("ErrorVolumenConflictoZonaCanal", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorVolumenNoSoportadoModeloNEO() As String
            Get
                Return ResourceManager.GetString("ErrorVolumenNoSoportadoModeloNEO", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorVolumenNoValido() As String
            Get
                Return ResourceManager.GetString("ErrorVolumenNoValido", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorVolumenNoValidoConFirmwareActual() As String
            Get
                Return ResourceManager.GetString("ErrorVolumenNoValidoConFirmwareActual", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorZonaIncorrecta() As String
            Get
                Return ResourceManager.GetString("ErrorZonaIncorrecta", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorZonaNoEspecificada() As String
            Get
                Return ResourceManager.GetString("ErrorZonaNoEspecificada", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ErrorZonaNoExiste() As String
            Get
                Return ResourceManager.GetString("ErrorZonaNoExiste", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Escanear() As String
            Get
                Return ResourceManager.GetString("Escanear", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Eslovaco() As String
            Get
                Return ResourceManager.GetString("Eslovaco", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EspacioLibre() As String
            Get
                Return ResourceManager.GetString("EspacioLibre", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Español() As String
            Get
                Return ResourceManager.GetString("Español", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EsReserva() As String
            Get
                Return ResourceManager.GetString("EsReserva", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Estado() As String
            Get
                Return ResourceManager.GetString("Estado", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EstadoDeLinea() As String
            Get
                Return ResourceManager.GetString("EstadoDeLinea", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EstadoDelSistema() As String
            Get
                Return ResourceManager.GetString("EstadoDelSistema", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EstadoSupImpBranchA() As String
            Get
                Return ResourceManager.GetString("EstadoSupImpBranchA", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EstadoSupImpBranchB() As String
            Get
                Return ResourceManager.GetString("EstadoSupImpBranchB", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EstadoSupImpEsBkpCh() As String
            Get
                Return ResourceManager.GetString("EstadoSupImpEsBkpCh", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EstadoSupImpLineaBackupActive() As String
            Get
                Return ResourceManager.GetString("EstadoSupImpLineaBackupActive", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EstadoSupImpLineaCA() As String
            Get
                Return ResourceManager.GetString("EstadoSupImpLineaCA", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EstadoSupImpLineaCC() As String
            Get
                Return ResourceManager.GetString("EstadoSupImpLineaCC", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EstadoSupImpLineaFalloCalib() As String
            Get
                Return ResourceManager.GetString("EstadoSupImpLineaFalloCalib", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EstadoSupImpLineaIndeterminado() As String
            Get
                Return ResourceManager.GetString("EstadoSupImpLineaIndeterminado", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EstadoSupImpLineaInvalid() As String
            Get
                Return ResourceManager.GetString("EstadoSupImpLineaInvalid", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EstadoSupImpLineaOk() As String
            Get
                Return ResourceManager.GetString("EstadoSupImpLineaOk", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EstadoSupImpLineaProtected() As String
            Get
                Return ResourceManager.GetString("EstadoSupImpLineaProtected", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EstadoSupImpLineaUnknown() As String
            Get
                Return ResourceManager.GetString("EstadoSupImpLineaUnknown", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Etiqueta() As String
            Get
                Return ResourceManager.GetString("Etiqueta", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Evac() As String
            Get
                Return ResourceManager.GetString("Evac", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Evento() As String
            Get
                Return ResourceManager.GetString("Evento", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EventoImportarAviso() As String
            Get
                Return ResourceManager.GetString("EventoImportarAviso", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EventoImportarAvisoOffline() As String
            Get
                Return ResourceManager.GetString("EventoImportarAvisoOffline", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Eventos() As String
            Get
                Return ResourceManager.GetString("Eventos", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EventosBorrarTodo() As String
            Get
                Return ResourceManager.GetString("EventosBorrarTodo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EventosCargarDesdeFichero() As String
            Get
                Return ResourceManager.GetString("EventosCargarDesdeFichero", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EventosConfirmarCambiosBoton() As String
            Get
                Return ResourceManager.GetString("EventosConfirmarCambiosBoton", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EventosDelSistema() As String
            Get
                Return ResourceManager.GetString("EventosDelSistema", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EventosDescartarCambiosBoton() As String
            Get
                Return ResourceManager.GetString("EventosDescartarCambiosBoton", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EventosEditar() As String
            Get
                Return ResourceManager.GetString("EventosEditar", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EventosExportadosOk() As String
            Get
                Return ResourceManager.GetString("EventosExportadosOk", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EventosFinalizarEdicionConfirmar() As String
            Get
                Return ResourceManager.GetString("EventosFinalizarEdicionConfirmar", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EventosFinalizarEdicionDescartar() As String
            Get
                Return ResourceManager.GetString("EventosFinalizarEdicionDescartar", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EventosGuardarEnFichero() As String
            Get
                Return ResourceManager.GetString("EventosGuardarEnFichero", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EventosImportadosOk() As String
            Get
                Return ResourceManager.GetString("EventosImportadosOk", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EventosIniciarEdicion() As String
            Get
                Return ResourceManager.GetString("EventosIniciarEdicion", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EventosIniciarEdicionBoton() As String
            Get
                Return ResourceManager.GetString("EventosIniciarEdicionBoton", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EventosPA() As String
            Get
                Return ResourceManager.GetString("EventosPA", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EventosVA() As String
            Get
                Return ResourceManager.GetString("EventosVA", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Examinar() As String
            Get
                Return ResourceManager.GetString("Examinar", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EXE() As String
            Get
                Return ResourceManager.GetString("EXE", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Explorar() As String
            Get
                Return ResourceManager.GetString("Explorar", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ExplorarFicheros() As String
            Get
                Return ResourceManager.GetString("ExplorarFicheros", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ExportandoSistemaHacia() As String
            Get
                Return ResourceManager.GetString("ExportandoSistemaHacia", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Exportar() As String
            Get
                Return ResourceManager.GetString("Exportar", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ExportarPreferencias() As String
            Get
                Return ResourceManager.GetString("ExportarPreferencias", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ExportarSeleccionados() As String
            Get
                Return ResourceManager.GetString("ExportarSeleccionados", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ExportarSistema() As String
            Get
                Return ResourceManager.GetString("ExportarSistema", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ExportarTodo() As String
            Get
                Return ResourceManager.GetString("ExportarTodo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Extension() As String
            Get
                Return ResourceManager.GetString("Extension", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Extensión() As String
            Get
                Return ResourceManager.GetString("Extensión", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Extensiones() As String
            Get
                Return ResourceManager.GetString("Extensiones", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Fabricante() As String
            Get
                Return ResourceManager.GetString("Fabricante", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FactoryDefault() As String
            Get
                Return ResourceManager.GetString("FactoryDefault", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Fallido() As String
            Get
                Return ResourceManager.GetString("Fallido", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Fallidos() As String
            Get
                Return ResourceManager.GetString("Fallidos", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Fallo() As String
            Get
                Return ResourceManager.GetString("Fallo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FalloAC() As String
            Get
                Return ResourceManager.GetString("FalloAC", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FalloBateria() As String
            Get
                Return ResourceManager.GetString("FalloBateria", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FalloDC() As String
            Get
                Return ResourceManager.GetString("FalloDC", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FalloDesc() As String
            Get
                Return ResourceManager.GetString("FalloDesc", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Fecha() As String
            Get
                Return ResourceManager.GetString("Fecha", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FechaYHora() As String
            Get
                Return ResourceManager.GetString("FechaYHora", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FicheroAudioDestino() As String
            Get
                Return ResourceManager.GetString("FicheroAudioDestino", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FicheroDeTexto() As String
            Get
                Return ResourceManager.GetString("FicheroDeTexto", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FicheroEliminadoCorrectamente() As String
            Get
                Return ResourceManager.GetString("FicheroEliminadoCorrectamente", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property fijarALERT() As String
            Get
                Return ResourceManager.GetString("fijarALERT", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property fijarEVAC() As String
            Get
                Return ResourceManager.GetString("fijarEVAC", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FiltroPorIP() As String
            Get
                Return ResourceManager.GetString("FiltroPorIP", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FiltroPorModelo() As String
            Get
                Return ResourceManager.GetString("FiltroPorModelo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FiltrosDeSeleccionMostrar() As String
            Get
                Return ResourceManager.GetString("FiltrosDeSeleccionMostrar", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FiltrosDeSeleccionOcultar() As String
            Get
                Return ResourceManager.GetString("FiltrosDeSeleccionOcultar", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Fin() As String
            Get
                Return ResourceManager.GetString("Fin", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FinAcciones() As String
            Get
                Return ResourceManager.GetString("FinAcciones", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FinalizaEjecución() As String
            Get
                Return ResourceManager.GetString("FinalizaEjecución", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Finalizar() As String
            Get
                Return ResourceManager.GetString("Finalizar", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FinCondicionInicio() As String
            Get
                Return ResourceManager.GetString("FinCondicionInicio", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FinTodasAcciones() As String
            Get
                Return ResourceManager.GetString("FinTodasAcciones", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Firmware() As String
            Get
                Return ResourceManager.GetString("Firmware", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FirmwaresEncontrados() As String
            Get
                Return ResourceManager.GetString("FirmwaresEncontrados", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FlexNet() As String
            Get
                Return ResourceManager.GetString("FlexNet", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
