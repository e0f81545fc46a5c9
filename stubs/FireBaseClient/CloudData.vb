' Stand-in data of the eCloud stand-ins (FireBaseClient and MELDAREL.eCloud.L4ToGrpc), in place of the
' maker's cloud database: the accounts file eCloudAccounts.xml beside this library, or the file that
' the ECLOUD_ACCOUNTS environment variable names. It holds the sign-ins with their accounts and roles,
' the systems with the units they reach, the partners and the heartbeat (see the file's own comment).
Imports System.Globalization
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Xml.Linq

<Assembly: InternalsVisibleTo("MELDAREL.eCloud.L4ToGrpc")>

Namespace FireBaseClient

    Friend NotInheritable Class CloudData
        Private Shared ReadOnly FileLock As New Object()
        Friend ReadOnly Doc As XDocument
        ''' <summary>When the file was read: the time that "now" stands for.</summary>
        Friend ReadOnly LoadedUtc As Date = Date.UtcNow

        Private Sub New(doc As XDocument)
            Me.Doc = doc
        End Sub

        Friend Shared ReadOnly Property FilePath As String
            Get
                Dim p = Environment.GetEnvironmentVariable("ECLOUD_ACCOUNTS")
                If String.IsNullOrEmpty(p) Then p = Path.Combine(Path.GetDirectoryName(GetType(CloudData).Assembly.Location), "eCloudAccounts.xml")
                Return p
            End Get
        End Property

        Friend Shared Function Load() As CloudData
            SyncLock FileLock
                Return New CloudData(XDocument.Load(FilePath))
            End SyncLock
        End Function

        ''' <summary>The sign-in with this e-mail (case ignored) and exactly this password, or Nothing.</summary>
        Friend Function FindLogin(email As String, password As String) As XElement
            Return Doc.Root.Elements("login").FirstOrDefault(
                Function(l) String.Equals(A(l, "email"), If(email, "").Trim(), StringComparison.OrdinalIgnoreCase) AndAlso
                            A(l, "password") = password)
        End Function

        Friend Function FindLoginByUid(uid As String) As XElement
            Return Doc.Root.Elements("login").FirstOrDefault(Function(l) A(l, "uid") = uid)
        End Function

        Friend Shared Function Accounts(login As XElement) As List(Of UserAuth)
            Return login.Elements("account").Select(
                Function(e) New UserAuth With {.userUid = A(e, "userUid"), .userName = A(e, "userName"),
                                               .partnerName = A(e, "partnerName"), .userProfile = A(e, "profile")}).ToList()
        End Function

        ''' <summary>The systems that the account sees: those whose "accounts" attribute names it.</summary>
        Friend Function Systems(accountUid As String) As List(Of XElement)
            Return Doc.Root.Elements("system").Where(Function(s) Words(A(s, "accounts")).Contains(accountUid)).ToList()
        End Function

        Friend Shared Function ToSystem(s As XElement) As System
            Return New System(A(s, "serialNumber"), A(s, "parentUid"), A(s, "parentName"), A(s, "name"), A(s, "uid"),
                              A(s, "disabled") = "true", A(s, "model"), Words(A(s, "userGroups")).ToList(),
                              A(s, "coreSoftwareId"), A(s, "coreSoftwareVersion"), A(s, "projectName"), A(s, "country"),
                              A(s, "location"), A(s, "comments"), A(s, "expirationDate"), A(s, "expired") = "true",
                              A(s, "accountName"))
        End Function

        ''' <summary>The system's last report; "now" stands for a system that reports at every heartbeat.</summary>
        Friend Function LastConnection(s As XElement) As String
            Dim v = A(s, "lastConnectionDate")
            If v = "now" Then v = LoadedUtc.ToString("yyyy-MM-ddTHH:mm:ss.fffZ", CultureInfo.InvariantCulture)
            Return v
        End Function

        ''' <summary>Addresses of the units that the system reaches (unit stand-ins); 127.0.0.1 when none is named.</summary>
        Friend Shared Function Units(s As XElement) As String()
            Dim u = Words(A(s, "units"))
            Return If(u.Length = 0, {"127.0.0.1"}, u)
        End Function

        Friend Function Partners() As List(Of Partner)
            Return Doc.Root.Elements("partner").Select(
                Function(p) New Partner With {.uid = A(p, "uid"), .name = A(p, "name"), .parentUid = A(p, "parentUid")}).ToList()
        End Function

        Friend Function HeartBeat() As HeartBeatConfig
            Dim h = Doc.Root.Element("heartbeat")
            Return New HeartBeatConfig With {.period = CInt(If(h?.Attribute("period")?.Value, "15")),
                                             .offset = CInt(If(h?.Attribute("offset")?.Value, "1"))}
        End Function

        ''' <summary>Writes the account chosen last by a sign-in into the file.</summary>
        Friend Shared Function SaveDefaultUserUid(loginUid As String, accountUid As String) As Boolean
            SyncLock FileLock
                Dim d = XDocument.Load(FilePath, LoadOptions.PreserveWhitespace)
                Dim l = d.Root.Elements("login").FirstOrDefault(Function(e) A(e, "uid") = loginUid)
                If l Is Nothing Then Return False
                l.SetAttributeValue("defaultUserUid", accountUid)
                d.Save(FilePath, SaveOptions.DisableFormatting)
                Return True
            End SyncLock
        End Function

        Friend Shared Function A(e As XElement, name As String) As String
            Return If(e?.Attribute(name)?.Value, String.Empty)
        End Function

        Private Shared Function Words(text As String) As String()
            Return text.Split({" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
        End Function
    End Class

End Namespace
