''' <summary>
''' A user control class that adds nothing to System.Web.UI.UserControl.
''' </summary>
Public Class UserControl_Footer
    Inherits System.Web.UI.UserControl

End Class
