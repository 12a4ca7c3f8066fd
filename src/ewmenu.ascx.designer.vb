Option Strict On
Option Explicit On

Partial Public Class _ewmenu

    '''<summary>
    ''' hMenu control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hMenu As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
