Imports FireBaseClient
Imports FireBaseClient.Main
Imports MELDAREL.Device
Imports MELDAREL.Device.Utils
Imports MELDAREL.FileSystem
Imports MELDAREL.Network
Imports MELDAREL.NTP
Imports L4ToGrpcClient
Imports LOG
Imports NEOc.Event
Imports Newtonsoft.Json
Imports Sockets

Partial Module mdlMain

    ''' <summary>
    ''' Codes live in the 69000 range. Members without a value count up from the one before, so
    ''' NO_SYSTEM_CREATED is 69002 and ERROR_VLAN_AUDIO_AND_DATA_CANT_BE_EQUAL is 69028.
    ''' </summary>
    Enum API_RESULT
        UNKNOWN_ERROR = 69000           '// Error desconocido
        ''' <summary>
        ''' Success is 69001, not zero, so callers must compare with API_RESULT.OK instead of
        ''' testing for zero.
        ''' </summary>
        OK = 69001   	                '// Operación realizada con éxito = 0    // 69 reservado para NEOc 000-999
        ''' <summary>
        ''' Inserting or reordering members here shifts every later code. New members belong at the
        ''' end, before SYSTEM_KO.
        ''' </summary>
        NO_SYSTEM_CREATED
        NO_SYSTEM_CONTROLLER_INSTALLED
        NO_SYSTEM_CONTROLLER_LINKED
        NO_SYSTEM_LINKED
        NO_SYSTEM_CONTROLLER_CONNECTION
        REPORT_FILE_ERROR
        REPORT_VIEWER_ERROR
        ACTION_NOT_VALID_IN_OFFLINE_MODE '// Acción no válida en modo offline
        MISSING_PARAMETERS              '// Faltan parámetros obligatorios
        SYSTEM_CONTROLLER_UPDATING      '// System Controller Updating
        BACKUP_FILE_NOT_FOUND_IN_DEVICE '// No se ha encontrado el archivo en el dispositivo
        BACKUP_FILE_DOWNLOAD_TARGET_NOT_VALID '// El destino de la descarga del archivo no es válido
        ZALROVIO_DEVICE_NOT_FOUND           '// Zalrovio device not found
        ERROR_ENCODING_EQ_FILE          '// Error codificando el archivo EQ
        ERROR_PARAMETER_NOT_COMPATIBLE_WITH_FW_VER '//Parámetro no compatible con la versión del FW
        ERROR_DEVICE_SYNC_DATA          '// Device sync data error
        ERROR_ECLOUD_DEVICE_HAS_NO_LINK         '// Dispositivo no tiene enlace en Ecloud
        ERROR_ECLOUD_MODE_NOT_ACTIVE    '// Modo eCloud en el equipo no está activado
        ERROR_MASTER_BACKUP_MASTER_IP_WRONG     '// La IP del master no es correcta
        ERROR_MASTER_BACKUP_BACKUP_IP_WRONG     '// La IP del backup no es correcta
        ERROR_MASTER_BACKUP_BACKUP_NOT_CONNECTED '//NEO Backup not ponged from NEO Master
        ERROR_MASTER_BACKUP_BACKUP_IP_ALREADY_USED '//NEO Backup IP not correctly configured on a device
        ERROR_MASTER_BACKUP_MASTER_IP_ALREADY_USED '//NEO Master IP not correctly configured on a device
        ERROR_MASTER_BACKUP_IPS_EQUAL   '// Master and backup IPs are equal
        ERROR_MASTER_CONTROLLER_ACTIVE_IS_BACKUP '// El master es el que está activo
        ERROR_MASTER_BACKUP_WITH_NO_EXTENSIONS '// HA without extensions is impossible
        ERROR_VLAN_AUDIO_AND_DATA_CANT_BE_EQUAL '//VLAN Audio and VLAN Data can not be equal
        ''' <summary>
        ''' This value is explicit and outside the counted range, so it does not move when members
        ''' are added.
        ''' </summary>
        SYSTEM_KO = 99999               '// Actualizar con System State No Coherent
    End Enum

End Module
