' Unit stand-in, device side (see Program.vb): stands for the part of a NEO unit's firmware that
' answers the device library (stubs/MELDAREL.Device/UnitLink.vb): its identity, the files of its SD
' card (Folder), firmware updates, its clock, and its logs, which record what happens to it.
' Datagrams: "NDEV" op seq(2) data; replies "NDEV" op seq(2) status data.
Imports System.IO
Imports System.Net
Imports System.Text

Partial Public Class UnitServer
    Private Const OP_HELLO As Byte = 1, OP_NOTE As Byte = 2, OP_WRITE As Byte = 3, OP_READ As Byte = 4,
        OP_DELETE As Byte = 5, OP_EXISTS As Byte = 6, OP_FIRMWARE As Byte = 7, OP_TIME As Byte = 8, OP_PING As Byte = 9
    Private Const ST_OK As Byte = 0, ST_NOFILE As Byte = 1, ST_INVALID As Byte = 2, ST_MISMATCH As Byte = 3, ST_ERROR As Byte = 4
    Private Const CHUNK As Integer = 8000
    Private Shared ReadOnly MAGIC As Byte() = Encoding.ASCII.GetBytes("NDEV")

    ''' <summary>Per value of Model (see ModelNames): the model in firmware texts, and the device library's model code.</summary>
    Public Shared ReadOnly ModelTags As String() = {"8060", "8060", "8120", "8250", "8250", "4250", "4250", "4500", "4500", "4500L", "4500L"}
    Private Shared ReadOnly ModelCodes As Integer() = {1, 1, 3, 2, 2, 5, 5, 6, 6, 7, 7}

    ''' <summary>The unit's logs: file per kind (user.log is text, the others records).</summary>
    Public Enum LogKind
        DIS = 1
        FLT = 2
        EMG = 3
        ERR = 4
        PA = 5
    End Enum
    Private Shared ReadOnly LogFiles As String() = {"", "logDIS.bkp", "logFLT.bkp", "logEMG.bkp", "logERR.bin", "user.log"}

    Private clockOffset As TimeSpan

    Public ReadOnly Property ModelTag As String
        Get
            Return ModelTags(Math.Max(0, Math.Min(Model, ModelTags.Length - 1)))
        End Get
    End Property

    Private ReadOnly Property UnitNow As Date
        Get
            Return Date.Now + clockOffset
        End Get
    End Property

    ''' <summary>Appends a record to a log of the unit, and every record to the user log (date.text.kind, one line:
    ''' a dot in the text is written as the one-dot leader U+2024).</summary>
    Public Sub AddLog(kind As LogKind, text As String, Optional active As Boolean = True)
        SyncLock LogFiles
            Dim now As Date = UnitNow
            Dim user As String = Path.Combine(Folder, LogFiles(LogKind.PA))
            File.AppendAllText(user, String.Format(Globalization.CultureInfo.InvariantCulture, "{0:MMM/d/yyyy HH:mm:ss}.{1}.{2}", now, text.Replace("."c, ChrW(&H2024)), kind) & vbLf)
            If kind = LogKind.PA Then Return
            Dim f As String = Path.Combine(Folder, LogFiles(kind))
            Dim index As Integer = 1
            If File.Exists(f) Then
                Using r As New BinaryReader(File.OpenRead(f))
                    Do While r.BaseStream.Position < r.BaseStream.Length
                        r.ReadInt64() : r.ReadBoolean() : r.ReadUInt16() : r.ReadUInt16() : r.ReadString()
                        index += 1
                    Loop
                End Using
            End If
            Using w As New BinaryWriter(New FileStream(f, FileMode.Append))
                w.Write(now.ToBinary()) : w.Write(active) : w.Write(CUShort(kind)) : w.Write(CUShort(index Mod 65536)) : w.Write(text)
            End Using
        End SyncLock
    End Sub

    ''' <summary>The unit starts: its logs exist on the card and record the start.</summary>
    Private Sub StartDevice()
        If FwVersion Is Nothing OrElse Not FwVersion.Contains("-") Then FwVersion = ModelTag & "-" & If(FwVersion, "3.04")
        For k As Integer = 1 To LogFiles.Length - 1
            Dim f As String = Path.Combine(Folder, LogFiles(k))
            If Not File.Exists(f) Then File.WriteAllBytes(f, New Byte() {})
        Next
        AddLog(LogKind.FLT, "Inicio del equipo, firmware " & FwVersion)
    End Sub

    Private Function FilePath(name As String) As String
        Dim n As String = Path.GetFileName(name)
        If String.IsNullOrEmpty(n) Then Return Nothing
        Return Path.Combine(Folder, n)
    End Function

    Private Shared Function ReadName(b As Byte(), at As Integer, ByRef name As String) As Integer
        name = Encoding.UTF8.GetString(b, at + 1, b(at))
        Return at + 1 + b(at)
    End Function

    ''' <summary>Answers a request of the device library; Nothing for datagrams that are not one.</summary>
    Public Function HandleDevice(data As Byte(), remote As IPEndPoint) As Byte()
        If data.Length < 7 OrElse Not data.Take(4).SequenceEqual(MAGIC) Then
            AddLog(LogKind.ERR, "Datagrama desconocido de " & remote.ToString)
            Return Nothing
        End If
        Dim st As Byte = ST_OK
        Dim answer As New List(Of Byte)
        Dim body As Byte() = data.Skip(7).ToArray()
        Try
            SyncLock Me
                Select Case data(4)
                    Case OP_HELLO, OP_PING
                        If data(4) = OP_HELLO Then AddLog(LogKind.PA, "Conexión de " & Encoding.UTF8.GetString(body) & " desde " & remote.Address.ToString)
                        Dim m As Integer = Math.Max(0, Math.Min(Model, ModelCodes.Length - 1))
                        answer.AddRange(Encoding.UTF8.GetBytes(String.Join("|", ModelCodes(m), FwVersion, Serial, Mac, Name, ModelNames(m))))
                    Case OP_NOTE
                        Note(Encoding.UTF8.GetString(body))
                    Case OP_WRITE
                        st = WriteChunk(body)
                    Case OP_READ
                        Dim name As String = Nothing
                        ReadName(body, 4, name)
                        Dim f As String = FilePath(name)
                        If f Is Nothing OrElse Not File.Exists(f) Then
                            st = ST_NOFILE
                        Else
                            Dim all As Byte() = File.ReadAllBytes(f)
                            Dim offset As Integer = BitConverter.ToInt32(body, 0)
                            answer.AddRange(BitConverter.GetBytes(all.Length))
                            answer.AddRange(all.Skip(offset).Take(CHUNK))
                            If offset + CHUNK >= all.Length Then AddLog(LogKind.PA, "Fichero " & name & " leído")
                        End If
                    Case OP_DELETE, OP_EXISTS
                        Dim name As String = Nothing
                        ReadName(body, 0, name)
                        Dim f As String = FilePath(name)
                        If f Is Nothing OrElse Not File.Exists(f) Then
                            st = ST_NOFILE
                        ElseIf data(4) = OP_DELETE Then
                            File.Delete(f)
                            AddLog(LogKind.PA, "Fichero " & name & " borrado")
                        End If
                    Case OP_FIRMWARE
                        Dim name As String = Nothing
                        ReadName(body, 0, name)
                        st = ApplyFirmware(FilePath(name))
                    Case OP_TIME
                        If body.Length >= 8 Then
                            clockOffset = New Date(BitConverter.ToInt64(body, 0)) - Date.Now
                            AddLog(LogKind.PA, "Hora ajustada")
                        End If
                        answer.AddRange(BitConverter.GetBytes(UnitNow.Ticks))
                    Case Else
                        st = ST_INVALID
                        AddLog(LogKind.ERR, "Orden desconocida " & data(4) & " de " & remote.ToString)
                End Select
            End SyncLock
        Catch ex As Exception
            st = ST_ERROR
            AddLog(LogKind.ERR, "Error: " & ex.Message)
        End Try
        Dim reply As New List(Of Byte)(MAGIC)
        reply.AddRange({data(4), data(5), data(6), st})
        reply.AddRange(answer)
        Return reply.ToArray()
    End Function

    ''' <summary>What the program changed: kept in the user log, and in the log of its kind.</summary>
    Private Sub Note(text As String)
        Dim t As String = text.ToLowerInvariant()
        Dim active As Boolean = Not (t.EndsWith(" off") OrElse t.EndsWith(" false"))
        If t.Contains("disarm") Then
            AddLog(LogKind.DIS, text, active)
        ElseIf t.Contains("emg") OrElse t.Contains("evac") Then
            AddLog(LogKind.EMG, text, active)
        ElseIf t.Contains("supervision") OrElse t.Contains("eol") OrElse t.Contains("eci") OrElse t.Contains("impedance") OrElse t.Contains("fault") Then
            AddLog(LogKind.FLT, text, active)
        Else
            AddLog(LogKind.PA, text)
        End If
        If t.StartsWith("location ") Then Name = text.Substring(9)
        If t.StartsWith("serial ") Then Serial = text.Substring(7)
    End Sub

    ''' <summary>offset(4) total(4) name, data: written at offset; the file appears when complete.</summary>
    Private Function WriteChunk(body As Byte()) As Byte
        Dim offset As Integer = BitConverter.ToInt32(body, 0), total As Integer = BitConverter.ToInt32(body, 4)
        Dim name As String = Nothing
        Dim at As Integer = ReadName(body, 8, name)
        Dim f As String = FilePath(name)
        If f Is Nothing Then
            AddLog(LogKind.ERR, "Nombre de fichero no válido: " & name)
            Return ST_INVALID
        End If
        Dim part As String = f & ".part"
        If offset = 0 AndAlso File.Exists(part) Then File.Delete(part)
        Using s As New FileStream(part, FileMode.OpenOrCreate)
            If offset > s.Length Then Return ST_ERROR
            s.Position = offset
            s.Write(body, at, body.Length - at)
        End Using
        If offset + body.Length - at >= total Then
            If File.Exists(f) Then File.Delete(f)
            File.Move(part, f)
            AddLog(LogKind.PA, "Fichero " & name & " recibido (" & total & " bytes)")
        End If
        Return ST_OK
    End Function

    ''' <summary>Installs a firmware file: "NEOFW model version" for this model, or "NEOFRONT version".</summary>
    Private Function ApplyFirmware(f As String) As Byte
        If f Is Nothing OrElse Not File.Exists(f) Then Return ST_NOFILE
        Dim h As String()
        Using r As New StreamReader(f, Encoding.ASCII)
            h = If(r.ReadLine(), "").Split(" "c)
        End Using
        File.Delete(f)
        If h.Length = 3 AndAlso h(0) = "NEOFW" Then
            If h(1) <> ModelTag Then
                AddLog(LogKind.ERR, "Firmware para otro modelo (" & h(1) & ") rechazado")
                Return ST_MISMATCH
            End If
            FwVersion = ModelTag & "-" & h(2)
            AddLog(LogKind.FLT, "Firmware actualizado a " & h(2) & ", reinicio")
            Return ST_OK
        ElseIf h.Length = 2 AndAlso h(0) = "NEOFRONT" Then
            AddLog(LogKind.PA, "Frontal actualizado a " & h(1))
            Return ST_OK
        End If
        AddLog(LogKind.ERR, "Fichero de firmware no válido")
        Return ST_INVALID
    End Function
End Class
