' Stands for the default My.Resources module (Resources.resx, base name "NEOc.Resources"), which the
' first commit lacks: the images and fonts that the code reads as My.Resources.<name>, and the
' StringResources texts that it reads under the same names (they stay in StringResources).
Namespace My.Resources

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("NEOc.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property addIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("addIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property applyIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("applyIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property applyIcon2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("applyIcon2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property barra_superior_fondo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("barra_superior_fondo", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CancelIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("CancelIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CancelIcon2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("CancelIcon2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Century_Gothic() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Century_Gothic", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property Century_Gothic_Bold() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Century_Gothic_Bold", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property closeButton() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("closeButton", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property closeIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("closeIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property connectIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("connectIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property deleteIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("deleteIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property demaximizeButton() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("demaximizeButton", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property demaximizeButtonPushed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("demaximizeButtonPushed", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property devicesMicsIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("devicesMicsIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DevicesViewIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DevicesViewIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property disconnectIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("disconnectIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property downIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("downIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property duplicateIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("duplicateIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property editIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("editIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property eventPASicon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("eventPASicon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property eventsEditIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("eventsEditIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property eventsIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("eventsIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property eventsPASIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("eventsPASIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property exitButton() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("exitButton", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property exitButtonPushed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("exitButtonPushed", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property factoryIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("factoryIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ico_check() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ico_check", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property iconoMELDAREL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("iconoMELDAREL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property infoSymbol() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("infoSymbol", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property inFPVASIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("inFPVASIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property linkDisconnectedIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("linkDisconnectedIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property linkIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("linkIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property linkToOtherIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("linkToOtherIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property linkWrongIcon2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("linkWrongIcon2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property loadIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("loadIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property loading128x128() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("loading128x128", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property loadPresetIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("loadPresetIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_barra_sup_new() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("logo_barra_sup_new", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LogOutIcon2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("LogOutIcon2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property maximizeButton() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("maximizeButton", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property maximizeButtonPushed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("maximizeButtonPushed", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property minimizeButton() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("minimizeButton", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property minimizeButtonPushed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("minimizeButtonPushed", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property minusIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("minusIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property msgALERT() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("msgALERT", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property msgEVAC() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("msgEVAC", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property newIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("newIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property nodeImageResizer() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("nodeImageResizer", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property offConditionIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("offConditionIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property onConditionIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("onConditionIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property openIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("openIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property operatorAndIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("operatorAndIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property operatorGroupIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("operatorGroupIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property operatorNotIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("operatorNotIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property operatorOrIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("operatorOrIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property outCHIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("outCHIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PasswordBigIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PasswordBigIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property plusIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("plusIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PreferencesIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PreferencesIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property questionSymbol() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("questionSymbol", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property readIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("readIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RefreshIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RefreshIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property routingPASIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("routingPASIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property saveAsIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("saveAsIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property saveIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("saveIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property scrollDown() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("scrollDown", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property scrollUp() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("scrollUp", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property searchIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("searchIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property selectionFiltersIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("selectionFiltersIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property selectionFiltersIconOff() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("selectionFiltersIconOff", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property sourceAudioPASIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("sourceAudioPASIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property sourceMicPASIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("sourceMicPASIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property sourceMsgPASIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("sourceMsgPASIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property sourcePASIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("sourcePASIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property sourcePttVASIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("sourcePttVASIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property systemAccessoriesDevicesControllerIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("systemAccessoriesDevicesControllerIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property systemAccessoriesIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("systemAccessoriesIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property systemControllerIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("systemControllerIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property systemDevicesControllerBackupIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("systemDevicesControllerBackupIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property systemDevicesControllerIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("systemDevicesControllerIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property systemDevicesSlaveIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("systemDevicesSlaveIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property systemDevicesZoneControllerIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("systemDevicesZoneControllerIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property systemSlaveIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("systemSlaveIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property systemTreeIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("systemTreeIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property systemTreeIconOff() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("systemTreeIconOff", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property updateFwIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("updateFwIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property updateIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("updateIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property UserBigIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UserBigIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property VASIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("VASIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property viewIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("viewIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property warningSymbol() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("warningSymbol", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property WrongPasswordBigIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("WrongPasswordBigIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property WrongUserBigIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("WrongUserBigIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property zonePASIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("zonePASIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property zonesPASIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("zonesPASIcon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        ' Texts of StringResources read as My.Resources.<key> or, with Imports NEOc.My.Resources, as <key>.

        Friend ReadOnly Property ACSIbotonesNoAsignados() As String
            Get
                Return StringResources.ACSIbotonesNoAsignados
            End Get
        End Property

        Friend ReadOnly Property ACSIcustomPrio() As String
            Get
                Return StringResources.ACSIcustomPrio
            End Get
        End Property

        Friend ReadOnly Property ACSIdir() As String
            Get
                Return StringResources.ACSIdir
            End Get
        End Property

        Friend ReadOnly Property ACSIdirprio() As String
            Get
                Return StringResources.ACSIdirprio
            End Get
        End Property

        Friend ReadOnly Property ACSIidBoton() As String
            Get
                Return StringResources.ACSIidBoton
            End Get
        End Property

        Friend ReadOnly Property ACSIidZonaGrupo() As String
            Get
                Return StringResources.ACSIidZonaGrupo
            End Get
        End Property

        Friend ReadOnly Property ActualizacionDeFirmware() As String
            Get
                Return StringResources.ActualizacionDeFirmware
            End Get
        End Property

        Friend ReadOnly Property Actualizando() As String
            Get
                Return StringResources.Actualizando
            End Get
        End Property

        Friend ReadOnly Property ActualizandoEntradasDeEstado() As String
            Get
                Return StringResources.ActualizandoEntradasDeEstado
            End Get
        End Property

        Friend ReadOnly Property Aleman() As String
            Get
                Return StringResources.Aleman
            End Get
        End Property

        Friend ReadOnly Property ArchivosDePreferencias() As String
            Get
                Return StringResources.ArchivosDePreferencias
            End Get
        End Property

        Friend ReadOnly Property AvisoImportarPreferencias() As String
            Get
                Return StringResources.AvisoImportarPreferencias
            End Get
        End Property

        Friend ReadOnly Property Canales() As String
            Get
                Return StringResources.Canales
            End Get
        End Property

        Friend ReadOnly Property CancelarFirmwareUpdatesPendientes() As String
            Get
                Return StringResources.CancelarFirmwareUpdatesPendientes
            End Get
        End Property

        Friend ReadOnly Property Configuracion() As String
            Get
                Return StringResources.Configuracion
            End Get
        End Property

        Friend ReadOnly Property ConfiguracionVA() As String
            Get
                Return StringResources.ConfiguracionVA
            End Get
        End Property

        Friend ReadOnly Property ConfirmacionBorrarInfoContacto() As String
            Get
                Return StringResources.ConfirmacionBorrarInfoContacto
            End Get
        End Property

        Friend ReadOnly Property ConfirmacionBorrarUsuario() As String
            Get
                Return StringResources.ConfirmacionBorrarUsuario
            End Get
        End Property

        Friend ReadOnly Property DecibeliosAbr() As String
            Get
                Return StringResources.DecibeliosAbr
            End Get
        End Property

        Friend ReadOnly Property Descripcion() As String
            Get
                Return StringResources.Descripcion
            End Get
        End Property

        Friend ReadOnly Property Deshabilitada() As String
            Get
                Return StringResources.Deshabilitada
            End Get
        End Property

        Friend ReadOnly Property Deshabilitado() As String
            Get
                Return StringResources.Deshabilitado
            End Get
        End Property

        Friend ReadOnly Property Dispositivo() As String
            Get
                Return StringResources.Dispositivo
            End Get
        End Property

        Friend ReadOnly Property Duracion() As String
            Get
                Return StringResources.Duracion
            End Get
        End Property

        Friend ReadOnly Property ECIAutoReset() As String
            Get
                Return StringResources.ECIAutoReset
            End Get
        End Property

        Friend ReadOnly Property ECIgeneralPuntoEntrada() As String
            Get
                Return StringResources.ECIgeneralPuntoEntrada
            End Get
        End Property

        Friend ReadOnly Property ECIqueueVAmsgs() As String
            Get
                Return StringResources.ECIqueueVAmsgs
            End Get
        End Property

        Friend ReadOnly Property Emergencia() As String
            Get
                Return StringResources.Emergencia
            End Get
        End Property

        Friend ReadOnly Property EntradasDeEstado() As String
            Get
                Return StringResources.EntradasDeEstado
            End Get
        End Property

        Friend ReadOnly Property EnviandoFichero() As String
            Get
                Return StringResources.EnviandoFichero
            End Get
        End Property

        Friend ReadOnly Property ErrorBorrarUsuarioActivo() As String
            Get
                Return StringResources.ErrorBorrarUsuarioActivo
            End Get
        End Property

        Friend ReadOnly Property ErrorBorrarUsuarioPerfilMasAlto() As String
            Get
                Return StringResources.ErrorBorrarUsuarioPerfilMasAlto
            End Get
        End Property

        Friend ReadOnly Property ErrorContraseñaNoCoincide() As String
            Get
                Return StringResources.ErrorContraseñaNoCoincide
            End Get
        End Property

        Friend ReadOnly Property ErrorEditarUsuarioPerfilMasAlto() As String
            Get
                Return StringResources.ErrorEditarUsuarioPerfilMasAlto
            End Get
        End Property

        Friend ReadOnly Property ErrorEscribiendoPreferencias() As String
            Get
                Return StringResources.ErrorEscribiendoPreferencias
            End Get
        End Property

        Friend ReadOnly Property ErrorExportandoArchivoPreferencias() As String
            Get
                Return StringResources.ErrorExportandoArchivoPreferencias
            End Get
        End Property

        Friend ReadOnly Property ErrorFicheroFirmwareModeloIncorrecto() As String
            Get
                Return StringResources.ErrorFicheroFirmwareModeloIncorrecto
            End Get
        End Property

        Friend ReadOnly Property ErrorFicheroFirmwareNoValido() As String
            Get
                Return StringResources.ErrorFicheroFirmwareNoValido
            End Get
        End Property

        Friend ReadOnly Property ErrorFicheroNoValido() As String
            Get
                Return StringResources.ErrorFicheroNoValido
            End Get
        End Property

        Friend ReadOnly Property ErrorFirmwareNoConexionEquipoRemoto() As String
            Get
                Return StringResources.ErrorFirmwareNoConexionEquipoRemoto
            End Get
        End Property

        Friend ReadOnly Property ErrorFirmwareNoRespuestaEquipoRemoto() As String
            Get
                Return StringResources.ErrorFirmwareNoRespuestaEquipoRemoto
            End Get
        End Property

        Friend ReadOnly Property ErrorLeyendoPreferencias() As String
            Get
                Return StringResources.ErrorLeyendoPreferencias
            End Get
        End Property

        Friend ReadOnly Property ErrorModeloDeEquipoDesconocido() As String
            Get
                Return StringResources.ErrorModeloDeEquipoDesconocido
            End Get
        End Property

        Friend ReadOnly Property ErrorNombreUsuarioVacio() As String
            Get
                Return StringResources.ErrorNombreUsuarioVacio
            End Get
        End Property

        Friend ReadOnly Property ErrorNombreUsuarioYaExiste() As String
            Get
                Return StringResources.ErrorNombreUsuarioYaExiste
            End Get
        End Property

        Friend ReadOnly Property ErrorPerfilIncorrecto() As String
            Get
                Return StringResources.ErrorPerfilIncorrecto
            End Get
        End Property

        Friend ReadOnly Property ErrorUsuarioNoExiste() As String
            Get
                Return StringResources.ErrorUsuarioNoExiste
            End Get
        End Property

        Friend ReadOnly Property Eslovaco() As String
            Get
                Return StringResources.Eslovaco
            End Get
        End Property

        Friend ReadOnly Property Español() As String
            Get
                Return StringResources.Español
            End Get
        End Property

        Friend ReadOnly Property Estado() As String
            Get
                Return StringResources.Estado
            End Get
        End Property

        Friend ReadOnly Property EventosDelSistema() As String
            Get
                Return StringResources.EventosDelSistema
            End Get
        End Property

        Friend ReadOnly Property Fallo() As String
            Get
                Return StringResources.Fallo
            End Get
        End Property

        Friend ReadOnly Property FalloAC() As String
            Get
                Return StringResources.FalloAC
            End Get
        End Property

        Friend ReadOnly Property FalloBateria() As String
            Get
                Return StringResources.FalloBateria
            End Get
        End Property

        Friend ReadOnly Property FalloDC() As String
            Get
                Return StringResources.FalloDC
            End Get
        End Property

        Friend ReadOnly Property Frances() As String
            Get
                Return StringResources.Frances
            End Get
        End Property

        Friend ReadOnly Property Fuente() As String
            Get
                Return StringResources.Fuente
            End Get
        End Property

        Friend ReadOnly Property Fuentes() As String
            Get
                Return StringResources.Fuentes
            End Get
        End Property

        Friend ReadOnly Property FuentesMusicales() As String
            Get
                Return StringResources.FuentesMusicales
            End Get
        End Property

        Friend ReadOnly Property GrupoDeZonasCorto() As String
            Get
                Return StringResources.GrupoDeZonasCorto
            End Get
        End Property

        Friend ReadOnly Property GruposDeZonasCorto() As String
            Get
                Return StringResources.GruposDeZonasCorto
            End Get
        End Property

        Friend ReadOnly Property GruposGrupoDeGrupos() As String
            Get
                Return StringResources.GruposGrupoDeGrupos
            End Get
        End Property

        Friend ReadOnly Property GruposGrupoDeZonas() As String
            Get
                Return StringResources.GruposGrupoDeZonas
            End Get
        End Property

        Friend ReadOnly Property GruposIdDeGrupo() As String
            Get
                Return StringResources.GruposIdDeGrupo
            End Get
        End Property

        Friend ReadOnly Property GruposNoHayGruposDeZonas() As String
            Get
                Return StringResources.GruposNoHayGruposDeZonas
            End Get
        End Property

        Friend ReadOnly Property GruposTodasLasZonas() As String
            Get
                Return StringResources.GruposTodasLasZonas
            End Get
        End Property

        Friend ReadOnly Property GruposTodosLosGrupos() As String
            Get
                Return StringResources.GruposTodosLosGrupos
            End Get
        End Property

        Friend ReadOnly Property Habilitada() As String
            Get
                Return StringResources.Habilitada
            End Get
        End Property

        Friend ReadOnly Property Habilitado() As String
            Get
                Return StringResources.Habilitado
            End Get
        End Property

        Friend ReadOnly Property Habilitar() As String
            Get
                Return StringResources.Habilitar
            End Get
        End Property

        Friend ReadOnly Property Id() As String
            Get
                Return StringResources.Id
            End Get
        End Property

        Friend ReadOnly Property Ingles() As String
            Get
                Return StringResources.Ingles
            End Get
        End Property

        Friend ReadOnly Property InternalAcDcPower() As String
            Get
                Return StringResources.InternalAcDcPower
            End Get
        End Property

        Friend ReadOnly Property Italiano() As String
            Get
                Return StringResources.Italiano
            End Get
        End Property

        Friend ReadOnly Property Linea() As String
            Get
                Return StringResources.Linea
            End Get
        End Property

        Friend ReadOnly Property Local() As String
            Get
                Return StringResources.Local
            End Get
        End Property

        Friend ReadOnly Property Mensajes() As String
            Get
                Return StringResources.Mensajes
            End Get
        End Property

        Friend ReadOnly Property MicrofonosPA() As String
            Get
                Return StringResources.MicrofonosPA
            End Get
        End Property

        Friend ReadOnly Property MicrofonosVA() As String
            Get
                Return StringResources.MicrofonosVA
            End Get
        End Property

        Friend ReadOnly Property ModeloDeEquipo() As String
            Get
                Return StringResources.ModeloDeEquipo
            End Get
        End Property

        Friend ReadOnly Property Mute() As String
            Get
                Return StringResources.Mute
            End Get
        End Property

        Friend ReadOnly Property NCMode() As String
            Get
                Return StringResources.NCMode
            End Get
        End Property

        Friend ReadOnly Property NoHayMensajes() As String
            Get
                Return StringResources.NoHayMensajes
            End Get
        End Property

        Friend ReadOnly Property NoHayMicrofonosEmergencia() As String
            Get
                Return StringResources.NoHayMicrofonosEmergencia
            End Get
        End Property

        Friend ReadOnly Property NoHayMicrofonosPA() As String
            Get
                Return StringResources.NoHayMicrofonosPA
            End Get
        End Property

        Friend ReadOnly Property NoHayNeoMaster() As String
            Get
                Return StringResources.NoHayNeoMaster
            End Get
        End Property

        Friend ReadOnly Property NoHayZonas() As String
            Get
                Return StringResources.NoHayZonas
            End Get
        End Property

        Friend ReadOnly Property Nombre() As String
            Get
                Return StringResources.Nombre
            End Get
        End Property

        Friend ReadOnly Property Override() As String
            Get
                Return StringResources.Override
            End Get
        End Property

        Friend ReadOnly Property Parametro() As String
            Get
                Return StringResources.Parametro
            End Get
        End Property

        Friend ReadOnly Property PAVAsystem() As String
            Get
                Return StringResources.PAVAsystem
            End Get
        End Property

        Friend ReadOnly Property PermitirAudioPuertoXemg() As String
            Get
                Return StringResources.PermitirAudioPuertoXemg
            End Get
        End Property

        Friend ReadOnly Property PermitirDatosPuertoXemg() As String
            Get
                Return StringResources.PermitirDatosPuertoXemg
            End Get
        End Property

        Friend ReadOnly Property PreguntaDeseaIntentarloDeNuevo() As String
            Get
                Return StringResources.PreguntaDeseaIntentarloDeNuevo
            End Get
        End Property

        Friend ReadOnly Property ProcesandoFichero() As String
            Get
                Return StringResources.ProcesandoFichero
            End Get
        End Property

        Friend ReadOnly Property PuntosSuspensivos() As String
            Get
                Return StringResources.PuntosSuspensivos
            End Get
        End Property

        Friend ReadOnly Property RecOutActiveHigh() As String
            Get
                Return StringResources.RecOutActiveHigh
            End Get
        End Property

        Friend ReadOnly Property Remota() As String
            Get
                Return StringResources.Remota
            End Get
        End Property

        Friend ReadOnly Property Ruso() As String
            Get
                Return StringResources.Ruso
            End Get
        End Property

        Friend ReadOnly Property SalidasDeEstado() As String
            Get
                Return StringResources.SalidasDeEstado
            End Get
        End Property

        Friend ReadOnly Property SalidasEstadoSistema() As String
            Get
                Return StringResources.SalidasEstadoSistema
            End Get
        End Property

        Friend ReadOnly Property Seleccion() As String
            Get
                Return StringResources.Seleccion
            End Get
        End Property

        Friend ReadOnly Property SubiendoActualizacionFirmwareA() As String
            Get
                Return StringResources.SubiendoActualizacionFirmwareA
            End Get
        End Property

        Friend ReadOnly Property Supervision() As String
            Get
                Return StringResources.Supervision
            End Get
        End Property

        Friend ReadOnly Property Tamaño() As String
            Get
                Return StringResources.Tamaño
            End Get
        End Property

        Friend ReadOnly Property TiempoTranscurrido() As String
            Get
                Return StringResources.TiempoTranscurrido
            End Get
        End Property

        Friend ReadOnly Property Tipo() As String
            Get
                Return StringResources.Tipo
            End Get
        End Property

        Friend ReadOnly Property TodosLosArchivos() As String
            Get
                Return StringResources.TodosLosArchivos
            End Get
        End Property

        Friend ReadOnly Property TransferenciaArchivoAbortada() As String
            Get
                Return StringResources.TransferenciaArchivoAbortada
            End Get
        End Property

        Friend ReadOnly Property TransferenciaArchivoCorrecta() As String
            Get
                Return StringResources.TransferenciaArchivoCorrecta
            End Get
        End Property

        Friend ReadOnly Property TransferenciaArchivoCorrectaReinicie30sg() As String
            Get
                Return StringResources.TransferenciaArchivoCorrectaReinicie30sg
            End Get
        End Property

        Friend ReadOnly Property TransferenciaArchivoDenegada() As String
            Get
                Return StringResources.TransferenciaArchivoDenegada
            End Get
        End Property

        Friend ReadOnly Property TransferenciaArchivoFallida() As String
            Get
                Return StringResources.TransferenciaArchivoFallida
            End Get
        End Property

        Friend ReadOnly Property Turco() As String
            Get
                Return StringResources.Turco
            End Get
        End Property

        Friend ReadOnly Property updateFirmwareQuestion() As String
            Get
                Return StringResources.updateFirmwareQuestion
            End Get
        End Property

        Friend ReadOnly Property VA() As String
            Get
                Return StringResources.VA
            End Get
        End Property

        Friend ReadOnly Property VAConfigGeneralFuentesPaBattDesc() As String
            Get
                Return StringResources.VAConfigGeneralFuentesPaBattDesc
            End Get
        End Property

        Friend ReadOnly Property VAConfigGeneralFuentesPaDesc() As String
            Get
                Return StringResources.VAConfigGeneralFuentesPaDesc
            End Get
        End Property

        Friend ReadOnly Property VAConfigGeneralMicrofonosPaDesc() As String
            Get
                Return StringResources.VAConfigGeneralMicrofonosPaDesc
            End Get
        End Property

        Friend ReadOnly Property Valor() As String
            Get
                Return StringResources.Valor
            End Get
        End Property

        Friend ReadOnly Property Volumen() As String
            Get
                Return StringResources.Volumen
            End Get
        End Property

        Friend ReadOnly Property VolumenPA() As String
            Get
                Return StringResources.VolumenPA
            End Get
        End Property

        Friend ReadOnly Property VolumenVA() As String
            Get
                Return StringResources.VolumenVA
            End Get
        End Property

        Friend ReadOnly Property ZALROVIO() As String
            Get
                Return StringResources.ZALROVIO
            End Get
        End Property

        Friend ReadOnly Property ZALROVIONetBotonDesvincular() As String
            Get
                Return StringResources.ZALROVIONetBotonDesvincular
            End Get
        End Property

        Friend ReadOnly Property ZALROVIONetBotonVincular() As String
            Get
                Return StringResources.ZALROVIONetBotonVincular
            End Get
        End Property

        Friend ReadOnly Property ZALROVIONetDeviceID() As String
            Get
                Return StringResources.ZALROVIONetDeviceID
            End Get
        End Property

        Friend ReadOnly Property ZALROVIONetDeviceModel() As String
            Get
                Return StringResources.ZALROVIONetDeviceModel
            End Get
        End Property

        Friend ReadOnly Property ZALROVIONetDeviceUID() As String
            Get
                Return StringResources.ZALROVIONetDeviceUID
            End Get
        End Property

        Friend ReadOnly Property ZALROVIONetDominioConcurrencia() As String
            Get
                Return StringResources.ZALROVIONetDominioConcurrencia
            End Get
        End Property

        Friend ReadOnly Property ZALROVIONetDominioConfiguracionGeneral() As String
            Get
                Return StringResources.ZALROVIONetDominioConfiguracionGeneral
            End Get
        End Property

        Friend ReadOnly Property ZALROVIONetDominioDispositivos() As String
            Get
                Return StringResources.ZALROVIONetDominioDispositivos
            End Get
        End Property

        Friend ReadOnly Property ZALROVIONetDominioNombre() As String
            Get
                Return StringResources.ZALROVIONetDominioNombre
            End Get
        End Property

        Friend ReadOnly Property ZALROVIONetDominioUID() As String
            Get
                Return StringResources.ZALROVIONetDominioUID
            End Get
        End Property

        Friend ReadOnly Property ZALROVIONetEditarConfiguracionDominio() As String
            Get
                Return StringResources.ZALROVIONetEditarConfiguracionDominio
            End Get
        End Property

        Friend ReadOnly Property ZALROVIONetEmisor() As String
            Get
                Return StringResources.ZALROVIONetEmisor
            End Get
        End Property

        Friend ReadOnly Property ZALROVIONetEstado() As String
            Get
                Return StringResources.ZALROVIONetEstado
            End Get
        End Property

        Friend ReadOnly Property ZALROVIONetIdFuente() As String
            Get
                Return StringResources.ZALROVIONetIdFuente
            End Get
        End Property

        Friend ReadOnly Property ZALROVIONetLock() As String
            Get
                Return StringResources.ZALROVIONetLock
            End Get
        End Property

        Friend ReadOnly Property ZALROVIONetMicPalabra() As String
            Get
                Return StringResources.ZALROVIONetMicPalabra
            End Get
        End Property

        Friend ReadOnly Property ZALROVIONetNumeroEmisores() As String
            Get
                Return StringResources.ZALROVIONetNumeroEmisores
            End Get
        End Property

        Friend ReadOnly Property ZALROVIONetNumeroMics() As String
            Get
                Return StringResources.ZALROVIONetNumeroMics
            End Get
        End Property

        Friend ReadOnly Property ZALROVIONetPalabra() As String
            Get
                Return StringResources.ZALROVIONetPalabra
            End Get
        End Property

        Friend ReadOnly Property ZALROVIONetReceptor() As String
            Get
                Return StringResources.ZALROVIONetReceptor
            End Get
        End Property

        Friend ReadOnly Property ZALROVIONetSupervision() As String
            Get
                Return StringResources.ZALROVIONetSupervision
            End Get
        End Property

        Friend ReadOnly Property Zona() As String
            Get
                Return StringResources.Zona
            End Get
        End Property

        Friend ReadOnly Property Zonas() As String
            Get
                Return StringResources.Zonas
            End Get
        End Property
    End Module
End Namespace
