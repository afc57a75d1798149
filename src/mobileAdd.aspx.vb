' A mobile page for adding a blog entry. On the first request it fills the category list from
' tblCategories. On save it inserts the entry into tblBlog, reads back the new row's identity, and
' writes one tblBlogCatLinks row for each category ID in the selected value, then switches to a
' confirmation form. Each database method opens its own connection from the conStringBlog app
' setting and closes it itself. Form1 holds the entry fields, and Form2 shows the message and a
' command that returns to Form1.
Imports System.Web.UI.MobileControls
Imports System.Data.OleDb
Imports system.configuration

Public Class mobileAdd
    Inherits System.Web.UI.MobileControls.MobilePage

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents txtTitle As System.Web.UI.MobileControls.TextBox
    Protected WithEvents RequiredFieldValidator1 As System.Web.UI.MobileControls.RequiredFieldValidator
    Protected WithEvents txtDescription As System.Web.UI.MobileControls.TextBox
    Protected WithEvents slstCategories As System.Web.UI.MobileControls.SelectionList
    Protected WithEvents RequiredFieldValidator2 As System.Web.UI.MobileControls.RequiredFieldValidator
    Protected WithEvents cmdSave As System.Web.UI.MobileControls.Command
    Protected WithEvents txtvMessage As System.Web.UI.MobileControls.TextView
    Protected WithEvents cmdBack2 As System.Web.UI.MobileControls.Command
    Protected WithEvents Form2 As System.Web.UI.MobileControls.Form
    Protected WithEvents Form1 As System.Web.UI.MobileControls.Form

    'NOTE: Do not remove the following line.
    'Do not modify or move this code.

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Categories are bound only on the first request, so a postback does not rebind the list
        ' before cmdSave_Click reads the user's selection.
        If Not IsPostBack Then
            Call PopulateCategories()
        End If
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim strTitle As String
        Dim strDescription As String
        Dim strCategories As String

        ' Command raises Click after validating, so a failed validator must stop the save here.
        If Not IsValid Then Exit Sub

        strTitle = txtTitle.Text
        strDescription = txtDescription.Text
        ' InsertBlog splits this value on ';' and parses each piece as an integer category ID, so
        ' a value of "3" gives one link row for category 3.
        strCategories = slstCategories.Selection.Value

        Call InsertBlog(strTitle, strDescription, strCategories)

        ' The form switch happens only after InsertBlog has returned, so the message appears only
        ' once the rows are written.
        ActiveForm = Form2
        txtvMessage.Text = "保存しました!"
    End Sub

    Private Sub cmdBack2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBack2.Click
        ' The text boxes are cleared so the next entry starts empty, while the category selection
        ' is left as it was.
        txtTitle.Text = ""
        txtDescription.Text = ""

        ActiveForm = Form1
    End Sub

    Public Sub PopulateCategories()
        Dim strSQL As String
        Dim strConnection As String
        Dim objConnection As System.Data.OleDb.OleDbConnection
        Dim objCommand As System.Data.OleDb.OleDbCommand

        strSQL = "SELECT * FROM tblCategories ORDER BY CategoryID"
        strConnection = configurationsettings.appsettings("conStringBlog")
        objConnection = New System.Data.OleDb.OleDbConnection(strConnection)
        objCommand = New System.Data.OleDb.OleDbCommand(strSQL, objConnection)

        objConnection.Open()
        ' DataBind must run before Close because the reader streams from the still-open
        ' connection.
        slstCategories.DataSource = objCommand.ExecuteReader()
        slstCategories.DataBind()
        objConnection.Close()
    End Sub

    Public Function InsertBlog(ByVal strTitle As String, ByVal strDescription As String, ByVal strCategories As String) As Integer
        Dim strSQL As String
        Dim strConnection As String
        Dim objConnection As System.Data.OleDb.OleDbConnection
        Dim objCommand As System.Data.OleDb.OleDbCommand
        Dim intResult As Integer
        Dim intNewBlogId As Integer
        Dim arrCategories() As String
        Dim i As Integer

        ' OleDb binds parameters by position rather than name, so the Add order below must match
        ' the placeholder order in the SQL.
        strSQL = "INSERT INTO tblBlog (Title, Description) VALUES(@Title, @Description)"
        strConnection = configurationsettings.appsettings("conStringBlog")
        objConnection = New System.Data.OleDb.OleDbConnection(strConnection)
        objCommand = New System.Data.OleDb.OleDbCommand(strSQL, objConnection)

        objCommand.Parameters.Add("@Title", strTitle)
        objCommand.Parameters.Add("@Description", strDescription)

        objConnection.Open()
        Try
            intResult = objCommand.ExecuteNonQuery()

            ' Determine the ID of the new record so that we can
            ' correctly insert the category link record.
            objCommand.CommandText = "SELECT @@IDENTITY"
            intNewBlogId = Integer.Parse(CStr(objCommand.ExecuteScalar()))
        Finally
            objConnection.Close()
        End Try

        ' Explode the categories into an array of categories.
        arrCategories = strCategories.Split(";"c)

        ' Create a blog-category link record for each category
        ' selected.
        For i = 0 To arrCategories.Length - 1
            ' Each link is written through a separate connection after the entry's connection has
            ' closed, so the entry row already exists if a link insert throws.
            InsertBlogCatLink(intNewBlogId, Integer.Parse(arrCategories(i)))
        Next

        ' The row count comes from the tblBlog insert alone and does not include the link rows.
        Return intResult
    End Function

    Public Function InsertBlogCatLink(ByVal intBlogID As Integer, ByVal intCategoryID As Integer) As Integer
        Dim strSQL As String
        Dim strConnection As String
        Dim objConnection As System.Data.OleDb.OleDbConnection
        Dim objCommand As System.Data.OleDb.OleDbCommand
        Dim intResult As Integer

        strSQL = "INSERT INTO tblBlogCatLinks (BlogID, CategoryID) VALUES(@BlogID, @CategoryID)"
        strConnection = configurationsettings.appsettings("conStringBlog")
        objConnection = New System.Data.OleDb.OleDbConnection(strConnection)
        objCommand = New System.Data.OleDb.OleDbCommand(strSQL, objConnection)

        ' The parameters are positional, so BlogID must be added before CategoryID to match the
        ' VALUES order.
        objCommand.Parameters.Add("@BlogID", intBlogID)
        objCommand.Parameters.Add("@CategoryID", intCategoryID)

        objConnection.Open()
        Try
            intResult = objCommand.ExecuteNonQuery()
        Finally
            ' Finally closes the connection even when ExecuteNonQuery throws, and the exception
            ' still reaches the caller.
            objConnection.Close()
        End Try

        Return intResult
    End Function

End Class
