' Builds part of a web page by loading three user controls at run time and placing each one into
' its own placeholder on the page. Each control is loaded, cast and added in a separate Try block,
' so a failure in one doesn't stop the others. A control that fails to load or cast, or that finds
' no placeholder, leaves both of its references set to Nothing. Other code using the controls must
' therefore check them for Nothing.
Option Strict Off
Option Explicit On 
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports InformationSecurityDefense.ISDefense
Imports System.Math
Imports ToolsFun.FunString
Imports ToolsFun.FunTools
Imports ToolsFun.FunSystem
Imports ToolsFun.FunDB

Partial Public Class FrmOffSetV1
    Inherits System.Web.UI.Page

#Region " Web Form 設計工具產生的程式碼 "

    Protected WithEvents PlaceHolder2 As System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents BtnAdd As System.Web.UI.WebControls.Button
    Protected WithEvents BtnEdit As System.Web.UI.WebControls.Button
    Protected WithEvents BtnDelete As System.Web.UI.WebControls.Button
    Protected WithEvents BtnSave As System.Web.UI.WebControls.Button
    Protected WithEvents BtnCancel As System.Web.UI.WebControls.Button
    Protected WithEvents BtnSearch As System.Web.UI.WebControls.Button
    Protected WithEvents BtnPrint As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TBSearchSql As System.Web.UI.WebControls.TextBox
    Protected WithEvents TBFindSql As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents TBOrderTxt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents TBModFlag As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents TBPrintVal As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents DataGrid1 As System.Web.UI.WebControls.DataGrid
    Protected WithEvents LBRecordCnt As System.Web.UI.WebControls.Label
    Protected WithEvents DDLSortMonth As System.Web.UI.WebControls.DropDownList
    Protected WithEvents DDLSortDep As System.Web.UI.WebControls.DropDownList
    Protected WithEvents DDLSortPassFlag As System.Web.UI.WebControls.DropDownList
    Protected WithEvents UCDate As ComponentArt.Web.UI.Calendar
    Protected WithEvents UCPassDate As ComponentArt.Web.UI.Calendar

#End Region

    ''' <summary>
    ''' Typed references to the loaded controls; each is Nothing when its control could not be
    ''' placed on the page.
    ''' </summary>
    Dim objCtrl1 As AppCtrlOffSet.UCActPay1
    Dim objCtrl2 As AppCtrlOffSet.UCActPayVisa1
    Dim objCtrl4 As AppCtrls.UCPayName
    ''' <summary>
    ''' All three are Object, holding the untyped result of LoadControl; each is cleared together
    ''' with its typed partner.
    ''' </summary>
    Dim objTmpCtrl1, objTmpCtrl2, objTmpCtrl4 As Object

    Private Sub FrmOffSetV1_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

    End Sub

    ''' <summary>
    ''' Runs after Init and before view state is loaded, so the added controls can restore their
    ''' state and raise postback events on every request.
    ''' </summary>
    Private Sub FrmOffSetV1_InitComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.InitComplete
        Dim objPH As PlaceHolder

        Try
            ' A missing .ascx or a control of another type throws here or at the cast, and the
            ' Catch clears both references.
            objTmpCtrl1 = LoadControl("..\AppCtrls\CtrlsPay\UCActPay.ascx")
            objCtrl1 = CType(objTmpCtrl1, AppCtrlOffSet.UCActPay1)
            objPH = CType(FindControl("PlaceHolder1"), PlaceHolder)
            If Not objPH Is Nothing Then
                objPH.Controls.Add(objCtrl1)
            Else
                ' A control not added to the page gets no lifecycle events, so clearing the
                ' references marks it as unavailable.
                objTmpCtrl1 = Nothing : objCtrl1 = Nothing
            End If
        Catch ex As Exception
            objTmpCtrl1 = Nothing : objCtrl1 = Nothing
        End Try

        Try
            ' Independent of the block above; the control goes into the placeholder named
            ' PlaceHolder2.
            objTmpCtrl2 = LoadControl("..\AppCtrlOffSet\UCActPayVisa1.ascx")
            objCtrl2 = CType(objTmpCtrl2, AppCtrlOffSet.UCActPayVisa1)
            objPH = CType(FindControl("PlaceHolder2"), PlaceHolder)
            If Not objPH Is Nothing Then
                objPH.Controls.Add(objCtrl2)
            Else
                objTmpCtrl2 = Nothing : objCtrl2 = Nothing
            End If
        Catch ex As Exception
            objTmpCtrl2 = Nothing : objCtrl2 = Nothing
        End Try

        Try
            ' The number 3 is skipped: this third control uses the name suffix 4 and the
            ' placeholder PlaceHolder4.
            objTmpCtrl4 = LoadControl("..\AppCtrls\CtrlsPay\UCPayName.ascx")
            objCtrl4 = CType(objTmpCtrl4, AppCtrls.UCPayName)
            objPH = CType(FindControl("PlaceHolder4"), PlaceHolder)
            If Not objPH Is Nothing Then
                objPH.Controls.Add(objCtrl4)
            Else
                objTmpCtrl4 = Nothing : objCtrl4 = Nothing
            End If
        Catch ex As Exception
            objTmpCtrl4 = Nothing : objCtrl4 = Nothing
        End Try


    End Sub

End Class
