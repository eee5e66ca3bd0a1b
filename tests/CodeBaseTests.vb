Imports GareNet

' The rules of the CodeBase stand-in that clsCodeBase rests on, through clsCodeBase.
Public Class CodeBaseTests

    ''' <summary>
    ''' Selects the table and the index of the same name, so the seeks, skips and searches in the
    ''' tests below follow that index's key order.
    ''' </summary>
    Private Shared Function Abre(ByVal cTabela As String) As clsCodeBase
        AbreTabelasSiscex()
        objCb.DBFSelect(cTabela)
        objCb.NtxSelect(cTabela)
        Return objCb
    End Function

    <Fact>
    Public Sub SeekComChaveParcialPassaPorExcluidos()
        ' Each test starts from a fresh copy of the sample Siscex data, so the writes and
        ' deletions of one test never reach another.
        NovoSiscex()
        Dim cb = Abre("rigar2")
        ' The key is REGISTRO padded to twelve characters followed by ADICAO, so this partial key
        ' matches every addition of 000002/26. A hit returns -1 and lands on the first match in
        ' key order, addition 001.
        Assert.Equal(-1, cb.DBFSeek("000002/26   ", "REGISTRO"))
        Assert.Equal("001", cb.FieldGet(cb.DBFAtual, "ADICAO"))
        Assert.Equal("5000.00", cb.FieldGet(cb.DBFAtual, "VALOR_TOT").Trim)
        cb.dbfExcluir()

        ' With 001 deleted, the same seek passes over it to 002. A key with no match returns 0 and
        ' leaves the table at end of file.
        Assert.Equal(-1, cb.DBFSeek("000002/26   ", "REGISTRO"))
        Assert.Equal("002", cb.FieldGet(cb.DBFAtual, "ADICAO"))
        Assert.Equal(0, cb.DBFSeek("000002/26   004", "REGISTRO"))
        Assert.True(cb.DBFEof)
        Assert.Equal(0, cb.DBFSeek("000099/26", "REGISTRO"))
        Assert.True(cb.DBFEof)
        cb.Finalizar()
    End Sub

    <Fact>
    Public Sub SkipSegueAChaveEPulaExcluidos()
        NovoSiscex()
        Dim cb = Abre("rigare")
        Dim cOrdem As New List(Of String)
        cb.DBFGotop()
        Do While Not cb.DBFEof
            cOrdem.Add(cb.FieldGet(cb.DBFAtual, "REGISTRO").Trim)
            cb.DBFSkip()
        Loop
        ' The walk yields five registers in key order, but RecordCount counts six stored records,
        ' so one record is passed over.
        Assert.Equal({"000001/26", "000002/26", "000003/26", "000004/26", "000005/26"}, cOrdem)
        Assert.Equal(6, cb.RecordCount)

        cb.DBFGoBottom()
        ' A step back from the bottom reaches 000005/26, and a step back from the top sets Bof
        ' instead of moving.
        cb.DBFSkip(-1)
        Assert.Equal("000005/26", cb.FieldGet(cb.DBFAtual, "REGISTRO").Trim)
        cb.DBFGotop()
        cb.DBFSkip(-1)
        Assert.True(cb.DBFBof)
        cb.Finalizar()
    End Sub

    <Fact>
    Public Sub GravaELeDeVolta()
        NovoSiscex()
        Dim cb = Abre("rigare")
        cb.DBFSeek("000003/26   G12.00", "REGISTRO")
        cb.DBFAtualizar("EMISSAO", "15/12/2026")
        cb.DBFAtualizar("DECL_SISCO", "20261215")
        ' The name and value arrays start with an empty entry at index 0, and the record just
        ' included becomes the current one.
        cb.DBFIncluir({"", "REGISTRO", "TIPOGARE", "VALOR_REC"}, {"", "000000/26", "R", "12.5"})
        Assert.Equal("000000/26", cb.FieldGet(cb.DBFAtual, "REGISTRO").Trim)
        cb.Commitall()
        cb.Finalizar()

        cb = Abre("rigare")
        cb.DBFGotop()
        Assert.Equal("000000/26", cb.FieldGet(cb.DBFAtual, "REGISTRO").Trim)
        Assert.Equal(12.5, CDbl(cb.FieldGet(cb.DBFAtual, "VALOR_REC")))
        ' The new record sorts first in key order, yet its position is seven: it is stored after
        ' the six sample records.
        Assert.Equal(7, cb.AbsolutePosition)
        cb.DBFSeek("000003/26   G", "REGISTRO")
        Assert.Equal("15/12/2026", cb.FieldGet(cb.DBFAtual, "EMISSAO").Trim)
        Assert.Equal("20261215", cb.FieldGet(cb.DBFAtual, "DECL_SISCO"))
        ' OBS was not written above and keeps its sample value, so updating two fields leaves the
        ' others as they were.
        Assert.Equal("GNRE DI 26/0000003-6", cb.FieldGet(cb.DBFAtual, "OBS"))
        cb.Finalizar()
    End Sub

    ' LocateFor passes over a deleted record, also when it is the first in key order: the ascending
    ' search does not report it, and the descending one stops at the top.
    <Fact>
    Public Sub LocateForPassaPorExcluidos()
        NovoSiscex()
        Dim cb = Abre("rigare")
        cb.DBFGotop()
        cb.dbfExcluir()
        Assert.False(cb.LocateFor(cb, "REGISTRO", "000001/26   "))
        Assert.True(cb.LocateFor(cb, "REGISTRO", "000002/26   ", "DESC"))
        ' The descending search runs on another task so that a search that never ends fails the
        ' five-second wait instead of stalling the test run.
        Dim busca = Threading.Tasks.Task.Run(Function() cb.LocateFor(cb, "REGISTRO", "000099/26   ", "DESC"))
        Assert.True(busca.Wait(5000))
        Assert.False(busca.Result)
        Assert.True(cb.DBFBof)
        cb.Finalizar()
    End Sub

    ' With no table selected, a seek is a miss and an insertion is refused; an insertion that the
    ' table can't take is reported.
    <Fact>
    Public Sub SemTabelaOuSemGravacaoNadaEIncluido()
        NovoSiscex()
        Dim cb = Abre("naoexiste")
        Assert.Equal(0, cb.DBFSeek("000001/26", "REGISTRO"))
        Assert.True(cb.DBFEof)
        ' The refusal comes as a message box, which Ajuda's timer answers and records in
        ' Mensagens.
        cb.DBFIncluir({"", "REGISTRO"}, {"", "000000/26"})
        Assert.Equal("Não é possível fazer inclusão, não há .dbf selecionado", Mensagens.Last)
        cb.Finalizar()

        cb = Abre("rigare")
        ' The file is deleted under the open table, and the test expects exactly one message for
        ' the insertion that follows.
        IO.File.Delete(IO.Path.Combine("SISCEX", "RIGARE.DBF"))
        Mensagens.Clear()
        cb.DBFIncluir({"", "REGISTRO"}, {"", "000000/26"})
        Assert.Single(Mensagens)
        cb.Finalizar()
    End Sub

End Class
