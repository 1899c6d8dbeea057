Imports System.Data.SqlClient
Imports ToolsFun

Namespace Global.DB.OffSet.DAT
    ''' <summary>
    ''' Queries of the payments (actPay, alias P) and their entries (actPay1, alias P1), with the
    ''' main record (actMain, alias M) and its sub record (actMain1, alias M1).
    ''' </summary>
    Public Module DQL

        ''' <summary>
        ''' The payments list: each filter applies where its key is &gt; 0 or its text is not empty,
        ''' then the search dialog's fields (FindWhere), then the caller's where text (" And ..."
        ''' clauses on M, M1, P) as it is, then the order text (empty: by word number and payment).
        ''' The schema has no prepay flag, so parAcvPrePayFlag is not read.
        ''' </summary>
        Public Function GetActPayDT2(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNo1 As Integer, ByVal parAcpPayMonth As Integer, ByVal parWorkDepCode As String, ByVal parBgtDepCode As String, ByVal parAcmWordNum As String, ByVal parAcmKidNum As String, ByVal parAcmKidNumNot As String, ByVal parSMonth As Integer, ByVal parEMonth As Integer, ByVal parAcvPrePayFlag As String, ByVal parWhereTxt As String, ByVal parOrderTxt As String, ByVal parSqlCm As SqlCommand, ByVal parTrans As SqlTransaction, ByVal parCn As SqlConnection, Optional ByVal parFindTxt As String = Nothing) As DataTable
            ' Every Cond call below adds to this list, and it names each parameter from the list's
            ' count. The whole statement must therefore be built on this one list, so that the
            ' names @w0, @w1, ... stay unique and match the values handed to GetDT.
            Dim objParams As New List(Of SqlParameter)
            ' M1 is a left join, so a payment without a matching sub record still appears, with
            ' acmNo1 shown as 0 through COALESCE. "Where 1=1" lets every added filter start with "
            ' And ". Passing "P" makes the month filters test the payment's own work month.
            Dim strSql As String = "Select M.acmYear, M.acmNo, COALESCE(M1.acmNo1,0) As acmNo1, P.acpPayYear, P.acpPayNo, M.acmWordNum, M.acmProdLevelKind, M.acmProdKind," &
                " M.acmWorkDepCode, M.acmBgtDepCode, M.acmWorkUserNo, M.acmKidNum, M.acmUnitPassFlag, P.acpWorkMonth, P.acpMarkDate, P.acpMoney, P.acpMemo, P.acpReadyFlag, P.acpPassFlag" &
                " From actPay P Inner Join actMain M On M.acmYear=P.acmYear And M.acmNo=P.acmNo" &
                " Left Join actMain1 M1 On M1.acmYear=P.acmYear And M1.acmNo=P.acmNo And M1.acmNo1=P.acmNo1" &
                " Where 1=1" & PayWhere(objParams, "P", parAcmYear, parAcmNo, parAcmNo1, parAcpPayYear, parAcpPayNo, parAcpPayMonth, parWorkDepCode, parBgtDepCode, parAcmWordNum, parAcmKidNum, parAcmKidNumNot, parSMonth, parEMonth)
            ' The payment is kept if any of its entries in actPay1 has the given entry number. The
            ' Exists test does not repeat the payment row when several entries match.
            If parAcpPayNo1 > 0 Then strSql &= Cond(objParams, "Exists (Select PD.acpPayNo1 From actPay1 PD Where PD.acmYear=P.acmYear And PD.acmNo=P.acmNo And PD.acpPayYear=P.acpPayYear And PD.acpPayNo=P.acpPayNo And PD.acpPayNo1=@)", parAcpPayNo1)
            ' parWhereTxt is appended as raw SQL after the parameterized filters, so it must begin
            ' with " And ". Trim(parOrderTxt & "") treats Nothing like blank text, so Nothing or "
            ' " both order by word number, pay year and pay number.
            strSql &= FindWhere(objParams, parFindTxt) & parWhereTxt & " Order By " & IIf(Trim(parOrderTxt & "") = "", "M.acmWordNum, P.acpPayYear, P.acpPayNo", parOrderTxt)
            Return GetDT(strSql, objParams, parSqlCm, parTrans, parCn)
        End Function

        ''' <summary>
        ''' The entries of the payments, with the same filters as GetActPayDT2 (months on the
        ''' entry's own month); order text empty: by entry number.
        ''' </summary>
        Public Function GetActPay1DT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNo1 As Integer, ByVal parAcpPayMonth As Integer, ByVal parWorkDepCode As String, ByVal parBgtDepCode As String, ByVal parAcmWordNum As String, ByVal parAcmKidNum As String, ByVal parSMonth As Integer, ByVal parEMonth As Integer, ByVal parAcvPrePayFlag As String, ByVal parWhereTxt As String, ByVal parOrderTxt As String, ByVal parSqlCm As SqlCommand, ByVal parTrans As SqlTransaction, ByVal parCn As SqlConnection) As DataTable
            Dim objParams As New List(Of SqlParameter)
            ' Each row is one entry. The inner joins drop entries whose payment or main record is
            ' missing. There is no M1 join, so the where text can refer only to P1, P and M.
            ' PayWhere gets "P1", so the month filters test the entry's acpWorkMonth, and Nothing
            ' for the exclusion, so that filter is skipped.
            Dim strSql As String = "Select P1.acmYear, P1.acmNo, P1.acpPayYear, P1.acpPayNo, P1.acpPayNo1, P1.acpGroupNo, P1.acpMarkDate, P1.acpMemo, P1.acpSubMemo, P1.acpMoney," &
                " P1.acpPassFlag, P1.acpPassUser, P1.acpPassDate, P1.acpPassMoney, P1.acpPassBat, P1.acpPassMemo, P1.acpUnitPassFlag, P1.acpUnitPassUser, P1.acpUnitPassDate" &
                " From actPay1 P1 Inner Join actPay P On P.acmYear=P1.acmYear And P.acmNo=P1.acmNo And P.acpPayYear=P1.acpPayYear And P.acpPayNo=P1.acpPayNo" &
                " Inner Join actMain M On M.acmYear=P.acmYear And M.acmNo=P.acmNo" &
                " Where 1=1" & PayWhere(objParams, "P1", parAcmYear, parAcmNo, parAcmNo1, parAcpPayYear, parAcpPayNo, parAcpPayMonth, parWorkDepCode, parBgtDepCode, parAcmWordNum, parAcmKidNum, Nothing, parSMonth, parEMonth)
            ' This tests P1 directly, where GetActPayDT2 needs an Exists test. No FindWhere is
            ' applied here, so search dialog fields do not narrow the entries.
            If parAcpPayNo1 > 0 Then strSql &= Cond(objParams, "P1.acpPayNo1=@", parAcpPayNo1)
            strSql &= parWhereTxt & " Order By " & IIf(Trim(parOrderTxt & "") = "", "P1.acpPayNo1", parOrderTxt)
            Return GetDT(strSql, objParams, parSqlCm, parTrans, parCn)
        End Function

        ''' <summary>
        ''' The entry numbers of one payment (all, or the one given where &gt; 0) in column 0,
        ''' ascending.
        ''' </summary>
        Public Function GetAllPayNo1ValDT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNo1 As Integer, ByVal parSqlCm As SqlCommand, ByVal parTrans As SqlTransaction, ByVal parCn As SqlConnection) As DataTable
            Dim objParams As New List(Of SqlParameter)
            ' Unlike PayWhere, these four conditions are always added, so a zero key filters on
            ' zero instead of being skipped. For example, parAcmNo 0 matches only rows whose acmNo
            ' is 0.
            Dim strSql As String = "Select acpPayNo1 From actPay1 Where 1=1" & Cond(objParams, "acmYear=@", parAcmYear) & Cond(objParams, "acmNo=@", parAcmNo) &
                Cond(objParams, "acpPayYear=@", parAcpPayYear) & Cond(objParams, "acpPayNo=@", parAcpPayNo)
            If parAcpPayNo1 > 0 Then strSql &= Cond(objParams, "acpPayNo1=@", parAcpPayNo1)
            ' SetAllPayNoData lists the entries in this order and then adds its 未轉正 item after the
            ' last one.
            Return GetDT(strSql & " Order By acpPayNo1", objParams, parSqlCm, parTrans, parCn)
        End Function

        ''' <summary>
        ''' Appends one " And ..." clause for each filter that is set and adds its value to
        ''' parParams; the result is an empty string when no filter is set. Both calling queries
        ''' join actPay as P, so the key filters can always use P. parMonthAlias chooses whose
        ''' acpWorkMonth the month filters test. A single month and a start/end range can apply
        ''' together, so month 5 with range 3 to 4 matches nothing.
        ''' </summary>
        Private Function PayWhere(ByVal parParams As List(Of SqlParameter), ByVal parMonthAlias As String, ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayMonth As Integer, ByVal parWorkDepCode As String, ByVal parBgtDepCode As String, ByVal parAcmWordNum As String, ByVal parAcmKidNum As String, ByVal parAcmKidNumNot As String, ByVal parSMonth As Integer, ByVal parEMonth As Integer) As String
            Dim strWhere As String = ""
            If parAcmYear > 0 Then strWhere &= Cond(parParams, "P.acmYear=@", parAcmYear)
            If parAcmNo > 0 Then strWhere &= Cond(parParams, "P.acmNo=@", parAcmNo)
            ' A null acmNo1 becomes 0 here. Because this filter applies only to values above 0,
            ' such payments are left out whenever it is set.
            If parAcmNo1 > 0 Then strWhere &= Cond(parParams, "COALESCE(P.acmNo1,0)=@", parAcmNo1)
            If parAcpPayYear > 0 Then strWhere &= Cond(parParams, "P.acpPayYear=@", parAcpPayYear)
            If parAcpPayNo > 0 Then strWhere &= Cond(parParams, "P.acpPayNo=@", parAcpPayNo)
            If parAcpPayMonth > 0 Then strWhere &= Cond(parParams, parMonthAlias & ".acpWorkMonth=@", parAcpPayMonth)
            If parSMonth > 0 Then strWhere &= Cond(parParams, parMonthAlias & ".acpWorkMonth>=@", parSMonth)
            If parEMonth > 0 Then strWhere &= Cond(parParams, parMonthAlias & ".acpWorkMonth<=@", parEMonth)
            ' In VB, a Nothing string compares equal to "", so a Nothing code skips its filter
            ' just as an empty one does.
            If parWorkDepCode <> "" Then strWhere &= Cond(parParams, "M.acmWorkDepCode=@", parWorkDepCode)
            If parBgtDepCode <> "" Then strWhere &= Cond(parParams, "M.acmBgtDepCode=@", parBgtDepCode)
            If parAcmWordNum <> "" Then strWhere &= Cond(parParams, "M.acmWordNum=@", parAcmWordNum)
            If parAcmKidNum <> "" Then strWhere &= Cond(parParams, "M.acmKidNum=@", parAcmKidNum)
            ' Without COALESCE, a null acmKidNum would make <> unknown and drop the row. With it,
            ' payments that have no kid number are kept when excluding a value such as "A".
            If parAcmKidNumNot <> "" Then strWhere &= Cond(parParams, "COALESCE(M.acmKidNum,'')<>@", parAcmKidNumNot)
            Return strWhere
        End Function

        ''' <summary>
        ''' The search dialog's fields (FrmSearchPay1's BtnOK: name=value pairs as in a query
        ''' string), each one condition with its value as a parameter; of a list value
        ''' "version:code" or "year:code" the parts before and after ":". Other names are skipped.
        ''' </summary>
        Private Function FindWhere(ByVal parParams As List(Of SqlParameter), ByVal parFindTxt As String) As String
            Dim strWhere As String = ""
            ' Appending "" turns Nothing into empty text, which parses to an empty collection and
            ' adds no conditions. A name given twice yields its values joined by a comma:
            ' "TBMoney=1&TBMoney=2" gives "1,2".
            Dim objFind As Specialized.NameValueCollection = Web.HttpUtility.ParseQueryString(parFindTxt & "")
            ' This is an open Exists prefix. The two visa cases append their test and the closing
            ' ")". A payment matches if any of its rows in actPayVisa1 matches.
            Dim strVisa As String = "Exists (Select V.acvNo1 From actPayVisa1 V Where V.acmYear=P.acmYear And V.acmNo=P.acmNo And V.acpPayYear=P.acpPayYear And V.acpPayNo=P.acpPayNo And "
            For Each strName As String In objFind.AllKeys
                Dim strVal As String = objFind(strName)
                ' "3:A01" splits into "3" and "A01". With no ":", the first and last parts are
                ' both the whole value, so "A01" gives version Val("A01") = 0 and code "A01".
                Dim strParts As String() = strVal.Split(":"c)
                ' Names not listed here, and a value with no name, match no case and add nothing.
                Select Case strName
                    Case "DDLWorkDep" : strWhere &= Cond(parParams, "M.acmWorkDepCode=@", strVal)
                    Case "DDLBgtDep" : strWhere &= Cond(parParams, "M.acmBgtDepCode=@", strVal)
                    Case "DDLPlan" : strWhere &= Cond(parParams, "M1.acmCodeVer=@", Val(strParts(0))) & Cond(parParams, "M1.acmPlanCode=@", strParts(UBound(strParts)))
                    Case "DDLOul" : strWhere &= Cond(parParams, "M1.acmCodeVer=@", Val(strParts(0))) & Cond(parParams, "M1.acmOutlayCode=@", strParts(UBound(strParts)))
                    Case "DDLAccKind" : strWhere &= Cond(parParams, "M.acmAccKind=@", strVal)
                    Case "DDLBgtSource" : strWhere &= Cond(parParams, "M.acmBgtSource=@", strParts(UBound(strParts)))
                    Case "DDLWorkUnit" : strWhere &= Cond(parParams, "M.acmBizCode=@", strParts(UBound(strParts)))
                    Case "DDLMonth" : strWhere &= Cond(parParams, "P.acpWorkMonth=@", Val(strVal))
                    Case "DDLPayKind" : strWhere &= Cond(parParams, "P.acpPayKind=@", strVal)
                    ' Cond replaces both "@" with the same name, so one parameter serves both
                    ' columns.
                    Case "TBStaff" : strWhere &= Cond(parParams, "(M.acmEmpNo=@ Or M.acmWorkUserNo=@)", strVal)
                    ' The surrounding % makes this a contains match. A % or _ typed into the value
                    ' also acts as a wildcard.
                    Case "TBMemo" : strWhere &= Cond(parParams, "P.acpMemo Like @", "%" & strVal & "%")
                    ' Val stops at the first character it cannot read, so "1,234" gives 1, not
                    ' 1234.
                    Case "TBMoney" : strWhere &= Cond(parParams, "P.acpMoney=@", Val(strVal))
                    Case "TBAcvMemo" : strWhere &= Cond(parParams, strVisa & "V.acvMemo Like @)", "%" & strVal & "%")
                    Case "TBacvMoney" : strWhere &= Cond(parParams, strVisa & "V.acvMoney=@)", Val(strVal))
                End Select
            Next
            Return strWhere
        End Function

        ''' <summary>" And " and the condition, its "@" named after a new parameter holding the value.</summary>
        Private Function Cond(ByVal parParams As List(Of SqlParameter), ByVal parCond As String, ByVal parValue As Object) As String
            ' The name comes from the count before the Add: the first call gets "@w0" and the
            ' third gets "@w2".
            Dim strName As String = "@w" & parParams.Count
            parParams.Add(New SqlParameter(strName, parValue))
            ' Replace changes every "@" in the condition, so a condition can use its value more
            ' than once.
            Return " And " & Replace(parCond, "@", strName)
        End Function

        Private Function GetDT(ByVal parSql As String, ByVal parParams As List(Of SqlParameter), ByVal parSqlCm As SqlCommand, ByVal parTrans As SqlTransaction, ByVal parCn As SqlConnection) As DataTable
            ' When only a command is given, its connection and transaction are used. An explicit
            ' parCn takes precedence, and parTrans is then used as passed.
            If parCn Is Nothing AndAlso Not parSqlCm Is Nothing Then
                parCn = parSqlCm.Connection
                parTrans = parSqlCm.Transaction
            End If
            Return MsDbFun.GetDbTable(parSql, parParams.ToArray(), parCn, parTrans, -1)
        End Function

    End Module
End Namespace
