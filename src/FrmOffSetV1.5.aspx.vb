Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports ToolsFun

Partial Public Class FrmOffSetV1
    Inherits System.Web.UI.Page

    Private Sub FrmOffSetV1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Throw New NotImplementedException()
    End Sub

    Private Sub SetAllCtrlVariable(ByVal parWorkStatus As String, ByVal parKind As Integer)
        Throw New NotImplementedException()
    End Sub

    Private Function CheckAllInputData() As String
        Throw New NotImplementedException()
    End Function

    Private Function UpdateEditData() As String
        Throw New NotImplementedException()
    End Function

    Private Function UpdateDeleteData() As String
        Throw New NotImplementedException()
    End Function

    Private Sub UpdateAcmReadyFlag()
        Throw New NotImplementedException()
    End Sub

    Private Function GetCtrlVal(ByVal parID As String) As String
        Throw New NotImplementedException()
    End Function

End Class
