' Stand-in for DevExpress.Utils and DevExpress.Data (the DevExpress WinForms suite can't be had here):
' appearance, text alignment, formats and the rich tool tip the library's dialogs set, on plain WinForms.
Namespace Utils

    Public Enum HorzAlignment
        [Default]
        Near
        Center
        Far
    End Enum

    Public Enum VertAlignment
        [Default]
        Top
        Center
        Bottom
    End Enum

    Public Enum DefaultBoolean
        [True]
        [False]
        [Default]
    End Enum

    Public Enum FormatType
        None
        Numeric
        DateTime
        Custom
    End Enum

    ''' <summary>Colours, font and text alignment that the owning control shows. Setting a value also
    ''' switches on its Use option, the way the designer expects.</summary>
    Public Class AppearanceObject
        Public Event Changed As EventHandler
        Private _backColor As Color = Color.Empty
        Private _foreColor As Color = Color.Empty
        Private _font As Font

        Public Sub New()
            Options = New AppearanceOptions(Me)
            TextOptions = New TextOptions(Me)
        End Sub

        Public ReadOnly Property Options As AppearanceOptions
        Public ReadOnly Property TextOptions As TextOptions

        Public Property BackColor As Color
            Get
                Return _backColor
            End Get
            Set(value As Color)
                _backColor = value
                Options.UseBackColor = True
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return _foreColor
            End Get
            Set(value As Color)
                _foreColor = value
                Options.UseForeColor = True
            End Set
        End Property

        Public Property Font As Font
            Get
                Return _font
            End Get
            Set(value As Font)
                _font = value
                Options.UseFont = True
            End Set
        End Property

        Friend Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Gives the used colours and font to a control.</summary>
        Public Sub ApplyTo(target As Control)
            If Options.UseBackColor Then target.BackColor = _backColor
            If Options.UseForeColor Then target.ForeColor = _foreColor
            If Options.UseFont AndAlso _font IsNot Nothing Then target.Font = _font
        End Sub

        ''' <summary>The text alignment as a WinForms ContentAlignment; Default takes the given one.</summary>
        Public Function GetContentAlignment(defaultH As HorzAlignment, defaultV As VertAlignment) As ContentAlignment
            Dim h As HorzAlignment = If(TextOptions.HAlignment = HorzAlignment.Default, defaultH, TextOptions.HAlignment)
            Dim v As VertAlignment = If(TextOptions.VAlignment = VertAlignment.Default, defaultV, TextOptions.VAlignment)
            Dim col As Integer = If(h = HorzAlignment.Center, 1, If(h = HorzAlignment.Far, 2, 0))
            Dim row As Integer = If(v = VertAlignment.Center, 1, If(v = VertAlignment.Bottom, 2, 0))
            ' ContentAlignment is a bit per cell: TopLeft = 1 ... BottomRight = &H400, rows four bits apart.
            Return CType(1 << (row * 4 + col), ContentAlignment)
        End Function
    End Class

    Public Class AppearanceOptions
        Private ReadOnly _owner As AppearanceObject
        Private _useBackColor, _useForeColor, _useFont, _useTextOptions As Boolean

        Friend Sub New(owner As AppearanceObject)
            _owner = owner
        End Sub

        Public Property UseBackColor As Boolean
            Get
                Return _useBackColor
            End Get
            Set(value As Boolean)
                _useBackColor = value
                _owner.OnChanged()
            End Set
        End Property

        Public Property UseForeColor As Boolean
            Get
                Return _useForeColor
            End Get
            Set(value As Boolean)
                _useForeColor = value
                _owner.OnChanged()
            End Set
        End Property

        Public Property UseFont As Boolean
            Get
                Return _useFont
            End Get
            Set(value As Boolean)
                _useFont = value
                _owner.OnChanged()
            End Set
        End Property

        Public Property UseTextOptions As Boolean
            Get
                Return _useTextOptions
            End Get
            Set(value As Boolean)
                _useTextOptions = value
                _owner.OnChanged()
            End Set
        End Property
    End Class

    Public Class TextOptions
        Private ReadOnly _owner As AppearanceObject
        Private _h As HorzAlignment
        Private _v As VertAlignment

        Friend Sub New(owner As AppearanceObject)
            _owner = owner
        End Sub

        Public Property HAlignment As HorzAlignment
            Get
                Return _h
            End Get
            Set(value As HorzAlignment)
                _h = value
                _owner.Options.UseTextOptions = True
            End Set
        End Property

        Public Property VAlignment As VertAlignment
            Get
                Return _v
            End Get
            Set(value As VertAlignment)
                _v = value
                _owner.Options.UseTextOptions = True
            End Set
        End Property
    End Class

    ''' <summary>How a value is written: FormatString applies when FormatType is not None.</summary>
    Public Class FormatInfo
        Public Event Changed As EventHandler
        Private _type As FormatType
        Private _format As String = String.Empty

        Public Property FormatType As FormatType
            Get
                Return _type
            End Get
            Set(value As FormatType)
                _type = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property FormatString As String
            Get
                Return _format
            End Get
            Set(value As String)
                _format = If(value, String.Empty)
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
    End Class

    Public MustInherit Class BaseToolTipItem
        Public Property Text As String = String.Empty
        Public Property LeftIndent As Integer
    End Class

    Public Class ToolTipItem
        Inherits BaseToolTipItem
    End Class

    Public Class ToolTipTitleItem
        Inherits BaseToolTipItem
    End Class

    ''' <summary>A tool tip of several lines: titles and text items, each indented by LeftIndent pixels.</summary>
    Public Class SuperToolTip
        Public ReadOnly Property Items As New List(Of BaseToolTipItem)

        Public Overrides Function ToString() As String
            ' About four pixels to a space in the tool tip font.
            Return String.Join(Environment.NewLine, Items.Select(Function(i) New String(" "c, i.LeftIndent \ 4) & i.Text))
        End Function
    End Class

    ''' <summary>Shows a SuperToolTip on a control through a WinForms ToolTip kept for that control.</summary>
    Friend Module SuperTips
        Private ReadOnly Tips As New System.Runtime.CompilerServices.ConditionalWeakTable(Of Control, ToolTip)

        Public Sub Attach(target As Control, tip As SuperToolTip)
            Dim t As ToolTip = Tips.GetValue(target, Function(c) New ToolTip())
            t.SetToolTip(target, If(tip Is Nothing, Nothing, tip.ToString()))
        End Sub
    End Module

End Namespace

Namespace Data

    Public Enum SummaryItemType
        Sum
        Min
        Max
        Count
        Average
        Custom
        None
    End Enum

End Namespace

Namespace LookAndFeel

    ''' <summary>The skin a form asks for. Plain WinForms draws with the system look, so it is kept as asked.</summary>
    Public Class UserLookAndFeel
        Public Property SkinName As String = String.Empty
    End Class

End Namespace
