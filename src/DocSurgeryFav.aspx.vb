Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Collections.Generic
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain

''' <summary>
''' Code-behind for a page that lists a doctor's surgeries in a paged grid and stores each row's
''' favourite checkbox state. The doctor code travels in hidDoctor, and hidFav records whether the
''' grid shows all surgeries or only favourites.
''' </summary>
Public Class EMR_DocSurgeryFav
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager
    Protected WithEvents updateProgress1 As Global.System.Web.UI.UpdateProgress
    Protected WithEvents lblTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents hidHeight As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtDoctor As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents hidDoctor As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtSurgery As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents hidSurgeryCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnSearch As Global.System.Web.UI.HtmlControls.HtmlInputSubmit
    Protected WithEvents btnViewFavourites As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents hidFav As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents grdSurgery As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents SpFavMsg As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents SpSaveFavMsg As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btSave As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnCancel As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnClose As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel
    Protected WithEvents DocSurgeryFavForm As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim objGen As GenFunction = New GenFunction

        Try
            ' This runs only on the first request. The doctor code comes from the session and is
            ' kept in hidDoctor, so later postbacks read it from the form instead.
            If IsPostBack = False Then
                Dim dtSurgery As New DataTable()
                Dim docDto As DoctorDto
                Dim objCriteria As Criteria
                hidDoctor.Value = Session("DoCode")
                Dim DocBll As New DoctorBLL()

                objCriteria = New Criteria
                objCriteria.Add("DoCode", "=", Session("DoCode"), "")

                ' The first matching doctor is taken. If the lookup returns no rows, indexing
                ' throws, the catch below logs the error, and the doctor box stays empty.
                docDto = DocBll.Retrieve(objCriteria)(0)
                txtDoctor.Value = StrConv(docDto.DocName, VbStrConv.ProperCase)

                ' The grid is bound to an empty table, so the page opens with no rows until a
                ' search is run.
                grdSurgery.DataSource = dtSurgery
                grdSurgery.DataBind()
            End If
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the grid for the doctor in hidDoctor, either with all surgeries (False) or with
    ''' favourites only (True). Save and paging read hidFav to reload in the same mode. It returns
    ''' True even when no doctor is set and nothing was loaded, and returns False only when an
    ''' exception occurs.
    ''' </summary>
    Private Function loadSurgeries(bFavourite As Boolean) As Boolean
        Dim dtSurgery As New DataTable
        ' Assigning the Boolean stores the text "True" or "False", which CBool in btSave_Click and
        ' grdSurgery_PageIndexChanging turns back into a Boolean.
        hidFav.Value = bFavourite
        Dim SurgeryRequestBLL As IPSurgeryRequestBLL = New IPSurgeryRequestBLL()

        Try
            If hidDoctor.Value <> "" Then

                dtSurgery = SurgeryRequestBLL.GetSurgeryNameByType("", txtSurgery.Value, Session("HoCode"), bFavourite, hidDoctor.Value)

                If dtSurgery.Rows.Count > 0 Then
                    ' hidHeight sets the page size only when its value is above 1. For example,
                    ' "15" gives 15 rows per page, while "" or "1" keeps the current PageSize.
                    If Val(hidHeight.Value) > 1 Then
                        grdSurgery.PageSize = Val(hidHeight.Value)
                    End If
                    grdSurgery.DataSource = dtSurgery
                    grdSurgery.DataBind()
                Else
                    grdSurgery.DataSource = dtSurgery
                    grdSurgery.DataBind()
                End If
            End If

            Return True
        Catch ex As Exception
            Dim objGen As GenFunction
            objGen = New GenFunction
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Error','Failed to Load Medicine.');")
            Return False

        End Try

    End Function

    Private Sub RunScript(Script As String)
        ' The key combines a timestamp with a random number. This keeps several scripts registered
        ' in one postback from sharing a key, because a registration with a duplicate key and type
        ' is ignored.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & CStr(Rnd(1500)), Script, True)
    End Sub

    Protected Sub btnSearch_Click(sender As Object, e As System.EventArgs) Handles btnSearch.ServerClick
        Dim dtSurgery As New DataTable

        ' Searching starts at the first page, so a shorter new result never opens on a page index
        ' past its end.
        grdSurgery.PageIndex = 0

        ' The check reads the visible doctor text, not hidDoctor. loadSurgeries makes its own
        ' check on hidDoctor.
        If txtDoctor.Value = "" Then
            grdSurgery.DataSource = dtSurgery
            grdSurgery.DataBind()
            txtDoctor.Focus()
            RunScript("ShowError('Warning','Select a doctor');")
            Exit Sub
        End If

        loadSurgeries(False)

    End Sub

    Protected Sub btSave_Click(sender As Object, e As System.EventArgs) Handles btSave.ServerClick
        ' The grid is reloaded after a successful save, so it shows the stored favourites in the
        ' current mode.
        If grdSurgery.Rows.Count > 0 Then
            If SaveFavourite() Then
                loadSurgeries(CBool(hidFav.Value))
                RunScript("ShowSuccess();")
            End If
        Else
            RunScript("ShowError('Warning','Nothing to Save');")
        End If
    End Sub

    Protected Sub btnCancel_Click(sender As Object, e As System.EventArgs) Handles btnCancel.ServerClick

        ' The doctor, the surgery filter and the grid are cleared. hidFav is left as it was.
        Dim dtSurgery As New DataTable
        txtDoctor.Value = ""
        hidDoctor.Value = ""

        txtSurgery.Value = ""
        hidSurgeryCode.Value = ""

        grdSurgery.DataSource = dtSurgery
        grdSurgery.DataBind()
        txtDoctor.Focus()

    End Sub

    ''' <summary>
    ''' Builds one entry for every row on the current grid page and passes the list to the business
    ''' layer. Rows on other pages are not included.
    ''' </summary>
    Public Function SaveFavourite() As Boolean
        Try
            Dim surgeryFav As SurgeryFavourite
            Dim chkMark As HtmlInputCheckBox

            Dim surgeryList As New List(Of SurgeryFavourite)
            Dim IpSurgeryReqBll As New IPSurgeryRequestBLL

            Dim rowIndex As Integer

            With grdSurgery
                For rowIndex = 0 To (grdSurgery.Rows.Count - 1)

                    surgeryFav = New SurgeryFavourite
                    chkMark = CType(.Rows(rowIndex).FindControl("chkMark"), HtmlInputCheckBox)


                    ' Unchecked rows are sent as well, with CStr giving "False". This lets a saved
                    ' favourite be removed by clearing its box.
                    surgeryFav.Favourite = CStr(chkMark.Checked)
                    surgeryFav.DoCode = hidDoctor.Value.Trim()
                    ' If a row has no chkMark or hidSurgeryCode control, the lookup fails, the
                    ' catch block runs and nothing is saved.
                    surgeryFav.srCode = CType(.Rows(rowIndex).FindControl("hidSurgeryCode"), HtmlInputHidden).Value.Trim()

                    surgeryList.Add(surgeryFav)

                Next
            End With

            IpSurgeryReqBll.SaveFavourite(surgeryList)
            Return True
        Catch ex As Exception
            Dim objGen As GenFunction
            objGen = New GenFunction

            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")

            RunScript("ShowError('Error','Failed to Save Surgery Favourite.');")
            Return False
        End Try


    End Function


    Protected Sub btnViewFavourites_ServerClick(sender As Object, e As System.EventArgs) Handles btnViewFavourites.ServerClick

        Dim dtSurgery As New DataTable

        ' The page index is reset so the favourites list opens on its first page.
        grdSurgery.PageIndex = 0
        If txtDoctor.Value = "" Then
            grdSurgery.DataSource = dtSurgery
            grdSurgery.DataBind()
            txtDoctor.Focus()
            RunScript("ShowError('Warning','Select a doctor');")
            Exit Sub
        End If

        loadSurgeries(True)
    End Sub

    Protected Sub grdSurgery_PageIndexChanging(sender As Object, e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdSurgery.PageIndexChanging
        ' The ticks on the current page are saved before moving, because the grid only holds the
        ' rows of one page. If saving fails, the grid stays on the same page.
        If SaveFavourite() Then
            grdSurgery.PageIndex = e.NewPageIndex
            loadSurgeries(CBool(hidFav.Value))
        End If
    End Sub


End Class
