' Stand-in for the CodeBase dBASE library (a Windows DLL that can't be had here): the calls that
' clsCodeBase makes, reading and writing dBASE III .dbf files (memo text from the .dbt) for real.
' A Clipper .ntx is read only for its key expression (field names joined by +); the records are
' kept in that key's order here. Handles are integers; 0 means failure. An append that can't be
' written returns -1.
Public Module CodeBase

    Private Class Tabela
        Public Caminho As String
        Public Instancia As Integer
        Public Cabecalho As Integer
        Public TamRegistro As Integer
        Public Nomes As New List(Of String)
        Public Tipos As New List(Of Char)
        Public Inicios As New List(Of Integer)
        Public Tamanhos As New List(Of Integer)
        Public Registros As New List(Of Byte())
        Public Chaves As New Dictionary(Of Integer, String)  ' handle do ntx -> expressão
        Public TagAtual As Integer
        Public Ordem As List(Of Integer)
        Public Posicao As Integer   ' índice em Ordem; Ordem.Count = eof
        Public Bof As Boolean
        Public Novo As Byte()
    End Class

    Private Tabelas As New Dictionary(Of Integer, Tabela)
    Private ProximoHandle As Integer = 1

    Private Function NovoHandle() As Integer
        ProximoHandle += 1
        Return ProximoHandle
    End Function

    ' Finds a file whatever its letter case, adding the extension when the name has none.
    Private Function AchaArquivo(ByVal cCaminho As String, ByVal cExtensao As String) As String
        If IO.Path.GetExtension(cCaminho) = "" Then cCaminho &= cExtensao
        If IO.File.Exists(cCaminho) Then Return cCaminho
        Dim cPasta As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(cCaminho))
        If Not IO.Directory.Exists(cPasta) Then Return ""
        For Each cArquivo As String In IO.Directory.GetFiles(cPasta)
            If String.Equals(IO.Path.GetFileName(cArquivo), IO.Path.GetFileName(cCaminho), StringComparison.OrdinalIgnoreCase) Then Return cArquivo
        Next
        Return ""
    End Function

    Public Function code4init() As Integer
        Return NovoHandle()
    End Function

    ''' <summary>
    ''' The flag is ignored and nothing changes; in CodeBase it sets whether d4open also opens a
    ''' table's production index, while here an index exists only after i4open.
    ''' </summary>
    Public Function code4autoOpen(ByVal cb As Integer, ByVal flag As Integer) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Does nothing, unlike CodeBase, which writes out buffered changes; here GravaRegistro already
    ''' writes each change to the file when it is made.
    ''' </summary>
    Public Function code4flush(ByVal cb As Integer) As Integer
        Return 0
    End Function

    Public Function code4close(ByVal cb As Integer) As Integer
        For Each h As Integer In Tabelas.Where(Function(t) t.Value.Instancia = cb).Select(Function(t) t.Key).ToList()
            Tabelas.Remove(h)
        Next
        Return 0
    End Function

    Public Function code4initUndo(ByVal cb As Integer) As Integer
        Return code4close(cb)
    End Function

    Public Function d4open(ByVal cb As Integer, ByVal cNome As String) As Integer
        Dim cArquivo As String = AchaArquivo(cNome, ".dbf")
        If cArquivo = "" Then Return 0
        Dim bDados() As Byte = IO.File.ReadAllBytes(cArquivo)
        Dim t As New Tabela With {.Caminho = cArquivo, .Instancia = cb}
        Dim nRegistros As Integer = BitConverter.ToInt32(bDados, 4)
        t.Cabecalho = BitConverter.ToUInt16(bDados, 8)
        t.TamRegistro = BitConverter.ToUInt16(bDados, 10)
        Dim nInicio As Integer = 1
        Dim p As Integer = 32
        While bDados(p) <> &HD
            t.Nomes.Add(Text.Encoding.ASCII.GetString(bDados, p, 11).TrimEnd(Chr(0)).Trim.ToUpper)
            t.Tipos.Add(Chr(bDados(p + 11)))
            t.Inicios.Add(nInicio)
            t.Tamanhos.Add(bDados(p + 16))
            nInicio += bDados(p + 16)
            p += 32
        End While
        For i As Integer = 0 To nRegistros - 1
            Dim bRegistro(t.TamRegistro - 1) As Byte
            Array.Copy(bDados, t.Cabecalho + i * t.TamRegistro, bRegistro, 0, t.TamRegistro)
            t.Registros.Add(bRegistro)
        Next
        Dim h As Integer = NovoHandle()
        Tabelas(h) = t
        d4top(h)
        Return h
    End Function

    Public Function i4open(ByVal dbf As Integer, ByVal cNome As String) As Integer
        Dim cArquivo As String = AchaArquivo(cNome, ".ntx")
        If cArquivo = "" Or Not Tabelas.ContainsKey(dbf) Then Return 0
        Dim bDados() As Byte = IO.File.ReadAllBytes(cArquivo)
        Dim cExpressao As String = Text.Encoding.ASCII.GetString(bDados, 22, 256)
        Dim h As Integer = NovoHandle()
        Tabelas(dbf).Chaves(h) = Left(cExpressao, InStr(cExpressao & Chr(0), Chr(0)) - 1).Trim.ToUpper & "|" & IO.Path.GetFileNameWithoutExtension(cArquivo).ToLower
        Return h
    End Function

    Public Function d4tag(ByVal dbf As Integer, ByVal cNome As String) As Integer
        For Each c As KeyValuePair(Of Integer, String) In Tabelas(dbf).Chaves
            If c.Value.Split("|"c)(1) = LCase(Trim(cNome)) Then Return c.Key
        Next
        Return 0
    End Function

    Public Sub d4tagSelect(ByVal dbf As Integer, ByVal tag As Integer)
        Dim t As Tabela = Tabelas(dbf)
        Dim nAtual As Integer = RegistroAtual(t)
        t.TagAtual = tag
        t.Ordem = Nothing
        OrdenaTabela(t)
        t.Posicao = Math.Max(0, t.Ordem.IndexOf(nAtual))
    End Sub

    Private Function Chave(ByVal t As Tabela, ByVal nRegistro As Integer) As String
        If t.TagAtual = 0 Then Return ""
        Dim cChave As String = ""
        For Each cCampo As String In t.Chaves(t.TagAtual).Split("|"c)(0).Split("+"c)
            cChave &= Texto(t, t.Registros(nRegistro), t.Nomes.IndexOf(cCampo.Trim))
        Next
        Return cChave
    End Function

    ' The order of the selected tag (record number order without one), kept until a write.
    Private Sub OrdenaTabela(ByVal t As Tabela)
        If t.Ordem IsNot Nothing Then Exit Sub
        t.Ordem = Enumerable.Range(0, t.Registros.Count).OrderBy(Function(n) Chave(t, n), StringComparer.Ordinal).ToList()
    End Sub

    Private Function RegistroAtual(ByVal t As Tabela) As Integer
        OrdenaTabela(t)
        If t.Posicao >= t.Ordem.Count Then Return -1
        Return t.Ordem(t.Posicao)
    End Function

    Private Function Texto(ByVal t As Tabela, ByVal bRegistro() As Byte, ByVal nCampo As Integer) As String
        Return Text.Encoding.GetEncoding(1252).GetString(bRegistro, t.Inicios(nCampo), t.Tamanhos(nCampo))
    End Function

    Public Function d4top(ByVal dbf As Integer) As Integer
        Dim t As Tabela = Tabelas(dbf)
        OrdenaTabela(t)
        t.Posicao = 0
        t.Bof = (t.Ordem.Count = 0)
        Return If(t.Bof, 3, 0)
    End Function

    Public Function d4bottom(ByVal dbf As Integer) As Integer
        Dim t As Tabela = Tabelas(dbf)
        OrdenaTabela(t)
        t.Posicao = Math.Max(0, t.Ordem.Count - 1)
        t.Bof = (t.Ordem.Count = 0)
        Return If(t.Bof, 3, 0)
    End Function

    Public Function d4skip(ByVal dbf As Integer, ByVal n As Integer) As Integer
        Dim t As Tabela = Tabelas(dbf)
        OrdenaTabela(t)
        t.Bof = False
        t.Posicao += n
        If t.Posicao < 0 Then
            t.Posicao = 0
            t.Bof = True
            Return 2
        End If
        If t.Posicao >= t.Ordem.Count Then
            t.Posicao = t.Ordem.Count
            Return 3
        End If
        Return 0
    End Function

    ' Stops on the first key not below cChave, comparing only its length: 0 when that part
    ' matches, 2 when it stops on a greater key, 3 at the end of the file.
    Public Function d4seek(ByVal dbf As Integer, ByVal cChave As String) As Integer
        Dim t As Tabela = Tabelas(dbf)
        OrdenaTabela(t)
        t.Bof = False
        For t.Posicao = 0 To t.Ordem.Count - 1
            Dim cParte As String = Left(Chave(t, t.Ordem(t.Posicao)), Len(cChave))
            If String.CompareOrdinal(cParte, cChave) >= 0 Then Return If(cParte = cChave, 0, 2)
        Next
        t.Posicao = t.Ordem.Count
        Return 3
    End Function

    Public Function d4eof(ByVal dbf As Integer) As Integer
        Return If(RegistroAtual(Tabelas(dbf)) < 0, 1, 0)
    End Function

    Public Function d4bof(ByVal dbf As Integer) As Integer
        Return If(Tabelas(dbf).Bof, 1, 0)
    End Function

    Public Function d4deleted(ByVal dbf As Integer) As Integer
        Dim t As Tabela = Tabelas(dbf)
        Dim n As Integer = RegistroAtual(t)
        Return If(n >= 0 AndAlso t.Registros(n)(0) = AscW("*"c), 1, 0)
    End Function

    Public Function d4delete(ByVal dbf As Integer) As Integer
        Dim t As Tabela = Tabelas(dbf)
        Dim n As Integer = RegistroAtual(t)
        If n < 0 Then Return -1
        t.Registros(n)(0) = AscW("*"c)
        GravaRegistro(t, n)
        Return 0
    End Function

    Public Function d4recCount(ByVal dbf As Integer) As Integer
        Return Tabelas(dbf).Registros.Count
    End Function

    Public Function d4recNo(ByVal dbf As Integer) As Integer
        Dim t As Tabela = Tabelas(dbf)
        Return If(RegistroAtual(t) < 0, t.Registros.Count + 1, RegistroAtual(t) + 1)
    End Function

    ''' <summary>
    ''' The memo argument is ignored and the new record starts as zero bytes, whereas CodeBase
    ''' leaves the current record in the buffer; without d4blank, fields not assigned are written as
    ''' zero bytes.
    ''' </summary>
    Public Function d4appendStart(ByVal dbf As Integer, ByVal memo As Integer) As Integer
        Dim t As Tabela = Tabelas(dbf)
        ReDim t.Novo(t.TamRegistro - 1)
        Return 0
    End Function

    Public Function d4blank(ByVal dbf As Integer) As Integer
        Dim t As Tabela = Tabelas(dbf)
        For i As Integer = 0 To t.Novo.Length - 1
            t.Novo(i) = 32
        Next
        Return 0
    End Function

    Public Function d4append(ByVal dbf As Integer) As Integer
        Dim t As Tabela = Tabelas(dbf)
        t.Registros.Add(t.Novo)
        t.Novo = Nothing
        t.Ordem = Nothing
        Try
            GravaRegistro(t, t.Registros.Count - 1)
        Catch ex As IO.IOException
            t.Registros.RemoveAt(t.Registros.Count - 1)
            Return -1
        End Try
        OrdenaTabela(t)
        t.Posicao = t.Ordem.IndexOf(t.Registros.Count - 1)
        Return 0
    End Function

    ''' <summary>
    ''' Does nothing, since this stub takes no locks, unlike CodeBase, which releases the table's
    ''' record and file locks.
    ''' </summary>
    Public Function d4unlock(ByVal dbf As Integer) As Integer
        Return 0
    End Function

    ' Writes one record, and the record count in the header, to the .dbf at once.
    Private Sub GravaRegistro(ByVal t As Tabela, ByVal n As Integer)
        Using f As New IO.FileStream(t.Caminho, IO.FileMode.Open, IO.FileAccess.Write)
            f.Position = 4
            f.Write(BitConverter.GetBytes(t.Registros.Count), 0, 4)
            f.Position = t.Cabecalho + n * t.TamRegistro
            f.Write(t.Registros(n), 0, t.TamRegistro)
            If n = t.Registros.Count - 1 Then f.WriteByte(&H1A)
        End Using
    End Sub

    ' A field handle is the table handle times 1000 plus the field's position (from 1).
    Public Function d4field(ByVal dbf As Integer, ByVal cNome As String) As Integer
        If Not Tabelas.ContainsKey(dbf) Then Return 0
        Dim n As Integer = Tabelas(dbf).Nomes.IndexOf(UCase(Trim(cNome)))
        Return If(n < 0, 0, dbf * 1000 + n + 1)
    End Function

    Public Function f4type(ByVal campo As Integer) As Integer
        If campo = 0 Then Return 0
        Return AscW(Tabelas(campo \ 1000).Tipos(campo Mod 1000 - 1))
    End Function

    Public Function f4str(ByVal campo As Integer) As String
        Dim t As Tabela = Tabelas(campo \ 1000)
        Dim n As Integer = RegistroAtual(t)
        If n < 0 Then Return Space(t.Tamanhos(campo Mod 1000 - 1))
        Return Texto(t, t.Registros(n), campo Mod 1000 - 1)
    End Function

    Public Function f4double(ByVal campo As Integer) As Double
        Return Val(f4str(campo))
    End Function

    Public Function f4memoStr(ByVal campo As Integer) As String
        Dim nBloco As Integer = CInt(Val(f4str(campo)))
        Dim cMemo As String = AchaArquivo(IO.Path.ChangeExtension(Tabelas(campo \ 1000).Caminho, ".dbt"), ".dbt")
        If nBloco = 0 Or cMemo = "" Then Return ""
        Dim bDados() As Byte = IO.File.ReadAllBytes(cMemo)
        Dim nFim As Integer = Array.IndexOf(bDados, CByte(&H1A), nBloco * 512)
        If nFim < 0 Then nFim = bDados.Length
        Return Text.Encoding.GetEncoding(1252).GetString(bDados, nBloco * 512, nFim - nBloco * 512)
    End Function

    ' Writes the value into the record being appended, or into the current record and its file.
    Public Function f4assign(ByVal campo As Integer, ByVal cValor As String) As Integer
        If campo = 0 Then Return -1
        Dim t As Tabela = Tabelas(campo \ 1000)
        Dim nCampo As Integer = campo Mod 1000 - 1
        Dim n As Integer = RegistroAtual(t)
        Dim bRegistro() As Byte = If(t.Novo, If(n < 0, Nothing, t.Registros(n)))
        If bRegistro Is Nothing Then Return -1
        Dim nTamanho As Integer = t.Tamanhos(nCampo)
        cValor = If(cValor, "")
        If t.Tipos(nCampo) = "N"c Then cValor = cValor.Trim.PadLeft(nTamanho)
        cValor = Left(cValor.PadRight(nTamanho), nTamanho)
        Text.Encoding.GetEncoding(1252).GetBytes(cValor, 0, nTamanho, bRegistro, t.Inicios(nCampo))
        If t.Novo Is Nothing Then
            GravaRegistro(t, n)
            t.Ordem = Nothing
            OrdenaTabela(t)
            t.Posicao = t.Ordem.IndexOf(n)
        End If
        Return 0
    End Function

End Module
