Imports System.Data.SqlClient
Imports ToolsFun

Namespace Global.DB.BasicData.DAT
    ''' <summary>
    ''' The basic data lists, code in column 0 and name in column 1. A filter applies where its
    ''' value is given (a level where &gt; 0: up to that level); the where text (" And ...") is
    ''' added as it is; no order text orders by the code. With a separator, column 0 is the year
    ''' and the code joined by it (115:01). Rows are in use from their start date to their end
    ''' date (open when empty); parShowAll lists all.
    ''' </summary>
    Public Module BasicDataDT

        Public Function GetDepDT(ByVal parDepCode As String, ByVal parDepName As String, ByVal parDepKind As String, ByVal parDate As String, ByVal parDepLevel As Integer, ByVal parShowAll As Boolean, ByVal parWhereTxt As String, ByVal parOrderTxt As String) As DataTable
            Return GetListDT("depCode, depName From basDep Where 1=1", parWhereTxt, parOrderTxt, Nothing, "depCode=@", parDepCode, "depName=@", parDepName,
                             "depLevel<=@", IIf(parDepLevel > 0, parDepLevel, Nothing), "depSDate<=@ And (depEDate Is Null Or depEDate>=@)", IIf(parShowAll, Nothing, parDate))
        End Function

        Public Function GetAccKindDT(ByVal parAccKindCode As String, ByVal parAccKindName As String, ByVal parKind As String, ByVal parWhereTxt As String, ByVal parOrderTxt As String) As DataTable
            Return GetListDT("akdCode, akdName From basAccKind Where 1=1", parWhereTxt, parOrderTxt, Nothing, "akdCode=@", parAccKindCode, "akdName=@", parAccKindName)
        End Function

        Public Function GetBgtSourceDT(ByVal parBgtSourceCode As String, ByVal parYear As String, ByVal parBgtSourceName As String, ByVal parKind As String, ByVal parLevel As Integer, ByVal parUpCode As String, ByVal parSeparator As String, ByVal parWhereTxt As String, ByVal parOrderTxt As String) As DataTable
            Return GetListDT(CodePrefix("bgsYear", parSeparator) & "bgsCode, bgsName From basBgtSource Where 1=1", parWhereTxt, parOrderTxt, parSeparator, "bgsCode=@", parBgtSourceCode,
                             "bgsYear=@", parYear, "bgsName=@", parBgtSourceName, "bgsLevel<=@", IIf(parLevel > 0, parLevel, Nothing))
        End Function

        Public Function GetBizNameDT(ByVal parBizCode As String, ByVal parYear As String, ByVal parBizName As String, ByVal parKind As String, ByVal parUpCode As String, ByVal parSeparator As String, ByVal parWhereTxt As String, ByVal parOrderTxt As String) As DataTable
            Return GetListDT(CodePrefix("bizYear", parSeparator) & "bizCode, bizName From basBizName Where 1=1", parWhereTxt, parOrderTxt, parSeparator, "bizCode=@", parBizCode,
                             "bizYear=@", parYear, "bizName=@", parBizName)
        End Function

        ''' <summary>"Select " parSql, " And " each condition with a value (its "@" a parameter), the where and order texts.</summary>
        Friend Function GetListDT(ByVal parSql As String, ByVal parWhereTxt As String, ByVal parOrderTxt As String, ByVal parSeparator As String, ByVal ParamArray parConds() As Object) As DataTable
            Dim objParams As New List(Of SqlParameter)
            If InStr(parSql, "@Sep") > 0 Then objParams.Add(New SqlParameter("@Sep", parSeparator))
            For i As Integer = 0 To UBound(parConds) Step 2
                If parConds(i + 1) & "" <> "" Then
                    parSql &= " And " & Replace(parConds(i), "@", "@c" & i)
                    objParams.Add(New SqlParameter("@c" & i, parConds(i + 1)))
                End If
            Next
            Return MsDbFun.GetDbTable("Select " & parSql & parWhereTxt & " Order By " & IIf(parOrderTxt = Nothing, "1", parOrderTxt), objParams.ToArray())
        End Function

        Friend Function CodePrefix(ByVal parPrefixCol As String, ByVal parSeparator As String) As String
            Return IIf(parSeparator = Nothing, "", "LTRIM(STR(" & parPrefixCol & "))+@Sep+")
        End Function

    End Module
End Namespace
