Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Drawing
Imports jalmenia.net.FormDatabase

Public Class _Default
    Inherits Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    Private Sub InitializeComponent()
        AddHandler Me.Load, AddressOf Page_Load
    End Sub

    'NOTE: The following placeholder declarations are required by the Web Form Designer
    'Do not modify them using the code editor.
    Protected tblMain As Table
    Protected lblHeader As Label

    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        MyBase.OnInit(e)
    End Sub

#End Region

    Private _IsInitialized As Boolean
    Private firstForm As IForm

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Builds the page at most once per page instance. If tblMain is missing, nothing is
        ' added.
        If (tblMain Is Nothing) OrElse _IsInitialized Then Return

        _IsInitialized = True
        Dim server As New FormServer
        Dim group As IGroup
        ' If the project is not found, the table gets no row and no message is shown.
        Dim project As IProject = server.GetProject(Settings.ProjectName)

        If project IsNot Nothing Then
            Dim tableRow As New TableRow
            tableRow.VerticalAlign = VerticalAlign.Top

            Dim cell As New TableCell

            ' ################## add form tree
            cell.Width = New Unit(200, UnitType.Point)
            Dim treeDiv As HtmlGenericControl
            Dim treeNodeDiv As HtmlGenericControl

            ' (0) add root node <project>
            treeDiv = New HtmlGenericControl("div")
            treeDiv.Attributes.Add("class", "RootNode")
            treeDiv.InnerText = Settings.ProjectName

            project.Groups.Sort()

            ' (1) add all groups of the project, and all forms of the groups
            group = project.Groups.First
            While group IsNot Nothing
                group.Forms.Sort()

                treeNodeDiv = New HtmlGenericControl("div")
                treeNodeDiv.Attributes.Add("class", "TreeNode")
                ' A group node is added even when none of its forms are enabled.
                treeNodeDiv.InnerText = group.Name
                AddFormToFormTree(treeNodeDiv, group.Forms.First)
                treeDiv.Controls.Add(treeNodeDiv)

                group = group.Next
            End While

            project.Forms.Sort()

            ' (2) add all forms of project
            AddFormToFormTree(treeDiv, project.Forms.First)

            cell.Controls.Add(treeDiv)

            tableRow.Cells.Add(cell)

            ' ################## add web loader
            cell = New TableCell()
            Dim loader As New WebLoader
            loader.DebugLevel = 1
            ' The swf receives the project name as formDatabaseName.
            loader.FormDatabaseName = Settings.ProjectName()
            loader.WebLoaderUrl = Settings.WebLoaderUrl
            ' This must match the GetFormSwf web method name.
            loader.FormWsdlOperation = "GetFormSwf"
            ' With no enabled form, the loader keeps its defaults: form name "none", size 0x0
            ' and the default service path.
            If firstForm IsNot Nothing Then
                loader.FormName = firstForm.Name
                loader.FormSize = firstForm.Size
                loader.FormWsdl = Settings.FormServer()
            End If

            cell.Controls.Add(loader)

            tableRow.Cells.Add(cell)

            tblMain.Rows.Add(tableRow)
        End If
    End Sub

    Private Sub AddFormToFormTree(ByVal parentTreeDivControl As HtmlGenericControl, ByVal form As IForm)
        ' Walks a sibling chain through Next. A form that is not enabled is skipped together
        ' with all its child forms.
        Do While form IsNot Nothing
            If form.WebLoaderEnabled Then
                ' The first enabled form met in depth-first order becomes the one shown
                ' initially.
                If firstForm Is Nothing Then firstForm = form

                Dim treeNodeDiv As New HtmlGenericControl("div")
                Dim anchor As New HtmlAnchor
                ' FullName is escaped as a script string, then for the URL, which the browser
                ' decodes before it runs the script. For example, FullName F at 400x300 gives
                ' javascript:UpdateWebLoader('F', 400, 300);
                Dim href As String = String.Format("javascript:UpdateWebLoader('{0}', {1}, {2});", Uri.EscapeDataString(HttpUtility.JavaScriptStringEncode(form.FullName)), form.Size.Width, form.Size.Height)
                anchor.HRef = href
                ' The tree shows Name, but the script receives FullName.
                anchor.Title = form.Name
                anchor.InnerText = form.Name
                treeNodeDiv.Attributes.Add("class", "TreeNode")
                treeNodeDiv.Controls.Add(anchor)

                parentTreeDivControl.Controls.Add(treeNodeDiv)

                ' recursive, child nodes
                AddFormToFormTree(treeNodeDiv, form.ChildForms.First)
            End If

            form = form.Next
        Loop
    End Sub
End Class
