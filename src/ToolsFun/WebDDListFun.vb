Imports System.Web.UI.WebControls

Namespace Global.ToolsFun
    Public Module WebDDListFun

        ''' <summary>
        ''' Fills the list from the table's first (code) and second (name) columns. parFirstText,
        ''' when given, becomes a first item of value "" that means "any"; parSelValue is selected
        ''' when present; parAppend keeps the items already there; parShowCode puts the code before
        ''' the name in each item's text.
        ''' </summary>
        Public Sub SetItems(ByVal parDDL As DropDownList, ByVal parDT As DataTable, Optional ByVal parFirstText As String = Nothing, Optional ByVal parSelValue As String = Nothing, Optional ByVal parAppend As Boolean = False, Optional ByVal parShowCode As Boolean = False)
            If Not parAppend Then parDDL.Items.Clear()
            If parFirstText <> Nothing Then parDDL.Items.Add(New ListItem(parFirstText, ""))
            For Each dr As DataRow In parDT.Rows
                Dim strCode As String = dr(0) & ""
                parDDL.Items.Add(New ListItem(IIf(parShowCode, strCode & " ", "") & dr(1), strCode))
            Next
            parDDL.ClearSelection()
            If parSelValue <> Nothing AndAlso Not parDDL.Items.FindByValue(parSelValue) Is Nothing Then
                parDDL.SelectedValue = parSelValue
            End If
        End Sub

    End Module
End Namespace
