' Checks the form's entries before a report file is sent, choosing which fields are required by
' the three-digit code at the start of the selected format (606, 607, 608, 612, 613, 646 or 656).
' Each format block checks its fields in a fixed order and stops at the first problem, showing a
' message titled with strNombreProject, moving focus to the field at fault and returning False.
' Period checks defer to Val_Periodo, which supplies the message text through Msg. Only when every
' check passes is intPeriodo set, either to the whole period or, for a full-year 612/613 range, to
' the year alone.
Imports ICSharpCode.SharpZipLib.Core
Imports ICSharpCode.SharpZipLib.Zip

Partial Public Class frm_Verified
    Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region

#Region "Controls"

#End Region

#Region "Methods"
    ''' <summary>
    ''' Returns True only when the entries for the selected format are complete and numeric where
    ''' required; a False result has already shown its message, so callers just need to stop.
    ''' </summary>
    Private Function Validar_Datos() As Boolean

        ' Msg is handed to each Val_Periodo call, and whatever text it holds afterwards is the
        ' message shown when that check fails.
        Dim Msg As String = ""

        ' Defaults to success; each failure sets False and leaves at once, so reaching the end
        ' means all checks for the selected format passed.
        Validar_Datos = True

        '--- Formato 606 -- Compras

        If cbFormato.Text = "" OrElse Mid(Trim(cbFormato.Text), 1, 3) = 606 Then
            ' No field receives focus for this error, unlike the others.
            If cbFormato.Text = "" Then
                MsgBox("Debe seleccionar un formato", MsgBoxStyle.Exclamation, strNombreProject)
                Validar_Datos = False
                Exit Function
            End If
            ' IsNumeric runs only when the text is non-empty, so an empty field gets the "must
            ' enter" message rather than the "must be numeric" one.
            If txtRnc.Text = "" Then
                MsgBox("Debe digitar el Rnc/Cédula", MsgBoxStyle.Exclamation, strNombreProject)
                txtRnc.Focus()
                Validar_Datos = False
                Exit Function
            ElseIf Not IsNumeric(txtRnc.Text) Then
                MsgBox("El Rnc/Cédula debe ser numerico", MsgBoxStyle.Exclamation, strNombreProject)
                txtRnc.Focus()
                Validar_Datos = False
                Exit Function
            End If

            If txtPeriodo.Text = "" Then
                MsgBox("Debe digitar el Periodo", MsgBoxStyle.Exclamation, strNombreProject)
                txtPeriodo.Focus()
                Validar_Datos = False
                Exit Function
            ElseIf Not IsNumeric(txtPeriodo.Text) Then
                MsgBox("El Periodo debe ser numerico", MsgBoxStyle.Exclamation, strNombreProject)
                txtPeriodo.Focus()
                Validar_Datos = False
                Exit Function
            ElseIf Not Val_Periodo(txtPeriodo.Text, txtPeriodo, Msg) Then
                MsgBox(Msg, MsgBoxStyle.Exclamation, strNombreProject)
                Validar_Datos = False
                Exit Function
            End If

            ' On a missing file, focus goes to txtOpenDialog rather than txtpath.
            If txtpath.Text = "" Then
                MsgBox("Debe incluir el archivo para enviar", MsgBoxStyle.Exclamation, strNombreProject)
                txtOpenDialog.Focus()
                Validar_Datos = False
                Exit Function
            End If
        End If

        '--- Formato 607 -- Ventas

        If Mid(Trim(cbFormato.Text), 1, 3) = 607 Then
            If cbFormato.Text = "" Then
                MsgBox("Debe seleccionar un formato", MsgBoxStyle.Exclamation, strNombreProject)
                Validar_Datos = False
                Exit Function
            End If
            If txtRnc.Text = "" Then
                MsgBox("Debe digitar el Rnc/Cédula", MsgBoxStyle.Exclamation, strNombreProject)
                txtRnc.Focus()
                Validar_Datos = False
                Exit Function
            ElseIf Not IsNumeric(txtRnc.Text) Then
                MsgBox("El Rnc/Cédula debe ser numerico", MsgBoxStyle.Exclamation, strNombreProject)
                txtRnc.Focus()
                Validar_Datos = False
                Exit Function
            End If

            If txtPeriodo.Text = "" Then
                MsgBox("Debe digitar el Periodo", MsgBoxStyle.Exclamation, strNombreProject)
                txtPeriodo.Focus()
                Validar_Datos = False
                Exit Function
            ElseIf Not IsNumeric(txtPeriodo.Text) Then
                MsgBox("El Periodo debe ser numerico", MsgBoxStyle.Exclamation, strNombreProject)
                txtPeriodo.Focus()
                Validar_Datos = False
                Exit Function
            ElseIf Not Val_Periodo(txtPeriodo.Text, txtPeriodo, Msg) Then
                MsgBox(Msg, MsgBoxStyle.Exclamation, strNombreProject)
                Validar_Datos = False
                Exit Function
            End If

        End If

        ' Only 607 periods below PeriodoNuevoTipo must also give ITBIS Facturado, Monto Facturado
        ' and the file; for later periods a 607 passes after the RNC and period checks above.
        If Mid(Trim(cbFormato.Text), 1, 3) = 607 AndAlso txtPeriodo.Text < PeriodoNuevoTipo Then
            If txtITBIFac.Text = "" Then
                MsgBox("Debe digitar el ITBIS Facturado", MsgBoxStyle.Exclamation, strNombreProject)
                txtITBIFac.Focus()
                Validar_Datos = False
                Exit Function
            ElseIf Not IsNumeric(txtITBIFac.Text) Then
                MsgBox("El ITBIS Facturado debe ser numerico", MsgBoxStyle.Exclamation, strNombreProject)
                txtITBIFac.Focus()
                Validar_Datos = False
                Exit Function
            End If
            If txtMontoFac.Text = "" Then
                MsgBox("Debe digitar el Monto Facturado", MsgBoxStyle.Exclamation, strNombreProject)
                txtMontoFac.Focus()
                Validar_Datos = False
                Exit Function
            ElseIf Not IsNumeric(txtMontoFac.Text) Then
                MsgBox("El Monto Facturado debe ser numerico", MsgBoxStyle.Exclamation, strNombreProject)
                txtMontoFac.Focus()
                Validar_Datos = False
                Exit Function
            End If

            ' Within this block the file check comes last, after both amounts, so the amount
            ' messages take priority.
            If txtpath.Text = "" Then
                MsgBox("Debe incluir el archivo para enviar", MsgBoxStyle.Exclamation, strNombreProject)
                txtOpenDialog.Focus()
                Validar_Datos = False
                Exit Function
            End If
        End If

        '--- Formato 612 -- Devluciones Compras

        If Mid(Trim(cbFormato.Text), 1, 3) = 612 Or Mid(Trim(cbFormato.Text), 1, 3) = 613 Then
            If cbFormato.Text = "" Then
                MsgBox("Debe seleccionar un formato", MsgBoxStyle.Exclamation, strNombreProject)
                Validar_Datos = False
                Exit Function
            End If
            If txtRnc.Text = "" Then
                MsgBox("Debe digitar el Rnc/Cédula", MsgBoxStyle.Exclamation, strNombreProject)
                txtRnc.Focus()
                Validar_Datos = False
                Exit Function
            ElseIf Not IsNumeric(txtRnc.Text) Then
                MsgBox("El Rnc/Cédula debe ser numerico", MsgBoxStyle.Exclamation, strNombreProject)
                txtRnc.Focus()
                Validar_Datos = False
                Exit Function
            End If

            If txtPeriodo.Text = "" Then
                MsgBox("Debe digitar el Periodo", MsgBoxStyle.Exclamation, strNombreProject)
                txtPeriodo.Focus()
                Validar_Datos = False
                Exit Function
            ElseIf Not IsNumeric(txtPeriodo.Text) Then
                MsgBox("El Periodo Desde debe ser numerico", MsgBoxStyle.Exclamation, strNombreProject)
                txtPeriodo.Focus()
                Validar_Datos = False
                Exit Function
            ElseIf Not Val_Periodo(txtPeriodo.Text, txtPeriodo, Msg) Then
                MsgBox(Msg, MsgBoxStyle.Exclamation, strNombreProject)
                Validar_Datos = False
                Exit Function
            End If

            ' Periodo Hasta gets the same three-step check as Periodo, Val_Periodo included; no
            ' check here compares the two periods with each other.
            If txtPeriodoHasta.Text = "" Then
                MsgBox("Debe digitar el Periodo Hasta", MsgBoxStyle.Exclamation, strNombreProject)
                txtPeriodoHasta.Focus()
                Validar_Datos = False
                Exit Function
            ElseIf Not IsNumeric(txtPeriodoHasta.Text) Then
                MsgBox("El Periodo Hasta debe ser numerico", MsgBoxStyle.Exclamation, strNombreProject)
                txtPeriodoHasta.Focus()
                Validar_Datos = False
                Exit Function
            ElseIf Not Val_Periodo(txtPeriodoHasta.Text, txtPeriodoHasta, Msg) Then
                MsgBox(Msg, MsgBoxStyle.Exclamation, strNombreProject)
                Validar_Datos = False
                Exit Function
            End If

            ' These formats need Monto Facturado but not ITBIS Facturado.
            If txtMontoFac.Text = "" Then
                MsgBox("Debe digitar el Monto Facturado", MsgBoxStyle.Exclamation, strNombreProject)
                txtMontoFac.Focus()
                Validar_Datos = False
                Exit Function
            ElseIf Not IsNumeric(txtMontoFac.Text) Then
                MsgBox("El Monto Facturado debe ser numerico", MsgBoxStyle.Exclamation, strNombreProject)
                txtMontoFac.Focus()
                Validar_Datos = False
                Exit Function
            End If

            If txtpath.Text = "" Then
                MsgBox("Debe incluir el archivo para enviar", MsgBoxStyle.Exclamation, strNombreProject)
                txtOpenDialog.Focus()
                Validar_Datos = False
                Exit Function
            End If
        End If

        '--- Formato 608 -- Comprobante Fiscal Anulados

        If Mid(Trim(cbFormato.Text), 1, 3) = 608 Then
            If cbFormato.Text = "" Then
                MsgBox("Debe seleccionar un formato", MsgBoxStyle.Exclamation, strNombreProject)
                Validar_Datos = False
                Exit Function
            End If
            If txtRnc.Text = "" Then
                MsgBox("Debe digitar el Rnc/Cédula", MsgBoxStyle.Exclamation, strNombreProject)
                txtRnc.Focus()
                Validar_Datos = False
                Exit Function
            ElseIf Not IsNumeric(txtRnc.Text) Then
                MsgBox("El Rnc/Cédula debe ser numerico", MsgBoxStyle.Exclamation, strNombreProject)
                txtRnc.Focus()
                Validar_Datos = False
                Exit Function
            End If

            ' The message here says "Periodo Desde" although 608 has no Hasta field to check.
            If txtPeriodo.Text = "" Then
                MsgBox("Debe digitar el Periodo", MsgBoxStyle.Exclamation, strNombreProject)
                txtPeriodo.Focus()
                Validar_Datos = False
                Exit Function
            ElseIf Not IsNumeric(txtPeriodo.Text) Then
                MsgBox("El Periodo Desde debe ser numerico", MsgBoxStyle.Exclamation, strNombreProject)
                txtPeriodo.Focus()
                Validar_Datos = False
                Exit Function
            End If

            If txtpath.Text = "" Then
                MsgBox("Debe incluir el archivo para enviar", MsgBoxStyle.Exclamation, strNombreProject)
                txtOpenDialog.Focus()
                Validar_Datos = False
                Exit Function
            End If
        End If

        '--- Formato 646 -- Categoria de Gstos

        If Mid(Trim(cbFormato.Text), 1, 3) = 646 Or Mid(Trim(cbFormato.Text), 1, 3) = 656 Then
            If cbFormato.Text = "" Then
                MsgBox("Debe seleccionar un formato", MsgBoxStyle.Exclamation, strNombreProject)
                Validar_Datos = False
                Exit Function
            End If
            If txtRnc.Text = "" Then
                MsgBox("Debe digitar el Rnc/Cédula", MsgBoxStyle.Exclamation, strNombreProject)
                txtRnc.Focus()
                Validar_Datos = False
                Exit Function
            ElseIf Not IsNumeric(txtRnc.Text) Then
                MsgBox("El Rnc/Cédula debe ser numerico", MsgBoxStyle.Exclamation, strNombreProject)
                txtRnc.Focus()
                Validar_Datos = False
                Exit Function
            End If

            If txtPeriodo.Text = "" Then
                MsgBox("Debe digitar el Periodo", MsgBoxStyle.Exclamation, strNombreProject)
                txtPeriodo.Focus()
                Validar_Datos = False
                Exit Function
            ElseIf Not IsNumeric(txtPeriodo.Text) Then
                MsgBox("El Periodo debe ser numerico", MsgBoxStyle.Exclamation, strNombreProject)
                txtPeriodo.Focus()
                Validar_Datos = False
                Exit Function
            End If

            If txtpath.Text = "" Then
                MsgBox("Debe incluir el archivo para enviar", MsgBoxStyle.Exclamation, strNombreProject)
                txtOpenDialog.Focus()
                Validar_Datos = False
                Exit Function
            End If
        End If

        ' Reached only when every check above passed; a format whose code matches none of the
        ' blocks also arrives here and returns True with only intPeriodo set.
        If Mid(Trim(cbFormato.Text), 1, 3) = 612 Or Mid(Trim(cbFormato.Text), 1, 3) = 613 Then
            ' A 612 or 613 range from month 01 to month 12 of the same year is reported as a
            ' whole year. For example, Desde 201801 and Hasta 201812 give intPeriodo = 2018.
            If txtPeriodo.Text = Mid(txtPeriodo.Text, 1, 4) & "01" And txtPeriodoHasta.Text = Mid(txtPeriodo.Text, 1, 4) & "12" Then
                intPeriodo = Mid(txtPeriodo.Text, 1, 4)
            Else
                ' Any other range keeps only the start, so Desde 201803 with Hasta 201805 gives
                ' intPeriodo = 201803 and the Hasta value is not stored here.
                intPeriodo = txtPeriodo.Text
            End If
        Else
            ' All other formats store the period exactly as typed, for example 201805.
            intPeriodo = txtPeriodo.Text
        End If
    End Function

#End Region

End Class
