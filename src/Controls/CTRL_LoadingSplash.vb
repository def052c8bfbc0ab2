' A splash control that a parent hosts and centres over itself, showing a loading image, a
' progress bar or a marquee bar. Each constructor calls InitializeForm, which picks the visible
' layout items, hides the control and centres it. It also keeps the control centred when the
' parent resizes. Callers then use Show to set the two labels and display it, and SetProgressValue
' to move the bar.
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraLayout
Imports DevExpress.XtraLayout.ViewInfo
Imports DevExpress.XtraLayout.Utils
Imports DevExpress.XtraLayout.Customization
Imports DevExpress.XtraLayout.Helpers
Imports DevExpress.XtraTab

Namespace Controls
Public Class CTRL_LoadingSplash

    ''' <summary>
    ''' Shorter overloads fill in defaults: a loading image, default text alignment and resize
    ''' tracking turned on.
    ''' </summary>
    Sub New(Parent As Control)
        MyBase.New()
        InitializeComponent()
        InitializeForm(Parent, eLoadingType.LoadingImage, HorzAlignment.Default, True)

    End Sub

    Sub New(Parent As Control, LoadingType As eLoadingType)
        MyBase.New()
        InitializeComponent()
        InitializeForm(Parent, LoadingType, HorzAlignment.Default, True)

    End Sub

    Sub New(Parent As Control, LoadingType As eLoadingType, TextAlign As HorzAlignment)
        MyBase.New()
        InitializeComponent()
        InitializeForm(Parent, LoadingType, TextAlign, True)

    End Sub

    Sub New(Parent As Control, LoadingType As eLoadingType, TextAlign As HorzAlignment, HandleParentSize As Boolean)
        MyBase.New()
        InitializeComponent()
        InitializeForm(Parent, LoadingType, TextAlign, HandleParentSize)

    End Sub
    Public ReadOnly Property Caption As String
    Public ReadOnly Property Description As String
    Public ReadOnly Property LoadingType As eLoadingType
    Public ReadOnly Property ProgressValue As Integer
    ''' <summary>
    ''' The control stays hidden until Show is called, and is only centred when a parent is given.
    ''' BringToFront puts it above the parent's other children at once.
    ''' </summary>
    Private Sub InitializeForm(Parent As Control, LoadingType As eLoadingType, TextAlign As HorzAlignment, HandleParentSize As Boolean)
        Me.Parent = Parent
        _LoadingType = LoadingType
        ShowLoadingType()
        If Me.Parent IsNot Nothing Then
            Hide()
            CalculateCenter()
            If HandleParentSize = True Then
                AddHandler Me.Parent.ClientSizeChanged, AddressOf Parent_ClientSizeChanged
            End If
        End If

        Me.lblDescription.Appearance.TextOptions.HAlignment = TextAlign
        Me.lblTop.Appearance.TextOptions.HAlignment = TextAlign
        BringToFront()
    End Sub

    Private Sub Parent_ClientSizeChanged(sender As Object, e As EventArgs)
        CalculateCenter()
    End Sub
    ''' <summary>
    ''' All five optional items are hidden first, so only the chosen type's items stay visible.
    ''' LoadingImage also shows its two spacers.
    ''' </summary>
    Private Sub ShowLoadingType()
        ''ShowLoading Type if any
        LayoutControlItem1.Visibility = LayoutVisibility.Never
        LayoutControlItem3.Visibility = LayoutVisibility.Never
        LayoutControlItem4.Visibility = LayoutVisibility.Never
        EmptySpaceItem3.Visibility = LayoutVisibility.Never
        EmptySpaceItem2.Visibility = LayoutVisibility.Never
        ''Available Item
        Select Case LoadingType
            Case eLoadingType.LoadingImage
                LayoutControlItem1.Visibility = LayoutVisibility.Always
                EmptySpaceItem3.Visibility = LayoutVisibility.Always
                EmptySpaceItem2.Visibility = LayoutVisibility.Always
            Case eLoadingType.ProgressBar
                LayoutControlItem3.Visibility = LayoutVisibility.Always
            Case eLoadingType.MarqueeProgressBar
                LayoutControlItem4.Visibility = LayoutVisibility.Always
        End Select
    End Sub

    Public Enum eLoadingType
        LoadingImage = 0
        ProgressBar = 1
        MarqueeProgressBar = 2
    End Enum
    ''Set Caption
    Public Sub SetCaption(Caption As String)
        _Caption = Caption
        lblDescription.Text = Me.Caption
    End Sub

    ''' <summary>
    ''' The description goes to lblTop.
    ''' </summary>
    Public Sub SetDescription(Description As String)
        _Description = Description
        lblTop.Text = Me.Description

    End Sub
    ''' <summary>
    ''' Clamps to 0–100 before storing, so -5 becomes 0, 150 becomes 100 and 42 stays 42.
    ''' </summary>
    Public Sub SetProgressValue(ByVal Value As Integer)
        Dim _val As Integer
        _val = Value
        If Value <= 0 Then
            _val = 0
        End If
        If Value >= 100 Then
            _val = 100
        End If
        ProgressBarControl1.EditValue = _val
        _ProgressValue = _val
    End Sub

    Public Sub CalculateCenter()
        CalculateCenter(Me.Parent)
    End Sub
    ''' <summary>
    ''' The / gives a Double that is rounded to an Integer. A 500-wide parent and a 301-wide control
    ''' give 99.5, which rounds to 100. A control larger than the parent gets a negative offset.
    ''' </summary>
    Private Sub CalculateCenter(Parent As Control)
        If Parent IsNot Nothing Then
            Me.Location = New Point((Parent.ClientSize.Width - Me.Size.Width) / 2, (Parent.ClientSize.Height - Me.Size.Height) / 2)
        End If
    End Sub

    ''' <summary>
    ''' Labels are set before the base Show, so the control never appears with stale text.
    ''' </summary>
    Public Sub Show(Caption As String, Description As String)
        SetCaption(Caption)
        SetDescription(Description)
        Me.BringToFront()
        MyBase.Show()

    End Sub

End Class
End Namespace
