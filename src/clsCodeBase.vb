Option Strict Off
Option Explicit On

''' <summary>
''' Wraps one engine instance with a single current table, DBFAtual; every record operation acts on
''' that table. A handle of 0 means not opened.
''' </summary>
Friend Class clsCodeBase
	
	''' <summary>
	''' Holds the same code4init handle as CBNumero; Finalizar checks CBNumero but releases through
	''' CB.
	''' </summary>
	Private CB As Integer 'cb_3.dll (c_tools3/d_base3
	
	
	Private mvarDBFNames As Object 'vetor com os nomes dos DBFs
	Private mvarDBFPaths As Object 'vetor com os Paths dos DBFs
	Private mvarDBFNtxs As Object 'matriz de Ntxs (DBF x NTX)
	Public CBNumero As Integer 'handle do Code
	Public NoMaxNtxs As Short 'número de NTXs de qualquer DBF
	Public NumDbfs As Short 'número de DBFs
	Public mVarPtrDbfs As Object 'ponteiros p/dbf (vetor)
	Public mVarPtrNtxs As Object 'ponteiros p/Ntx (matriz) - ver as matrizes acima
	Public DBFAtual As Integer 'handle interno do DBF aberto
	Public NTXAtual As Integer 'handle do ntx aberto
	''' <summary>
	''' Refreshed only by DBFGotop, DBFGoBottom, DBFSkip and DBFSeek; loops over records depend on
	''' these flags.
	''' </summary>
	Public DBFEof As Boolean
	Public DBFBof As Boolean
	''' <summary>
	''' True makes DBFSeek accept deleted records; DBFSkip skips them either way.
	''' </summary>
	Public SetDeletedOff As Boolean
	
	Public Sub Commitall() 'v. Code Basic
		Call code4flush(CBNumero)
	End Sub
	
	Public Function LocateFor(ByRef objCb As Object, ByRef Campo As String, ByRef chave As Object, Optional ByRef sentido As Object = Nothing) As Boolean
		'******************************************************'
		'obs: Somente disponível para busca em arquivos .ntx  '
		'     ou seja, não há este recurso para qualquer tipo '
		'     de quantidade. Razão: não foi implementada a    '
		'     função d4BofQ4(), ou seja, não sei se foi bof   '
		'     para definir a função prefiro deixar como está '
		'******************************************************'
		Dim sentidoT As String 'busca Ascendente ou Descendente
		Dim varCampoTmp As Object
		
		
		sentidoT = "ASC"
		If Not IsNothing(sentido) Then
			'trim para segurança
			If Trim(CStr(sentido)) = "DESC" Then
				sentidoT = "DESC"
				Call objCb.DBFGoBottom()
			End If
		End If
		
		If sentidoT = "ASC" Then
			' DBFGotop and DBFGoBottom do not skip deleted records, so a deleted record they land
			' on is not taken as a match; only DBFSkip passes over them.
			Call objCb.DBFGotop()
			Do While Not objCb.DBFEof
				varCampoTmp = objCb.FieldGet(objCb.DBFAtual, Campo)
				' Late-bound comparison of the FieldGet text with chave; a numeric key makes VB
				' compare the text as a number.
				If varCampoTmp = chave And d4deleted(objCb.DBFAtual) = 0 Then
					LocateFor = True
					Exit Function
				End If
				Call objCb.DBFSkip()
			Loop 
		Else
			Call objCb.DBFGoBottom()
			Do While Not objCb.DBFBof
				varCampoTmp = objCb.FieldGet(objCb.DBFAtual, Campo)
				If varCampoTmp = chave And d4deleted(objCb.DBFAtual) = 0 Then
					LocateFor = True
					Exit Function
				End If
				Call objCb.DBFSkip(-1)
			Loop 
		End If
		LocateFor = False
	End Function
	
	Public Sub DBFAtualizar(ByRef cNomeCpo As String, ByRef vCpo As String)
		Dim cEndCpo As Integer
		
		' Writes into the current record of the selected table; unlike DBFIncluir, this does not
		' check that a table is selected.
		cEndCpo = d4field(DBFAtual, cNomeCpo)
		Call f4assign(cEndCpo, vCpo)
	End Sub
	
	Public Sub dbfExcluir(Optional ByRef bConfirmar As Object = Nothing, Optional ByRef cMensagem As Object = Nothing)
		Dim bconf As Short
		' Only the presence of bConfirmar matters, not its value; passing False still asks. A
		' confirmation without cMensagem deletes nothing.
		If Not IsNothing(bConfirmar) Then
			If IsNothing(cMensagem) Then
				Call MsgBox("dbfExcluir() - Erro Interno - ausência de mensagem", MsgBoxStyle.Information, "dbfExcluir()")
				Exit Sub
			End If
			bconf = MsgBox(cMensagem, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "EXCLUSÃO")
			If Not (bconf = MsgBoxResult.Yes) Then Exit Sub
		End If
		'UPGRADE_WARNING: Couldn't resolve default property of object d4delete(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		Call d4delete(DBFAtual)
		
	End Sub
	
	Public Sub DBFGoBottom()
		Dim ret As Short
		'UPGRADE_WARNING: Couldn't resolve default property of object d4eof(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		'UPGRADE_WARNING: Couldn't resolve default property of object d4bottom(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		ret = d4bottom(DBFAtual)
		DBFEof = IIf(d4eof(DBFAtual), True, False)
		DBFBof = IIf(d4bof(DBFAtual), True, False)
	End Sub
	
	Public Sub DBFGotop()
		Dim ret As Short
		'UPGRADE_WARNING: Couldn't resolve default property of object d4top(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		ret = d4top(DBFAtual)
		'UPGRADE_WARNING: Couldn't resolve default property of object d4eof(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		DBFEof = IIf(d4eof(DBFAtual), True, False)
		'UPGRADE_WARNING: Couldn't resolve default property of object d4bof(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		DBFBof = IIf(d4bof(DBFAtual), True, False)
	End Sub
	
	Public Sub DBFIncluir(ByRef cCampo() As String, ByRef cValor() As String)
		'obs: Anexag uma linha em branco, e atualiza os campos já com conteúdo
		'uma alternativa seria anexar o registro, e depois atualizá-lo
		'com d4Flush(idCode), para que os dados sejam gravados fisicamente
		'porém, neste caso, há a desvantagem de que neste modo o registro
		'é atualizado com .lockAppend = TRUE, ou seja, bloqueia os ítens do
		'CP, NOTA, FATURA etc
		Dim ret As Short
		Dim cCampoT, cValorT As Short '?? não lembro o que eh isto
		Dim i As Short
		
		If DBFAtual <= 0 Then
			'Semaforo vermelho !!! Pára o carrinho
			Call MsgBox("Não é possível fazer inclusão, não há .dbf selecionado", MsgBoxStyle.Critical, "DBFIncluir()")
			Exit Sub
		End If
		cCampoT = UBound(cCampo)
		cValorT = UBound(cValor)
		If Not (cCampoT = cValorT) Then
			Call MsgBox("Erro interno - Número de campos difere do número de valores", MsgBoxStyle.Critical, "DBFIncluir()")
			Exit Sub
		End If
		
		'avalia o bloqueio, ao tentar o bloqueio exclusivo este deve ter sido avaliado dentro da função que chama a inclusão
		'obs: já executa as funçes d4flush(), d4ltrunc e f4flush
		ret = d4appendStart(DBFAtual, 0)
		If ret <> 0 Then
			Call MsgBox("Não foi possível incluir o registro", MsgBoxStyle.Critical, "DBFIncluir()")
			Exit Sub
		End If
		' Clears the record buffer so fields not listed in cCampo are stored blank.
		Call d4blank(DBFAtual)
		
		' Both arrays are 1-based and paired by index; element 0 is never written. Equal UBound is
		' the only check, so with UBound 0 a blank record is appended.
		For i = 1 To UBound(cCampo)
			Call f4assign((d4field(DBFAtual, cCampo(i))), cValor(i))
		Next 
		
		ret = d4append(DBFAtual)
		If ret <> 0 Then Call MsgBox("Não foi possível incluir o registro", MsgBoxStyle.Critical, "DBFIncluir()")
		ret = d4unlock(DBFAtual) 'desnecessário, já que conforme relalmente (são diferentes as diretrizes)
	End Sub
	
	Public Sub DBFSkip(Optional ByRef nRegs As Object = Nothing)
		'repto5 é uma instância da objClasse
		Dim ret As Short
		Dim WSkip As Integer
		' A skip that lands on a deleted record repeats the same step, so DBFSkip(2) over a
		' deleted record moves 4 records, not to the next live one. With 0 no deletion check is
		' made.
		WSkip = IIf(IsNothing(nRegs), 1, nRegs)
		'UPGRADE_WARNING: Couldn't resolve default property of object d4skip(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		ret = d4skip(DBFAtual, WSkip)
		If WSkip > 0 Then
			'UPGRADE_WARNING: Couldn't resolve default property of object d4deleted(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			'UPGRADE_WARNING: Couldn't resolve default property of object d4eof(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			'UPGRADE_WARNING: Couldn't resolve default property of object d4skip(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			Do While d4deleted(DBFAtual) And (d4eof(DBFAtual) = 0)
				ret = d4skip(DBFAtual, WSkip)
			Loop 
		End If
		If WSkip < 0 Then
			'UPGRADE_WARNING: Couldn't resolve default property of object d4deleted(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			'UPGRADE_WARNING: Couldn't resolve default property of object d4bof(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			'UPGRADE_WARNING: Couldn't resolve default property of object d4skip(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			Do While d4deleted(DBFAtual) And (d4bof(DBFAtual) = 0)
				ret = d4skip(DBFAtual, WSkip)
			Loop 
		End If
		'UPGRADE_WARNING: Couldn't resolve default property of object d4eof(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		DBFEof = IIf(d4eof(DBFAtual), True, False)
		'UPGRADE_WARNING: Couldn't resolve default property of object d4bof(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		DBFBof = IIf(d4bof(DBFAtual), True, False)
	End Sub
	
	Public Function FieldGet(ByRef dbf As Integer, ByRef Nome As String) As String
        '*****************************************************'
        ' DATAS são retornadas SEM NENHUM SEPARADOR
        ' Números campo C -> Retornam com PONTO DECIMAL,
        '                    se converter na função nome,
        '                    já fica pronto para atualizar
        '                    um objeto TEXTBOX.
        '
        ' Se o tipo do campo não é tratado abaixo, sempre
        ' será retornada uma string vazia
        '*****************************************************'
        Dim varR As Object
        Dim Tipo As Short
        Dim temp1 As Integer
        Dim VaN As Object

        varR = ""
        ' Types 67, 68 and 76 return the field text from f4str, 77 goes through f4memoStr, and 78
        ' returns f4double, except VALOR_TOT and VR_CIF, which keep their text. Any other type
        ' gives "".
        Tipo = f4type(d4field(dbf, Nome))
        If Tipo = 67 Then
            temp1 = d4field(dbf, Nome)
            varR = f4str(temp1)
            FieldGet = varR
            Exit Function
        End If
        If Tipo = 68 Then
            temp1 = d4field(dbf, Nome)
            varR = f4str(temp1)
            FieldGet = varR
            Exit Function
        End If
        If Tipo = 76 Then
            temp1 = d4field(dbf, Nome)
            varR = f4str(temp1)
            FieldGet = varR
            Exit Function
        End If
        If Tipo = 77 Then
            temp1 = d4field(dbf, Nome)

            varR = f4memoStr(temp1)
            FieldGet = varR
            Exit Function
        End If
        If Tipo = 78 Then
            If UCase(Nome) = "VALOR_TOT" Or UCase(Nome) = "VR_CIF" Then
                temp1 = d4field(dbf, Nome)
                varR = f4str(temp1)
                FieldGet = varR
                Exit Function
            End If
            temp1 = d4field(dbf, Nome)
            ' The Double is turned into the String result by VB conversion, so its decimal
            ' separator follows the current culture.
            VaN = f4double(temp1)
            FieldGet = VaN
            Exit Function
        End If
        FieldGet = ""

    End Function
	
	Public Function NtxSelect(ByRef cNomeNtx As String) As Integer
		Dim aux2 As Integer
		Dim i, u As Short
		Dim bNtxEncontrado As Boolean
		
		bNtxEncontrado = False
		If DBFAtual = 0 Then
			Call MsgBox("O índice " & cNomeNtx & " não pode ser selecionado antes do dbf", MsgBoxStyle.Information, ".ntx sem .dbf")
			NTXAtual = 0
			NtxSelect = -1
			Exit Function
		End If
		For i = 1 To UBound(mVarPtrDbfs)
			' Finds the row of the current table in the (table, index) matrices; names are
			' compared trimmed but case-sensitively, unlike DBFSelect.
			If mVarPtrDbfs(i) = DBFAtual Then
				For u = 1 To NoMaxNtxs
					If Trim(CStr(DBFNtxs(i, u))) = Trim(cNomeNtx) Then
						If mVarPtrNtxs(i, u) = 0 Then
							Call MsgBox("Erro interno - " & cNomeNtx & ".ntx - pointer não inicializado", MsgBoxStyle.Information, "ptr de ntx")
							NtxSelect = -1
							NTXAtual = 0
							Exit Function
						End If
						NTXAtual = mVarPtrNtxs(i, u)
						NtxSelect = NTXAtual
						'NAO LEMBRO O QUE ESTO FAZENDO AQUI ????
						aux2 = d4tag(DBFAtual, cNomeNtx)
						Call d4tagSelect(DBFAtual, aux2)
						
						Exit Function
					End If
				Next 
			End If
		Next 
		
		' Every successful path exits inside the loop, so reaching here always means not found.
		If Not bNtxEncontrado Then
			Call MsgBox("Ntx não localizado no .dbf atual: " & Trim(cNomeNtx), MsgBoxStyle.Information, ".Ntx não encontrado")
			NtxSelect = -1
			NTXAtual = 0
		End If
	End Function
	
	Public Function DBFSeek(ByRef cChave As String, ByRef cCampo As String) As Integer
		'UPGRADE_WARNING: Couldn't resolve default property of object d4seek(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		'UPGRADE_WARNING: Couldn't resolve default property of object d4deleted(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		Dim ret, tDeleted As Short
		Dim boolAchou As Boolean
		
		If DBFAtual <= 0 Then
			Call MsgBox("DBFSeek - não há .dbf definido", MsgBoxStyle.Information, "DBFSeek()")
            DBFSeek = 0
			DBFEof = True
			Exit Function
		End If
		' Any nonzero d4seek result is reported as not found with DBFEof set; only 0 goes on to
		' the field checks.
		ret = d4seek(DBFAtual, cChave)
		If ret = 0 Then
			If Not SetDeletedOff Then
				tDeleted = d4deleted(DBFAtual)
				boolAchou = False
				' The record the seek landed on is marked deleted, so walk forward through records
				' whose cCampo text still equals the key, stopping at the first one not deleted.
				If tDeleted Then
					Do While (d4eof(DBFAtual) = 0 And FieldGet(DBFAtual, cCampo) = cChave)
						ret = d4skip(DBFAtual, 1)
						If d4eof(DBFAtual) = 0 Then
							If FieldGet(DBFAtual, cCampo) = cChave Then
								tDeleted = d4deleted(DBFAtual)
								If tDeleted = 0 Then
									boolAchou = True
									DBFEof = False
									Exit Do
								End If
							End If
						End If
					Loop 
					If d4eof(DBFAtual) = 0 Then
						' With bIndiceRigar2 set, the key is split: its first 12 characters are
						' compared to cCampo and its last 3 to ADICAO, e.g. a 15-character key
						' gives 12 + 3.
						If bIndiceRigar2 Then
							'KKK - Só funciona para .ntx principal
							Do While (d4eof(DBFAtual) = 0 And FieldGet(DBFAtual, cCampo) = Left(cChave, 12) And FieldGet(DBFAtual, "ADICAO") = Right(cChave, 3))
								ret = d4skip(DBFAtual, 1)
								If d4eof(DBFAtual) = 0 Then
									If FieldGet(DBFAtual, cCampo) = Left(cChave, 12) And FieldGet(DBFAtual, "ADICAO") = Right(cChave, 3) Then
										tDeleted = d4deleted(DBFAtual)
										If tDeleted = 0 Then
											boolAchou = True
											DBFEof = False
											Exit Do
										End If
									End If
								End If
							Loop 
						End If
						DBFEof = True
					End If
				Else
					If d4eof(DBFAtual) = 0 Then
						boolAchou = True
						
					End If
					
				End If
				' CInt(True) is -1, so a successful seek returns -1 and a miss returns 0, as the
				' no-table guard above does.
				DBFSeek = CInt(boolAchou)
				DBFEof = IIf(boolAchou, False, True)
				
			Else
				' With SetDeletedOff the deleted mark is ignored, but the record still counts only
				' if FieldGet's text for cCampo equals cChave exactly.
				If FieldGet(DBFAtual, cCampo) = cChave Then
					boolAchou = True
					DBFEof = False
				End If
				DBFSeek = CInt(boolAchou)
				DBFEof = IIf(boolAchou, False, True)
				
				
			End If
		Else
			DBFSeek = 0
			DBFEof = True
		End If
	End Function
	
	Public Property ptrNtxs() As Object
		Get
			If IsReference(mVarPtrNtxs) Then
				'UPGRADE_WARNING: Couldn't resolve default property of object mVarPtrNtxs. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				ptrNtxs = mVarPtrNtxs
			Else
				'UPGRADE_WARNING: Couldn't resolve default property of object mVarPtrNtxs. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				ptrNtxs = mVarPtrNtxs
			End If
		End Get
		Set(ByVal Value As Object)
			' Both branches assign the same value; an array is stored by reference, so changes the
			' caller makes later are seen here.
			If IsReference(Value) And Not IsString(Value) Then
				mVarPtrNtxs = Value
			Else
				mVarPtrNtxs = Value
			End If
		End Set
	End Property
	
	Public Property ptrDbfs() As Object
		Get
			If IsReference(mVarPtrDbfs) Then
				'UPGRADE_WARNING: Couldn't resolve default property of object mVarPtrDbfs. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				ptrDbfs = mVarPtrDbfs
			Else
				'UPGRADE_WARNING: Couldn't resolve default property of object mVarPtrDbfs. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				ptrDbfs = mVarPtrDbfs
			End If
		End Get
		Set(ByVal Value As Object)
			If IsReference(Value) And Not IsString(Value) Then
				mVarPtrDbfs = Value
			Else
				mVarPtrDbfs = Value
			End If
		End Set
	End Property
	
	
	
	Public Property DBFNtxs() As Object
		Get
			If IsReference(mvarDBFNtxs) Then
				'UPGRADE_WARNING: Couldn't resolve default property of object mvarDBFNtxs. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				DBFNtxs = mvarDBFNtxs
			Else
				'UPGRADE_WARNING: Couldn't resolve default property of object mvarDBFNtxs. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				DBFNtxs = mvarDBFNtxs
			End If
		End Get
		Set(ByVal Value As Object)
			If IsReference(Value) And Not IsString(Value) Then
				mvarDBFNtxs = Value
			Else
				mvarDBFNtxs = Value
			End If
		End Set
	End Property
	
	Public Property DBFPaths() As Object
		Get
			If IsReference(mvarDBFPaths) Then
				'UPGRADE_WARNING: Couldn't resolve default property of object mvarDBFPaths. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				DBFPaths = mvarDBFPaths
			Else
				'UPGRADE_WARNING: Couldn't resolve default property of object mvarDBFPaths. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				DBFPaths = mvarDBFPaths
			End If
		End Get
		Set(ByVal Value As Object)
			If IsReference(Value) And Not IsString(Value) Then
				mvarDBFPaths = Value
			Else
				mvarDBFPaths = Value
			End If
		End Set
	End Property
	
	Public Property DbfNames() As Object
		Get
			If IsReference(mvarDBFNames) Then
				'UPGRADE_WARNING: Couldn't resolve default property of object mvarDBFNames. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				DbfNames = mvarDBFNames
			Else
				'UPGRADE_WARNING: Couldn't resolve default property of object mvarDBFNames. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				DbfNames = mvarDBFNames
			End If
		End Get
		Set(ByVal Value As Object)
			If IsReference(Value) And Not IsString(Value) Then
				mvarDBFNames = Value
			Else
				mvarDBFNames = Value
			End If
		End Set
		
	End Property
	
	Public Function DBFSelect(ByRef cNomeDbf As String) As Integer
		Dim aux2 As Integer
		Dim bSelectOk As Boolean
		Dim i, u As Short
		
		DBFAtual = 0
		bSelectOk = False
		
		' Without Inicializar this returns 0 and leaves DBFAtual 0.
		If CBNumero = 0 Then
			Call MsgBox("Erro em DBFSelect(), CBNumero = 0")
			Exit Function
		End If
		
		For i = 1 To UBound(DbfNames)
			' Table names match case-insensitively; DbfNames, DBFPaths and mVarPtrDbfs are
			' parallel 1-based arrays.
			If LCase(cNomeDbf) = LCase(DbfNames(i)) Then
				bSelectOk = True
				
				If mVarPtrDbfs(i) = 0 Then
					' The path is concatenated without a separator, so DBFPaths entries must end
					' with one.
					aux2 = d4open(CBNumero, (DBFPaths(i) & cNomeDbf))
					
					If (aux2 = 0) Then
						Call MsgBox("ERRO - não foi possível abrir " & DBFPaths(i) & cNomeDbf, MsgBoxStyle.Critical, "ERRO na abertura de .dbf")
						bSelectOk = False
					End If
					
					' With auto-open off, the engine opens no index by itself; each NTX named in
					' DBFNtxs is opened explicitly below.
					Call code4autoOpen(CBNumero, 0)
					' A failed open stores 0, so the next DBFSelect tries to open the table again.
					mVarPtrDbfs(i) = aux2
				Else
					'ptr do dbf
					aux2 = mVarPtrDbfs(i)
				End If
				
				Dim bTemNtx As Boolean
				'Se habilitar o 'SELECT' do .dbf irá anular ou inverter a seleção do último ntx
				bTemNtx = False
				
				If bSelectOk Then
					For u = 1 To NoMaxNtxs
						
						' Each index slot is opened only once; a blank name leaves the slot 0. A
						' failed i4open also stores 0, so it is retried on the next select and
						' NtxSelect reports it as uninitialised.
						If mVarPtrNtxs(i, u) = 0 Then 'verificação se já foi aberto, apenas se o ntx não foi aberto
							'que o bString, que informa se algum ntx precisa ser selecionado
							If Trim(CStr(DBFNtxs(i, u))) <> "" Then
								'abertura de ntx --- TAPAR ESTE FURO !!!!
								mVarPtrNtxs(i, u) = i4open(aux2, DBFPaths(i) & DBFNtxs(i, u) & ".ntx")
								bTemNtx = True
							End If
						End If
					Next 
				End If
				
				DBFSelect = aux2
				DBFAtual = aux2
				
				Exit For
			End If
		Next 
		
		If Not bSelectOk Then
			Call MsgBox("Não localizado: " & cNomeDbf & ".DBF", MsgBoxStyle.Information, "DBFSelect()")
			DBFSelect = -1
			DBFAtual = -1
		End If
		
		
	End Function


    Public Sub Finalizar()
        '(equivalente à FinalizaAplicacao() no módulo modCodeTools_3
        If CBNumero <> 0 Then
            ' Flush before close so buffered changes are written, then code4initUndo releases the
            ' instance once its tables are closed.
            Call code4flush(CB)
            Call code4close(CB)
            Call code4initUndo(CB)
        End If
    End Sub
	
	Public Sub Inicializar()
		'-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
		' *** (equivalente á CarregaAreaCodeBase()  no módulo modCODEBASE_3)
		' *** Instancia o CodeBase no código
		'-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
		'UPGRADE_WARNING: Couldn't resolve default property of object code4init(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		CB = code4init() ' Instancia o CodeBase - equivale a SELECT WORK
		'UPGRADE_WARNING: Couldn't resolve default property of object code4autoOpen(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		Call code4autoOpen(CB, 0)
		' Must run before DBFSelect, which refuses to work while CBNumero is 0.
		CBNumero = CB
	End Sub
	
	Public Function RecordCount() As Integer
		'D4RECCOUNT returns the total number of records in the table associated with the specified data file.
		RecordCount = d4recCount(DBFAtual)
	End Function
	
	Public Function AbsolutePosition() As Integer
		' Physical record number, not the position in the selected index order.
		AbsolutePosition = d4recNo(DBFAtual)
	End Function
End Class
