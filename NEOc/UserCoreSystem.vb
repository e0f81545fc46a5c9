Imports System.Collections.Generic
''' <summary>
''' Extensión de la clase <see cref="FireBaseClient.System"/>.
''' </summary>
Public Class UserCoreSystem
    Inherits FireBaseClient.System

    ''' <summary>
    ''' These five properties are not among the base constructor arguments, so both constructors
    ''' leave them at their defaults (False or Nothing) until a caller sets them.
    ''' </summary>
    Public Property connected As Boolean
    Public Property enabled As Boolean
    Public Property lastConnectionDate As String
    Public Property partnerDisplay As String
    Public Property accountDisplay As String
    ''' <summary>Version of the core's software as the systems list shows it.</summary>
    Public ReadOnly Property CoreSoftwareVersionDisplay As String
        Get
            Return If(coreSoftwareVersion, String.Empty)
        End Get
    End Property


    ''' <summary>
    ''' Creates a new class instance.
    ''' </summary>
    ''' <param name="sys">Clase parent.</param>
    Public Sub New(sys As FireBaseClient.System)
        ' Builds the instance from every base field of sys. sys must not be Nothing, since each
        ' argument reads a member of it.
        MyBase.New(sys.serialNumber, sys.parentUid, sys.parentName, sys.name, sys.uid, sys.disabled, sys.model, sys.userGroups, sys.coreSoftwareId, sys.coreSoftwareVersion, sys.projectName, sys.country, sys.location, sys.comments, sys.expirationDate, sys.expired, sys.accountName)
    End Sub

    ''' <summary>
    ''' Creates a new class instance.
    ''' </summary>
    ''' <param name="serialNumber">Número de serie del sistema.</param>
    ''' <param name="parentUid">UID del sistema padre.</param>
    ''' <param name="parentName">Nombre del sistema padre.</param>
    ''' <param name="name">Nombre de la instalación.</param>
    ''' <param name="uid">UID del sistema.</param>
    ''' <param name="disabled">True u false si el sistema está deshabilitado o no.</param>
    ''' <param name="model">Modelo del sistema.</param>
    ''' <param name="userGroups">De momento es un pijo, ni mu, ni fu... hay que estudiarlo y modificarlo más adelante.</param>
    ''' <param name="coreSoftwareId">ID del sofftware del core.</param>
    ''' <param name="coreSoftwareVersion">Versión del software del core.</param>
    ''' <param name="projectName">Nombre del proyecto do sistema de trabajo.</param>
    ''' <param name="country">Pais de la instalación.</param>
    ''' <param name="location">Dirección completa de la instalación.</param>
    ''' <param name="comments">Comentarios de la instalación.</param>
    ''' <param name="expirationDate">Fecha de expiración de la instalación.</param>
    ''' <param name="expired">True o false si el sistema de trabajo ha expirado o no.</param>
    ''' <param name="accountName">Nombre de la cuenta.</param>
    Public Sub New(serialNumber As String, parentUid As String, parentName As String, name As String, uid As String, disabled As Boolean, model As String, userGroups As List(Of String), coreSoftwareId As String, coreSoftwareVersion As String, projectName As String,
                country As String, location As String, comments As String, expirationDate As String, expired As Boolean, accountName As String)
        ' Arguments go to the base constructor in its parameter order; keep this list in step with
        ' the one in the constructor above.
        MyBase.New(serialNumber, parentUid, parentName, name, uid, disabled, model, userGroups, coreSoftwareId, coreSoftwareVersion, projectName, country, location, comments, expirationDate, expired, accountName)
    End Sub

End Class
