Imports System.Drawing
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

''' <summary>
''' Drives the library's dialogs the way a user would: finds the controls their designers made,
''' types keys, pumps the message loop, and answers the message boxes they show (keeping their texts).
''' </summary>
Friend Module DialogDriver

    ''' <summary>A control that a designer declared on a form (its WithEvents member).</summary>
    Public Function Ctl(Of T)(owner As Object, name As String) As T
        Dim p = owner.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
        Return CType(p.GetValue(owner), T)
    End Function

    Public Sub Pump(Optional times As Integer = 10)
        For i = 1 To times
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Next
    End Sub

    Private ReadOnly WndProc As MethodInfo = GetType(Control).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic)

    ''' <summary>The control inside root that has the keyboard focus.</summary>
    Public Function Focused(root As Control) As Control
        If root.Focused Then Return root
        For Each c As Control In root.Controls
            If c.ContainsFocus Then Return Focused(c)
        Next
        Return root
    End Function

    ''' <summary>Types into the focused control of target's window (target takes the focus first), as
    ''' Windows delivers keys: each goes through the pre-processing (command and dialog keys), then to
    ''' the control (KeyDown, KeyPress). Text, or {NAME} of a System.Windows.Forms.Keys value.
    ''' Xvfb has no window manager, so no window is active and SendKeys reaches none.</summary>
    Public Sub Keys(target As Control, text As String)
        Dim form = target.FindForm()
        target.Focus()
        Pump(2)
        For Each m As Match In Regex.Matches(text, "\{(\w+)\}|.")
            Dim key As Keys = Windows.Forms.Keys.None, ch As Char = Nothing
            If m.Groups(1).Success Then
                key = CType([Enum].Parse(GetType(Keys), m.Groups(1).Value, True), Keys)
                If key = Windows.Forms.Keys.Enter OrElse key = Windows.Forms.Keys.Back Then ch = ChrW(key)
            Else
                ch = m.Value(0)
                If Char.IsLetterOrDigit(ch) Then key = CType(AscW(Char.ToUpper(ch)), Keys)
            End If
            If key <> Windows.Forms.Keys.None Then Deliver(Focused(form), &H100, key)
            If ch <> Nothing Then Deliver(Focused(form), &H102, AscW(ch))
            Pump(2)
        Next
        Pump()
    End Sub

    Private Sub Deliver(c As Control, msgId As Integer, code As Integer)
        If c.IsDisposed Then Return
        Dim msg = Message.Create(c.Handle, msgId, New IntPtr(code), IntPtr.Zero)
        If c.PreProcessControlMessage(msg) = PreProcessControlState.MessageProcessed Then Return
        WndProc.Invoke(c, New Object() {msg})
    End Sub

    ''' <summary>Tells the form it became the active window, as a window manager would (Xvfb has none).</summary>
    Public Sub Activate(form As Form)
        WndProc.Invoke(form, New Object() {Message.Create(form.Handle, &H6, New IntPtr(1), IntPtr.Zero)})
        Pump()
    End Sub

    ''' <summary>A failure in steps run on a shown dialog.</summary>
    Public Class Steps
        Public Failure As Exception

        Public Sub Check()
            If Failure IsNot Nothing Then Throw New Exception(Failure.Message, Failure)
        End Sub
    End Class

    ''' <summary>Runs steps from the form's message loop once it is shown, as a user acts on a shown
    ''' dialog; a failure closes the form and is kept for Check.</summary>
    Public Function WhenShown(form As Form, steps As Action) As Steps
        Dim run As New Steps
        AddHandler form.Shown, Sub() form.BeginInvoke(Sub()
                                                          Try
                                                              Pump()
                                                              steps()
                                                          Catch ex As Exception
                                                              run.Failure = ex
                                                              If Not form.IsDisposed Then form.Close()
                                                          End Try
                                                      End Sub)
        Return run
    End Function

    ''' <summary>Shows the form modally, runs steps on it, and gives its DialogResult.</summary>
    Public Function ShowDialog(form As Form, steps As Action) As DialogResult
        Dim run = WhenShown(form, steps)
        Dim result = form.ShowDialog()
        run.Check()
        Return result
    End Function

    ''' <summary>Closes each message box (Mono's) as it appears and keeps its text.</summary>
    Public Class MessageBoxes
        Implements IDisposable
        Public ReadOnly Texts As New List(Of String)
        Private WithEvents Ticker As New Timer With {.Interval = 50, .Enabled = True}

        Private Sub Ticker_Tick(sender As Object, e As EventArgs) Handles Ticker.Tick
            For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                If f.GetType().FullName.Contains("MessageBox") Then
                    ' Mono's message box draws its text itself and keeps it in msgbox_text.
                    Texts.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)))
                    f.Close()
                End If
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Ticker.Dispose()
        End Sub
    End Class

    ''' <summary>Keeps a picture of the control's window area under $LORVAVEX_SCREENS when that is set.</summary>
    Public Sub Snap(form As Control, name As String)
        Dim dir = Environment.GetEnvironmentVariable("LORVAVEX_SCREENS")
        If String.IsNullOrEmpty(dir) Then Return
        Pump()
        Dim area = form.RectangleToScreen(form.ClientRectangle)
        Using bmp As New Bitmap(area.Width, area.Height), g = Graphics.FromImage(bmp)
            g.CopyFromScreen(area.Location, Point.Empty, area.Size)
            bmp.Save(IO.Path.Combine(dir, name & ".png"), Imaging.ImageFormat.Png)
        End Using
    End Sub

End Module
