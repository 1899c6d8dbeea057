Option Strict Off
Option Explicit On
Imports ComponentArt.Web.UI
Imports System.Web
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public Class FrmOffSetV1
    Inherits System.Web.UI.Page

    '''<summary>
    '''form1 控制項。
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''TablePass 控制項。
    '''</summary>
    Protected WithEvents TablePass As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''LBPassDate 控制項。
    '''</summary>
    Protected WithEvents LBPassDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''TBAcpPassDate 控制項。
    '''</summary>
    Protected WithEvents TBAcpPassDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CBAllowanceFlag 控制項。
    '''</summary>
    Protected WithEvents CBAllowanceFlag As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CBSeparateFlag 控制項。
    '''</summary>
    Protected WithEvents CBSeparateFlag As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CBDocFlag 控制項。
    '''</summary>
    Protected WithEvents CBDocFlag As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CBAcpUnitPassFlag 控制項。
    '''</summary>
    Protected WithEvents CBAcpUnitPassFlag As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CBSecrearyFlag 控制項。
    '''</summary>
    Protected WithEvents CBSecrearyFlag As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CBAccPassFlag 控制項。
    '''</summary>
    Protected WithEvents CBAccPassFlag As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''TBAcmWordNum 控制項。
    '''</summary>
    Protected WithEvents TBAcmWordNum As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TBAcmMarkDate 控制項。
    '''</summary>
    Protected WithEvents TBAcmMarkDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TBAcmMoney 控制項。
    '''</summary>
    Protected WithEvents TBAcmMoney As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TBAcpMarkDate 控制項。
    '''</summary>
    Protected WithEvents TBAcpMarkDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TBAcpMoney 控制項。
    '''</summary>
    Protected WithEvents TBAcpMoney As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''DDLAcpPayNo1 控制項。
    '''</summary>
    Protected WithEvents DDLAcpPayNo1 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''TBAcpGroupNo 控制項。
    '''</summary>
    Protected WithEvents TBAcpGroupNo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TBAcpSubMemo 控制項。
    '''</summary>
    Protected WithEvents TBAcpSubMemo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''BtnSubPhrase 控制項。
    '''</summary>
    Protected WithEvents BtnSubPhrase As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''TBAcpMemo 控制項。
    '''</summary>
    Protected WithEvents TBAcpMemo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''BtnPhrase 控制項。
    '''</summary>
    Protected WithEvents BtnPhrase As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''PlaceHolder3 控制項。
    '''</summary>
    Protected WithEvents PlaceHolder3 As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''PlaceHolder7 控制項。
    '''</summary>
    Protected WithEvents PlaceHolder7 As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''BtnPayDtlData 控制項。
    '''</summary>
    Protected WithEvents BtnPayDtlData As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''TBPayDtlData 控制項。
    '''</summary>
    Protected WithEvents TBPayDtlData As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Label1 控制項。
    '''</summary>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    ''' <summary>
    ''' Holds an inline CSS style value, and both of these start hidden.
    ''' </summary>
    Public strShowByPassFlag As String = "display:none"
    Public strShowFlag As String = "display:none"
    ''' <summary>
    ''' ASP.NET builds a new page instance for each request, so these fields start from their
    ''' defaults on every postback. Any value that must survive has to be restored each time.
    ''' </summary>
    Dim intDefYear As Integer
    Dim intDefMonth As Integer
    ''' <summary>
    ''' Starts False on every request for the same reason.
    ''' </summary>
    Dim BindFlag As Boolean = False
    Public strDefKidNum As String
    Public strDefKidNumNot As String
    Public strDefBaseKidNum As String
    Public strModFlag As String
    Dim intAddAcmYear As Integer
    Dim intAddAcmNo As Integer
    Dim intAddAcmNo1 As Integer
    Dim intAddAcpPayYear As Integer
    Dim intAddAcpPayNo As Integer
    Dim intAddAcpPayNo1 As Integer

    ''' <summary>
    ''' In VB.NET every name listed before one As clause gets that type, so both of these are
    ''' String, not just the last one.
    ''' </summary>
    Dim strDefUserNo, strDefUserName As String
    Dim strDefDepNo, strDefDepName, strDefRankNo As String
    Dim strDefTeamNo, strDefTeamName As String
    ''' <summary>
    ''' Starts as the text "9" until it is assigned. A check against a number, as in CheckBtnFun,
    ''' converts the text to a number first.
    ''' </summary>
    Dim strDefUserLevel As String = "9"



    Dim bolDDLPayNoFlag As Boolean

    Dim objCtrl3 As AppCtrls.UCPayDtlProd
    Dim objCtrl5 As AppCtrlGrpItem.CtrlPayGrpItemData
    ''' <summary>
    ''' Declared As Object, so with Option Strict Off any member call on it is resolved only at run
    ''' time, and a wrong member name fails then rather than at compile time.
    ''' </summary>
    Dim objCtrl6 As Object
    Dim objCtrl7 As AppCtrls.UCActPayProd

    ''' <summary>
    ''' The four objTmpCtrl fields are typed As Object, each by its own As clause.
    ''' </summary>
    Dim objTmpCtrl3 As Object
    Dim objTmpCtrl5 As Object
    Dim objTmpCtrl6 As Object
    Dim objTmpCtrl7 As Object
    Dim intHisListFlag As Integer


    ''' <summary>
    ''' This flag defaults to "1", while the two automatic pass flags below default to "0".
    ''' </summary>
    Dim strAutoUnitPass As String = "1"
    Dim strLoadSortDepFlag As String = "0"
    Dim strLoadAddMe As String = ""
    Dim strAllowAdd As String = "1"
    Dim strShowNotUnitPass As String = "0"
    ''' <summary>
    ''' With no initializer this is Nothing, not an empty string. VB's = comparison treats Nothing
    ''' as "", but calling a String method on it throws.
    ''' </summary>
    Dim strLockDate As String
    Dim intUserLevel As Integer
    Dim strM1StageFlag As String = "0"
    Dim strAutoAccPass As String = "0"   '自動專帳組審核
    Dim strAutoDepPass As String = "0"  '自動主管審核
    Dim strAtkCode As String
    Public strPassFrameSrc As String

    Dim strDefAcmWordNum As String
    Dim strLoginDepNo As String
    Dim strLoginUserName As String
    Dim strLoginUserNo As String
    Dim strLoginDepName As String
    Dim strEnableMarkDate As String
    Dim intDefAcpPayNo As Integer
    ''' <summary>
    ''' An Integer already defaults to 0, so this initializer changes nothing. It only makes the
    ''' starting value explicit.
    ''' </summary>
    Dim intDefAcpPayNo1 As Integer = 0

    Dim intDefAcmNo1 As Integer = 0
    Dim strAutoPassByModify As String = "0"

    ''' <summary>
    ''' Unlike the two style fields above, this one starts visible.
    ''' </summary>
    Public strShowProdData As String = "display:block"

    ''' <summary>
    ''' Controls are not created here. ASP.NET assigns the declared control fields when it builds
    ''' the page from its markup.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
