' Stand-in for DevExpress.XtraEditors (the DevExpress WinForms suite can't be had here): each editor is the
' plain WinForms control that does the same job, with the members the library's dialogs set and read.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository

Namespace XtraEditors

    Public Enum LabelAutoSizeMode
        [Default]
        Horizontal
        Vertical
        None
    End Enum

    Public Class XtraForm
        Inherits Form

        ''' <summary>
        ''' Only kept for the dialogs to set and read; it paints nothing here, unlike the DevExpress
        ''' form, whose skin and paint style follow its LookAndFeel.
        ''' </summary>
        Public ReadOnly Property LookAndFeel As New LookAndFeel.UserLookAndFeel
    End Class

    Public Class PanelControl
        Inherits Panel
        Implements ISupportInitialize

        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
            BorderStyle = BorderStyle.FixedSingle
            AddHandler Appearance.Changed, Sub() Appearance.ApplyTo(Me)
        End Sub

        Public ReadOnly Property Appearance As New AppearanceObject

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class LabelControl
        Inherits Label

        Private _autoSizeMode As LabelAutoSizeMode

        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
            AutoSize = True
            AddHandler Appearance.Changed, Sub() ApplyAppearance()
        End Sub

        Public ReadOnly Property Appearance As New AppearanceObject
        ''' <summary>
        ''' Stored only: the controller's appearance is never applied to the label here, unlike
        ''' DevExpress, where an editor takes its look from its StyleController.
        ''' </summary>
        Public Property StyleController As Object
        ''' <summary>
        ''' Stored only; it does not change whether tooltips show.
        ''' </summary>
        Public Property ShowToolTips As Boolean = True

        ''' <summary>Default and Horizontal grow the label to its text; None and Vertical keep the set size.</summary>
        Public Shadows Property AutoSizeMode As LabelAutoSizeMode
            Get
                Return _autoSizeMode
            End Get
            Set(value As LabelAutoSizeMode)
                _autoSizeMode = value
                ' Vertical keeps the set size here, unlike DevExpress, where a Vertical label
                ' keeps its width and grows in height, wrapping the text.
                AutoSize = (value = LabelAutoSizeMode.Default OrElse value = LabelAutoSizeMode.Horizontal)
            End Set
        End Property

        Private Sub ApplyAppearance()
            Appearance.ApplyTo(Me)
            TextAlign = Appearance.GetContentAlignment(HorzAlignment.Near, VertAlignment.Top)
        End Sub
    End Class

    Public Class SimpleButton
        Inherits Button

        Public Sub New()
            ImageOptions = New SimpleButtonImageOptions(Me)
        End Sub

        Public ReadOnly Property ImageOptions As SimpleButtonImageOptions
        Public Property StyleController As Object
    End Class

    Public Class SimpleButtonImageOptions
        Private ReadOnly _owner As SimpleButton

        Friend Sub New(owner As SimpleButton)
            _owner = owner
        End Sub

        Public Property Image As Image
            Get
                Return _owner.Image
            End Get
            Set(value As Image)
                _owner.Image = value
                _owner.ImageAlign = ContentAlignment.MiddleLeft
            End Set
        End Property
    End Class

    Public Class TextEdit
        Inherits TextBox

        Private _superTip As SuperToolTip

        Public Sub New()
            Properties = New RepositoryItemTextEdit(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemTextEdit
        Public Property StyleController As Object

        Public Property SuperTip As SuperToolTip
            Get
                Return _superTip
            End Get
            Set(value As SuperToolTip)
                _superTip = value
                SuperTips.Attach(Me, value)
            End Set
        End Property
    End Class

    Public Class CheckEdit
        Inherits CheckBox

        Private _superTip As SuperToolTip

        Public Sub New()
            Properties = New RepositoryItemCheckEdit(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemCheckEdit
        Public Property StyleController As Object

        Public Property SuperTip As SuperToolTip
            Get
                Return _superTip
            End Get
            Set(value As SuperToolTip)
                _superTip = value
                SuperTips.Attach(Me, value)
            End Set
        End Property
    End Class

    ''' <summary>A number editor with spin buttons. With no range set it takes any value, as the original
    ''' does; a numeric edit mask limits the digits.</summary>
    Public Class SpinEdit
        Inherits NumericUpDown

        Private _superTip As SuperToolTip

        Public Sub New()
            Minimum = Decimal.MinValue
            Maximum = Decimal.MaxValue
            Properties = New RepositoryItemSpinEdit(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemSpinEdit
        Public Property StyleController As Object

        Public Property EditValue As Object
            Get
                Return Value
            End Get
            Set(v As Object)
                Value = Convert.ToDecimal(v)
            End Set
        End Property

        Public Property SuperTip As SuperToolTip
            Get
                Return _superTip
            End Get
            Set(value As SuperToolTip)
                _superTip = value
                SuperTips.Attach(Me, value)
            End Set
        End Property
    End Class

    Public Class ProgressBarControl
        Inherits ProgressBar

        Public Sub New()
            Properties = New RepositoryItemProgressBar(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemProgressBar
        Public Property StyleController As Object
        Public Property ShowToolTips As Boolean = True

        ''' <summary>The position, kept within Minimum and Maximum.</summary>
        Public Property EditValue As Object
            Get
                Return Value
            End Get
            Set(v As Object)
                Value = Math.Max(Minimum, Math.Min(Maximum, Convert.ToInt32(v)))
            End Set
        End Property
    End Class

    ''' <summary>A progress bar that runs continuously while shown, for work of unknown length.</summary>
    Public Class MarqueeProgressBarControl
        Inherits ProgressBar

        Public Sub New()
            Style = ProgressBarStyle.Marquee
            MarqueeAnimationSpeed = 100
            Properties = New RepositoryItemMarqueeProgressBar(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemMarqueeProgressBar
        Public Property StyleController As Object
        Public Property ShowToolTips As Boolean = True
        Public Property EditValue As Object
    End Class

End Namespace

Namespace XtraEditors.Controls

    Public Enum ButtonPredefines
        Glyph
        Ellipsis
        Combo
        SpinUp
        SpinDown
    End Enum

    Public Class EditorButton
        Public Sub New(kind As ButtonPredefines)
            Me.Kind = kind
        End Sub

        Public Property Kind As ButtonPredefines
    End Class

    Public Class EditorButtonCollection
        Inherits System.Collections.ObjectModel.Collection(Of EditorButton)

        Public Sub AddRange(buttons As EditorButton())
            For Each b In buttons
                Add(b)
            Next
        End Sub
    End Class

End Namespace

Namespace XtraEditors.Repository

    ''' <summary>The settings of an editor; they act on the editor at once.</summary>
    Public MustInherit Class RepositoryItem
        Implements ISupportInitialize

        Protected ReadOnly Owner As Control

        Protected Sub New(owner As Control)
            Me.Owner = owner
            AddHandler Appearance.Changed, Sub() Appearance.ApplyTo(owner)
        End Sub

        Public ReadOnly Property Appearance As New AppearanceObject

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem

        Friend Sub New(owner As TextBox)
            MyBase.New(owner)
        End Sub

        Private ReadOnly Property Box As TextBox
            Get
                Return DirectCast(Owner, TextBox)
            End Get
        End Property

        Public Property CharacterCasing As CharacterCasing
            Get
                Return Box.CharacterCasing
            End Get
            Set(value As CharacterCasing)
                Box.CharacterCasing = value
            End Set
        End Property

        Public Property MaxLength As Integer
            Get
                Return Box.MaxLength
            End Get
            Set(value As Integer)
                Box.MaxLength = value
            End Set
        End Property

        Public Property PasswordChar As Char
            Get
                Return Box.PasswordChar
            End Get
            Set(value As Char)
                Box.PasswordChar = value
            End Set
        End Property
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem

        Friend Sub New(owner As CheckBox)
            MyBase.New(owner)
        End Sub

        Public Property Caption As String
            Get
                Return Owner.Text
            End Get
            Set(value As String)
                Owner.Text = value
            End Set
        End Property
    End Class

    Public Class RepositoryItemSpinEdit
        Inherits RepositoryItem

        Friend Sub New(owner As NumericUpDown)
            MyBase.New(owner)
            Mask = New MaskProperties(owner)
        End Sub

        ''' <summary>
        ''' Only kept: buttons added here are never shown, and the box always has its own up and
        ''' down arrows, unlike DevExpress, where this collection sets the editor's buttons.
        ''' </summary>
        Public ReadOnly Property Buttons As New Controls.EditorButtonCollection
        Public ReadOnly Property Mask As MaskProperties

        ''' <summary>False keeps the value whole; True allows two decimals.</summary>
        Public Property IsFloatValue As Boolean
            Get
                Return DirectCast(Owner, NumericUpDown).DecimalPlaces > 0
            End Get
            Set(value As Boolean)
                DirectCast(Owner, NumericUpDown).DecimalPlaces = If(value, 2, 0)
            End Set
        End Property
    End Class

    ''' <summary>A numeric edit mask: its digit places ("#" or "0" before any ".") limit the value, so "#####"
    ''' takes -99999 to 99999.</summary>
    Public Class MaskProperties
        Private ReadOnly _owner As NumericUpDown
        Private _editMask As String = String.Empty

        Friend Sub New(owner As NumericUpDown)
            _owner = owner
        End Sub

        Public Property EditMask As String
            Get
                Return _editMask
            End Get
            Set(value As String)
                _editMask = If(value, String.Empty)
                Dim digits As Integer = _editMask.Split("."c)(0).Count(Function(c) c = "#"c OrElse c = "0"c)
                If digits > 0 AndAlso digits < 28 Then
                    Dim limit As Decimal = CDec(10 ^ digits) - 1
                    _owner.Minimum = -limit
                    _owner.Maximum = limit
                End If
            End Set
        End Property
    End Class

    Public Class RepositoryItemProgressBar
        Inherits RepositoryItem

        Friend Sub New(owner As ProgressBar)
            MyBase.New(owner)
        End Sub

        ''' <summary>
        ''' Stored only; no text is drawn on the bar here, unlike DevExpress, where it shows the
        ''' bar's title.
        ''' </summary>
        Public Property ShowTitle As Boolean
    End Class

    Public Class RepositoryItemMarqueeProgressBar
        Inherits RepositoryItem

        Friend Sub New(owner As ProgressBar)
            MyBase.New(owner)
        End Sub
    End Class

End Namespace
