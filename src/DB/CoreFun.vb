Imports ToolsFun

Namespace Global.DB.ActComFun.DAT
    Public Module CoreFun

        ''' <summary>
        ''' The Taiwan-calendar year and the month of an entry's mark date (a Taiwan date text:
        ''' 112/12/05 gives 112 and 12) and its Gregorian date text (2023/12/05). The caller puts
        ''' them after its year as the period text (2023/112/12, actPay1.acpDate) and stores the
        ''' year, month and date as acpWorkYear, acpWorkMonth and acpMarkDate. The mark date
        ''' carries its own year, so parAcmYear is not read.
        ''' </summary>
        Public Sub GetAcmWorkDate(ByVal parAcmYear As Integer, ByVal parMarkDate As String, ByRef parYear As Integer, ByRef parMonth As Integer, ByRef parWorkDate As String)
            parWorkDate = WebDateFun.StrToDate(parMarkDate)
            Dim datWork As Date = CDate(parWorkDate)
            parYear = datWork.Year - 1911
            parMonth = datWork.Month
        End Sub

    End Module
End Namespace
