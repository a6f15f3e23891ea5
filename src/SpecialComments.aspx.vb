Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain

Imports System.Reflection

Partial Public Class EMR_SpecialComments
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        ' Only the first request checks the session, loads the stored comment and applies the edit
        ' lock. Postbacks skip all three.
        If Not IsPostBack Then


            Dim g As New GenFunction

            g.CheckSession()

            LoadComment()
            DisableControls()
        Else

            ' Every postback sets the hidden field to 1. The first request leaves it as rendered.
            hdnChanged.Value = "1"
        End If

    End Sub


    Private Function LoadComment() As Boolean

        Dim bizOpConsult As New OpConsultBLL
        Dim oDtoOpConsult As New OpConsultDto

        oDtoOpConsult.DoctorCode = Request("DoCode")
        oDtoOpConsult.VisitSlNo = Request("VisitNo")

        oDtoOpConsult.PatientNo = Request("pt_no")
        oDtoOpConsult.UserCode = Session("UserCode")

        ' Only the visit, patient and doctor values go to the lookup. The returned object replaces
        ' the one built above, so the UserCode set here is not carried on.
        oDtoOpConsult = bizOpConsult.GetOpConsultation(oDtoOpConsult.VisitSlNo, oDtoOpConsult.PatientNo, oDtoOpConsult.DoctorCode, "N")

        txtComp.Value = oDtoOpConsult.SpecialComments

        ' The comment box gets focus only when no comment is stored yet.
        If txtComp.Value = String.Empty Then
            txtComp.Focus()
        End If

        Return True

    End Function

    Private Sub DisableControls()
        Try

            Dim bizOpConsult As New OpConsultBLL
            ' When the consultation is not editable, a ready handler disables every input, select
            ' and textarea in the browser. If the check throws, the error is logged and the page
            ' stays editable.
            If Not bizOpConsult.IsEditable(Request("VisitNo"), Request("pt_no"), Request("DoCode")) Then
                Me.RunScript("$(document).ready(function() {    $('input, select,  textarea').attr('disabled','disabled'); });")
            End If
        Catch ex As Exception
            Dim g As New GenFunction
            g.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


    Private Sub RunScript(Script As String)
        ' The key joins the current second with a random number. This lets several blocks
        ' registered in one request, as in btSave_Click, avoid sharing a type and key pair, which
        ' ScriptManager would ignore.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
    End Sub

    Public Function Save() As Boolean

        Dim oDtoOpConsult As New OpConsultDto
        Dim bizOpConsult As New OpConsultBLL
        Dim g As New GenFunction

        oDtoOpConsult.DoctorCode = Request("DoCode")
        oDtoOpConsult.VisitSlNo = Request("VisitNo")

        oDtoOpConsult.PatientNo = Request("pt_no")
        oDtoOpConsult.UserCode = Session("UserCode")

        Try


            oDtoOpConsult = bizOpConsult.GetOpConsultation(oDtoOpConsult.VisitSlNo, oDtoOpConsult.PatientNo, oDtoOpConsult.DoctorCode, "N")
            ' The edit check is repeated on the server, so a post from a locked page still fails
            ' and is logged.
            If Not bizOpConsult.IsEditable(oDtoOpConsult.VisitSlNo, oDtoOpConsult.PatientNo, oDtoOpConsult.DoctorCode) Then Throw New System.Exception("Consultation is not editable")

            ' An OpnKey of 0 takes the create path: a record is saved first, then updated with the
            ' comment.
            If oDtoOpConsult.OpnKey = 0 Then
                Dim VisitDate As Date
                ' VisitDate must parse in the dd/MM/yyyy pattern, otherwise nothing is saved.
                If Not g.ConvertToDate(Request("VisitDate"), VisitDate, "dd/MM/yyyy") Then
                    Throw New System.Exception("Invalid Visit Date")
                Else

                    ' The identifiers are set again because the reloaded object replaced the one
                    ' filled from the request.
                    oDtoOpConsult.DoctorCode = Request("DoCode")
                    oDtoOpConsult.VisitSlNo = Request("VisitNo")

                    oDtoOpConsult.PatientNo = Request("pt_no")
                    oDtoOpConsult.UserCode = Session("UserCode")

                    oDtoOpConsult.VisitDate = VisitDate
                    oDtoOpConsult = bizOpConsult.Save(oDtoOpConsult)

                    oDtoOpConsult.SpecialComments = txtComp.Value
                    bizOpConsult.Update(oDtoOpConsult)
                    Me.RunScript("$('#btSave').removeAttr('disabled');ShowSuccess();")
                End If
            Else
                oDtoOpConsult.SpecialComments = txtComp.Value
                bizOpConsult.Update(oDtoOpConsult)
                Me.RunScript("$('#btSave').removeAttr('disabled');ShowSuccess();")
            End If
            Return True
        Catch ex As Exception
            ' A failure logs the method name and URL and shows an error in the browser. Returning
            ' False keeps btSave_Click from closing the window.
            g.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Me.RunScript("ShowError('Error','Failed to save Data');")
            Return False
        End Try



    End Function

    Protected Sub btSave_Click(sender As Object, e As System.EventArgs) Handles btSave.Click

        ' Blank or whitespace-only text trims to length 0 and gets a warning instead of a save.
        If txtComp.Value.Trim.Length > 0 Then

            ' AndAlso means the window closes only after a successful save on a request with
            ' SinglePage=Y.
            If Save() AndAlso Request("SinglePage") = "Y" Then
                Me.RunScript("CloseWindow();")
            End If
        Else
            Me.RunScript("ShowError('Warning','Enter Comment');")
            Me.RunScript("$('#txtComp').focus();")
            Me.RunScript("$('#btSave').removeAttr('disabled');")

        End If

    End Sub

End Class
