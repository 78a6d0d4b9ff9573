Imports System
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class _Default
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Each control field is bound by ASP.NET to the markup control with the same ID, so renaming a
    ''' field without changing the markup leaves it Nothing at run time. WithEvents lets methods
    ''' handle the control's events through Handles clauses.
    ''' </summary>
    Protected WithEvents vers As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' A Panel renders as a container, and when its Visible is False none of its child controls are
    ''' rendered to the response.
    ''' </summary>
    Protected WithEvents Panel10 As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' Each HtmlAnchor field maps to an anchor marked runat="server", so its HRef and visibility
    ''' can be set in server code before rendering.
    ''' </summary>
    Protected WithEvents A1 As System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents loginLink As System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents Panel1 As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' A DropDownList keeps its items and selection across postbacks through view state, so
    ''' SelectedValue read on a postback reflects the user's choice.
    ''' </summary>
    Protected WithEvents DropDownList1 As System.Web.UI.WebControls.DropDownList
    Protected WithEvents DropDownList3 As System.Web.UI.WebControls.DropDownList
    Protected WithEvents DropDownList2 As System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' A SqlDataSource opens and closes its own connection for each select, so the page holds no
    ''' connection object of its own.
    ''' </summary>
    Protected WithEvents SqlDataSource4 As System.Web.UI.WebControls.SqlDataSource
    ''' <summary>
    ''' A GridView renders one row per record returned by its data source, and with no records it
    ''' shows only its EmptyDataText or EmptyDataTemplate, if set.
    ''' </summary>
    Protected WithEvents GridView1 As System.Web.UI.WebControls.GridView
    Protected WithEvents SqlDataSource1 As System.Web.UI.WebControls.SqlDataSource
    Protected WithEvents GridView2 As System.Web.UI.WebControls.GridView
    Protected WithEvents SqlDataSource2 As System.Web.UI.WebControls.SqlDataSource
    Protected WithEvents GridView3 As System.Web.UI.WebControls.GridView
    Protected WithEvents SqlDataSource3 As System.Web.UI.WebControls.SqlDataSource
    Protected WithEvents Panel3 As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' A Label writes its Text into the page as given, without HTML encoding, so any markup in a
    ''' value assigned to these labels is rendered as markup.
    ''' </summary>
    Protected WithEvents Nomervx As System.Web.UI.WebControls.Label
    Protected WithEvents Datvx As System.Web.UI.WebControls.Label
    Protected WithEvents Nositvx As System.Web.UI.WebControls.Label
    Protected WithEvents Tipvx As System.Web.UI.WebControls.Label
    Protected WithEvents Otprvx As System.Web.UI.WebControls.Label
    Protected WithEvents Nishvx As System.Web.UI.WebControls.Label
    Protected WithEvents Datishvx As System.Web.UI.WebControls.Label
    Protected WithEvents Polvx As System.Web.UI.WebControls.Label
    Protected WithEvents Dop5vx As System.Web.UI.WebControls.Label
    Protected WithEvents Temavx As System.Web.UI.WebControls.Label
    Protected WithEvents Dop6vx As System.Web.UI.WebControls.Label
    Protected WithEvents Dapovx As System.Web.UI.WebControls.Label
    Protected WithEvents Dresolvx As System.Web.UI.WebControls.Label
    Protected WithEvents Dop4vx As System.Web.UI.WebControls.Label
    Protected WithEvents Nashinvx As System.Web.UI.WebControls.Label
    Protected WithEvents Nashdatvx As System.Web.UI.WebControls.Label
    Protected WithEvents Dkkvx As System.Web.UI.WebControls.Label
    Protected WithEvents Ktrvx As System.Web.UI.WebControls.Label
    Protected WithEvents Periodvx As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' ASP.NET builds the page through a parameterless constructor, so this constructor must stay
    ''' parameterless.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
