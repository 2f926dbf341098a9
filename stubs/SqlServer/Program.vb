' Stand-in for Microsoft SQL Server, which can't be had on these machines: it lets FenleLix's
' server step run here. It serves System.Data.SqlClient (as Mono runs it) over TDS on 127.0.0.1
' and hands the SQL to SQLite through Mono.Data.Sqlite.
' Use: mono SqlServer.exe PORT DATABASE-FILE [SCRIPT.sql ...]
' The scripts run once at the start; the schema sys (sys.databases) is a second SQLite file,
' DATABASE-FILE-sys, attached as sys.
Module Program

    Private Db As SqliteConnection
    Private ReadOnly DbLock As New Object
    Private ReadOnly AlterDatabase As New Regex("^\s*ALTER\s+DATABASE\s+\[((?:[^\]]|\]\])*)\]\s+SET\s+(AUTO_CLOSE|AUTO_SHRINK)\s+(ON|OFF)\s*;?\s*$", RegexOptions.IgnoreCase)

    ' Collation Latin1_General_CI_AS, sent at login and with every text column.
    Private ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Sub Main(args As String())
        Db = New SqliteConnection("Data Source=" & args(1))
        Db.Open()
        Using cmd As New SqliteCommand("ATTACH DATABASE @file AS sys", Db)
            cmd.Parameters.AddWithValue("@file", args(1) & "-sys")
            cmd.ExecuteNonQuery()
        End Using
        For i As Integer = 2 To args.Length - 1
            Using cmd As New SqliteCommand(File.ReadAllText(args(i)), Db)
                cmd.ExecuteNonQuery()
            End Using
        Next
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1," & args(0) & ", database " & args(1))
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Servi(client))
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    ''' <summary>One connection: PRELOGIN, LOGIN7, then SQL batches and RPC calls until it closes.</summary>
    Private Sub Servi(client As TcpClient)
        Try
            Using client
                Dim s As NetworkStream = client.GetStream()
                Do
                    Dim tipo As Byte
                    Dim dati As Byte() = LeggiMessaggio(s, tipo)
                    If dati Is Nothing Then Exit Do
                    ' Message types other than prelogin, login, SQL batch and RPC, such as
                    ' attention or transaction manager requests, get no answer from this stub,
                    ' while SQL Server answers them.
                    Select Case tipo
                        Case &H12 : Invia(s, RispostaPrelogin())
                        Case &H10 : Invia(s, RispostaLogin(dati))
                        Case &H1
                            Dim inizio As Integer = SaltaIntestazioni(dati)
                            Invia(s, Esegui(Encoding.Unicode.GetString(dati, inizio, dati.Length - inizio), New Dictionary(Of String, Object)))
                        Case &H3 : Invia(s, EseguiRpc(dati))
                    End Select
                Loop
            End Using
        Catch ex As IOException
        End Try
    End Sub

    Private Function LeggiMessaggio(s As Stream, ByRef tipo As Byte) As Byte()
        Dim messaggio As New MemoryStream
        Do
            Dim testa As Byte() = LeggiEsatti(s, 8)
            If testa Is Nothing Then Return Nothing
            tipo = testa(0)
            Dim corpo As Byte() = LeggiEsatti(s, testa(2) * 256 + testa(3) - 8)
            If corpo Is Nothing Then Return Nothing
            messaggio.Write(corpo, 0, corpo.Length)
            If (testa(1) And 1) = 1 Then Return messaggio.ToArray()
        Loop
    End Function

    Private Function LeggiEsatti(s As Stream, n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Dim letti As Integer = 0
        While letti < n
            Dim r As Integer = s.Read(b, letti, n - letti)
            If r = 0 Then Return Nothing
            letti += r
        End While
        Return b
    End Function

    ''' <summary>Sends a tabular result in packets of at most 4096 bytes, the last one marked EOM.</summary>
    Private Sub Invia(s As Stream, dati As Byte())
        Dim pos As Integer = 0
        Dim id As Integer = 1
        Do
            Dim n As Integer = Math.Min(4088, dati.Length - pos)
            Dim fine As Boolean = pos + n >= dati.Length
            Dim testa As Byte() = {&H4, CByte(If(fine, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And 255), 0, 0, CByte(id And 255), 0}
            s.Write(testa, 0, 8)
            s.Write(dati, pos, n)
            pos += n
            id += 1
        Loop Until pos >= dati.Length
        s.Flush()
    End Sub

    Private Function RispostaPrelogin() As Byte()
        ' VERSION, ENCRYPTION (2 = not supported, so the login comes in plain text), INSTOPT,
        ' THREADID, MARS; the option table is 5 * 5 bytes and a terminator.
        Dim opzioni As Byte()() = {New Byte() {15, 0, 7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        Dim m As New MemoryStream
        Dim offset As Integer = opzioni.Length * 5 + 1
        For i As Integer = 0 To opzioni.Length - 1
            m.Write(New Byte() {CByte(i), CByte(offset >> 8), CByte(offset And 255), 0, CByte(opzioni(i).Length)}, 0, 5)
            offset += opzioni(i).Length
        Next
        m.WriteByte(&HFF)
        For Each o As Byte() In opzioni
            m.Write(o, 0, o.Length)
        Next
        Return m.ToArray()
    End Function

    ''' <summary>Any user and password is let in; the answer names the database the login asked for.</summary>
    Private Function RispostaLogin(login As Byte()) As Byte()
        Dim database As String = Encoding.Unicode.GetString(login, BitConverter.ToUInt16(login, 68), BitConverter.ToUInt16(login, 70) * 2)
        If database = "" Then database = "master"
        Dim m As New MemoryStream
        Dim w As New BinaryWriter(m)
        CambioAmbiente(w, 1, TestoB(database), TestoB("master"))
        CambioAmbiente(w, 7, Concatena(New Byte() {5}, Collation), New Byte() {0})
        CambioAmbiente(w, 4, TestoB("4096"), TestoB("4096"))
        Dim nome As Byte() = TestoB("SqlServer stand-in")
        w.Write(CByte(&HAD))
        w.Write(CUShort(1 + 4 + nome.Length + 4))
        w.Write(CByte(1))
        w.Write(New Byte() {&H74, 0, 0, &H4})
        w.Write(nome)
        w.Write(New Byte() {15, 0, 7, &HD0})
        w.Write(Fine(0, 0))
        Return m.ToArray()
    End Function

    Private Sub CambioAmbiente(w As BinaryWriter, tipo As Byte, nuovo As Byte(), vecchio As Byte())
        w.Write(CByte(&HE3))
        w.Write(CUShort(1 + nuovo.Length + vecchio.Length))
        w.Write(tipo)
        w.Write(nuovo)
        w.Write(vecchio)
    End Sub

    ''' <summary>sp_executesql: the statement, the parameter declarations, then the named values.</summary>
    Private Function EseguiRpc(dati As Byte()) As Byte()
        Dim r As New BinaryReader(New MemoryStream(dati))
        r.BaseStream.Position = SaltaIntestazioni(dati)
        ' The procedure name or id is read and discarded, so every RPC is run as sp_executesql,
        ' unlike SQL Server, which calls the procedure that was named.
        Dim nomeLungo As UShort = r.ReadUInt16()
        If nomeLungo = &HFFFF Then
            r.ReadUInt16()
        Else
            r.ReadBytes(nomeLungo * 2)
        End If
        r.ReadUInt16()
        Dim valori As New List(Of Object)
        Dim parametri As New Dictionary(Of String, Object)
        While r.BaseStream.Position < dati.Length
            Dim nome As String = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
            r.ReadByte()
            Dim tipo As Byte = r.ReadByte()
            ' Only nvarchar parameters are accepted here. Any other type ends the call with an
            ' error, whereas SQL Server takes every declared parameter type.
            If tipo <> &HE7 Then Return Errore("Tipo di parametro non gestito dal sostituto: 0x" & Hex(tipo))
            r.ReadBytes(2 + 5) ' maximum length, collation
            Dim valore As Object = Nothing
            Dim lunghezza As UShort = r.ReadUInt16()
            If lunghezza <> &HFFFF Then valore = Encoding.Unicode.GetString(r.ReadBytes(lunghezza))
            If nome = "" Then valori.Add(valore) Else parametri(nome) = valore
        End While
        Return Esegui(CStr(valori(0)), parametri)
    End Function

    ''' <summary>Runs one statement on SQLite: rows for a query, a row count otherwise, an ERROR token when it fails.</summary>
    Private Function Esegui(sql As String, parametri As Dictionary(Of String, Object)) As Byte()
        ' Only ALTER DATABASE with AUTO_CLOSE or AUTO_SHRINK is rewritten, into an update of a
        ' flag in sys.databases. Every other statement goes to SQLite as it stands, so it is read
        ' in SQLite's dialect, not in T-SQL as SQL Server would read it.
        Dim alter As Match = AlterDatabase.Match(sql)
        If alter.Success Then
            parametri = New Dictionary(Of String, Object) From {{"@name", alter.Groups(1).Value.Replace("]]", "]")}, {"@flag", If(alter.Groups(3).Value.ToUpper() = "ON", 1, 0)}}
            sql = "UPDATE sys.databases SET is_" & alter.Groups(2).Value.ToLower() & "_on = @flag WHERE name = @name"
        End If
        Try
            SyncLock DbLock
                Using cmd As New SqliteCommand(sql, Db)
                    For Each p As KeyValuePair(Of String, Object) In parametri
                        cmd.Parameters.AddWithValue(p.Key, If(p.Value, DBNull.Value))
                    Next
                    Using lettore As SqliteDataReader = cmd.ExecuteReader()
                        If lettore.FieldCount = 0 Then Return Fine(&H10, lettore.RecordsAffected)
                        Return Righe(lettore)
                    End Using
                End Using
            End SyncLock
        Catch ex As Exception
            Return Errore(ex.Message)
        End Try
    End Function

    Private Function Righe(lettore As SqliteDataReader) As Byte()
        Dim m As New MemoryStream
        Dim w As New BinaryWriter(m)
        w.Write(CByte(&H81))
        w.Write(CUShort(lettore.FieldCount))
        ' Every column is described as a nullable nvarchar(4000), and values are sent as
        ' invariant-culture text, unlike SQL Server, which sends each column with its own type.
        For i As Integer = 0 To lettore.FieldCount - 1
            w.Write(0UI)
            w.Write(CUShort(1))
            w.Write(CByte(&HE7))
            w.Write(CUShort(8000))
            w.Write(Collation)
            w.Write(TestoB(lettore.GetName(i)))
        Next
        Dim conta As Long = 0
        While lettore.Read()
            w.Write(CByte(&HD1))
            For i As Integer = 0 To lettore.FieldCount - 1
                If lettore.IsDBNull(i) Then
                    w.Write(CUShort(&HFFFF))
                Else
                    Dim testo As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(lettore.GetValue(i), Globalization.CultureInfo.InvariantCulture))
                    w.Write(CUShort(testo.Length))
                    w.Write(testo)
                End If
            Next
            conta += 1
        End While
        w.Write(Fine(&H10, conta))
        Return m.ToArray()
    End Function

    Private Function Errore(messaggio As String) As Byte()
        Dim m As New MemoryStream
        Dim w As New BinaryWriter(m)
        Dim testo As Byte() = Encoding.Unicode.GetBytes(messaggio)
        Dim server As Byte() = TestoB("127.0.0.1")
        w.Write(CByte(&HAA))
        w.Write(CUShort(4 + 1 + 1 + 2 + testo.Length + server.Length + 1 + 4))
        w.Write(50000)
        w.Write(CByte(1))
        w.Write(CByte(16))
        w.Write(CUShort(messaggio.Length))
        w.Write(testo)
        w.Write(server)
        w.Write(CByte(0))
        w.Write(1)
        w.Write(Fine(&H2, 0))
        Return m.ToArray()
    End Function

    ''' <summary>DONE token: status (0x10 count valid, 0x02 error), then the row count.</summary>
    Private Function Fine(stato As Integer, righe As Long) As Byte()
        Return Concatena(New Byte() {&HFD, CByte(stato), 0, 0, 0}, BitConverter.GetBytes(righe))
    End Function

    Private Function SaltaIntestazioni(dati As Byte()) As Integer
        Return BitConverter.ToInt32(dati, 0)
    End Function

    Private Function TestoB(testo As String) As Byte()
        Return Concatena(New Byte() {CByte(testo.Length)}, Encoding.Unicode.GetBytes(testo))
    End Function

    Private Function Concatena(a As Byte(), b As Byte()) As Byte()
        Dim r(a.Length + b.Length - 1) As Byte
        a.CopyTo(r, 0)
        b.CopyTo(r, a.Length)
        Return r
    End Function

End Module
