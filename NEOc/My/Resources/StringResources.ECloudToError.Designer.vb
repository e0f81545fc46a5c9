Option Strict On
Option Explicit On

Namespace My.Resources

    Partial Public Class StringResources

        Public Shared ReadOnly Property eCloudCargandoSistemas() As String
            Get
                Return ResourceManager.GetString("eCloudCargandoSistemas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudCerrandoConexionCon() As String
            Get
                Return ResourceManager.GetString("eCloudCerrandoConexionCon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudCerrandoConexionCon2() As String
            Get
                Return ResourceManager.GetString("eCloudCerrandoConexionCon2", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudCerrarSesion() As String
            Get
                Return ResourceManager.GetString("eCloudCerrarSesion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudColumnaConectado() As String
            Get
                Return ResourceManager.GetString("eCloudColumnaConectado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudColumnaExpirado() As String
            Get
                Return ResourceManager.GetString("eCloudColumnaExpirado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudColumnaPais() As String
            Get
                Return ResourceManager.GetString("eCloudColumnaPais", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudColumnaUltimaConexion() As String
            Get
                Return ResourceManager.GetString("eCloudColumnaUltimaConexion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudColumnaUbicacion() As String
            Get
                Return ResourceManager.GetString("eCloudColumnaUbicacion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudConectandoCon() As String
            Get
                Return ResourceManager.GetString("eCloudConectandoCon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudConectandoCon2() As String
            Get
                Return ResourceManager.GetString("eCloudConectandoCon2", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudConectandoConSistemaECore() As String
            Get
                Return ResourceManager.GetString("eCloudConectandoConSistemaECore", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudConectarConSistemaECore() As String
            Get
                Return ResourceManager.GetString("eCloudConectarConSistemaECore", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudConexion() As String
            Get
                Return ResourceManager.GetString("eCloudConexion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudConexionAccesoDenegado() As String
            Get
                Return ResourceManager.GetString("eCloudConexionAccesoDenegado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudConexionCorrecta() As String
            Get
                Return ResourceManager.GetString("eCloudConexionCorrecta", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudConexionECloud() As String
            Get
                Return ResourceManager.GetString("eCloudConexionECloud", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudConexionLocal() As String
            Get
                Return ResourceManager.GetString("eCloudConexionLocal", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudConexionPerdida() As String
            Get
                Return ResourceManager.GetString("eCloudConexionPerdida", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudConexionPerdida2() As String
            Get
                Return ResourceManager.GetString("eCloudConexionPerdida2", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudCopiarEnlace() As String
            Get
                Return ResourceManager.GetString("eCloudCopiarEnlace", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudCuenta() As String
            Get
                Return ResourceManager.GetString("eCloudCuenta", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudEPort() As String
            Get
                Return ResourceManager.GetString("eCloudEPort", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudErrorAutenticacionECloud() As String
            Get
                Return ResourceManager.GetString("eCloudErrorAutenticacionECloud", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudErrorAutenticacionECore() As String
            Get
                Return ResourceManager.GetString("eCloudErrorAutenticacionECore", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudErrorCargarSistemas() As String
            Get
                Return ResourceManager.GetString("eCloudErrorCargarSistemas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudErrorConexion() As String
            Get
                Return ResourceManager.GetString("eCloudErrorConexion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudErrorConexionECloud() As String
            Get
                Return ResourceManager.GetString("eCloudErrorConexionECloud", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudErrorConexionECore() As String
            Get
                Return ResourceManager.GetString("eCloudErrorConexionECore", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudErrorCoreSystemDisabled() As String
            Get
                Return ResourceManager.GetString("eCloudErrorCoreSystemDisabled", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudErrorCoreSystemExpired() As String
            Get
                Return ResourceManager.GetString("eCloudErrorCoreSystemExpired", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudErrorCoreSystemNoConnectedToCloud() As String
            Get
                Return ResourceManager.GetString("eCloudErrorCoreSystemNoConnectedToCloud", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudErrorDesconocido() As String
            Get
                Return ResourceManager.GetString("eCloudErrorDesconocido", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudErrorNoExisteEnlaceEquipo() As String
            Get
                Return ResourceManager.GetString("eCloudErrorNoExisteEnlaceEquipo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudErrorParametrosECloud() As String
            Get
                Return ResourceManager.GetString("eCloudErrorParametrosECloud", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudErrorParametrosECore() As String
            Get
                Return ResourceManager.GetString("eCloudErrorParametrosECore", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudErrorPerfilNoCompatibleVersion() As String
            Get
                Return ResourceManager.GetString("eCloudErrorPerfilNoCompatibleVersion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudErrorValidacion() As String
            Get
                Return ResourceManager.GetString("eCloudErrorValidacion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudFormCaption() As String
            Get
                Return ResourceManager.GetString("eCloudFormCaption", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudListaDispositivosEvacUsuario() As String
            Get
                Return ResourceManager.GetString("eCloudListaDispositivosEvacUsuario", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudListaSistemas() As String
            Get
                Return ResourceManager.GetString("eCloudListaSistemas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudModoECloud() As String
            Get
                Return ResourceManager.GetString("eCloudModoECloud", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudModoNoActivo() As String
            Get
                Return ResourceManager.GetString("eCloudModoNoActivo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudModoRedLocal() As String
            Get
                Return ResourceManager.GetString("eCloudModoRedLocal", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudMostrandoXdeYsistemas() As String
            Get
                Return ResourceManager.GetString("eCloudMostrandoXdeYsistemas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudNombreUsuario() As String
            Get
                Return ResourceManager.GetString("eCloudNombreUsuario", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudNoSistemasAsignados() As String
            Get
                Return ResourceManager.GetString("eCloudNoSistemasAsignados", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudObtenerSistemasECore() As String
            Get
                Return ResourceManager.GetString("eCloudObtenerSistemasECore", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudObteniendoListaSistemas() As String
            Get
                Return ResourceManager.GetString("eCloudObteniendoListaSistemas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudPartner() As String
            Get
                Return ResourceManager.GetString("eCloudPartner", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudPassword() As String
            Get
                Return ResourceManager.GetString("eCloudPassword", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudPerfil() As String
            Get
                Return ResourceManager.GetString("eCloudPerfil", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudPregunta() As String
            Get
                Return ResourceManager.GetString("eCloudPregunta", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudSeleccionar() As String
            Get
                Return ResourceManager.GetString("eCloudSeleccionar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudSeleccionarModoConexion() As String
            Get
                Return ResourceManager.GetString("eCloudSeleccionarModoConexion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudSeleccionCuentaUsuario() As String
            Get
                Return ResourceManager.GetString("eCloudSeleccionCuentaUsuario", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudSeleccioneCuentaUsuario() As String
            Get
                Return ResourceManager.GetString("eCloudSeleccioneCuentaUsuario", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudTituloModoConexionMayus() As String
            Get
                Return ResourceManager.GetString("eCloudTituloModoConexionMayus", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudTrabajandoEnModoConexionECloud() As String
            Get
                Return ResourceManager.GetString("eCloudTrabajandoEnModoConexionECloud", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudTrabajandoEnModoRedLocal() As String
            Get
                Return ResourceManager.GetString("eCloudTrabajandoEnModoRedLocal", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property eCloudUsuario() As String
            Get
                Return ResourceManager.GetString("eCloudUsuario", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Ecualizador() As String
            Get
                Return ResourceManager.GetString("Ecualizador", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Editar() As String
            Get
                Return ResourceManager.GetString("Editar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EditarAcciones() As String
            Get
                Return ResourceManager.GetString("EditarAcciones", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EditarAsignacionDeZonas() As String
            Get
                Return ResourceManager.GetString("EditarAsignacionDeZonas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EditarCanalesDeZona() As String
            Get
                Return ResourceManager.GetString("EditarCanalesDeZona", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EditarCondiciones() As String
            Get
                Return ResourceManager.GetString("EditarCondiciones", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EditarEcualizador() As String
            Get
                Return ResourceManager.GetString("EditarEcualizador", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EditarEq() As String
            Get
                Return ResourceManager.GetString("EditarEq", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EditarMensajesVA() As String
            Get
                Return ResourceManager.GetString("EditarMensajesVA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EditarOverrideDeZona() As String
            Get
                Return ResourceManager.GetString("EditarOverrideDeZona", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EditarSeleccionada() As String
            Get
                Return ResourceManager.GetString("EditarSeleccionada", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EditarSeleccionado() As String
            Get
                Return ResourceManager.GetString("EditarSeleccionado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EditarZonas() As String
            Get
                Return ResourceManager.GetString("EditarZonas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EditorAcciones() As String
            Get
                Return ResourceManager.GetString("EditorAcciones", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EditorBotones() As String
            Get
                Return ResourceManager.GetString("EditorBotones", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EditorCondiciones() As String
            Get
                Return ResourceManager.GetString("EditorCondiciones", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EditorDeEcualización() As String
            Get
                Return ResourceManager.GetString("EditorDeEcualización", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EditorEventos() As String
            Get
                Return ResourceManager.GetString("EditorEventos", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EditorZonas() As String
            Get
                Return ResourceManager.GetString("EditorZonas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Ejecucion() As String
            Get
                Return ResourceManager.GetString("Ejecucion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Ejecutar() As String
            Get
                Return ResourceManager.GetString("Ejecutar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EjecutarAcciones() As String
            Get
                Return ResourceManager.GetString("EjecutarAcciones", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Eliminar() As String
            Get
                Return ResourceManager.GetString("Eliminar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EliminarBackupDeProyecto() As String
            Get
                Return ResourceManager.GetString("EliminarBackupDeProyecto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EliminarEquipo() As String
            Get
                Return ResourceManager.GetString("EliminarEquipo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EliminarSeleccionada() As String
            Get
                Return ResourceManager.GetString("EliminarSeleccionada", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EliminarSeleccionado() As String
            Get
                Return ResourceManager.GetString("EliminarSeleccionado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EliminarSeleccionados() As String
            Get
                Return ResourceManager.GetString("EliminarSeleccionados", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EliminarTodas() As String
            Get
                Return ResourceManager.GetString("EliminarTodas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EliminarTodo() As String
            Get
                Return ResourceManager.GetString("EliminarTodo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EliminarTodos() As String
            Get
                Return ResourceManager.GetString("EliminarTodos", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EliminarZonasSeleccionadas() As String
            Get
                Return ResourceManager.GetString("EliminarZonasSeleccionadas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Email() As String
            Get
                Return ResourceManager.GetString("Email", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Emergencia() As String
            Get
                Return ResourceManager.GetString("Emergencia", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EmergenciaActiva() As String
            Get
                Return ResourceManager.GetString("EmergenciaActiva", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EmergenciaDesc() As String
            Get
                Return ResourceManager.GetString("EmergenciaDesc", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EMIC() As String
            Get
                Return ResourceManager.GetString("EMIC", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EnEjecución() As String
            Get
                Return ResourceManager.GetString("EnEjecución", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EnEspera() As String
            Get
                Return ResourceManager.GetString("EnEspera", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EnlazarSistema() As String
            Get
                Return ResourceManager.GetString("EnlazarSistema", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Entrada() As String
            Get
                Return ResourceManager.GetString("Entrada", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EntradaDeAudio() As String
            Get
                Return ResourceManager.GetString("EntradaDeAudio", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EntradaECIgeneral() As String
            Get
                Return ResourceManager.GetString("EntradaECIgeneral", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EntradaECIzonal() As String
            Get
                Return ResourceManager.GetString("EntradaECIzonal", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EntradaGPIO() As String
            Get
                Return ResourceManager.GetString("EntradaGPIO", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EntradasDeAudio() As String
            Get
                Return ResourceManager.GetString("EntradasDeAudio", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EntradasDeEstado() As String
            Get
                Return ResourceManager.GetString("EntradasDeEstado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EntradasYSalidasDeEstado() As String
            Get
                Return ResourceManager.GetString("EntradasYSalidasDeEstado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Entrar() As String
            Get
                Return ResourceManager.GetString("Entrar", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EnUso() As String
            Get
                Return ResourceManager.GetString("EnUso", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Enviando() As String
            Get
                Return ResourceManager.GetString("Enviando", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EnviandoFichero() As String
            Get
                Return ResourceManager.GetString("EnviandoFichero", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EnviarFicherosA() As String
            Get
                Return ResourceManager.GetString("EnviarFicherosA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EnvioDeFicherosDeAudio() As String
            Get
                Return ResourceManager.GetString("EnvioDeFicherosDeAudio", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EOL() As String
            Get
                Return ResourceManager.GetString("EOL", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EOLA() As String
            Get
                Return ResourceManager.GetString("EOLA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EOLB() As String
            Get
                Return ResourceManager.GetString("EOLB", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EOLinputs() As String
            Get
                Return ResourceManager.GetString("EOLinputs", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Eq() As String
            Get
                Return ResourceManager.GetString("Eq", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EqFilter() As String
            Get
                Return ResourceManager.GetString("EqFilter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EqFilterHighPass() As String
            Get
                Return ResourceManager.GetString("EqFilterHighPass", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EqFilterHighPassButterworth() As String
            Get
                Return ResourceManager.GetString("EqFilterHighPassButterworth", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EqFilterHighShelf() As String
            Get
                Return ResourceManager.GetString("EqFilterHighShelf", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EqFilterIIRCoefficient() As String
            Get
                Return ResourceManager.GetString("EqFilterIIRCoefficient", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EqFilterIIRCoefficientA1() As String
            Get
                Return ResourceManager.GetString("EqFilterIIRCoefficientA1", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EqFilterIIRCoefficientA2() As String
            Get
                Return ResourceManager.GetString("EqFilterIIRCoefficientA2", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EqFilterIIRCoefficientB0() As String
            Get
                Return ResourceManager.GetString("EqFilterIIRCoefficientB0", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EqFilterIIRCoefficientB1() As String
            Get
                Return ResourceManager.GetString("EqFilterIIRCoefficientB1", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EqFilterIIRCoefficientB2() As String
            Get
                Return ResourceManager.GetString("EqFilterIIRCoefficientB2", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EqFilterLowPass() As String
            Get
                Return ResourceManager.GetString("EqFilterLowPass", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EqFilterLowPassButterworth() As String
            Get
                Return ResourceManager.GetString("EqFilterLowPassButterworth", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EqFilterLowShelf() As String
            Get
                Return ResourceManager.GetString("EqFilterLowShelf", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EqFilterNone() As String
            Get
                Return ResourceManager.GetString("EqFilterNone", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EqFilterPeaking() As String
            Get
                Return ResourceManager.GetString("EqFilterPeaking", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Equipamiento() As String
            Get
                Return ResourceManager.GetString("Equipamiento", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Equipo() As String
            Get
                Return ResourceManager.GetString("Equipo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EquipoControladorBackup() As String
            Get
                Return ResourceManager.GetString("EquipoControladorBackup", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EquipoControladorPrincipal() As String
            Get
                Return ResourceManager.GetString("EquipoControladorPrincipal", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EquipoDescripcion() As String
            Get
                Return ResourceManager.GetString("EquipoDescripcion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EquipoNombre() As String
            Get
                Return ResourceManager.GetString("EquipoNombre", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EquiposDelSistema() As String
            Get
                Return ResourceManager.GetString("EquiposDelSistema", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EquiposEncontrados() As String
            Get
                Return ResourceManager.GetString("EquiposEncontrados", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EquiposFlexnet() As String
            Get
                Return ResourceManager.GetString("EquiposFlexnet", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Error_() As String
            Get
                Return ResourceManager.GetString("Error_", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorAccionComandoVacio() As String
            Get
                Return ResourceManager.GetString("ErrorAccionComandoVacio", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorAccionesCodificacion() As String
            Get
                Return ResourceManager.GetString("ErrorAccionesCodificacion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorAccionInvalida() As String
            Get
                Return ResourceManager.GetString("ErrorAccionInvalida", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorAccionOperacionesProhibidas() As String
            Get
                Return ResourceManager.GetString("ErrorAccionOperacionesProhibidas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorACSIconfiguracionNoValida() As String
            Get
                Return ResourceManager.GetString("ErrorACSIconfiguracionNoValida", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorACSIhayDireccionesRepetidas() As String
            Get
                Return ResourceManager.GetString("ErrorACSIhayDireccionesRepetidas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorACSIip() As String
            Get
                Return ResourceManager.GetString("ErrorACSIip", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorACSImicMaxZonasPorBoton() As String
            Get
                Return ResourceManager.GetString("ErrorACSImicMaxZonasPorBoton", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorACSImodeloDireccion() As String
            Get
                Return ResourceManager.GetString("ErrorACSImodeloDireccion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorACSIsinControlador() As String
            Get
                Return ResourceManager.GetString("ErrorACSIsinControlador", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorBorrarMensajesVA() As String
            Get
                Return ResourceManager.GetString("ErrorBorrarMensajesVA", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorBorrarMensajesVA2() As String
            Get
                Return ResourceManager.GetString("ErrorBorrarMensajesVA2", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorBorrarUsuarioActivo() As String
            Get
                Return ResourceManager.GetString("ErrorBorrarUsuarioActivo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorBorrarUsuarioPerfilMasAlto() As String
            Get
                Return ResourceManager.GetString("ErrorBorrarUsuarioPerfilMasAlto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorBundleNoEspecificado() As String
            Get
                Return ResourceManager.GetString("ErrorBundleNoEspecificado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorCanalIncorrecto() As String
            Get
                Return ResourceManager.GetString("ErrorCanalIncorrecto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorCanalNoEspecificado() As String
            Get
                Return ResourceManager.GetString("ErrorCanalNoEspecificado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorCanalReservaOcupado() As String
            Get
                Return ResourceManager.GetString("ErrorCanalReservaOcupado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorCanalYaAsignadoZona() As String
            Get
                Return ResourceManager.GetString("ErrorCanalYaAsignadoZona", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorCodificandoFicheroEq() As String
            Get
                Return ResourceManager.GetString("ErrorCodificandoFicheroEq", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorCondicionesCodificacion() As String
            Get
                Return ResourceManager.GetString("ErrorCondicionesCodificacion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorCondicionInvalida() As String
            Get
                Return ResourceManager.GetString("ErrorCondicionInvalida", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorCondicionTriggerInvalido() As String
            Get
                Return ResourceManager.GetString("ErrorCondicionTriggerInvalido", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorConexiónCloudRequiereWindows11() As String
            Get
                Return ResourceManager.GetString("ErrorConexiónCloudRequiereWindows11", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorConfigurarSistemaEnemergencia() As String
            Get
                Return ResourceManager.GetString("ErrorConfigurarSistemaEnemergencia", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorContraseñaNoCoincide() As String
            Get
                Return ResourceManager.GetString("ErrorContraseñaNoCoincide", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorControladorSistemaNoConexion() As String
            Get
                Return ResourceManager.GetString("ErrorControladorSistemaNoConexion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorControladorSistemaNoEnlazado() As String
            Get
                Return ResourceManager.GetString("ErrorControladorSistemaNoEnlazado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorControladorSistemaNoInstalado() As String
            Get
                Return ResourceManager.GetString("ErrorControladorSistemaNoInstalado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorCustomStreamIPforAES67Maximo() As String
            Get
                Return ResourceManager.GetString("ErrorCustomStreamIPforAES67Maximo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorDebeAñadirAlMenosUnaAccion() As String
            Get
                Return ResourceManager.GetString("ErrorDebeAñadirAlMenosUnaAccion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorDebeIndicarCondicionesIO() As String
            Get
                Return ResourceManager.GetString("ErrorDebeIndicarCondicionesIO", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorDebeIndicarPrimeroCondicionEntrada() As String
            Get
                Return ResourceManager.GetString("ErrorDebeIndicarPrimeroCondicionEntrada", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorDeLectura() As String
            Get
                Return ResourceManager.GetString("ErrorDeLectura", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorDependenciaElementos() As String
            Get
                Return ResourceManager.GetString("ErrorDependenciaElementos", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorDescargaLog() As String
            Get
                Return ResourceManager.GetString("ErrorDescargaLog", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorDesconocido() As String
            Get
                Return ResourceManager.GetString("ErrorDesconocido", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorDesconocidoActualizarParametro() As String
            Get
                Return ResourceManager.GetString("ErrorDesconocidoActualizarParametro", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorDescripcionMuyLarga() As String
            Get
                Return ResourceManager.GetString("ErrorDescripcionMuyLarga", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorDireccionACSIdistinta() As String
            Get
                Return ResourceManager.GetString("ErrorDireccionACSIdistinta", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorDireccionACSIincorrecta() As String
            Get
                Return ResourceManager.GetString("ErrorDireccionACSIincorrecta", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorDireccionACSInoEspecificada() As String
            Get
                Return ResourceManager.GetString("ErrorDireccionACSInoEspecificada", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorDireccionIpNoValida() As String
            Get
                Return ResourceManager.GetString("ErrorDireccionIpNoValida", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorDireccionIPrepetida() As String
            Get
                Return ResourceManager.GetString("ErrorDireccionIPrepetida", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorDireccionIPusadaPorOtroDispositivo() As String
            Get
                Return ResourceManager.GetString("ErrorDireccionIPusadaPorOtroDispositivo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorDireccionVCCincorrecta() As String
            Get
                Return ResourceManager.GetString("ErrorDireccionVCCincorrecta", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorDireccionVCCnoEspecificada() As String
            Get
                Return ResourceManager.GetString("ErrorDireccionVCCnoEspecificada", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorDireccionVCCocupada() As String
            Get
                Return ResourceManager.GetString("ErrorDireccionVCCocupada", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorDisparadoresCodificacion() As String
            Get
                Return ResourceManager.GetString("ErrorDisparadoresCodificacion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorDispositivoACSInoEncontrado() As String
            Get
                Return ResourceManager.GetString("ErrorDispositivoACSInoEncontrado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorDispositivoNoConectado() As String
            Get
                Return ResourceManager.GetString("ErrorDispositivoNoConectado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorDispositivoNoExiste() As String
            Get
                Return ResourceManager.GetString("ErrorDispositivoNoExiste", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorDispositivoOcupado() As String
            Get
                Return ResourceManager.GetString("ErrorDispositivoOcupado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorEditarUsuarioPerfilMasAlto() As String
            Get
                Return ResourceManager.GetString("ErrorEditarUsuarioPerfilMasAlto", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorElementoEnUso() As String
            Get
                Return ResourceManager.GetString("ErrorElementoEnUso", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorElementoEnUsoPorEventoActivo() As String
            Get
                Return ResourceManager.GetString("ErrorElementoEnUsoPorEventoActivo", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorElementoEnUsoPorEventoEjecutandose() As String
            Get
                Return ResourceManager.GetString("ErrorElementoEnUsoPorEventoEjecutandose", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorElementoNoExiste() As String
            Get
                Return ResourceManager.GetString("ErrorElementoNoExiste", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorElementoUsadoPorGestorEventos() As String
            Get
                Return ResourceManager.GetString("ErrorElementoUsadoPorGestorEventos", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorElementoYaExiste() As String
            Get
                Return ResourceManager.GetString("ErrorElementoYaExiste", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorEqParamsEqNoValidosFW() As String
            Get
                Return ResourceManager.GetString("ErrorEqParamsEqNoValidosFW", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorEqParamsNoValidosEntradas() As String
            Get
                Return ResourceManager.GetString("ErrorEqParamsNoValidosEntradas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorEquipoModeloNoEsperado() As String
            Get
                Return ResourceManager.GetString("ErrorEquipoModeloNoEsperado", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorEquipoNoConexion() As String
            Get
                Return ResourceManager.GetString("ErrorEquipoNoConexion", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorEquipoNoResponde() As String
            Get
                Return ResourceManager.GetString("ErrorEquipoNoResponde", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorEscribiendoPreferencias() As String
            Get
                Return ResourceManager.GetString("ErrorEscribiendoPreferencias", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorEventoAccionesInvalidas() As String
            Get
                Return ResourceManager.GetString("ErrorEventoAccionesInvalidas", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ErrorEventoActivo() As String
            Get
                Return ResourceManager.GetString("ErrorEventoActivo", resourceCulture)
            End Get
        End Property

    End Class

End Namespace
