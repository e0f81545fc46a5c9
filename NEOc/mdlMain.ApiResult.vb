Imports System.Threading
Imports MELDAREL
''' <summary>
''' Listado de DLLs incluidas en el proyecto:
''' NOTA: se establece la propiedad "Copiar Local" a TRUE para evitar efectos secundarios
'''     - log4net: para el LOG
'''     - Firebase: la actual solución del Android
'''     - System.Net.Http: para web requests, habitualmente distribuido en Windows
'''     - itextsharp: para permitir hacer reports en PDF             (incorporada 2.2.0)
'''     - MELDARELFirebaseDB: DLL propia de acceso a FireBase DB          (incorporada 3.2.0)
'''         - Firebase
'''         - FireSharp
'''         - Newtonsoft.Json
'''     - L4ToGrpcClient: DLL proyecto L4ToGrpcClient                (incorporada 3.3.0)
'''     - Grpc.AspNetCore
'''         - Google.Api.CommonProtos
'''         - Google.Protobuf         (JSON y proto3 Conformance)     
'''     - Grpc.Auth         
'''         - Google.Apis
'''         - Google.Apis.Auth
'''         - Google.Apis.Core                                       (incorporadas 3.3.1)
'''         - Google.Apis.PlatformServices
'''         - Microsoft.Extensions.DependencyInjection
'''         - Microsoft.Extensions.DependencyInjection.Abstractions
'''         - Microsoft.Extensions.Http
'''         - Newtonsoft.Json
'''         - System.Buffers
'''         - System.Diagnostics.DiagnosticSource
'''         - System.Memory
'''         - System.Net.Http.Formatting
'''         - System.Runtime.CompilerServices.Unsafe
'''         - System.ValueTuple                       
'''         - umbraco.config          
'''     - Grpc
'''         - System.Threading.Tasks.Extensions
'''         - System.Reflection.DispatchProxy
'''         - System.Reflection.Metadata
'''     - Grpc.Core
'''         - System.Interactive.Async
'''         - System.Reflection.Emit
'''         - System.Refleciton.Emit.ILGeneration
'''         - System.Refleciton.Emit.Lightweight
'''         - System.Reflection.Primitives
'''     - Grpc.Net.Client
'''         - System.IO.Pipelines
'''         - System.Runtime
'''         - System.Text.Encodings.Web
'''         - System.Threading.Channels
'''         - System.Text.Json                       (incorporadas 3.3.2)
'''         - Microsoft.Extensions.Logging
'''         - Microsoft.Extensions.Logging.Abstractions
'''         - Microsoft.Extensions.Options
'''         - microsoft.extensions.primitives
'''         - system.buffers
'''         - system.diagnostics.diagnosticsource         
'''         - system.memory
'''         - system.net.http.candc
'''         - system.net.http.formatting
'''         - system.net.http.json
'''         - system.runtime.compilerservices.unsafe
'''         - system.threading.tasks.extensions
'''         - umbraco.config (MELDARELFirebaseServer)            (incorporadas 3.3.3)
'''         - microsoft.win32.registry
'''         - microsoft.windows.compatibility
'''         - system.codedom
'''         - system.configuration.configurationmanager
'''         - system.drawing.common
'''         - system.runtime.caching
'''         - system.security.permissions (incorporadas 3.4.0)
'''     - Socket: util para conexion a the Socket Server             (incorporada 3.4.0)
'''     - filteredComboBox: combobox custom                          (incorporada 3.4.0)
''' </summary>
Partial Module mdlMain
    ''' <summary>
    ''' Callers read these codes from the "state" entry of a returned Collection and compare them by
    ''' numeric value, so an existing member's number must not change.
    ''' </summary>
    Enum API_RESULT
        ''' <summary>
        ''' The codes start at 69000 rather than 0, so an uninitialised API_RESULT (0) matches no
        ''' named member: it is neither OK nor any listed error.
        ''' </summary>
        UNKNOWN_ERROR = 69000
        ''' <summary>
        ''' OK is the only success value; any other code, including UNKNOWN_ERROR, counts as a
        ''' failure at the "= API_RESULT.OK" checks.
        ''' </summary>
        OK = 69001
        NO_SYSTEM_CREATED = 69002
        NO_SYSTEM_CONTROLLER_INSTALLED = 69003
        NO_SYSTEM_CONTROLLER_LINKED = 69004
        NO_SYSTEM_LINKED = 69005
        NO_SYSTEM_CONTROLLER_CONNECTION = 69006
        REPORT_FILE_ERROR = 69007
        REPORT_VIEWER_ERROR = 69008
        ACTION_NOT_VALID_IN_OFFLINE_MODE = 69009
        MISSING_PARAMETERS = 69010
        SYSTEM_CONTROLLER_UPDATING = 69011
        BACKUP_FILE_NOT_FOUND_IN_DEVICE = 69012
        BACKUP_FILE_DOWNLOAD_TARGET_NOT_VALID = 69013
        ZALROVIO_DEVICE_NOT_FOUND = 69014
        ERROR_ENCODING_EQ_FILE = 69015
        ERROR_PARAMETER_NOT_COMPATIBLE_WITH_FW_VER = 69016
        ERROR_DEVICE_SYNC_DATA = 69017
        ERROR_ECLOUD_DEVICE_HAS_NO_LINK = 69018
        ERROR_ECLOUD_MODE_NOT_ACTIVE = 69019
        ERROR_MASTER_BACKUP_MASTER_IP_WRONG = 69020
        ERROR_MASTER_BACKUP_BACKUP_IP_WRONG = 69021
        ERROR_MASTER_BACKUP_BACKUP_NOT_CONNECTED = 69022
        ERROR_MASTER_BACKUP_BACKUP_IP_ALREADY_USED = 69023
        ERROR_MASTER_BACKUP_MASTER_IP_ALREADY_USED = 69024
        ERROR_MASTER_BACKUP_IPS_EQUAL = 69025
        ERROR_MASTER_CONTROLLER_ACTIVE_IS_BACKUP = 69026
        ERROR_MASTER_BACKUP_WITH_NO_EXTENSIONS = 69027
        ''' <summary>
        ''' The codes run one by one from 69000 up to here, so the next new code would be 69029.
        ''' SYSTEM_KO (99999) sits outside that run and must stay last.
        ''' </summary>
        ERROR_VLAN_AUDIO_AND_DATA_CANT_BE_EQUAL = 69028
        'WARNING: Actualizar el esquema de ERRORES en los DOS proyectos (NEOc y NEOCloudServer)

        'END-WARNING:   
        SYSTEM_KO = 99999
    End Enum

End Module
