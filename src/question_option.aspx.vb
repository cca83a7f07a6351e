' Code-behind for a page that lists, adds, edits and deletes the answer options of one question,
' chosen by the QDDID query-string value. Every query goes through the shared CDBUtil helper and
' one MySQL connection opened in Page_Load, so every handler depends on Page_Load having run
' first. ViewReport reloads the grid after each change, and RowDataBound sets the row index that
' RowCommand uses to look up the OptionID. Edit mode is kept across postbacks by the visibility of
' the three buttons and by the OptionID in the hidden field.
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Imports POSMySQL.POSControl
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports System.Drawing

Public Class Questions_Question_Option
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    ''' <summary>
    ''' Holds the OptionID chosen by the cmEdit command so that btUpdateOption_Click knows which row
    ''' to update on the next postback.
    ''' </summary>
    Protected WithEvents hdOptionID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager
    Protected WithEvents lbQuestionHeader As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbQDDName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents RequiredFieldValidator1 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents txtOptionName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btAddOption As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btUpdateOption As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Result As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents ErrMsg As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Dim objDB As New CDBUtil
    Dim objCnn As New MySqlConnection
    ''' <summary>
    ''' Row counter for one request. RowDataBound gives it to each data row's links as
    ''' CommandArgument, so the first bound row gets "0", the second "1", and so on, matching the
    ''' positions in Result.DataKeys.
    ''' </summary>
    Private Index As Integer = 0

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If User.Identity.IsAuthenticated <= 0 Then
            ' Response.Redirect(url) ends the response, so code below this runs only when StaffID
            ' is positive.
            If Session("StaffID") <= 0 Then ' Force Clear Session
                Response.Redirect("../Logout.aspx")
            End If
            objCnn = objDB.EstablishConnection
            ' On a postback the grid is rebuilt from view state, and only the handlers that change
            ' data call ViewReport again.
            If Not IsPostBack Then
                ViewReport()
            End If

            ' The query string is checked with IsNumeric before being placed in the SQL text, so
            ' the header label is filled only for a numeric QDDID.
            If Not Request.QueryString("QDDID") Is Nothing And IsNumeric(Request.QueryString("QDDID")) Then
                Dim objDTB As New DataTable
                objDTB = objDB.List("SELECT * FROM QuestionDefineData WHERE QDDID=" & Request.QueryString("QDDID"), objCnn)
                If Page.IsPostBack = False Then
                    If IsDBNull(objDTB.Rows(0).Item("QDDName")) = False Then
                        lbQDDName.Text = objDTB.Rows(0).Item("QDDName")
                    End If
                End If
            End If

        End If
    End Sub

    Protected Sub btAddOption_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btAddOption.Click

        Try

            ' The limit is checked before inserting, so a question with 8 options gets only the
            ' alert and no new row.
            If CanAddQuestionDefineOption() = True Then
                ' Backslashes and single quotes are doubled so that the typed name stays inside
                ' the MySQL string literal. The QDDID goes through SafeID, which gives "0" for
                ' anything that is not a whole number.
                objDB.List("INSERT INTO QuestionDefineOption(QDDID,OptionName)VALUES(" & SafeID(Request.QueryString("QDDID")) & ",'" & txtOptionName.Text.Replace("\", "\\").Replace("'", "''") & "')", objCnn)
                txtOptionName.Text = ""
                ViewReport()
            Else
                ScriptManager.RegisterStartupScript(Page, GetType(String), "Test", "<script>alert('อนุญาตให้สร้างรายการคำถามหน้าร้าน ได้ไม่เกิน 8 คำถาม')</script>", False)
            End If

        Catch ex As Exception
            ErrMsg.InnerHtml = HttpUtility.HtmlEncode(ex.ToString)
        End Try

    End Sub

    Sub ViewReport()
        Dim objDTB As New DataTable
        ' Shows an empty-result row instead of an empty grid, so the page still renders a visible
        ' grid when the question has no options.
        objDTB = objDB.List("SELECT * FROM QuestionDefineOption WHERE QDDID=" & SafeID(Request.QueryString("QDDID")), objCnn)
        objDTB.TableName = "QuestionDefineOption"

        If objDTB.Rows.Count > 0 Then
            Result.DataSource = objDTB
            Result.DataBind()
        Else
            ShowNoResultFound(objDTB, Result)
        End If
    End Sub
    Protected Sub Result_PageIndexChanging(sender As Object, e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles Result.PageIndexChanging

    End Sub

    Protected Sub Result_RowCommand(sender As Object, e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles Result.RowCommand
        If e.CommandName = "cmDelete" Then
            Try
                ' CommandArgument is the Index value set in RowDataBound, so it selects the
                ' matching DataKeys entry, whose value is the OptionID.
                Dim OptionID As Integer = CInt(Result.DataKeys(Integer.Parse(e.CommandArgument.ToString())).Value.ToString())
                objDB.sqlExecute("DELETE FROM QuestionDefineOption WHERE OptionID=" & OptionID, objCnn)

                ViewReport()
                ' After a delete the form returns to add mode, discarding any edit that was in
                ' progress.
                btUpdateOption.Visible = False
                btCancel.Visible = False
                btAddOption.Visible = True
                txtOptionName.Text = ""
            Catch ex As Exception
                ErrMsg.InnerHtml = HttpUtility.HtmlEncode(ex.ToString)
            End Try

        ElseIf e.CommandName = "cmEdit" Then
            Try
                Dim OptionID As Integer = CInt(Result.DataKeys(Integer.Parse(e.CommandArgument.ToString())).Value.ToString())
                Dim objDTB As New DataTable
                ' Filtering on both QDDID and OptionID means only an option that belongs to the
                ' current question is loaded into the form.
                objDTB = objDB.List("SELECT * FROM QuestionDefineOption WHERE QDDID=" & SafeID(Request.QueryString("QDDID")) & " AND OptionID=" & OptionID, objCnn)
                If IsDBNull(objDTB.Rows(0).Item("OptionName")) = False Then
                    txtOptionName.Text = objDTB.Rows(0).Item("OptionName")
                End If
                btUpdateOption.Visible = True
                btCancel.Visible = True
                btAddOption.Visible = False
                hdOptionID.Value = OptionID
            Catch ex As Exception

            End Try
        End If

    End Sub

    Protected Sub Result_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles Result.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then

            ' The blank row added by ShowNoResultFound has a null OptionID, so it is skipped and
            ' gets no links or click script.
            If IsDBNull(DataBinder.Eval(e.Row.DataItem, "OptionID")) = False Then

                Dim lnkDelete As LinkButton

                lnkDelete = CType(e.Row.Cells(0).FindControl("lnkDelete"), LinkButton)
                ' The option name is JavaScript-encoded, so quotes in it cannot break the
                ' confirm() text before the delete postback happens.
                lnkDelete.Attributes.Add("OnClick", "javascript:return confirm('คุณต้องการลบคำถาม  : " + HttpUtility.JavaScriptStringEncode(Convert.ToString(DataBinder.Eval(e.Row.DataItem, "OptionName"))) & " ใช้หรือไม่')")

                Dim lnkEdit As LinkButton
                lnkEdit = CType(e.Row.Cells(0).FindControl("lnkEdit"), LinkButton)
                e.Row.Attributes("OnClick") = String.Format("javascript:SelectRow(this, {0});", e.Row.RowIndex)

                lnkDelete.CommandArgument = Index.ToString()
                lnkEdit.CommandArgument = Index.ToString()
                Index = Index + 1

            End If
        End If
    End Sub

    Protected Sub btUpdateOption_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btUpdateOption.Click
        Try
            ' Uses the OptionID kept in hdOptionID. Through SafeID, an empty or non-numeric value
            ' becomes 0.
            objDB.sqlExecute("UPDATE QuestionDefineOption SET OptionName='" & txtOptionName.Text.Replace("\", "\\").Replace("'", "''") & "' WHERE OptionID=" & SafeID(hdOptionID.Value), objCnn)

            ViewReport()
            btUpdateOption.Visible = False
            btCancel.Visible = False
            btAddOption.Visible = True
            txtOptionName.Text = ""

        Catch ex As Exception
            ErrMsg.InnerHtml = HttpUtility.HtmlEncode(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Only restores add mode; nothing is written to the database.
    ''' </summary>
    Protected Sub btCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btCancel.Click
        btUpdateOption.Visible = False
        btCancel.Visible = False
        btAddOption.Visible = True
        txtOptionName.Text = ""

    End Sub

    ''' <summary>
    ''' Changes the caller's DataTable by adding an empty row, which makes the GridView render one
    ''' row. That row's cells are then replaced by a single red cell spanning all the declared
    ''' columns.
    ''' </summary>
    Private Sub ShowNoResultFound(ByVal source As DataTable, ByVal gv As GridView)

        source.Rows.Add(source.NewRow()) ' create a new blank row to the DataTable
        ' Bind the DataTable which contain a blank row to the GridView
        gv.DataSource = source
        gv.DataBind()
        ' Get the total number of columns in the GridView to know what the Column Span should be
        Dim columnsCount As Integer = gv.Columns.Count
        gv.Rows(0).Cells.Clear() ' clear all the cells in the row
        gv.Rows(0).Cells.Add(New TableCell()) ' add a new blank cell
        gv.Rows(0).Cells(0).ColumnSpan = columnsCount ' set the column span to the new added cell
        ' You can set the styles here
        gv.Rows(0).Cells(0).HorizontalAlign = HorizontalAlign.Center
        gv.Rows(0).Cells(0).ForeColor = Drawing.Color.Red
        ' set the text
        gv.Rows(0).Cells(0).Text = "NO RESULT FOUND!"
    End Sub

    ''' <summary>
    ''' Counts the options stored for the current QDDID. With 7 stored it returns True, and with 8
    ''' or more it returns False.
    ''' </summary>
    Function CanAddQuestionDefineOption() As Boolean
        Dim objDTB As New DataTable
        Dim TotalCount As Integer = 0
        objDTB = objDB.List("SELECT COUNT(QDDID)As Amount From QuestionDefineOption WHERE QDDID=" & SafeID(Request.QueryString("QDDID")), objCnn)
        If IsDBNull(objDTB.Rows(0).Item("Amount")) = False Then
            TotalCount = objDTB.Rows(0).Item("Amount")
        End If
        If TotalCount < 8 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Long.TryParse leaves ID at 0 on failure, so "42" gives "42" and "12abc" or Nothing gives
    ''' "0". Only digits can therefore reach the SQL text.
    ''' </summary>
    Private Function SafeID(ByVal Value As String) As String
        Dim ID As Long = 0
        Long.TryParse(Value, ID)
        Return ID.ToString()
    End Function
End Class
