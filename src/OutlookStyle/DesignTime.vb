Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design

' Design-time support named by the Designer and Editor attributes of NavPage and OutlookPanel;
' they take the framework's standard behaviour.

''' <summary> Lets controls be dropped onto a NavPage in the designer </summary>
Friend Class NavPageDesigner
    Inherits ScrollableControlDesigner
End Class

''' <summary> Lets NavPages be added to an OutlookPanel in the designer </summary>
Friend Class OutlookPanelDesigner
    Inherits ParentControlDesigner
End Class

''' <summary> Edits OutlookPanel.NavPages; the items it creates are NavPages </summary>
Friend Class NavPageCollectionEditor
    Inherits CollectionEditor

    Public Sub New(type As Type)
        MyBase.New(type)
    End Sub

    Protected Overrides Function CreateCollectionItemType() As Type
        Return GetType(NavPage)
    End Function
End Class
