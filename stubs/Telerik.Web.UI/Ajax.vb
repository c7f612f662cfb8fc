' Stand-in for Telerik UI for ASP.NET AJAX: the script manager, code block, AJAX panel and AJAX
' manager, and SkinRegistrar. Postbacks are always full page postbacks.

Namespace Telerik.Web

    Public NotInheritable Class SkinRegistrar

        Private Sub New()
        End Sub

        Public Shared Function GetWebResourceUrl(page As Page, type As Type, resourceName As String) As String
            Return page.ClientScript.GetWebResourceUrl(type, resourceName)
        End Function

    End Class

End Namespace

Namespace Telerik.Web.UI

    ''' <summary>
    ''' A plain ScriptManager, so that ScriptManager.RegisterStartupScript works as usual.
    ''' </summary>
    Public Class RadScriptManager
        Inherits System.Web.UI.ScriptManager
    End Class

    ''' <summary>
    ''' Renders only through the render delegate that the page sets on it.
    ''' </summary>
    Public Class RadCodeBlock
        Inherits Control
    End Class

    ''' <summary>
    ''' A div with the panel's CssClass, Width and Height around its content.
    ''' </summary>
    Public Class RadAjaxPanel
        Inherits Panel
    End Class

    ''' <summary>
    ''' Keeps its settings, which do nothing here. A postback aimed at it raises AjaxRequest.
    ''' </summary>
    Public Class RadAjaxManager
        Inherits WebControl
        Implements IPostBackEventHandler

        Private ReadOnly _ajaxSettings As New AjaxSettingsCollection()
        Private ReadOnly _clientEvents As New AjaxClientEvents()
        Private _alertCount As Integer

        Public Event AjaxRequest As EventHandler(Of AjaxRequestEventArgs)

        Public ReadOnly Property AjaxSettings As AjaxSettingsCollection
            Get
                Return _ajaxSettings
            End Get
        End Property

        Public ReadOnly Property ClientEvents As AjaxClientEvents
            Get
                Return _clientEvents
            End Get
        End Property

        ''' <summary>
        ''' Shows the text in a browser alert once the response has loaded.
        ''' </summary>
        Public Sub Alert(text As String)
            _alertCount += 1
            Dim script As String = "alert(" & HttpUtility.JavaScriptStringEncode(text, True) & ");"
            ScriptManager.RegisterStartupScript(Page, GetType(RadAjaxManager), "RadAjaxManagerAlert" & _alertCount, script, True)
        End Sub

        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            RaiseEvent AjaxRequest(Me, New AjaxRequestEventArgs(eventArgument))
        End Sub

        Protected Overrides Sub Render(writer As HtmlTextWriter)
        End Sub

    End Class

    Public Class AjaxRequestEventArgs
        Inherits EventArgs

        Public Sub New(argument As String)
            Me.Argument = argument
        End Sub

        Public ReadOnly Property Argument As String
    End Class

    Public Class AjaxClientEvents
        Public Property OnRequestStart As String = ""
    End Class

    Public Class AjaxSetting
        Public Property AjaxControlID As String = ""
        Public ReadOnly Property UpdatedControls As New AjaxUpdatedControlsCollection()
    End Class

    Public Class AjaxSettingsCollection
        Inherits Collection(Of AjaxSetting)
    End Class

    Public Class AjaxUpdatedControl
        Public Property ControlID As String = ""
        Public Property UpdatePanelRenderMode As UpdatePanelRenderMode = UpdatePanelRenderMode.Block
    End Class

    Public Class AjaxUpdatedControlsCollection
        Inherits Collection(Of AjaxUpdatedControl)
    End Class

End Namespace
