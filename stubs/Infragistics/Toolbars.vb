' Stand-in for the Infragistics WinForms toolbars manager (Infragistics.Win.UltraWinToolbars): shows each
' toolbar's tools as buttons of a ToolStrip in the form's top dock area and raises ToolClick with the tool.

Namespace Infragistics.Win.UltraWinToolbars
    Public Enum DockedPosition
        Left
        Right
        Top
        Bottom
    End Enum

    Public Enum ToolDisplayStyle
        [Default]
        ImageOnlyOnToolbars
    End Enum

    Public Enum MiniToolbarAutoShow
        Never
    End Enum

    Public Class AppearanceHolder
        Public Property Appearance As Appearance
    End Class

    ''' <summary>Caption, image and display style shared by all instances of a tool with the same Key.</summary>
    Public Class SharedProps
        Public Property Caption As String
        Public ReadOnly Property AppearancesSmall As New AppearanceHolder
        Public Property DisplayStyle As ToolDisplayStyle
    End Class

    Public MustInherit Class ToolBase
        Inherits Global.Infragistics.Shared.KeyedItem

        Protected Sub New(key As String)
            MyBase.New(key)
        End Sub

        Public ReadOnly Property SharedPropsInternal As New SharedProps
        Public Property ForceApplyResources As String
    End Class

    Public Class ButtonTool
        Inherits ToolBase

        Public Sub New(key As String)
            MyBase.New(key)
        End Sub
    End Class

    Public Class ControlContainerTool
        Inherits ToolBase

        Public Sub New(key As String)
            MyBase.New(key)
        End Sub
    End Class

    Public Class UltraToolbar
        Inherits Global.Infragistics.Shared.KeyedItem

        Public Sub New(key As String)
            MyBase.New(key)
        End Sub

        Public Property Text As String
        Public Property DockedColumn As Integer
        Public Property DockedRow As Integer
        Public ReadOnly Property NonInheritedTools As New List(Of ToolBase)
    End Class

    Public Class MiniToolbar
        Public Property AutoShow As MiniToolbarAutoShow
    End Class

    Public Class ToolClickEventArgs
        Inherits EventArgs

        Public Sub New(tool As ToolBase)
            Me.Tool = tool
        End Sub

        Public ReadOnly Property Tool As ToolBase
    End Class

    Public Class ToolKeyPressEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>An edge of the form where the manager's toolbars are placed.</summary>
    Public Class UltraToolbarsDockArea
        Inherits Panel

        Private _position As DockedPosition
        Private _manager As UltraToolbarsManager

        Public Property DockedPosition As DockedPosition
            Get
                Return _position
            End Get
            Set(value As DockedPosition)
                _position = value
                Dock = CType([Enum].Parse(GetType(DockStyle), value.ToString()), DockStyle)
                If value = DockedPosition.Top OrElse value = DockedPosition.Bottom Then Height = 0 Else Width = 0
            End Set
        End Property

        Public Property ToolbarsManager As UltraToolbarsManager
            Get
                Return _manager
            End Get
            Set(value As UltraToolbarsManager)
                _manager = value
                value.DockAreas.Add(Me)
            End Set
        End Property
    End Class

    Public Class UltraToolbarsManager
        Inherits Component
        Implements ISupportInitialize

        Friend ReadOnly DockAreas As New List(Of UltraToolbarsDockArea)
        Private _shown As Boolean

        Public Event ToolClick(sender As Object, e As ToolClickEventArgs)

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Property DesignerFlags As Integer
        Public Property DockWithinContainer As Control
        Public Property DockWithinContainerBaseType As Type
        Public ReadOnly Property MiniToolbar As New MiniToolbar
        Public ReadOnly Property Toolbars As New List(Of UltraToolbar)
        Public ReadOnly Property Tools As New List(Of ToolBase)

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        ''' <summary>Once the designer has set everything up, the toolbars are shown.</summary>
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ' The toolbars are built once, at the first EndInit, so tools or toolbars added later
            ' never show in this stub, unlike Infragistics, which reflects such changes at run
            ' time.
            If _shown OrElse DockWithinContainer Is Nothing Then Return
            _shown = True
            ' Every toolbar is stacked in the Top dock area, whatever its DockedRow or
            ' DockedColumn, whereas Infragistics places each toolbar by those settings.
            Dim area = DockAreas.Find(Function(a) a.DockedPosition = DockedPosition.Top)
            Dim height = 0
            For Each toolbar In Toolbars
                Dim strip As New ToolStrip With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden, .Text = toolbar.Text}
                For Each tool In toolbar.NonInheritedTools
                    strip.Items.Add(MakeButton(tool))
                Next
                If area Is Nothing Then
                    DockWithinContainer.Controls.Add(strip)
                Else
                    area.Controls.Add(strip)
                    height += strip.Height
                    area.Height = height
                End If
            Next
        End Sub

        Private Function MakeButton(tool As ToolBase) As ToolStripButton
            ' An instance on a toolbar takes the shared properties of the root tool with its Key.
            Dim root = Tools.Find(Function(t) t.Key = tool.Key)
            Dim props = If(root, tool).SharedPropsInternal
            Dim image = If(props.AppearancesSmall.Appearance Is Nothing, Nothing, props.AppearancesSmall.Appearance.Image)
            ' Every tool becomes a plain button here, a ControlContainerTool included, whereas in
            ' Infragistics that tool hosts its control on the toolbar.
            Dim button As New ToolStripButton(If(props.Caption, tool.Key), image)
            If image IsNot Nothing AndAlso props.DisplayStyle = ToolDisplayStyle.ImageOnlyOnToolbars Then
                button.DisplayStyle = ToolStripItemDisplayStyle.Image
            End If
            AddHandler button.Click, Sub() RaiseEvent ToolClick(Me, New ToolClickEventArgs(tool))
            Return button
        End Function
    End Class
End Namespace
