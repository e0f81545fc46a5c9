Namespace My.Resources

    Partial Public Class StringResources

        Public Shared ReadOnly Property FLT() As String
            Get
                Return ResourceManager.GetString("FLT", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property FormatearSDetx() As String
            Get
                Return ResourceManager.GetString("FormatearSDetx", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property FormatearSDetxAviso() As String
            Get
                Return ResourceManager.GetString("FormatearSDetxAviso", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property FormatearSDfrontal() As String
            Get
                Return ResourceManager.GetString("FormatearSDfrontal", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property FormatearSDfrontalAviso() As String
            Get
                Return ResourceManager.GetString("FormatearSDfrontalAviso", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Formato() As String
            Get
                Return ResourceManager.GetString("Formato", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property FormatoFecha() As String
            Get
                Return ResourceManager.GetString("FormatoFecha", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property FormatosDeFechaDisponibles() As String
            Get
                Return ResourceManager.GetString("FormatosDeFechaDisponibles", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Frances() As String
            Get
                Return ResourceManager.GetString("Frances", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property FrecuenciaMuestreo() As String
            Get
                Return ResourceManager.GetString("FrecuenciaMuestreo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property FrecuenciaMuestreoMensajes() As String
            Get
                Return ResourceManager.GetString("FrecuenciaMuestreoMensajes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Freq() As String
            Get
                Return ResourceManager.GetString("Freq", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Fuente() As String
            Get
                Return ResourceManager.GetString("Fuente", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property FuenteZALROVIO() As String
            Get
                Return ResourceManager.GetString("FuenteZALROVIO", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property FuenteDescripcion() As String
            Get
                Return ResourceManager.GetString("FuenteDescripcion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property FuenteGanancia() As String
            Get
                Return ResourceManager.GetString("FuenteGanancia", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property FuenteLive() As String
            Get
                Return ResourceManager.GetString("FuenteLive", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property FuenteMute() As String
            Get
                Return ResourceManager.GetString("FuenteMute", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property FuenteNombre() As String
            Get
                Return ResourceManager.GetString("FuenteNombre", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Fuentes() As String
            Get
                Return ResourceManager.GetString("Fuentes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property FuentesAudio() As String
            Get
                Return ResourceManager.GetString("FuentesAudio", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property FuentesLive() As String
            Get
                Return ResourceManager.GetString("FuentesLive", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property FuentesLivePrioridadDeFuente() As String
            Get
                Return ResourceManager.GetString("FuentesLivePrioridadDeFuente", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property FuentesLiveSysVolOverride() As String
            Get
                Return ResourceManager.GetString("FuentesLiveSysVolOverride", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property FuentesMusicales() As String
            Get
                Return ResourceManager.GetString("FuentesMusicales", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property FueraDeLinea() As String
            Get
                Return ResourceManager.GetString("FueraDeLinea", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Función() As String
            Get
                Return ResourceManager.GetString("Función", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Gain() As String
            Get
                Return ResourceManager.GetString("Gain", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Ganancia() As String
            Get
                Return ResourceManager.GetString("Ganancia", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property General() As String
            Get
                Return ResourceManager.GetString("General", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GenerandoInformeSistema() As String
            Get
                Return ResourceManager.GetString("GenerandoInformeSistema", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GPIliteral() As String
            Get
                Return ResourceManager.GetString("GPIliteral", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GPIO() As String
            Get
                Return ResourceManager.GetString("GPIO", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GPIOdefinicion() As String
            Get
                Return ResourceManager.GetString("GPIOdefinicion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GPIODescripcion() As String
            Get
                Return ResourceManager.GetString("GPIODescripcion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GPIODireccion() As String
            Get
                Return ResourceManager.GetString("GPIODireccion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GPIOentrada() As String
            Get
                Return ResourceManager.GetString("GPIOentrada", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GPIOEstado() As String
            Get
                Return ResourceManager.GetString("GPIOEstado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GPIONombre() As String
            Get
                Return ResourceManager.GetString("GPIONombre", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GrupoDeZonasCorto() As String
            Get
                Return ResourceManager.GetString("GrupoDeZonasCorto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GruposBorrarTodo() As String
            Get
                Return ResourceManager.GetString("GruposBorrarTodo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GruposConfiguracion() As String
            Get
                Return ResourceManager.GetString("GruposConfiguracion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GruposConfiguracionPorDefecto() As String
            Get
                Return ResourceManager.GetString("GruposConfiguracionPorDefecto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GruposDatosYMetadatos() As String
            Get
                Return ResourceManager.GetString("GruposDatosYMetadatos", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GruposDeZonas() As String
            Get
                Return ResourceManager.GetString("GruposDeZonas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GruposDeZonasCorto() As String
            Get
                Return ResourceManager.GetString("GruposDeZonasCorto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GruposEditarConfiguración() As String
            Get
                Return ResourceManager.GetString("GruposEditarConfiguración", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GruposExportarConfigAFichero() As String
            Get
                Return ResourceManager.GetString("GruposExportarConfigAFichero", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GruposGrupoDeGrupos() As String
            Get
                Return ResourceManager.GetString("GruposGrupoDeGrupos", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GruposGrupoDeZonas() As String
            Get
                Return ResourceManager.GetString("GruposGrupoDeZonas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GruposIdDeGrupo() As String
            Get
                Return ResourceManager.GetString("GruposIdDeGrupo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GruposIdDeZonas() As String
            Get
                Return ResourceManager.GetString("GruposIdDeZonas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GruposImportConfigFromFile() As String
            Get
                Return ResourceManager.GetString("GruposImportConfigFromFile", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GruposNivel() As String
            Get
                Return ResourceManager.GetString("GruposNivel", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GruposNoHayGruposDeZonas() As String
            Get
                Return ResourceManager.GetString("GruposNoHayGruposDeZonas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GruposTamanoDatos() As String
            Get
                Return ResourceManager.GetString("GruposTamanoDatos", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GruposTamanoTotal() As String
            Get
                Return ResourceManager.GetString("GruposTamanoTotal", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GruposTodasLasZonas() As String
            Get
                Return ResourceManager.GetString("GruposTodasLasZonas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GruposTodosLosGrupos() As String
            Get
                Return ResourceManager.GetString("GruposTodosLosGrupos", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GuardandoPreset() As String
            Get
                Return ResourceManager.GetString("GuardandoPreset", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GuardandoProyecto() As String
            Get
                Return ResourceManager.GetString("GuardandoProyecto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Guardar() As String
            Get
                Return ResourceManager.GetString("Guardar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GuardarComo() As String
            Get
                Return ResourceManager.GetString("GuardarComo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property GuardarProyecto() As String
            Get
                Return ResourceManager.GetString("GuardarProyecto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property HabilitacionDinamica() As String
            Get
                Return ResourceManager.GetString("HabilitacionDinamica", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property HabilitacionPermanente() As String
            Get
                Return ResourceManager.GetString("HabilitacionPermanente", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Habilitada() As String
            Get
                Return ResourceManager.GetString("Habilitada", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Habilitado() As String
            Get
                Return ResourceManager.GetString("Habilitado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Habilitar() As String
            Get
                Return ResourceManager.GetString("Habilitar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property HabilitarDingDongPA() As String
            Get
                Return ResourceManager.GetString("HabilitarDingDongPA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property HabilitarDingDongVA() As String
            Get
                Return ResourceManager.GetString("HabilitarDingDongVA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property HabilitarEcoTriggersUDP() As String
            Get
                Return ResourceManager.GetString("HabilitarEcoTriggersUDP", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property HabilitarModoBroadcastSubred() As String
            Get
                Return ResourceManager.GetString("HabilitarModoBroadcastSubred", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property HabilitarOverridesConMicrofonosPA() As String
            Get
                Return ResourceManager.GetString("HabilitarOverridesConMicrofonosPA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property HabilitarOverridesYVolumenVAConMicrofonosPA() As String
            Get
                Return ResourceManager.GetString("HabilitarOverridesYVolumenVAConMicrofonosPA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property HabilitarSupervisionDeEnlaceBucle() As String
            Get
                Return ResourceManager.GetString("HabilitarSupervisionDeEnlaceBucle", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property HabilitarSupervisionEnlaceAudio() As String
            Get
                Return ResourceManager.GetString("HabilitarSupervisionEnlaceAudio", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property hasta() As String
            Get
                Return ResourceManager.GetString("hasta", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Herramientas() As String
            Get
                Return ResourceManager.GetString("Herramientas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property HEX() As String
            Get
                Return ResourceManager.GetString("HEX", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Hora() As String
            Get
                Return ResourceManager.GetString("Hora", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Hz() As String
            Get
                Return ResourceManager.GetString("Hz", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Id() As String
            Get
                Return ResourceManager.GetString("Id", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Identificar() As String
            Get
                Return ResourceManager.GetString("Identificar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Idioma() As String
            Get
                Return ResourceManager.GetString("Idioma", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property IdiomasDisponibles() As String
            Get
                Return ResourceManager.GetString("IdiomasDisponibles", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property IdiomaSeleccionado() As String
            Get
                Return ResourceManager.GetString("IdiomaSeleccionado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property IdLocal() As String
            Get
                Return ResourceManager.GetString("IdLocal", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property IdZona() As String
            Get
                Return ResourceManager.GetString("IdZona", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Impar() As String
            Get
                Return ResourceManager.GetString("Impar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ImpDesv() As String
            Get
                Return ResourceManager.GetString("ImpDesv", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Impedancia() As String
            Get
                Return ResourceManager.GetString("Impedancia", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ImpedanciaNominal() As String
            Get
                Return ResourceManager.GetString("ImpedanciaNominal", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ImpMed() As String
            Get
                Return ResourceManager.GetString("ImpMed", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ImpMedAyB() As String
            Get
                Return ResourceManager.GetString("ImpMedAyB", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ImpMedClaseA() As String
            Get
                Return ResourceManager.GetString("ImpMedClaseA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ImpMedProt() As String
            Get
                Return ResourceManager.GetString("ImpMedProt", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ImpMedSingleLine() As String
            Get
                Return ResourceManager.GetString("ImpMedSingleLine", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Importar() As String
            Get
                Return ResourceManager.GetString("Importar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ImportarPreferencias() As String
            Get
                Return ResourceManager.GetString("ImportarPreferencias", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ImportarSistema() As String
            Get
                Return ResourceManager.GetString("ImportarSistema", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Imprimir() As String
            Get
                Return ResourceManager.GetString("Imprimir", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ImprimirAFichero() As String
            Get
                Return ResourceManager.GetString("ImprimirAFichero", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ImprimirProyecto() As String
            Get
                Return ResourceManager.GetString("ImprimirProyecto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ImpTol() As String
            Get
                Return ResourceManager.GetString("ImpTol", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ImpTolInf() As String
            Get
                Return ResourceManager.GetString("ImpTolInf", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ImpTolSup() As String
            Get
                Return ResourceManager.GetString("ImpTolSup", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Inactivo() As String
            Get
                Return ResourceManager.GetString("Inactivo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Infinito() As String
            Get
                Return ResourceManager.GetString("Infinito", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Info() As String
            Get
                Return ResourceManager.GetString("Info", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Informacion() As String
            Get
                Return ResourceManager.GetString("Informacion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property InformaciónDeContacto() As String
            Get
                Return ResourceManager.GetString("InformaciónDeContacto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Informador() As String
            Get
                Return ResourceManager.GetString("Informador", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property InfoSistema() As String
            Get
                Return ResourceManager.GetString("InfoSistema", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Ingles() As String
            Get
                Return ResourceManager.GetString("Ingles", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property IniciaEjecución() As String
            Get
                Return ResourceManager.GetString("IniciaEjecución", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property IniciarEmergencia() As String
            Get
                Return ResourceManager.GetString("IniciarEmergencia", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Inicio() As String
            Get
                Return ResourceManager.GetString("Inicio", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Input() As String
            Get
                Return ResourceManager.GetString("Input", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Instalador() As String
            Get
                Return ResourceManager.GetString("Instalador", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property InternalAcDcPower() As String
            Get
                Return ResourceManager.GetString("InternalAcDcPower", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property InternalAcDcPowerErrorAC() As String
            Get
                Return ResourceManager.GetString("InternalAcDcPowerErrorAC", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property InternalAcDcPowerErrorACDC() As String
            Get
                Return ResourceManager.GetString("InternalAcDcPowerErrorACDC", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property InternalAcDcPowerErrorDC() As String
            Get
                Return ResourceManager.GetString("InternalAcDcPowerErrorDC", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property IntervaloIP() As String
            Get
                Return ResourceManager.GetString("IntervaloIP", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Invalido() As String
            Get
                Return ResourceManager.GetString("Invalido", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property IP() As String
            Get
                Return ResourceManager.GetString("IP", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Italiano() As String
            Get
                Return ResourceManager.GetString("Italiano", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property KB() As String
            Get
                Return ResourceManager.GetString("KB", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property KBps() As String
            Get
                Return ResourceManager.GetString("KBps", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property KilohercioAbr() As String
            Get
                Return ResourceManager.GetString("KilohercioAbr", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Lanzar() As String
            Get
                Return ResourceManager.GetString("Lanzar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LeerSistema() As String
            Get
                Return ResourceManager.GetString("LeerSistema", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property letraA() As String
            Get
                Return ResourceManager.GetString("letraA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property letraB() As String
            Get
                Return ResourceManager.GetString("letraB", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LiberarExtension() As String
            Get
                Return ResourceManager.GetString("LiberarExtension", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LiberarExtensiones() As String
            Get
                Return ResourceManager.GetString("LiberarExtensiones", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Libre() As String
            Get
                Return ResourceManager.GetString("Libre", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Linea() As String
            Get
                Return ResourceManager.GetString("Linea", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LineaA() As String
            Get
                Return ResourceManager.GetString("LineaA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LineaB() As String
            Get
                Return ResourceManager.GetString("LineaB", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LineasAyB() As String
            Get
                Return ResourceManager.GetString("LineasAyB", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LineasDeAltavoces() As String
            Get
                Return ResourceManager.GetString("LineasDeAltavoces", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property loadDefaultPresetQuestion() As String
            Get
                Return ResourceManager.GetString("loadDefaultPresetQuestion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property loadPresetQuestion() As String
            Get
                Return ResourceManager.GetString("loadPresetQuestion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Local() As String
            Get
                Return ResourceManager.GetString("Local", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Log() As String
            Get
                Return ResourceManager.GetString("Log", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Login() As String
            Get
                Return ResourceManager.GetString("Login", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Logs() As String
            Get
                Return ResourceManager.GetString("Logs", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LogType() As String
            Get
                Return ResourceManager.GetString("LogType", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Loudness() As String
            Get
                Return ResourceManager.GetString("Loudness", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LSE() As String
            Get
                Return ResourceManager.GetString("LSE", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Mantenedor() As String
            Get
                Return ResourceManager.GetString("Mantenedor", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Mascara() As String
            Get
                Return ResourceManager.GetString("Mascara", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Matriz() As String
            Get
                Return ResourceManager.GetString("Matriz", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Megafonia() As String
            Get
                Return ResourceManager.GetString("Megafonia", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MegafoniaDesc() As String
            Get
                Return ResourceManager.GetString("MegafoniaDesc", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Mensaje() As String
            Get
                Return ResourceManager.GetString("Mensaje", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Mensajes() As String
            Get
                Return ResourceManager.GetString("Mensajes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MensajesPA() As String
            Get
                Return ResourceManager.GetString("MensajesPA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MensajesVA() As String
            Get
                Return ResourceManager.GetString("MensajesVA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Mensual() As String
            Get
                Return ResourceManager.GetString("Mensual", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Mes() As String
            Get
                Return ResourceManager.GetString("Mes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MicE() As String
            Get
                Return ResourceManager.GetString("MicE", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MicPA() As String
            Get
                Return ResourceManager.GetString("MicPA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Microfono() As String
            Get
                Return ResourceManager.GetString("Microfono", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MicrófonoPA() As String
            Get
                Return ResourceManager.GetString("MicrófonoPA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Microfonos() As String
            Get
                Return ResourceManager.GetString("Microfonos", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MicrofonosE() As String
            Get
                Return ResourceManager.GetString("MicrofonosE", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MicrofonosPA() As String
            Get
                Return ResourceManager.GetString("MicrofonosPA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MicrofonosVA() As String
            Get
                Return ResourceManager.GetString("MicrofonosVA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MicrofonoVA() As String
            Get
                Return ResourceManager.GetString("MicrofonoVA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Milisegundos() As String
            Get
                Return ResourceManager.GetString("Milisegundos", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MilisegundosAbrv() As String
            Get
                Return ResourceManager.GetString("MilisegundosAbrv", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ModeloDeEquipo() As String
            Get
                Return ResourceManager.GetString("ModeloDeEquipo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Modo() As String
            Get
                Return ResourceManager.GetString("Modo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ModoBucle() As String
            Get
                Return ResourceManager.GetString("ModoBucle", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ModoDeTrabajo() As String
            Get
                Return ResourceManager.GetString("ModoDeTrabajo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ModoPrivado() As String
            Get
                Return ResourceManager.GetString("ModoPrivado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MPSdesc() As String
            Get
                Return ResourceManager.GetString("MPSdesc", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MSG() As String
            Get
                Return ResourceManager.GetString("MSG", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Mute() As String
            Get
                Return ResourceManager.GetString("Mute", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MuteDeSalida() As String
            Get
                Return ResourceManager.GetString("MuteDeSalida", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property MuteDeZona() As String
            Get
                Return ResourceManager.GetString("MuteDeZona", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NA() As String
            Get
                Return ResourceManager.GetString("NA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NaN() As String
            Get
                Return ResourceManager.GetString("NaN", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NCMode() As String
            Get
                Return ResourceManager.GetString("NCMode", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NeoPlusMasterBackup() As String
            Get
                Return ResourceManager.GetString("NeoPlusMasterBackup", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NeoPlusMasterBackupActivo() As String
            Get
                Return ResourceManager.GetString("NeoPlusMasterBackupActivo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NeoPlusMasterBackupBackup() As String
            Get
                Return ResourceManager.GetString("NeoPlusMasterBackupBackup", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NeoPlusMasterBackupBackupIp() As String
            Get
                Return ResourceManager.GetString("NeoPlusMasterBackupBackupIp", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NeoPlusMasterBackupConfiguracion() As String
            Get
                Return ResourceManager.GetString("NeoPlusMasterBackupConfiguracion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NeoPlusMasterBackupEstado() As String
            Get
                Return ResourceManager.GetString("NeoPlusMasterBackupEstado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NeoPlusMasterBackupEstadoValor() As String
            Get
                Return ResourceManager.GetString("NeoPlusMasterBackupEstadoValor", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NeoPlusMasterBackupHabilitado() As String
            Get
                Return ResourceManager.GetString("NeoPlusMasterBackupHabilitado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NeoPlusMasterBackupHibernando() As String
            Get
                Return ResourceManager.GetString("NeoPlusMasterBackupHibernando", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NeoPlusMasterBackupMaster() As String
            Get
                Return ResourceManager.GetString("NeoPlusMasterBackupMaster", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NeoPlusMasterBackupMasterIp() As String
            Get
                Return ResourceManager.GetString("NeoPlusMasterBackupMasterIp", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Ninguna() As String
            Get
                Return ResourceManager.GetString("Ninguna", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Ninguno() As String
            Get
                Return ResourceManager.GetString("Ninguno", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Nivel() As String
            Get
                Return ResourceManager.GetString("Nivel", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NivelDeAcceso() As String
            Get
                Return ResourceManager.GetString("NivelDeAcceso", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NivelDeVolumen() As String
            Get
                Return ResourceManager.GetString("NivelDeVolumen", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NivelEntrada() As String
            Get
                Return ResourceManager.GetString("NivelEntrada", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NMaxBusSACI() As String
            Get
                Return ResourceManager.GetString("NMaxBusSACI", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NMaxNEOExtension() As String
            Get
                Return ResourceManager.GetString("NMaxNEOExtension", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NMaxNEOMaster() As String
            Get
                Return ResourceManager.GetString("NMaxNEOMaster", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NMaxRCP() As String
            Get
                Return ResourceManager.GetString("NMaxRCP", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NMaxZonas() As String
            Get
                Return ResourceManager.GetString("NMaxZonas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property No() As String
            Get
                Return ResourceManager.GetString("No", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoAccionesCreadas() As String
            Get
                Return ResourceManager.GetString("NoAccionesCreadas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoAsignadoAbr() As String
            Get
                Return ResourceManager.GetString("NoAsignadoAbr", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoCondicionesCreadas() As String
            Get
                Return ResourceManager.GetString("NoCondicionesCreadas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoCondicionInicioActiva() As String
            Get
                Return ResourceManager.GetString("NoCondicionInicioActiva", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoDisparadoresCreados() As String
            Get
                Return ResourceManager.GetString("NoDisparadoresCreados", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoEncontrado() As String
            Get
                Return ResourceManager.GetString("NoEncontrado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoEnviado() As String
            Get
                Return ResourceManager.GetString("NoEnviado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoEnviados() As String
            Get
                Return ResourceManager.GetString("NoEnviados", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoEspecificado() As String
            Get
                Return ResourceManager.GetString("NoEspecificado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoEventosCreados() As String
            Get
                Return ResourceManager.GetString("NoEventosCreados", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoHayExtensiones() As String
            Get
                Return ResourceManager.GetString("NoHayExtensiones", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoHayMensajes() As String
            Get
                Return ResourceManager.GetString("NoHayMensajes", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoHayMicrofonosEmergencia() As String
            Get
                Return ResourceManager.GetString("NoHayMicrofonosEmergencia", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoHayMicrofonosPA() As String
            Get
                Return ResourceManager.GetString("NoHayMicrofonosPA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoHayNeoMaster() As String
            Get
                Return ResourceManager.GetString("NoHayNeoMaster", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoHayPAZC() As String
            Get
                Return ResourceManager.GetString("NoHayPAZC", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoHaySistema() As String
            Get
                Return ResourceManager.GetString("NoHaySistema", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoHayZonas() As String
            Get
                Return ResourceManager.GetString("NoHayZonas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Nombre() As String
            Get
                Return ResourceManager.GetString("Nombre", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NombreDeLaEmpresa() As String
            Get
                Return ResourceManager.GetString("NombreDeLaEmpresa", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NombreDelProyecto() As String
            Get
                Return ResourceManager.GetString("NombreDelProyecto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NombreDelTecnico() As String
            Get
                Return ResourceManager.GetString("NombreDelTecnico", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NombreNuevoProyectoPorDefecto() As String
            Get
                Return ResourceManager.GetString("NombreNuevoProyectoPorDefecto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoValido() As String
            Get
                Return ResourceManager.GetString("NoValido", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoValidoFormatoIncorrecto() As String
            Get
                Return ResourceManager.GetString("NoValidoFormatoIncorrecto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoValidoFormatoIncorrectoCodec() As String
            Get
                Return ResourceManager.GetString("NoValidoFormatoIncorrectoCodec", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoValidoMuyGrande() As String
            Get
                Return ResourceManager.GetString("NoValidoMuyGrande", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoValidos() As String
            Get
                Return ResourceManager.GetString("NoValidos", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoVinculado() As String
            Get
                Return ResourceManager.GetString("NoVinculado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NoVolverAMostrar() As String
            Get
                Return ResourceManager.GetString("NoVolverAMostrar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NuevaAccion() As String
            Get
                Return ResourceManager.GetString("NuevaAccion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NuevaCondicion() As String
            Get
                Return ResourceManager.GetString("NuevaCondicion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NuevaEntradaCobranet() As String
            Get
                Return ResourceManager.GetString("NuevaEntradaCobranet", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NuevaFuente() As String
            Get
                Return ResourceManager.GetString("NuevaFuente", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NuevaZona() As String
            Get
                Return ResourceManager.GetString("NuevaZona", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
