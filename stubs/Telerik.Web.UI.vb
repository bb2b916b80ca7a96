' Stand-in for Telerik's controls, which no registry serves: only what the page uses.
Namespace Telerik.Web.UI
    Public Class RadScriptManager
        Inherits System.Web.UI.Control
    End Class

    Public Class RadAjaxPanel
        Inherits System.Web.UI.WebControls.Panel
    End Class

    Public Class RadAjaxManager
        Inherits System.Web.UI.Control

        Public Sub Alert(message As String)
            Page.ClientScript.RegisterStartupScript(GetType(RadAjaxManager), message, "alert(" & System.Web.HttpUtility.JavaScriptStringEncode(message, True) & ");", True)
        End Sub
    End Class
End Namespace
