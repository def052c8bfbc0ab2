' A modal calculator dialog that builds numbers in the Resultado text box from digit and point
' buttons or typed keys. Operator keys keep a pending operation and its left operand, and "="
' combines them. Shared fields carry state between handlers: Calculando marks the display as a
' result so the next entry replaces it, PrimerNumero and UltimaOperacion hold the pending
' operation, and Resultado_ holds both the last "=" total and the memory register. Calcula_ shows
' the dialog and returns Resultado_ only when OK closed it. Inverse, log, root and sign change act
' on the displayed value alone.
Namespace Forms
Public Class Calculadora

    ''' <summary>
    ''' True while the display shows a result, an operator's snapshot or a message; the next digit,
    ''' point or typed key clears the display first and resets this flag.
    ''' </summary>
    Dim Calculando As Boolean
    Dim Respuesta As String
    ''' <summary>
    ''' PrimerNumero is the left operand and, after "=", the running total; SegundoNumero is the
    ''' right operand read when "=" runs.
    ''' </summary>
    Dim PrimerNumero, SegundoNumero As Double
    ''' <summary>
    ''' Set by Operador and cleared by "=". While it is false, "=" keeps the previous SegundoNumero,
    ''' so a repeated "=" repeats the last step: 2 + 3 = shows 5, and = again gives 5 + 3 = 8.
    ''' </summary>
    Dim PrimerNumeroInsertado As Boolean
    ''' <summary>
    ''' True once PrimerNumero holds a stored operand. The next operator press then applies the
    ''' pending operation (UltimaOperacion, as "=" does) instead of storing.
    ''' </summary>
    Dim OtroNumero As Boolean
    ''' <summary>
    ''' Nothing (character zero) means no operation is pending; "=" then leaves everything
    ''' unchanged.
    ''' </summary>
    Dim UltimaOperacion As Char
    ''' <summary>
    ''' Written by every successful "=" and also changed by the M, Mc and Ms buttons, so the value
    ''' Calcula_ returns is whichever of these ran last.
    ''' </summary>
    Dim Resultado_ As Double = 0
    ''' <summary>
    ''' Set by the OK and Cancel handlers just before the form is disposed; Calcula_ reads it after
    ''' ShowDialog returns.
    ''' </summary>
    Dim ButonOKPressed As Boolean = False

    Private Sub Calculadora_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Runs the full clear handler so operands, the pending operation and the display start
        ' empty each time the form loads.
        BotonBorrar_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Shows the dialog modally and writes the result back only if OK was pressed and destino's type is
    ''' exactly TextBox (a subclass does not match). The new TextBox exists only for that type
    ''' comparison and is disposed at the end. Returns the result if OK was pressed, else 0.
    ''' </summary>
    Public Function Calcula_(Optional destino As Object = Nothing) As Double
        Dim objTextbox As New TextBox
        Dim R As Double
        ' Blocks until the OK or Cancel handler disposes the form; the fields read afterwards are
        ' still on this object.
        Me.ShowDialog()
        If Me.ButonOKPressed Then R = Me.Resultado_
        If destino IsNot Nothing Then
            If destino.GetType() Is objTextbox.GetType() Then
                If Me.ButonOKPressed Then
                    ' destino is typed Object, so this Text assignment is late-bound.
                    destino.Text = Me.Resultado_.ToString
                End If
            End If
        End If
        objTextbox.Dispose()
        Return R
    End Function

    ''' <summary>
    ''' Appends the clicked button's own Text, read late-bound from sender; after a result the
    ''' display is cleared first, so the digit starts a new number.
    ''' </summary>
    Private Sub BotonDigito_Click(sender As System.Object, e As System.EventArgs) Handles Boton9.Click, Boton6.Click, Boton7.Click, Boton8.Click, Boton5.Click, Boton4.Click, Boton2.Click, Boton3.Click, Boton1.Click, Boton0.Click
        If Me.Calculando Then
            Resultado.Clear()
            Me.Calculando = False
        End If
        Resultado.Text = Resultado.Text + sender.Text
        Resultado.Focus()
        'Mover cursor al final
        Resultado.SelectionStart = Len(Resultado.Text)
    End Sub

    Private Sub BotonPunto_Click(sender As System.Object, e As System.EventArgs) Handles BotonPunto.Click
        ' As a digit does, the point after a result or an operator starts the next number.
        If Me.Calculando Then
            Resultado.Clear()
            Me.Calculando = False
        End If
        ' Allows at most one copy of the am.gs(1897465553) string in the display; an empty display
        ' is set to am.gs(1897515844) instead of having the string appended.
        If Resultado.Text.IndexOf(am.gs(1897465553)) < 0 Then
            'Si esta vacio el campo Resultado lo pone a Cero
            If Len(Resultado.Text) = 0 Then
                Resultado.Text = am.gs(1897515844)
            Else
                Resultado.Text = Resultado.Text + am.gs(1897465553)
            End If
        End If
        Resultado.Focus()
        'Mover cursor al final
        Resultado.SelectionStart = Len(Resultado.Text)
    End Sub

    ''' <summary>
    ''' Full reset of operands, flags and pending operation; Calculando and the Resultado_ memory
    ''' are left as they were.
    ''' </summary>
    Private Sub BotonBorrar_Click(sender As System.Object, e As System.EventArgs) Handles BotonBorrar.Click
        Me.PrimerNumero = 0
        Me.SegundoNumero = 0
        Me.OtroNumero = False
        Me.PrimerNumeroInsertado = False
        Me.UltimaOperacion = Nothing
        'Limpiar campos
        Resultado.Clear()
        Resultado.Focus()
        'Mover cursor al final
        Resultado.SelectionStart = Len(Resultado.Text)
    End Sub

    ''' <summary>
    ''' An operator key first applies the pending operation, as "=" does, and then keeps its own as
    ''' pending. The running total stays in PrimerNumero across chained presses: 7 * 6 - shows 42
    ''' and waits for the next operand, 2 + 3 + shows 5. A division by zero shows its message and
    ''' drops the pending operation; Calculando makes the next digit replace the message.
    ''' </summary>
    Private Sub Operador(ByVal Operacion As Char)
        If Me.OtroNumero Then
            BotonIgual_Click(Me, EventArgs.Empty)
            ' If "=" dropped the operation after a division by zero, this operator is not stored
            ' either, so the message stays on screen and nothing is pending.
            If Me.UltimaOperacion = Nothing Then Exit Sub
        Else
            ' Val reads only a period as the decimal point and stops at the first character it
            ' cannot parse, giving 0 for empty text.
            Me.PrimerNumero = Val(Resultado.Text)
        End If
        Me.PrimerNumeroInsertado = True
        Me.OtroNumero = True
        Me.UltimaOperacion = Operacion
        Me.Calculando = True
        Resultado.Focus()
        'Mover cursor al final
        Resultado.SelectionStart = Len(Resultado.Text)
    End Sub

    Private Sub BotonDiv_Click(sender As System.Object, e As System.EventArgs) Handles BotonDiv.Click
        Operador("/"c)
    End Sub

    Private Sub BotonMult_Click(sender As System.Object, e As System.EventArgs) Handles BotonMult.Click
        Operador("*"c)
    End Sub

    Private Sub BotonResta_Click(sender As System.Object, e As System.EventArgs) Handles BotonResta.Click
        Operador("-"c)
    End Sub

    Private Sub BotonSuma_Click(sender As System.Object, e As System.EventArgs) Handles BotonSuma.Click
        Operador("+"c)
    End Sub

    Private Sub BotonIgual_Click(sender As System.Object, e As System.EventArgs) Handles BotonIgual.Click
        Dim SgundoNumero As Double = Val(Resultado.Text)
        Dim Total As Double
        ' Reads the display as the right operand only when an operator has just stored a left
        ' operand; otherwise the previous right operand is reused.
        If Me.PrimerNumeroInsertado Then
            Me.SegundoNumero = Val(Resultado.Text)
        End If
        ' Example: 7, *, 6, = gives PrimerNumero 7, SegundoNumero 6, Total 42. With no pending
        ' operation, Case Else leaves the display and the fields unchanged.
        Select Case Me.UltimaOperacion
            Case "+"c
                Total = Me.PrimerNumero + Me.SegundoNumero
            Case "-"c
                Total = Me.PrimerNumero - Me.SegundoNumero
            Case "*"c
                Total = Me.PrimerNumero * Me.SegundoNumero
            Case "/"c
                ' A zero divisor clears both operands and the pending operation and shows a
                ' message instead of a total.
                If Me.SegundoNumero <> 0 Then
                    Total = Me.PrimerNumero / Me.SegundoNumero
                Else
                    Me.PrimerNumeroInsertado = False
                    Me.OtroNumero = False
                    Me.PrimerNumero = 0
                    Me.SegundoNumero = 0
                    Me.UltimaOperacion = Nothing
                    Resultado.Text = am.gs(1897515855)
                    Me.Calculando = True
                    Exit Sub
                End If
            Case ","c, "."c
                Exit Sub
            Case Else
                Exit Sub
        End Select
        ' The total becomes the new left operand and the dialog's result. The operation stays
        ' pending, which lets "=" be repeated.
        Me.PrimerNumeroInsertado = False
        Me.OtroNumero = False
        Resultado.Text = CStr(Total)
        Me.PrimerNumero = Total
        Me.Resultado_ = Total
        Me.Calculando = True
        Resultado.Focus()
        'Mover cursor al final
        Resultado.SelectionStart = Len(Resultado.Text)
    End Sub

    Private Sub BotonCambiaSigno_Click(sender As System.Object, e As System.EventArgs) Handles BotonCambiaSigno.Click
        ' Negates the value as Val reads it; setting Calculando makes the next digit start a new
        ' number instead of extending the negated one.
        Resultado.Text = CStr(-Val(Resultado.Text))
        Me.Calculando = True
        Resultado.Focus()
        'Mover cursor al final
        Resultado.SelectionStart = Len(Resultado.Text)
    End Sub

    Private Sub BotonInverso_Click(sender As System.Object, e As System.EventArgs) Handles BotonInverso.Click
        Try
            ' CDbl parses in the current culture and throws on empty or unparsable text, which the
            ' Catch turns into a message. Calculando is not set, so digits typed next are appended
            ' to the shown reciprocal.
            Dim Valor As Double = CDbl(Resultado.Text)
            If Valor <> 0 Then
                Resultado.Text = CStr(1 / Valor)
            Else
                Resultado.Text = am.gs(1897515921)
            End If
        Catch
            Resultado.Text = am.gs(1897515915)
        End Try
    End Sub

    Private Sub BotonLog_Click(sender As System.Object, e As System.EventArgs) Handles BotonLog.Click
        Try
            ' Only negative values are refused; zero reaches Math.Log, which returns negative
            ' infinity, and the natural logarithm is shown.
            If CDbl(Resultado.Text) < 0 Then
                Resultado.Text = am.gs(1897515915)
            Else
                Resultado.Text = CStr(Math.Log(CDbl(Resultado.Text)))
            End If
        Catch
            Resultado.Text = am.gs(1897515986)
        End Try
    End Sub

    Private Sub BotonRaiz_Click(sender As System.Object, e As System.EventArgs) Handles BotonRaiz.Click
        Try
            ' The sign check and the root both read the display with CDbl, as the culture writes it.
            If CDbl(Resultado.Text) < 0 Then
                Resultado.Text = am.gs(1897516025)
            Else
                Resultado.Text = CStr(Math.Sqrt(CDbl(Resultado.Text)))
            End If
        Catch
            Resultado.Text = am.gs(1897515915)
        End Try
    End Sub

    Private Sub BotonM_Click(sender As System.Object, e As System.EventArgs) Handles BotonM.Click
        ' M adds the displayed value to Resultado_, Mc subtracts it, Ms sets it to zero and Mr
        ' shows it. Because "=" also writes Resultado_, each total replaces the stored memory.
        Me.Resultado_ += Val(Resultado.Text)
    End Sub

    Private Sub BotonMc_Click(sender As System.Object, e As System.EventArgs) Handles BotonMc.Click
        Me.Resultado_ -= Val(Resultado.Text)
    End Sub

    Private Sub BotonMr_Click(sender As System.Object, e As System.EventArgs) Handles BotonMr.Click
        Resultado.Text = Me.Resultado_.ToString
    End Sub

    Private Sub BotonMs_Click(sender As System.Object, e As System.EventArgs) Handles BotonMs.Click
        Me.Resultado_ = 0
    End Sub

    Private Sub BotonCi_Click(sender As System.Object, e As System.EventArgs) Handles BotonCi.Click
        ' Removes the last character of the display; an empty display stays empty.
        If Len(Resultado.Text) > 0 Then
            Resultado.Text = Resultado.Text.Substring(0, Resultado.Text.Length - 1)
        Else
            Resultado.Text = String.Empty
        End If


    End Sub

    Private Sub BotonC_Click(sender As System.Object, e As System.EventArgs) Handles BotonC.Click
        ' Clears only the display and the right operand; the left operand and the pending
        ' operation survive, so a new right operand can be entered.
        Me.SegundoNumero = 0
        Resultado.Clear()
        Resultado.Focus()
        'Mover cursor al final
        Resultado.SelectionStart = Len(Resultado.Text)
    End Sub

    Private Sub BotonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        ' The flag is set before Dispose so that Calcula_, resuming after ShowDialog, returns 0
        ' and leaves destino unchanged.
        Me.ButonOKPressed = False
        Me.Dispose(True)
    End Sub

    Private Sub ButtonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAceptar.Click
        ' Dispose closes the modal dialog and makes ShowDialog return in Calcula_, which then
        ' returns and writes Resultado_.
        Me.ButonOKPressed = True
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Focus that lands on a calculator button is moved to the OK button; the handlers below follow
    ''' the same pattern for the other buttons.
    ''' </summary>
    Private Sub Boton8_GotFocus(sender As Object, e As EventArgs) Handles Boton8.GotFocus
        Me.ButtonAceptar.Focus()
    End Sub

    Private Sub Boton7_GotFocus(sender As Object, e As EventArgs) Handles Boton7.GotFocus
        Me.ButtonAceptar.Focus()
    End Sub

    Private Sub Boton0_GotFocus(sender As Object, e As EventArgs) Handles Boton0.GotFocus
        Me.ButtonAceptar.Focus()
    End Sub

    Private Sub Boton3_GotFocus(sender As Object, e As EventArgs) Handles Boton3.GotFocus
        Me.ButtonAceptar.Focus()
    End Sub

    Private Sub Boton2_GotFocus(sender As Object, e As EventArgs) Handles Boton2.GotFocus
        Me.ButtonAceptar.Focus()
    End Sub

    Private Sub Boton1_GotFocus(sender As Object, e As EventArgs) Handles Boton1.GotFocus
        Me.ButtonAceptar.Focus()
    End Sub

    Private Sub Boton6_GotFocus(sender As Object, e As EventArgs) Handles Boton6.GotFocus
        Me.ButtonAceptar.Focus()
    End Sub

    Private Sub BotonM_GotFocus(sender As Object, e As EventArgs) Handles BotonM.GotFocus
        Me.ButtonAceptar.Focus()
    End Sub

    Private Sub BotonMc_GotFocus(sender As Object, e As EventArgs) Handles BotonMc.GotFocus
        Me.ButtonAceptar.Focus()
    End Sub

    Private Sub BotonMs_GotFocus(sender As Object, e As EventArgs) Handles BotonMs.GotFocus
        Me.ButtonAceptar.Focus()
    End Sub

    Private Sub BotonMr_GotFocus(sender As Object, e As EventArgs) Handles BotonMr.GotFocus
        Me.ButtonAceptar.Focus()
    End Sub

    Private Sub BotonCambiaSigno_GotFocus(sender As Object, e As EventArgs) Handles BotonCambiaSigno.GotFocus
        Me.ButtonAceptar.Focus()
    End Sub

    Private Sub BotonPunto_GotFocus(sender As Object, e As EventArgs) Handles BotonPunto.GotFocus
        Me.ButtonAceptar.Focus()
    End Sub

    Private Sub BotonDiv_GotFocus(sender As Object, e As EventArgs) Handles BotonDiv.GotFocus
        Me.ButtonAceptar.Focus()
    End Sub

    Private Sub BotonMult_GotFocus(sender As Object, e As EventArgs) Handles BotonMult.GotFocus
        Me.ButtonAceptar.Focus()
    End Sub

    Private Sub BotonResta_GotFocus(sender As Object, e As EventArgs) Handles BotonResta.GotFocus
        Me.ButtonAceptar.Focus()
    End Sub

    Private Sub BotonSuma_GotFocus(sender As Object, e As EventArgs) Handles BotonSuma.GotFocus
        Me.ButtonAceptar.Focus()
    End Sub

    Private Sub BotonRaiz_GotFocus(sender As Object, e As EventArgs) Handles BotonRaiz.GotFocus
        Me.ButtonAceptar.Focus()
    End Sub

    Private Sub BotonLog_GotFocus(sender As Object, e As EventArgs) Handles BotonLog.GotFocus
        Me.ButtonAceptar.Focus()
    End Sub

    Private Sub BotonInverso_GotFocus(sender As Object, e As EventArgs) Handles BotonInverso.GotFocus
        Me.ButtonAceptar.Focus()
    End Sub

    Private Sub BotonIgual_GotFocus(sender As Object, e As EventArgs) Handles BotonIgual.GotFocus
        Me.ButtonAceptar.Focus()
    End Sub

    Private Sub BotonCi_GotFocus(sender As Object, e As EventArgs) Handles BotonCi.GotFocus
        Me.ButtonAceptar.Focus()
    End Sub

    Private Sub BotonC_GotFocus(sender As Object, e As EventArgs) Handles BotonC.GotFocus
        Me.ButtonAceptar.Focus()
    End Sub

    Private Sub BotonBorrar_GotFocus(sender As Object, e As EventArgs) Handles BotonBorrar.GotFocus
        Me.ButtonAceptar.Focus()
    End Sub


    Private Sub Calculadora_Closing(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

    End Sub

    Private Sub Calculadora_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

    End Sub

    ''' <summary>
    ''' KeyPreview is on, so operator keys are seen here before Resultado. Handled stops them
    ''' reaching the text box. Other keys fall through to Resultado_KeyPress.
    ''' </summary>
    Private Sub Calculadora_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' "+" calls its handler directly, while the other keys use PerformClick, which raises
        ' Click only when the button can be selected; both routes end in Operador or "=".
        Select Case e.KeyChar
            Case "+"c
                Me.BotonSuma_Click(sender, e)
                e.Handled = True
            Case "-"c
                Me.BotonResta.PerformClick()
                e.Handled = True
            Case "*"c
                Me.BotonMult.PerformClick()
                e.Handled = True
            Case "/"c
                Me.BotonDiv.PerformClick()
                e.Handled = True
            Case "="c
                Me.BotonIgual.PerformClick()
                e.Handled = True
            ' Comma and period are left unhandled here, so Resultado_KeyPress decides whether they
            ' are accepted.
            Case ","c, "."c

            Case Else

        End Select
    End Sub

    Private Sub Resultado_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Resultado.KeyPress
        ' Any key typed after a result, a control key included, clears the display before the key
        ' is filtered.
        If Me.Calculando Then
            Resultado.Clear()
            Me.Calculando = False
        End If
        ' Digits and control characters pass. The am.gs(1897465553) string is accepted only while
        ' the text does not yet contain it, and every other character is blocked. InStr returns a
        ' position, and any nonzero position counts as True.
        If Not Char.IsDigit(e.KeyChar) And Not Char.IsControl(e.KeyChar) Then
            If e.KeyChar <> am.gs(1897465553) Then
                e.Handled = True
            Else
                If InStr(sender.Text, am.gs(1897465553)) Then e.Handled = True
            End If
        End If
    End Sub

    Private Sub Resultado_TextChanged(sender As System.Object, e As System.EventArgs) Handles Resultado.TextChanged

    End Sub
End Class
End Namespace
