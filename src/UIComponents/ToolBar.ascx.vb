''' <summary>The toolbar: a link for each button, kept across postbacks.</summary>
Public Class UIComponents_ToolBar
    Inherits UserControl

    Public Property ToolButtonList As List(Of ToolBarButton)
        Get
            ' The list lives in ViewState, so it survives postbacks without being rebuilt. It
            ' returns Nothing until it is first set.
            Return ViewState("ToolButtonList")
        End Get
        Set(ByVal value As List(Of ToolBarButton))
            ViewState("ToolButtonList") = value
        End Set
    End Property

    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        writer.Write("<div class='ToolBar'>")
        ' A list that was never set still renders an empty ToolBar div.
        If ToolButtonList IsNot Nothing Then
            For Each button As ToolBarButton In ToolButtonList
                ' Each link's id is "tb" plus ButtonId. For example, ButtonId 101 renders
                ' id='tb101'.
                writer.Write("<a class='ToolButton' id='tb" & button.ButtonId & "' href='" & button.ButtonUrl & "' title='" & button.ButtonTooltip & "'>" & button.ButtonCaption & "</a>")
            Next
        End If
        writer.Write("</div>")
    End Sub

End Class

''' <summary>
''' ViewState serializes ToolButtonList, so this type must stay serializable for postbacks to work.
''' </summary>
<Serializable()>
Public Class ToolBarButton
    Public Property ButtonCaption As String
    Public Property ButtonUrl As String
    Public Property ButtonId As String
    Public Property ButtonTooltip As String
End Class

Namespace ASP
    Public Class uicomponents_toolbar_ascx
        Inherits UIComponents_ToolBar
    End Class
End Namespace
