' Reads and writes accounting records in the company database through AcessoDados, always building
' SQL text by concatenation. It covers the lookup tables DrLan, TpDoc, Conta, Terce, CenCu and
' Caixa, the header table RsMov, its lines in LnMov, and the breakdown tables CCMov and CxMov.
' Each Grava method for movements turns every row of the incoming DataTable into one INSERT and
' hands the whole list to ExecutaSqlEmTransacao in a single call. Each Grava method for
' accumulators repeats the filter of its matching Ler method and passes the edited table back to
' DataTable_Set with that SELECT. TextoSql and NumeroSql are the only shared formatting helpers;
' every value embedded in SQL goes through them or is concatenated directly.
Imports Geral
Imports System.Globalization

''' <summary>
''' Holds no fields. Every method creates its own AcessoDados from the session connection string, so
''' the methods can be called in any order and share nothing but that connection string.
''' </summary>
Public Class Cl_RecPag

    ''' <summary>
    ''' Makes any value fit inside a quoted SQL literal by doubling each single quote, so x'y
    ''' becomes x''y and the text cannot close the literal early. Callers add the surrounding quotes
    ''' themselves.
    ''' </summary>
    Private Function TextoSql(ByVal valor As Object) As String
        Return Convert.ToString(valor).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Renders a value as a bare SQL number. The invariant culture keeps the decimal separator a
    ''' dot whatever the machine's regional settings are, so a decimal 12.5 becomes 12.5 and never
    ''' 12,5. Non-numeric input makes Convert.ToDecimal throw, which ends the whole Grava call
    ''' before anything is executed.
    ''' </summary>
    Private Function NumeroSql(ByVal valor As Object) As String
        ' Nothing and DBNull give NULL, so an empty optional column is stored empty.
        If valor Is Nothing OrElse IsDBNull(valor) Then Return "NULL"
        Return Convert.ToDecimal(valor, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Lists DrLan codes and descriptions under display aliases. Any exception is caught and
    ''' Nothing is returned instead, so callers must test for Nothing before binding or reading
    ''' rows. ListaDocumentos and ListaContas follow the same rule.
    ''' </summary>
    Public Function ListaDiarios() As DataTable
        Dim dt As New DataTable
        Dim SQL As String = String.Empty

        SQL = "SELECT Dr AS Código, Descr as Descrição FROM DrLan "

        Try
            Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
            dt = daAd.DataTable_Get(SQL)
            daAd = Nothing
        Catch ex As Exception
            dt = Nothing
        End Try

        Return dt
    End Function

    ''' <summary>
    ''' Same shape as ListaDiarios, over TpDoc. Nothing is returned on any failure.
    ''' </summary>
    Public Function ListaDocumentos() As DataTable
        Dim dt As New DataTable
        Dim SQL As String = String.Empty

        SQL = "SELECT TDoc AS Código, Descr as Descrição FROM TpDoc "

        Try
            Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
            dt = daAd.DataTable_Get(SQL)
            daAd = Nothing
        Catch ex As Exception
            dt = Nothing
        End Try

        Return dt
    End Function

    ''' <summary>
    ''' Unlike the Lista methods, this has no Try, so a database error reaches the caller as an
    ''' exception. The result also carries TLan, which GravaCab later writes into RsMov.
    ''' </summary>
    Public Function LerDiario(ByVal sCodigo As String) As DataTable
        Dim sSql As String = String.Empty


        sSql = "SELECT DR, "
        sSql += " Descr as Descrição,TLan"
        sSql += " From DrLan"
        ' The N prefix marks the literal as Unicode. TextoSql keeps an apostrophe in the code
        ' inside that literal.
        sSql += " WHERE (DR = N'" & TextoSql(sCodigo) & "')"

        Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
        LerDiario = daAd.DataTable_Get(sSql)
        daAd = Nothing

    End Function

    ''' <summary>
    ''' Looks up a single TpDoc entry by code. Errors propagate to the caller.
    ''' </summary>
    Public Function LerDocumento(ByVal sCodigo As String) As DataTable
        Dim sSql As String = String.Empty


        sSql = "SELECT TDoc, "
        sSql += " Descr as Descrição"
        sSql += " From TpDoc"
        sSql += " WHERE (TDoc = N'" & TextoSql(sCodigo) & "')"

        Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
        LerDocumento = daAd.DataTable_Get(sSql)
        daAd = Nothing

    End Function

    ''' <summary>
    ''' Lists every Conta row without a Cntb filter, whereas LerAcConta restricts to Cntb 'G'.
    ''' Returns Nothing on any failure.
    ''' </summary>
    Public Function ListaContas() As DataTable
        Dim dt As New DataTable
        Dim SQL As String = String.Empty

        SQL = "SELECT CConta AS Código, Descr as Descrição FROM Conta "

        Try
            Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
            dt = daAd.DataTable_Get(SQL)
            daAd = Nothing
        Catch ex As Exception
            dt = Nothing
        End Try

        Return dt
    End Function

    ''' <summary>
    ''' Looks up an account by code across every Cntb value.
    ''' </summary>
    Public Function LerConta(ByVal sCodigo As String) As DataTable
        Dim sSql As String = String.Empty

        sSql = "SELECT CConta, "
        sSql += " Descr as Descrição"
        sSql += " From Conta"
        sSql += " WHERE (CConta = N'" & TextoSql(sCodigo) & "')"

        Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
        LerConta = daAd.DataTable_Get(sSql)
        daAd = Nothing

    End Function

    ''' <summary>
    ''' Finds third parties by the tax identifier in CIFis and returns all their columns.
    ''' </summary>
    Public Function LerTerceiro(ByVal sNif As String) As DataTable
        Dim sSql As String = String.Empty

        sSql = "SELECT * "
        sSql += " From Terce"
        sSql += " WHERE (CIFis = N'" & TextoSql(sNif) & "')"

        Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
        LerTerceiro = daAd.DataTable_Get(sSql)
        daAd = Nothing

    End Function
    ''' <summary>
    ''' The Short is concatenated as a bare number, so Via 3 yields WHERE (Via = 3).
    ''' </summary>
    Public Function LerMovimento(ByVal iVia As Short) As DataTable
        Dim sSql As String = String.Empty


        sSql = "SELECT * "
        sSql += " From LnMov"
        sSql += " WHERE (Via = " & iVia & ")"

        Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}

        LerMovimento = daAd.DataTable_Get(sSql)
        daAd = Nothing

    End Function
    ''' <summary>
    ''' Builds one INSERT into LnMov per row of dtIn and runs them all in one ExecutaSqlEmTransacao
    ''' call, returning its Boolean. dtIn must carry every column read below under these names; a
    ''' missing column makes the DataRow indexer throw before anything is sent. The VALUES must stay
    ''' in exactly the order of the column list.
    ''' </summary>
    Public Function GravaMovimento(ByVal dtIn As DataTable) As Boolean
        Dim sSql As String = String.Empty
        Dim sSqls As New List(Of String)

        ' Nothing is executed inside the loop. With zero rows, an empty list is passed on.
        For Each r As DataRow In dtIn.Rows

            sSql = " INSERT INTO LnMov "
            sSql += " (Via,Nreg,Nlin,Cntb ,CConta,NMes,Data,EDeRic,TDoc,NDoc,DatD,D_C,ValM,Moe,Val,TemCC,CopGrav,DatGrav,CIFis,IvaRg,EFis,TxIva,ValIvaM,ValIva,ValIncM,ValInc, "
            sSql += " CContaInc, DEIL, IncIR, AnoR, IncIS, LiqIS, ComIS, LocIS,TACP, TMRg, CMRg, NPRg, NMesRec, Guid, Obs, RICDRCntb, RICDRCConta, RICDRDatD, RICDRTDoc, RICDRNDoc, AnoMesDocRg, ValIvaNDedM, ValIvaNDed, "
            sSql += " TemIvaNDedInc, ValM_D, ValM_C, CPais) "
            sSql += " VALUES "
            ' Integer-like columns go through NumeroSql unquoted, so DBNull becomes NULL. Text
            ' columns go through TextoSql inside quotes.
            sSql += "(" & NumeroSql(r("Via")) & " ,"
            sSql += " " & NumeroSql(r("NReg")) & " ,"
            sSql += " " & NumeroSql(r("NLin")) & " ,"
            sSql += "'" & TextoSql(r("Cntb")) & "' ,"
            sSql += "'" & TextoSql(r("CConta")) & "' ,"
            sSql += " " & NumeroSql(r("NMes")) & " ,"
            ' Dates are written as yyyy-MM-dd text, independent of the machine's date format.
            ' Format applies the current culture only to the time part.
            sSql += "'" & TextoSql(Format(r("Data"), "yyyy-MM-dd")) & "' ,"
            ' EDeRic is always stored as 0, whatever the row holds.
            sSql += " 0, "
            sSql += " " & NumeroSql(r("TDoc")) & " ,"
            sSql += "'" & TextoSql(r("NDoc")) & "' ,"
            sSql += "'" & TextoSql(Format(r("DatD"), "yyyy-MM-dd")) & "' ,"
            sSql += "'" & TextoSql(r("D_C")) & "' ,"
            ' Amounts are turned into text with the current culture, then every comma becomes a
            ' dot and the result is quoted. A value shown as 12,50 is therefore sent as '12.50',
            ' leaving the database to convert the quoted text.
            sSql += "'" & TextoSql(Replace(r("ValM"), ",", ".")) & "', "
            sSql += "'" & TextoSql(r("Moe")) & "' ,"
            sSql += "'" & TextoSql(Replace(r("Val"), ",", ".")) & "', "

            ' TemCC is written as the number 1 or 0 rather than as text.
            If r("TemCC") = True Then
                sSql += "1,"
            Else
                sSql += "0,"
            End If
            sSql += "'" & TextoSql(r("COpGrav")) & "' ,"
            sSql += "'" & TextoSql(Format(r("DatGrav"), "yyyy-MM-dd HH:mm:ss")) & "' ,"
            sSql += "'" & TextoSql(r("CIFis")) & "' ,"
            sSql += "'" & TextoSql(r("IvaRg")) & "' ,"
            sSql += "'" & TextoSql(r("EFis")) & "' ,"
            sSql += " " & NumeroSql(r("TxIva")) & " ,"
            sSql += "'" & TextoSql(Replace(r("ValIvaM"), ",", ".")) & "', "
            sSql += "'" & TextoSql(Replace(r("ValIva"), ",", ".")) & "', "
            sSql += "'" & TextoSql(Replace(r("ValIncM"), ",", ".")) & "', "
            sSql += "'" & TextoSql(Replace(r("ValInc"), ",", ".")) & "', "
            sSql += "'" & TextoSql(r("CContaInc")) & "' ,"
            sSql += "'" & TextoSql(r("DEIL")) & "' ,"
            sSql += "'" & TextoSql(Replace(r("IncIR"), ",", ".")) & "', "
            sSql += " " & NumeroSql(r("AnoR")) & " ,"
            sSql += "'" & TextoSql(Replace(r("IncIS"), ",", ".")) & "', "
            sSql += "'" & TextoSql(Replace(r("LiqIS"), ",", ".")) & "', "
            sSql += "'" & TextoSql(Replace(r("ComIS"), ",", ".")) & "', "
            sSql += "'" & TextoSql(r("LocIS")) & "' ,"
            sSql += "'" & TextoSql(r("TACP")) & "' ,"
            sSql += " " & NumeroSql(r("TMRg")) & " ,"
            sSql += " " & NumeroSql(r("CMRg")) & " ,"
            sSql += "'" & TextoSql(r("NPRg")) & "' ,"
            sSql += " " & NumeroSql(r("NMesRec")) & " ,"
            sSql += "'" & TextoSql(r("GUID")) & "' ,"
            sSql += "'" & TextoSql(r("Obs")) & "' ,"
            sSql += "'" & TextoSql(r("RICDRCntb")) & "' ,"
            sSql += "'" & TextoSql(r("RICDRCConta")) & "' ,"
            ' RICDRDatD is always stored as NULL, even if the row holds a value.
            sSql += " null ,"
            sSql += " " & NumeroSql(r("RICDRTDoc")) & " ,"
            sSql += "'" & TextoSql(r("RICDRNDoc")) & "' ,"
            sSql += "'" & TextoSql(r("AnoMesDocRg")) & "' ,"
            sSql += "'" & TextoSql(Replace(r("ValIvaNDedM"), ",", ".")) & "', "
            sSql += "'" & TextoSql(Replace(r("ValIvaNded"), ",", ".")) & "', "
            ' TemIvaNDedInc is always stored as 0.
            sSql += "0 ,"
            sSql += "'" & TextoSql(Replace(r("ValM_D"), ",", ".")) & "', "
            sSql += "'" & TextoSql(Replace(r("ValM_C"), ",", ".")) & "', "
            sSql += "'" & TextoSql(r("CPais")) & "' )"

            sSqls.Add(sSql)

        Next

        Dim DaAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
        ' The list holds one statement per input row, in row order.
        GravaMovimento = DaAd.ExecutaSqlEmTransacao(sSqls)
        DaAd = Nothing
    End Function
    ''' <summary>
    ''' Returns a single row whose column N holds the highest NReg in RsMov, or 0 when RsMov is
    ''' empty. For example, headers numbered 1 to 41 give N = 41.
    ''' </summary>
    Public Function LerProximoNReg() As DataTable
        Dim sSql As String = String.Empty

        sSql = "SELECT  coalesce( max(NReg),0) as N "
        sSql += " From RsMov"

        Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
        LerProximoNReg = daAd.DataTable_Get(sSql)
        daAd = Nothing

    End Function
    ''' <summary>
    ''' Reads the RsMov header with the given NReg. LerMovimento, LerMovimentoCC and
    ''' LerMovimentoFluxoVazio read its lines and breakdowns.
    ''' </summary>
    Public Function LerCab(ByVal lRegisto As Long) As DataTable
        Dim sSql As String = String.Empty

        sSql = "SELECT * "
        sSql += " From RsMov"
        sSql += " WHERE (Nreg = " & lRegisto & ")"

        Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}

        LerCab = daAd.DataTable_Get(sSql)
        daAd = Nothing


    End Function

    ''' <summary>
    ''' Inserts one RsMov header per row of dtIn, in one ExecutaSqlEmTransacao call. It follows the
    ''' same column-order and formatting rules as GravaMovimento.
    ''' </summary>
    Public Function GravaCab(ByVal dtIn As DataTable) As Boolean
        Dim sSql As String = String.Empty
        Dim sSqls As New List(Of String)

        For Each r As DataRow In dtIn.Rows

            sSql = " INSERT INTO RsMov "
            sSql += " (NReg,DR,NInt,Cntb ,NMes,Data,TLan,Descr,EDeRic,Cntb_D,Cntb_C,Anali_D,Anali_C, "
            sSql += " TDoc1,NDoc1,DatCria,COpCria,GID,"
            sSql += " DBTS, DatD1, Anul) "
            sSql += " VALUES "
            sSql += "(" & NumeroSql(r("NReg")) & " ,"
            sSql += " " & NumeroSql(r("DR")) & " ,"
            sSql += " " & NumeroSql(r("NInt")) & " ,"
            sSql += "'" & TextoSql(r("Cntb")) & "' ,"
            sSql += " " & NumeroSql(r("NMes")) & " ,"
            sSql += "'" & TextoSql(Format(r("Data"), "yyyy-MM-dd")) & "' ,"
            sSql += "'" & TextoSql(r("TLan")) & "' ,"
            sSql += "'" & TextoSql(r("Descr")) & "' ,"
            ' EDeRic is always stored as 0. At the end of the statement, Anul is likewise always
            ' stored as 0, so a new header is never written as annulled.
            sSql += " 0 ,"
            ' The Cntb_D, Cntb_C, Anali_D and Anali_C totals use the same comma-to-dot quoted form
            ' as the amounts in LnMov.
            sSql += "'" & TextoSql(Replace(r("Cntb_D"), ",", ".")) & "', "
            sSql += "'" & TextoSql(Replace(r("Cntb_C"), ",", ".")) & "', "
            sSql += "'" & TextoSql(Replace(r("Anali_D"), ",", ".")) & "', "
            sSql += "'" & TextoSql(Replace(r("Anali_C"), ",", ".")) & "', "
            sSql += " " & NumeroSql(r("TDoc1")) & " ,"
            sSql += "'" & TextoSql(r("NDoc1")) & "' ,"
            sSql += "'" & TextoSql(Format(r("DatCria"), "yyyy-MM-dd HH:mm:ss")) & "' ,"
            sSql += "'" & TextoSql(r("COpCria")) & "' ,"
            sSql += "'" & TextoSql(r("GID")) & "' ,"
            ' DBTS keeps the time of day, while DatD1 below keeps only the date.
            sSql += "'" & TextoSql(Format(r("DBTS"), "yyyy-MM-dd HH:mm:ss")) & "' ,"
            sSql += "'" & TextoSql(Format(r("DatD1"), "yyyy-MM-dd")) & "' ,"
            sSql += " 0 )"

            sSqls.Add(sSql)

        Next

        Dim DaAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
        GravaCab = DaAd.ExecutaSqlEmTransacao(sSqls)
        DaAd = Nothing
    End Function

    ''' <summary>
    ''' Returns column N with the highest NInt for one DR within one NMes, or 0 when none exists.
    ''' For example, iDiario 2 and iMes 5 give Where DR=2 and NMes=5.
    ''' </summary>
    Public Function LerProximoNDiarMensal(ByVal iDiario As Short, ByVal iMes As Short) As DataTable
        Dim sSql As String = String.Empty

        sSql = "SELECT  coalesce(max(NInt),0) as N  "
        sSql += " From RsMov"
        sSql += " Where DR=" & iDiario & " and NMes=" & iMes & " "

        Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
        LerProximoNDiarMensal = daAd.DataTable_Get(sSql)
        daAd = Nothing

    End Function

    ''' <summary>
    ''' Same result as LerProximoNDiarMensal, but over every month of the given DR.
    ''' </summary>
    Public Function LerProximoNDiarAnual(ByVal iDiario As Short) As DataTable
        Dim sSql As String = String.Empty

        sSql = "SELECT  coalesce(max(NInt),0) as N  "
        sSql += " From RsMov"
        sSql += " Where DR=" & iDiario & "  "

        Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
        LerProximoNDiarAnual = daAd.DataTable_Get(sSql)
        daAd = Nothing

    End Function
    ''' <summary>
    ''' Reads the whole Conta row for Cntb 'G'. GravaAc writes back through the same filter.
    ''' </summary>
    Public Function LerAcConta(ByVal sConta As String) As DataTable
        Dim sSql As String = String.Empty
        sSql = "SELECT * "
        sSql += " From Conta"
        sSql += " WHERE (CConta = '" & TextoSql(sConta) & "' and Cntb='G')"
        Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
        LerAcConta = daAd.DataTable_Get(sSql)
        daAd = Nothing
    End Function
    ''' <summary>
    ''' Repeats LerAcConta's filter so that DataTable_Set addresses the same Conta row that dtIn was
    ''' read from. Changing one filter without the other would make the save target different rows.
    ''' </summary>
    Public Function GravaAc(ByVal dtIn As DataTable, ByVal sConta As String) As Boolean
        Dim sSql As String = String.Empty
        sSql = "SELECT * "
        sSql += "From Conta"
        sSql += " WHERE (CConta = N'" & TextoSql(sConta) & "' and Cntb='G')"
        Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
        GravaAc = daAd.DataTable_Set(dtIn, sSql)
    End Function

    ''' <summary>
    ''' Finds headers with the same DR, TDoc1 and NDoc1. A non-empty result means that document
    ''' number is already recorded in that DR.
    ''' </summary>
    Public Function LerExisteCab(ByVal iDiario As Short, ByVal iTdoc As Short, ByVal sDoc As String) As DataTable
        Dim sSql As String = String.Empty


        sSql = "SELECT * "
        sSql += " From RsMov"
        sSql += " WHERE (DR = " & iDiario & " and TDoc1=" & iTdoc & " and NDoc1='" & TextoSql(sDoc) & "' )"

        Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
        LerExisteCab = daAd.DataTable_Get(sSql)
        daAd = Nothing

    End Function

    ''' <summary>
    ''' Returns the Valor of the ParEmp parameter NIntMensal, or no rows if the parameter does not
    ''' exist.
    ''' </summary>
    Public Function LerTipoNumero() As DataTable
        Dim sSql As String = String.Empty
        sSql = "SELECT Valor "
        sSql += " FROM ParEmp where CPar='NIntMensal' "
        Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
        LerTipoNumero = daAd.DataTable_Get(sSql)
        daAd = Nothing
    End Function

    ''' <summary>
    ''' Same query and result columns as LerConta.
    ''' </summary>
    Public Function LerContaTrans(ByVal sCodigo As String) As DataTable
        Dim sSql As String = String.Empty

        sSql = "SELECT CConta, "
        sSql += " Descr as Descrição"
        sSql += " From Conta"
        sSql += " WHERE (CConta = N'" & TextoSql(sCodigo) & "')"

        Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
        LerContaTrans = daAd.DataTable_Get(sSql)
        daAd = Nothing

    End Function
    ''' <summary>
    ''' Only rows with Cntb 'G' and TCeCu 1 are matched, so other cost-centre types are not found by
    ''' code alone.
    ''' </summary>
    Public Function LerCentroCusto(ByVal sCodigo As String) As DataTable
        Dim sSql As String = String.Empty


        sSql = "SELECT * "
        sSql += " From CenCu"
        sSql += " WHERE (Cntb ='G' and TCeCu=1 and CCeCu= '" & TextoSql(sCodigo) & "')"

        Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
        LerCentroCusto = daAd.DataTable_Get(sSql)
        daAd = Nothing

    End Function

    ''' <summary>
    ''' Looks up a Caixa code. LerAcFluxo runs the same query under another name.
    ''' </summary>
    Public Function LerFluxoCaixa(ByVal sCodigo As String) As DataTable
        Dim sSql As String = String.Empty


        sSql = "SELECT * "
        sSql += " From Caixa"
        sSql += " WHERE (CCaixa= '" & TextoSql(sCodigo) & "')"

        Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
        LerFluxoCaixa = daAd.DataTable_Get(sSql)
        daAd = Nothing

    End Function

    ''' <summary>
    ''' Reads the CCMov breakdown rows attached to one NReg.
    ''' </summary>
    Public Function LerMovimentoCC(ByVal lReg As Long) As DataTable
        Dim sSql As String = String.Empty


        sSql = "SELECT * "
        sSql += " From CCMov"
        sSql += " WHERE (NReg = " & lReg & ")"

        Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}

        LerMovimentoCC = daAd.DataTable_Get(sSql)
        daAd = Nothing

    End Function
    ''' <summary>
    ''' Inserts one CCMov row per input row through ExecutaSqlEmTransacao. Each of the four
    ''' TCeCu/CCeCu pairs is written as a number and a quoted code, and an absent type becomes NULL.
    ''' </summary>
    Public Function GravaMovimentoCC(ByVal dtIn As DataTable) As Boolean
        Dim sSql As String = String.Empty
        Dim sSqls As New List(Of String)

        For Each r As DataRow In dtIn.Rows

            sSql = " INSERT INTO CCMov "
            sSql += " (NReg,NLin,Num,NMes,Cntb,CConta,TCeCu1,CCeCu1,TCeCu2,CCeCu2,TCeCu3,CCeCu3,TCeCu4,"
            sSql += " CCeCu4,ValM,Moe,Val,D_C,ValP) "
            sSql += " VALUES "
            sSql += "(" & NumeroSql(r("NReg")) & " ,"
            sSql += " " & NumeroSql(r("NLin")) & " ,"
            sSql += " " & NumeroSql(r("Num")) & " ,"
            sSql += " " & NumeroSql(r("NMes")) & " ,"
            sSql += "'" & TextoSql(r("Cntb")) & "' ,"
            sSql += "'" & TextoSql(r("CConta")) & "' ,"
            sSql += " " & NumeroSql(r("TCeCu1")) & " ,"
            sSql += "'" & TextoSql(r("CCeCu1")) & "' ,"
            sSql += " " & NumeroSql(r("TCeCu2")) & " ,"
            sSql += "'" & TextoSql(r("CCeCu2")) & "' ,"
            sSql += " " & NumeroSql(r("TCeCu3")) & " ,"
            sSql += "'" & TextoSql(r("CCeCu3")) & "' ,"
            sSql += " " & NumeroSql(r("TCeCu4")) & " ,"
            sSql += "'" & TextoSql(r("CCeCu4")) & "' ,"
            sSql += "'" & TextoSql(Replace(r("ValM"), ",", ".")) & "', "
            sSql += "'" & TextoSql(r("Moe")) & "' ,"
            sSql += "'" & TextoSql(Replace(r("Val"), ",", ".")) & "', "
            sSql += "'" & TextoSql(r("D_C")) & "' ,"
            ' ValP uses the same comma-to-dot quoted form as ValM and Val.
            sSql += "'" & TextoSql(Replace(r("ValP"), ",", ".")) & "') "

            sSqls.Add(sSql)

        Next

        Dim DaAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
        GravaMovimentoCC = DaAd.ExecutaSqlEmTransacao(sSqls)
        DaAd = Nothing
    End Function
    ''' <summary>
    ''' Reads the LnCen row for one account and one type-1 cost centre under Cntb 'G'. GravaContaCC
    ''' saves back through the identical filter.
    ''' </summary>
    Public Function LerContaCC(ByVal sC As String, sCC As String) As DataTable
        Dim sSql As String = String.Empty
        sSql = "SELECT * "
        sSql += " From LnCen"
        sSql += " WHERE (Cntb = 'G' and TCeCu=1 and CCeCu='" & TextoSql(sCC) & "' and CConta='" & TextoSql(sC) & "')"

        Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
        LerContaCC = daAd.DataTable_Get(sSql)
        daAd = Nothing


    End Function
    ''' <summary>
    ''' The WHERE matches LerContaCC's exactly, so DataTable_Set works on the same LnCen row that
    ''' was read.
    ''' </summary>
    Public Function GravaContaCC(ByVal dtIn As DataTable, ByVal sC As String, sCC As String) As Boolean
        Dim sSql As String = String.Empty
        sSql = "SELECT * "
        sSql += "From LnCen"
        sSql += " WHERE (Cntb = 'G' and TCeCu=1 and CCeCu='" & TextoSql(sCC) & "' and CConta='" & TextoSql(sC) & "')"
        Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
        GravaContaCC = daAd.DataTable_Set(dtIn, sSql)
    End Function
    ''' <summary>
    ''' Reads the CenCu row for a type-1 cost centre under Cntb 'G'. GravaAcCCusto uses the same
    ''' conditions in a different order.
    ''' </summary>
    Public Function LerAcCCusto(ByVal sCC As String) As DataTable
        Dim sSql As String = String.Empty
        sSql = "SELECT * "
        sSql += " From CenCu"
        sSql += " WHERE (CCeCu = '" & TextoSql(sCC) & "' and Cntb='G' and TCeCu=1)"
        Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
        LerAcCCusto = daAd.DataTable_Get(sSql)
        daAd = Nothing


    End Function
    ''' <summary>
    ''' Must keep the same filter as LerAcCCusto so that the saved table maps onto the row that was
    ''' read.
    ''' </summary>
    Public Function GravaAcCCusto(ByVal dtIn As DataTable, ByVal sCC As String) As Boolean
        Dim sSql As String = String.Empty
        sSql = "SELECT * "
        sSql += "From CenCu"
        sSql += " WHERE (Cntb = 'G' and TCeCu=1 and CCeCu='" & TextoSql(sCC) & "' )"
        Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
        GravaAcCCusto = daAd.DataTable_Set(dtIn, sSql)
    End Function
    ''' <summary>
    ''' Reads the CxMov rows attached to one NReg.
    ''' </summary>
    Public Function LerMovimentoFluxoVazio(ByVal lReg As Long) As DataTable
        Dim sSql As String = String.Empty


        sSql = "SELECT * "
        sSql += " From CxMov"
        sSql += " WHERE (NReg = " & lReg & ")"

        Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}

        LerMovimentoFluxoVazio = daAd.DataTable_Get(sSql)
        daAd = Nothing

    End Function
    ''' <summary>
    ''' Inserts one CxMov row per input row through ExecutaSqlEmTransacao. E_S is written as quoted
    ''' text.
    ''' </summary>
    Public Function GravaMovimentoFluxo(ByVal dtIn As DataTable) As Boolean
        Dim sSql As String = String.Empty
        Dim sSqls As New List(Of String)

        For Each r As DataRow In dtIn.Rows

            sSql = " INSERT INTO CxMov "
            sSql += " (NReg,NLin,Num,NMes,CCaixa,E_S,"
            sSql += " ValM,Moe,Val)"
            sSql += " VALUES "
            sSql += "(" & NumeroSql(r("NReg")) & " ,"
            sSql += " " & NumeroSql(r("NLin")) & " ,"
            sSql += " " & NumeroSql(r("Num")) & " ,"
            sSql += " " & NumeroSql(r("NMes")) & " ,"
            sSql += "'" & TextoSql(r("CCaixa")) & "' ,"
            sSql += "'" & TextoSql(r("E_S")) & "' ,"
            sSql += "'" & TextoSql(Replace(r("ValM"), ",", ".")) & "', "
            sSql += "'" & TextoSql(r("Moe")) & "' ,"
            sSql += "'" & TextoSql(Replace(r("Val"), ",", ".")) & "') "

            sSqls.Add(sSql)

        Next

        Dim DaAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
        GravaMovimentoFluxo = DaAd.ExecutaSqlEmTransacao(sSqls)
        DaAd = Nothing
    End Function
    ''' <summary>
    ''' Reads the whole Caixa row for one code, for editing and saving through GravaAcFluxo.
    ''' </summary>
    Public Function LerAcFluxo(ByVal sFlu As String) As DataTable
        Dim sSql As String = String.Empty
        sSql = "SELECT * "
        sSql += " From Caixa"
        sSql += " WHERE (CCaixa = '" & TextoSql(sFlu) & "')"
        Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
        LerAcFluxo = daAd.DataTable_Get(sSql)
        daAd = Nothing
    End Function
    ''' <summary>
    ''' The SELECT repeats LerAcFluxo's filter so DataTable_Set addresses the same Caixa rows that
    ''' dtIn was read from.
    ''' </summary>
    Public Function GravaAcFluxo(ByVal dtIn As DataTable, ByVal sFlu As String) As Boolean
        Dim sSql As String = String.Empty
        sSql = "SELECT * "
        sSql += "From Caixa"
        sSql += " WHERE  CCaixa='" & TextoSql(sFlu) & "' "
        Dim daAd As New AcessoDados With {.ConectionString = Variaveis.mySession.ConnectionString.ToString()}
        GravaAcFluxo = daAd.DataTable_Set(dtIn, sSql)
    End Function


End Class
