Option Explicit On
Option Strict On


''' <summary>
''' Component ahora es una interfaz
''' </summary>
Public Interface IComponent
    Inherits IDisposable
    ''' <summary>
    ''' Nombre identificador del componente. Se emplea para identificar al componente de forma única dentro del equipo en el que se halla.
    ''' </summary>
    ''' <value>Id del componente</value>
    ''' <returns>Id del componente</returns>
    ''' <remarks>El identificador no debe contener caracteres especiales. Es recomendable emplear únicamente números, letras y el símbolo del guión bajo.</remarks>
    Property Id As String
    ''' <summary>
    ''' Identificador alternativo del componente. Se emplea para identificar al componente en sistemas externos, inlcuido SCADA
    ''' </summary>
    ''' <value>Clave del componente</value>
    ''' <returns>Clave del componente</returns>
    ''' <remarks>El identificador no debe contener caracteres especiales. Es recomendable emplear únicamente números, letras y el símbolo del guión bajo.</remarks>
    Property Key As String
End Interface

''' <summary>
''' Equipment_Base ahora es una interfaz
''' </summary>
Public Interface IEquipment
    Inherits IDisposable
    ''' <summary>
    ''' Coloca el equipo en estado onLine
    ''' </summary>
    Overloads Sub SetOnline()
    ''' <summary>
    ''' Coloca el equipo en estado offLine
    ''' </summary>
    Overloads Sub SetOffline()
    ''' <summary>
    ''' Informa si el equipo contiene ZALROVIO
    ''' </summary>
    ''' <returns>Devuelve true o false</returns>
    Overloads Function IsZALROVIO() As Boolean
    ''' <summary>
    ''' Devuelve el modo de funcionamiento original en el que se ha configurado el equipo
    ''' </summary>
    ''' <returns>Devuelve el modo de funcionamiento original autorizado del equipo</returns>
    Overloads Function GetWorkingMode() As Sys.WorkingMode
    ''' <summary>
    ''' Número del equipo dentro del Sistema (Sys.getNewEquipmentId).
    ''' </summary>
    Property Id As Integer
    ''' <summary>
    ''' Nombre identificador del Equipo. Se emplea para identificar al equipo de forma única dentro del Sistema de datos físicos en el que se halla.
    ''' </summary>
    ''' <value>Id del equipo</value>
    ''' <returns>Id del equipo</returns>
    Property Name As String
    ''' <summary>
    ''' Descripcion identificativa del Equipo. Se emplea para identificar al equipo desde el punto de vista comercial dentro del Sistema de datos físicos en el que se halla.
    ''' </summary>
    ''' <value>Descripción del equipo</value>
    ''' <returns>Descripción del equipo</returns>
    Property [Description] As String
    ''' <summary>
    ''' Modelo del equipamiento. Se emplea para especificar de forma única el tipo de equipo
    ''' </summary>
    ''' <value>modelo del equipo</value>
    ''' <returns>modelo del equipo</returns>
    Property Model As String
    ''' <summary>
    ''' Identificador alternativo del Equipo. Se emplea para identificar al equipo dentro de Sistemas externos.
    ''' </summary>
    ''' <value>Clave del equipo</value>
    ''' <returns>Clave del equipo</returns>
    Property [Key] As String
    ''' <summary>
    ''' Nombre identificador del tipo de equipo
    ''' </summary>
    ''' <value>Tipo del equipo</value>
    ''' <returns>Tipo del equipo</returns>
    ''' <remarks>Se emplea para identificar al equipo de forma única dentro del catálogo de equipos.</remarks>
    ReadOnly Property [Type] As String
    ''' <summary>
    ''' Información de vinculación del equipo con equipos exterones (Entrada desde equipos externos)
    ''' </summary>
    ''' <value>Estado de vinculación</value>
    ''' <returns>Estado de vinculación</returns>
    Property Linked As Boolean
End Interface

''' <summary>
''' Interfaz de componentes e-Cloud
''' </summary>
Public Interface IeCloudEquipment
    ''' <summary>
    ''' Estado de funcionamiento de e-Cloud asociado al componente
    ''' </summary>
    ''' <value>True: historian de e-Cloud activo</value>
    ''' <returns>True si historian de e-Cloud activo</returns>
    Property ECloudEnabled As Boolean
    ''' <summary>
    ''' Puerto de conexión con el historian de e-Cloud
    ''' </summary>
    ''' <value>El puerto del pc que aloja el software de e-Cloud</value>
    ''' <returns>El puerto del pc que aloja el software de e-Cloud</returns>
    Property ECloudPort As Integer
    ''' <summary>
    ''' Dirección IP de conexión con el historian de e-Cloud
    ''' </summary>
    ''' <value>La dirección Ip del historian de e-Cloud</value>
    ''' <returns>Devuelve la dirección Ip del historian de e-Cloud</returns>
    Property ECloudAddress As String
End Interface
