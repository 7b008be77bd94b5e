' Displays a text log of command and response traffic as a colored, annotated view; the
' descriptions it looks up mention a fiscal printer. Opening a file reads it line by line and
' hands each non-empty line, together with the line after it, to ProcessLine. A line marked "data
' sent" or "data received" makes the following line be parsed as a command or response frame,
' whose codes are looked up in Select Case tables. All output passes through AddText, which
' appends colored text at the end of the box. Whether the text box is enabled also records whether
' a log is loaded, and the save handler checks that state.
Imports System.IO

Public Class MainForm

    Public cont1 As Integer = 0
    Public cont2 As Integer = 0
    Public cont3 As Integer = 0

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = App.Name & " v" & App.Version
        ' A disabled box means no log is loaded yet, and SaveToolStripMenuItem_Click refuses to
        ' save in that state.
        tbxLogContent.Enabled = False
    End Sub

    Private Sub OpenFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenFileToolStripMenuItem.Click
        ' Clearing and disabling before the dialog opens means a cancelled dialog leaves an empty,
        ' unsaveable view.
        tbxLogContent.Clear()
        tbxLogContent.Enabled = False

        Dim OpenFileDialog As New OpenFileDialog
        OpenFileDialog.InitialDirectory = ""
        OpenFileDialog.Filter = "txt files (*.txt)|*.txt|All files (*.*)|*.*"
        ' FilterIndex is 1-based, so 2 preselects "All files (*.*)".
        OpenFileDialog.FilterIndex = 2
        OpenFileDialog.RestoreDirectory = True

        If OpenFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Dim sr As StreamReader
            Me.BringToFront()
            Try
                sr = New StreamReader(OpenFileDialog.FileName)
                Dim reading As String = ""
                Dim nextline As String = ""
                tbxLogContent.Enabled = True
                ' Reads one line ahead so ProcessLine can see the payload that follows a marker
                ' line. For lines A, B and C, the calls are ProcessLine(A, B), then ProcessLine(B,
                ' C), then ProcessLine(C, Nothing). The payload line is therefore also printed as
                ' a plain line of its own. Empty lines are not processed, but they can still be
                ' passed as the next line, and then the parser reports a possible error.
                reading = sr.ReadLine
                While reading IsNot Nothing
                    nextline = sr.ReadLine
                    If Not String.IsNullOrEmpty(reading) Then Call ProcessLine(reading, nextline)
                    reading = nextline
                End While

                sr.Close()
                Me.Text = App.Name & " v" & App.Version & " - " & OpenFileDialog.FileName
            Catch ex As Exception
                ' A read failure discards any partial output and returns the form to its unloaded
                ' state, so the save handler will not write half a log.
                MessageBox.Show("Cannot read file from disk. Original error: " & ex.Message)
                tbxLogContent.Clear()
                tbxLogContent.Enabled = False
                Me.Text = App.Name & " v" & App.Version
            End Try
        End If
    End Sub

    Private Sub SaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripMenuItem.Click
        If tbxLogContent.Enabled Then
            Dim saveFileDialog1 As New SaveFileDialog()

            saveFileDialog1.InitialDirectory = ""
            saveFileDialog1.Title = "Save Log to Text File"
            saveFileDialog1.Filter = "txt files (*.txt)|*.txt|All files (*.*)|*.*"
            saveFileDialog1.FilterIndex = 1
            saveFileDialog1.AddExtension = True
            saveFileDialog1.DefaultExt = ".txt"
            ' The dialog result is not checked. Cancelling is detected below by the file name
            ' staying empty, because this dialog is newly created.
            saveFileDialog1.ShowDialog()

            If Not String.IsNullOrEmpty(saveFileDialog1.FileName) Then

                Try
                    ' OpenFile opens the chosen file for writing. Only the plain Text is written,
                    ' so the colors are lost.
                    Using srw As New StreamWriter(saveFileDialog1.OpenFile())
                        srw.Write(tbxLogContent.Text)
                        srw.Close()
                    End Using
                Catch ex As Exception
                    MessageBox.Show("Cannot write file to disk. Original error: " & ex.Message)
                End Try
            End If
        Else
            MessageBox.Show("Please open a file first")
        End If
    End Sub

    Private Sub CloseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Splits a marker line at the first occurrence of the marker. For example, "10:00:01 data
    ''' sent" prints "10:00:01 " in black and "data sent" in blue. No newline is added here, because
    ''' ProcessCommand and ProcessResponse end every path with one. "data sent" is tested first, so
    ''' a line containing both markers counts as sent.
    ''' </summary>
    Public Sub ProcessLine(ByVal text As String, ByVal nextline As String)
        Dim printpart As String = ""
        If text.Contains("data sent") Then
            printpart = text.Substring(0, text.IndexOf("data sent"))
            Call AddText(printpart, Color.Black)

            printpart = text.Substring(text.IndexOf("data sent"))
            Call AddText(printpart, Color.Blue)
            Call ProcessCommand(nextline)
        ElseIf text.Contains("data received") Then
            printpart = text.Substring(0, text.IndexOf("data received"))
            Call AddText(printpart, Color.Black)

            printpart = text.Substring(text.IndexOf("data received"))
            Call AddText(printpart, Color.Green)
            Call ProcessResponse(nextline)
        Else
            ' AppendText adds no line break of its own, so plain lines need an explicit newline.
            Call AddText(text, Color.Black)
            Call AddText(Environment.NewLine, Color.Black)
        End If
    End Sub

    ''' <summary>
    ''' Extracts the command code from a frame by starting at "&lt;2&gt;", dropping two bracketed
    ''' tokens and keeping what lies before "&lt;28&gt;". For example,
    ''' "&lt;2&gt;&lt;33&gt;&lt;10&gt;&lt;1&gt;&lt;28&gt;..." reduces to "&lt;10&gt;&lt;1&gt;",
    ''' which is then described as "CF Open". Any parsing exception is reported in orange, not
    ''' passed to the caller.
    ''' </summary>
    Public Sub ProcessCommand(ByVal commandText As String)
        Dim commandAux As String = commandText
        Dim commandDesc As String = ""
        Try
            ' Nothing arrives here when the marker line was the last line of the file, and an
            ' empty string arrives when the next line was blank.
            If String.IsNullOrEmpty(commandAux) Then
                Call AddText(" Posible error en envio" & Environment.NewLine, Color.Red)
                Exit Sub
            End If

            If Not commandAux.Contains("<2>") Then
                Call AddText(" Posible error en envio" & Environment.NewLine, Color.Red)
                Exit Sub
            End If

            ' The first Substring cuts to the "<2>" token. Each of the next two cuts everything up
            ' to and including the next ">", dropping one token.
            commandAux = commandAux.Substring(commandAux.IndexOf("<2>"))
            commandAux = commandAux.Substring(commandAux.IndexOf(">") + 1)
            commandAux = commandAux.Substring(commandAux.IndexOf(">") + 1)
            ' When there is no "<28>", IndexOf returns -1 and Substring(0, -1) throws, which ends
            ' in the catch below.
            commandAux = commandAux.Substring(0, commandAux.IndexOf("<28>"))
            commandDesc = GetCommandDescription(commandAux, commandText)
            ' An empty description means the code matched no case in GetCommandDescription.
            If String.IsNullOrEmpty(commandDesc) Then
                Call AddText(" Comando desconocido" & Environment.NewLine, Color.Red)
                Exit Sub
            Else
                Call AddText(" " & commandDesc & Environment.NewLine, Color.Blue)
            End If

        Catch ex As Exception
            Call AddText(" Error interpretando comando" & Environment.NewLine, Color.Orange)
        End Try
    End Sub

    ''' <summary>
    ''' Every "&lt;27&gt;" is removed before matching, so "&lt;10&gt;&lt;27&gt;&lt;1&gt;" and
    ''' "&lt;10&gt;&lt;1&gt;" both give "CF Open". Several cases accept two spellings of the same
    ''' byte: a bracketed decimal such as "&lt;5&gt;&lt;48&gt;", or the literal character with that
    ''' ASCII code, "&lt;5&gt;0". An unmatched code returns an empty string.
    ''' </summary>
    Public Function GetCommandDescription(ByVal commandStr As String, ByVal commandText As String) As String
        Dim cmdDescription As String = ""
        commandStr = commandStr.Replace("<27>", "")

        ' Some descriptions are shared by several codes, such as "X Report", "NF Line" and "Status
        ' request", so a description does not identify a single code.
        Select Case commandStr
            Case "<2><1>"
                cmdDescription = "Printer diagnostics"
            Case "<2><10>"
                cmdDescription = "Obtener características fiscales"
            Case "<4><2>"
                cmdDescription = "Get Serialization data"
            Case "<5><1>"
                cmdDescription = "Configurar fecha y hora"
            Case "<5><2>"
                cmdDescription = "Request date and time"
            Case "<5><48>", "<5>0"
                cmdDescription = "Iniciar carga de logo"
            Case "<5><49>", "<5>1"
                cmdDescription = "Enviar datos de logo"
            Case "<5><50>", "<5>2"
                cmdDescription = "Finalizar carga de logo"
            Case "<5><240>"
                cmdDescription = "Grabar Modo (Retail - FastFood)"
            Case "<5><52>", "<5>4"
                cmdDescription = "Grabar Tamano de Papel (0:Carta, 1:Media Carta)"
            Case "<5><3>"
                cmdDescription = "Grabar Datos de Fiscalizacion"
            Case "<5><7>"
                cmdDescription = "Obtener datos de fiscalizacion"
            Case "<5><8>"
                cmdDescription = "Grabar Header"
            Case "<5><10>"
                cmdDescription = "Grabar Trailer"
            Case "<5><9>"
                cmdDescription = "Obtener Header"
            Case "<5><11>"
                cmdDescription = "Obtener Trailer"
            Case "<10><1>"
                cmdDescription = "CF Open"
            Case "<10><6>"
                cmdDescription = "Close CF"
            Case "<10><2>"
                cmdDescription = "AddItem"
            Case "<10><3>"
                cmdDescription = "Subtotal"
            Case "<10><4>"
                cmdDescription = "Total Discount/Recargo"
            Case "<10><5>"
                cmdDescription = "Pay"
            Case "<10><7>"
                cmdDescription = "Cancel CF"
            Case "<10><10>"
                cmdDescription = "Información (CF)"
            Case "<10><11>"
                cmdDescription = "Información ITBIS"
            Case "<10><12>"
                cmdDescription = "Información Pagos"
            Case "<10><16>"
                cmdDescription = "Donaciones"
            Case "<10><48>"
                cmdDescription = "Consulta de respuesta de último Comprobante Fiscal"
            Case "<14><1>"
                cmdDescription = "CNF Open"
            Case "<14><6>"
                cmdDescription = "CNF Close"
            Case "<7><1>"
                cmdDescription = "NF LineFeed CarryReturn"
            Case "<7><2>"
                cmdDescription = "NF Cut Paper"
            Case "<7><7>"
                cmdDescription = "Open Drawer"
            Case "<10><18>"
                cmdDescription = "NF Line"
            Case "<14><2>"
                cmdDescription = "NF Line"
            Case "<9><1>"
                cmdDescription = "Iniciar informe de cierres Z por rango de fechas"
            Case "<9><2>"
                cmdDescription = "Iniciar informe de cierres Z por rango de cierres Z"
            Case "<9><48>", "<9>0"
                cmdDescription = "Información por rango de fechas (inactivo)"
            Case "<9><49>", "<9>1"
                cmdDescription = "Información por rango de cierres Z (inactivo)"
            Case "<9><81>", "<9>Q"
                cmdDescription = "Iniciar informe de transacciones por rango de fechas"
            Case "<9><82>", "<9>R"
                cmdDescription = "Iniciar informe de transacciones por rango de cierres Z"
            Case "<9><32>", "<9> "
                cmdDescription = "Obtener siguiente registro memoria fiscal"
            Case "<9><112>", "<9>p"
                cmdDescription = "Obtener siguiente registro memoria de transacciones "
            Case "<9><33>", "<9>!"
                cmdDescription = "Finalizar reporte de memoria"
            Case "<9><113>", "<9>q"
                cmdDescription = "Finalizar reporte de transacciones"
            Case "<9><34>", "<9>"""
                cmdDescription = "Cancelar reporte de memoria"
            Case "<9><114>", "<9>r"
                cmdDescription = "Cancelar reporte de transacciones"
            Case "<8><2>"
                cmdDescription = "X Report"
            Case "<8><5>"
                cmdDescription = "X Report"
            Case "<8><1>"
                cmdDescription = "Z report"
            Case "<8><10>"
                cmdDescription = "Información jornada fiscal"
            Case "<192>"
                cmdDescription = "Inicializar MA nueva"
            Case "<0><1>"
                cmdDescription = "Status request"
            Case "<0><3>"
                cmdDescription = "Status request"
            Case "<0><4>"
                cmdDescription = "Status request"
        End Select

        Return cmdDescription
    End Function

    ''' <summary>
    ''' Parses a response frame into a status field and an error code made of two tokens. It shows
    ''' green when the status is "&lt;0&gt;&lt;0&gt;". It shows orange when only the error code is
    ''' "&lt;0&gt;&lt;0&gt;", and red otherwise. Parsing exceptions are caught and reported in
    ''' orange.
    ''' </summary>
    Public Sub ProcessResponse(ByVal responseText As String)
        Dim responseError As String = ""
        Dim responseStatus As String = ""
        Dim errordesc As String = ""

        Dim responseAux As String = responseText

        Try
            If String.IsNullOrEmpty(responseAux) Then
                Call AddText(" Posible error en recepcion" & Environment.NewLine, Color.Red)
                Exit Sub
            End If

            If Not responseAux.Contains("<2>") Then
                Call AddText(" Posible error en recepcion" & Environment.NewLine, Color.Red)
                Exit Sub
            End If


            responseAux = responseAux.Substring(responseAux.IndexOf("<2>")) 'se deja como <2><128><3><0085><411><AA0><0><0><CX9420><28><27><14><7>       >
            ' Only an exact match counts; any text after "0085" skips this branch and the frame is
            ' parsed as a full response.
            If responseAux = "<2><128><3>0085" Then
                Call AddText(" Respuesta intermedia" & Environment.NewLine, Color.Green)
                Exit Sub
            End If

            responseAux = responseAux.Substring(responseAux.IndexOf(">") + 1) 'se deja como <128><3><0085><411><AA0><0><0><CX9420><28><27><14><7>       >
            responseAux = responseAux.Substring(responseAux.IndexOf(">") + 1) 'se deja como <3><0085><411><AA0><0><0><CX9420><28><27><14><7>       >

            ' Each of these two steps skips one field ending in "<28>", leaving the status field
            ' at the front.
            responseAux = responseAux.Substring(responseAux.IndexOf("<28>") + 4) 'se deja como <0085><411><AA0><0><0><CX9420><28><27><14><7>       >

            responseAux = responseAux.Substring(responseAux.IndexOf("<28>") + 4) 'se deja como <411><AA0><0><0><CX9420><28><27><14><7>       >

            ' A missing "<28>" makes Substring(0, -1) throw, so the response is reported in orange
            ' as not understood.
            responseStatus = responseAux.Substring(0, responseAux.IndexOf("<28>")) 'se deja como <411><AA0><0><0><CX9420><
            responseAux = responseAux.Substring(responseAux.IndexOf("<28>") + 4) 'se deja como <27><14><7>       >

            ' Each of the two error tokens may be preceded by a "<27>", which is skipped. Both
            ' "<27><14><7>" and "<14><27><7>" give the error code "<14><7>".
            Dim errorToken As String = responseAux.Substring(0, responseAux.IndexOf(">") + 1) '<27>
            responseAux = responseAux.Substring(responseAux.IndexOf(">") + 1) ' <14><7>       >
            If errorToken = "<27>" Then
                errorToken = responseAux.Substring(0, responseAux.IndexOf(">") + 1) '<14>
                responseAux = responseAux.Substring(responseAux.IndexOf(">") + 1) ' <7>       >
            End If
            ' The first token is stored now because errorToken is reused for the second one.
            responseError = errorToken

            errorToken = responseAux.Substring(0, responseAux.IndexOf(">") + 1) '<7>
            responseAux = responseAux.Substring(responseAux.IndexOf(">") + 1) ' spaces y fin       >
            If errorToken = "<27>" Then
                errorToken = responseAux.Substring(0, responseAux.IndexOf(">") + 1) '<7>
                responseAux = responseAux.Substring(responseAux.IndexOf(">") + 1) ' spaces y fin       >
            End If

            responseError = responseError & errorToken

            errordesc = GetResponseDescription(responseError, responseText)

            ' The status is tested before the error code, so a "<0><0>" status shows green even
            ' when the error code differs.
            If responseStatus = "<0><0>" Then
                Call AddText(" Comando OK - " & errordesc & Environment.NewLine, Color.Green)
            ElseIf responseError = "<0><0>" Then 'Esto es trampa para sacar una categoria de errores que no siguen la norma
                Call AddText(" Inconsistencia: Error en comando - " & errordesc & Environment.NewLine, Color.Orange)
            Else
                Call AddText(" Error en comando - " & errordesc & Environment.NewLine, Color.Red)
            End If

        Catch ex As Exception
            Call AddText(" Error interpretando respuesta" & Environment.NewLine, Color.Orange)
        End Try
    End Sub

    ''' <summary>
    ''' Always returns text, unlike GetCommandDescription: unmatched codes give "Error desconocido".
    ''' After any "&lt;27&gt;" is stripped, the code is matched against the table.
    ''' "&lt;10&gt;&lt;45&gt;" and "&lt;10&gt;-" are the same byte, since 45 is the ASCII code of
    ''' '-'.
    ''' </summary>
    Public Function GetResponseDescription(ByVal errorStr As String, ByVal responseText As String) As String
        Dim respDescription As String = ""
        If errorStr <> "<0><0>" Then respDescription = ""

        errorStr = errorStr.Replace("<27>", "")
        ' ProcessResponse normally removes the escape tokens already. The Replace above still
        ' strips any "<27>" left in the code.
        Select Case errorStr
            Case "<0><0>"
                respDescription = "Resultado exitoso"
            Case "<0><255>"
                respDescription = "Error en la trama de comando recibida"
            Case "<1><1>"
                respDescription = "Comando invalido en el estado actual"
            Case "<1><2>"
                respDescription = "Comando invalido en el documento actual"
            Case "<1><3>"
                respDescription = "Jumper 1 de servicio conectado"
            Case "<1><4>"
                respDescription = "Jumper 2 de reset conectado"
            Case "<1><5>"
                respDescription = "Comando sólo aceptado con Jumper de Servicio"
            Case "<2><2>"
                respDescription = "Comando inválido"
            Case "<2><5>"
                respDescription = "Falta campo obligatorio"
            Case "<2><16>"
                respDescription = "Longitud de campo inválida"
            Case "<2><17>"
                respDescription = "Valor de campo inválido"
            Case "<3><1>"
                respDescription = "Tapa abierta"
            Case "<3><2>"
                respDescription = "Impresora fuera de línea"
            Case "<3><3>"
                respDescription = "Impresión detenida por alta temperatura del cabezal"
            Case "<3><4>"
                respDescription = "Impresora sin papel"
            Case "<3><5>"
                respDescription = "Cerca de fin de papel"
            Case "<3><6>"
                respDescription = "Error del cortador de papel"
            Case "<3><7>"
                respDescription = "Impresión detenida por Buffer overflow del mecanismo"
            Case "<3><8>"
                respDescription = "Error no recuperable del mecanismo"
            Case "<4><2>"
                respDescription = "Error de fiscalización"
            Case "<5><2>"
                respDescription = "Error en cambio de fecha"
            Case "<5><3>"
                respDescription = "Fecha inválida"
            Case "<5><8>"
                respDescription = "Número de línea de Encabezado/Cola inválido"
            Case "<5><59>"
                respDescription = "RNC no puede ser modificado"
            Case "<6><1>"
                respDescription = "Memoria de transacciones llena"
            Case "<6><2>"
                respDescription = "Apuntadores de la memoria de transacciones inválidos"
            Case "<6><3>"
                respDescription = "Memoria de transacciones desconectada"
            Case "<6><4>"
                respDescription = "Error en lectura o escritura de Memoria de transacciones"
            Case "<6><5>"
                respDescription = "Memoria de transacciones inválida"
            Case "<6><9>"
                respDescription = "Periodo auditado sin datos"
            Case "<6><10>"
                respDescription = "No hay mas datos que auditar"
            Case "<6><11>"
                respDescription = "No se encuentra el documento"
            Case "<8><1>"
                respDescription = "Comando invalido fuera de jornada fiscal"
            Case "<8><2>"
                respDescription = "No se ha iniciado la jornada fiscal"
            Case "<8><3>"
                respDescription = "Memoria fiscal llena"
            Case "<8><4>"
                respDescription = "Más de 26 horas desde el último cierre. Se requiere Z"
            Case "<8><5>"
                respDescription = "Memoria fiscal desconectada"
            Case "<8><6>"
                respDescription = "Memoria fiscal invalida"
            Case "<8><7>"
                respDescription = "Periodo fiscal sin datos"
            Case "<8><11>"
                respDescription = "No se pueden emitir 2 Z el mismo dia"
            Case "<9><9>"
                respDescription = "Total debe ser mayor a cero"
            Case "<10><34>"
                respDescription = "Cantidad inválida"
            Case "<10><45>", "<10>-"
                respDescription = "Límite de líneas de comentario en doc. fiscal"
            Case "<14><1>"
                respDescription = "Límite de líneas en documento no fiscal"
            Case "<255><240>"
                respDescription = "Error de checksum en comando de fiscalizacion"
            Case "<255><241>"
                respDescription = "Checksum de Fiscalizacion no esta presente en el comando"
            Case Else
                respDescription = "Error desconocido"
        End Select
        Return respDescription
    End Function

    ''' <summary>
    ''' The caret is moved to the end with a zero-length selection, so that SelectionColor applies
    ''' to the text appended next and not to existing text. Because the color is set through
    ''' SelectionColor, tbxLogContent must be a RichTextBox.
    ''' </summary>
    Public Sub AddText(ByVal text As String, ByVal color As Color)

        tbxLogContent.SelectionStart = tbxLogContent.TextLength
        tbxLogContent.SelectionLength = 0

        tbxLogContent.SelectionColor = color
        tbxLogContent.AppendText(text)
        ' Restoring the default color at the insertion point keeps the color from carrying over to
        ' anything inserted later without its own color.
        tbxLogContent.SelectionColor = tbxLogContent.ForeColor

    End Sub

End Class
