' Stand-in for DevExpress.XtraLayout (the DevExpress WinForms suite can't be had here): a layout control
' whose items place their controls, draw their captions and hide, show, enable or disable them.
Imports DevExpress.Utils
Imports DevExpress.XtraLayout.Utils

Namespace XtraLayout

    Public Enum SizeConstraintsType
        [Default]
        SupportHorzAlignment
        Custom
    End Enum

    Public Enum TextAlignModeItem
        UseParentOptions
        AutoSize
        CustomSize
    End Enum

    Public Class LayoutOptionsView
        Public Property UseDefaultDragAndDropRendering As Boolean = True
        Public Property ItemBorderColor As Color = Color.Empty
    End Class

    ''' <summary>Holds the controls of its items. Each control keeps the place the designer gave it; an item
    ''' that is hidden gives its height up to the items below it in the same columns.</summary>
    Public Class LayoutControl
        Inherits Panel
        Implements ISupportInitialize

        Private _root As LayoutControlGroup
        Private _initializing As Boolean

        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.ResizeRedraw, True)
        End Sub

        Public ReadOnly Property OptionsView As New LayoutOptionsView

        Public Property Root As LayoutControlGroup
            Get
                Return _root
            End Get
            Set(value As LayoutControlGroup)
                _root = value
                If value IsNot Nothing Then value.Owner = Me
                PlaceItems()
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            _initializing = False
            PlaceItems()
        End Sub

        Private Shared Function IsShown(item As BaseLayoutItem) As Boolean
            Return item.Visibility = LayoutVisibility.Always OrElse item.Visibility = LayoutVisibility.OnlyInRuntime
        End Function

        ''' <summary>Shows, hides, enables and moves each item's control.</summary>
        Friend Sub PlaceItems()
            If _initializing OrElse _root Is Nothing Then Return
            Dim items = _root.AllItems()
            For Each ci In items.OfType(Of LayoutControlItem)()
                If ci.Control Is Nothing Then Continue For
                If Not ci.Placed Then
                    ci.Origin = ci.Control.Location
                    ci.Placed = True
                End If
                Dim shown = IsShown(ci)
                ci.Control.Enabled = ci.Enabled
                If shown Then
                    Dim given = items.Where(Function(h) Not IsShown(h) AndAlso Not TypeOf h Is LayoutControlGroup _
                        AndAlso h.Location.Y + h.Size.Height <= ci.Location.Y _
                        AndAlso h.Location.X < ci.Location.X + ci.Size.Width AndAlso ci.Location.X < h.Location.X + h.Size.Width) _
                        .Sum(Function(h) h.Size.Height)
                    ' In this stub a control keeps the Location it had when first placed and only
                    ' moves up by the summed heights of hidden non-group items that lie wholly
                    ' above its item and overlap it horizontally, so a control first at Y 100 with
                    ' one hidden 24-high item above goes to Y 76; DevExpress instead sets each
                    ' control's bounds from its item's place and size in the layout.
                    ci.Control.Location = New Point(ci.Origin.X, ci.Origin.Y - given)
                End If
                ci.Control.Visible = shown
            Next
            Invalidate()
        End Sub

        ''' <summary>Draws each shown item's caption to the left of its control.</summary>
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If _root Is Nothing Then Return
            For Each ci In _root.AllItems().OfType(Of LayoutControlItem)()
                If ci.Control Is Nothing OrElse Not ci.Control.Visible OrElse Not ci.TextVisible OrElse String.IsNullOrEmpty(ci.Text) Then Continue For
                ' The caption width is taken from TextSize whenever its width is above zero, else
                ' from measuring the text, and TextAlignMode is never read; in DevExpress,
                ' AutoSize fits the caption to its text and only CustomSize uses TextSize.
                Dim width = If(ci.TextSize.Width > 0, ci.TextSize.Width, TextRenderer.MeasureText(ci.Text, Font).Width)
                Dim area As New Rectangle(ci.Control.Left - ci.TextToControlDistance - width, ci.Control.Top, width, ci.Control.Height)
                Dim flags = TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis
                Select Case ci.AppearanceItemCaption.TextOptions.HAlignment
                    Case HorzAlignment.Far : flags = flags Or TextFormatFlags.Right
                    Case HorzAlignment.Center : flags = flags Or TextFormatFlags.HorizontalCenter
                End Select
                TextRenderer.DrawText(e.Graphics, ci.Text, Font, area, If(ci.Enabled, ForeColor, SystemColors.GrayText), flags)
            Next
        End Sub
    End Class

    Public MustInherit Class BaseLayoutItem
        Inherits Component
        Implements ISupportInitialize

        Private _visibility As LayoutVisibility = LayoutVisibility.Always

        Friend Property Parent As LayoutControlGroup

        Public Property Name As String = String.Empty
        Public Property Text As String = String.Empty
        Public Property Location As Point
        Public Property Size As Size
        Public Property TextSize As Size
        Public Property TextVisible As Boolean = True
        Public Property TextAlignMode As TextAlignModeItem
        Public Property TextToControlDistance As Integer = 5
        Public Property AllowHotTrack As Boolean = True
        ''' <summary>
        ''' MinSize, MaxSize, SizeConstraintsType and Padding are only stored in this stub and never
        ''' affect placement, whereas DevExpress applies them when it sizes items.
        ''' </summary>
        Public Property MinSize As Size
        Public Property MaxSize As Size
        Public Property SizeConstraintsType As SizeConstraintsType
        Public Property Padding As Utils.Padding
        Public ReadOnly Property AppearanceItemCaption As New AppearanceObject

        Public Property Visibility As LayoutVisibility
            Get
                Return _visibility
            End Get
            Set(value As LayoutVisibility)
                _visibility = value
                Dim owner = LayoutControl
                If owner IsNot Nothing Then owner.PlaceItems()
            End Set
        End Property

        ''' <summary>The layout control this item belongs to, through its groups.</summary>
        Friend Overridable ReadOnly Property LayoutControl As LayoutControl
            Get
                Return If(Parent Is Nothing, Nothing, Parent.LayoutControl)
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class LayoutControlItem
        Inherits BaseLayoutItem

        Private _enabled As Boolean = True

        Friend Property Origin As Point
        Friend Property Placed As Boolean

        Public Property Control As Control

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value
                If Control IsNot Nothing Then Control.Enabled = value
                Dim owner = LayoutControl
                If owner IsNot Nothing Then owner.Invalidate()
            End Set
        End Property
    End Class

    Public Class EmptySpaceItem
        Inherits BaseLayoutItem
    End Class

    Public Class LayoutControlGroup
        Inherits BaseLayoutItem

        Public Sub New()
            Items = New LayoutItemCollection(Me)
        End Sub

        Friend Property Owner As LayoutControl
        Public ReadOnly Property Items As LayoutItemCollection
        Public Property GroupBordersVisible As Boolean = True
        Public Property EnableIndentsWithoutBorders As DefaultBoolean = DefaultBoolean.Default

        Friend Overrides ReadOnly Property LayoutControl As LayoutControl
            Get
                Return If(Owner, MyBase.LayoutControl)
            End Get
        End Property

        ''' <summary>Every item of this group and of the groups inside it.</summary>
        Friend Function AllItems() As List(Of BaseLayoutItem)
            Dim all As New List(Of BaseLayoutItem)
            For Each item In Items
                all.Add(item)
                Dim group = TryCast(item, LayoutControlGroup)
                If group IsNot Nothing Then all.AddRange(group.AllItems())
            Next
            Return all
        End Function
    End Class

    Public Class LayoutItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of BaseLayoutItem)

        Private ReadOnly _group As LayoutControlGroup

        Friend Sub New(group As LayoutControlGroup)
            _group = group
        End Sub

        Public Sub AddRange(items As BaseLayoutItem())
            For Each one In items
                Add(one)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As BaseLayoutItem)
            item.Parent = _group
            MyBase.InsertItem(index, item)
            Dim owner = _group.LayoutControl
            If owner IsNot Nothing Then owner.PlaceItems()
        End Sub
    End Class

End Namespace

Namespace XtraLayout.Utils

    Public Enum LayoutVisibility
        Always
        Never
        OnlyInCustomization
        OnlyInRuntime
    End Enum

    Public Structure Padding
        Public Sub New(left As Integer, right As Integer, top As Integer, bottom As Integer)
            Me.Left = left
            Me.Right = right
            Me.Top = top
            Me.Bottom = bottom
        End Sub

        Public Property Left As Integer
        Public Property Right As Integer
        Public Property Top As Integer
        Public Property Bottom As Integer
    End Structure

End Namespace

Namespace XtraWaitForm

    ''' <summary>A wait indicator: a ring of dots that turns while the panel is shown.</summary>
    Public Class ProgressPanel
        Inherits Control

        Private ReadOnly _timer As New Timer With {.Interval = 100}
        Private _step As Integer

        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.OptimizedDoubleBuffer Or
                     ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
            AddHandler Appearance.Changed, Sub() Appearance.ApplyTo(Me)
            AddHandler _timer.Tick, Sub()
                                        _step = (_step + 1) Mod 8
                                        Invalidate()
                                    End Sub
        End Sub

        Public ReadOnly Property Appearance As New AppearanceObject
        Public Property AutoHeight As Boolean
        Public Property BarAnimationElementThickness As Integer = 2
        Public Property ShowCaption As Boolean = True
        Public Property ShowDescription As Boolean = True
        Public Property ShowToolTips As Boolean = True
        Public Property StyleController As Object

        Protected Overrides Sub OnVisibleChanged(e As EventArgs)
            MyBase.OnVisibleChanged(e)
            _timer.Enabled = Visible
        End Sub

        ''' <summary>
        ''' Only the ring of dots is drawn here: ShowCaption and ShowDescription are never read,
        ''' whereas DevExpress's ProgressPanel also draws its caption and description text beside
        ''' the animation.
        ''' </summary>
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim side = Math.Min(Width, Height) - 4
            If side <= 0 Then Return
            Dim r = side / 2.0F
            Dim cx = Width / 2.0F, cy = Height / 2.0F
            Dim dot = Math.Max(2.0F, side / 6.0F)
            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            For i = 0 To 7
                Dim a = i * Math.PI / 4
                Dim alpha = 255 - ((i - _step + 8) Mod 8) * 28
                Using b As New SolidBrush(Color.FromArgb(alpha, ForeColor))
                    e.Graphics.FillEllipse(b, CSng(cx + (r - dot) * Math.Cos(a) - dot / 2), CSng(cy + (r - dot) * Math.Sin(a) - dot / 2), dot, dot)
                End Using
            Next
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _timer.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
