' Stand-in for the AJAX controls of the commercial Telerik.Web.UI suite, which no registry here serves.
' It holds only what the page's markup and code use. The AJAX settings are accepted and do nothing,
' so every request is a full postback.

''' <summary>
''' Holds script in the page head. Its content renders as it is.
''' </summary>
Public Class RadCodeBlock
    Inherits Control
End Class

''' <summary>
''' The page's script manager, a plain ScriptManager.
''' </summary>
Public Class RadScriptManager
    Inherits ScriptManager
End Class

''' <summary>
''' Lists which controls each postback updates. Renders nothing.
''' </summary>
<ParseChildren(True), PersistChildren(False)>
Public Class RadAjaxManager
    Inherits Control

    Public Property AsyncPostBackTimeout As Integer

    <PersistenceMode(PersistenceMode.InnerProperty)>
    Public ReadOnly Property AjaxSettings As New List(Of AjaxSetting)

    <PersistenceMode(PersistenceMode.InnerProperty)>
    Public ReadOnly Property ClientEvents As New ClientEvents

End Class

<ParseChildren(True)>
Public Class AjaxSetting

    Public Property AjaxControlID As String

    <PersistenceMode(PersistenceMode.InnerProperty)>
    Public ReadOnly Property UpdatedControls As New List(Of AjaxUpdatedControl)

End Class

Public Class AjaxUpdatedControl

    Public Property ControlID As String

End Class

Public Class ClientEvents
End Class

''' <summary>
''' A plain panel. It is no naming container, so the ids inside it stay as the page's script names them.
''' </summary>
Public Class RadAjaxPanel
    Inherits Panel
End Class
