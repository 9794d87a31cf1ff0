' A WinForms dialog that links the app to a WaPro HTTP server, shows whether it is linked, and
' sends the contact in the selected grid row a text or media message. Load fills the message and
' attachment from the cached Settings table and user settings, then asks the server's "state"
' endpoint. When not linked, the not-connected UI clicks the QR button itself, and the two timers
' run: Timer1 animates a spinner and progress bar, and Timer2 polls state until linked.
' ConnectedMob and the IsWaProConnected setting carry the link state between calls. Sending checks
' the number with the server, posts to sendtext or sendmedia, then marks the row's QID in LDetails
' and counts sends per day.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.ServiceProcess
Imports System.Text
Imports System.Web
Imports System.Web.Script.Serialization

Namespace DorriTra
Public Class FrmWaPro
    ''' <summary>
    ''' Position of the next frame in spinnerFrames; the Mod in Timer1_Tick keeps it within 0 to 9.
    ''' </summary>
    Private spinnerIndex As Integer = 0
    Private ReadOnly spinnerFrames As String() = New String() {"⠋", "⠙", "⠹", "⠸", "⠼", "⠴", "⠦", "⠧", "⠇", "⠏"}
    ''' <summary>
    ''' One client is shared by every request here, and each URI is built by appending a path to
    ''' My.Settings.WaProServerIP, so that setting needs its trailing "/" for the two parts to join
    ''' into a valid URI.
    ''' </summary>
    Private ReadOnly apiClient As New HttpClient()
    ''' <summary>
    ''' Set from the server's User field by CheckConnectionState and shown by
    ''' UpdateUIConnectedState; an empty or missing User keeps the previous value.
    ''' </summary>
    Public ConnectedMob As String
    ''' <summary>
    ''' Load sets this to MobileNoListIndex, used as a row index into the cached Settings table;
    ''' BtnSaveWaPro_Click overwrites it with that index plus one.
    ''' </summary>
    Public RecordId As Integer
    ''' <summary>
    ''' Shared for building request payloads and reading every response body.
    ''' </summary>
    Private ReadOnly serializer As New JavaScriptSerializer()
    ''' <summary>
    ''' Called from Load only when the first state check reports not connected.
    ''' </summary>
    Private Sub StartTimers()
        Timer1.Start()
        Timer2.Start()
    End Sub

    Private Sub StopTimers()
        Timer1.Stop()
        Timer2.Stop()
    End Sub

    ''' <summary>
    ''' Runs one frame of the busy animation per tick; with the 10 ms interval set in ResetUIAsync,
    ''' filling the bar takes 50 ticks, at least about half a second.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Value steps by 2 from 0 up to the default Maximum of 100, so it lands exactly on Maximum
        ' after 50 ticks. A step that does not divide 100 would miss the check below, and the
        ' setter throws once Value passes Maximum.
        ProgressBar1.Value += 2
        ' Runs from 0.02 on the first tick to 1.0 on the last, and picks the spinner's colour.
        Dim percentage As Double = ProgressBar1.Value / ProgressBar1.Maximum


        LblSpinner.Visible = True
        ProgressBar1.Visible = True
        LblSpinner.Text = spinnerFrames(spinnerIndex)
        spinnerIndex = (spinnerIndex + 1) Mod spinnerFrames.Length
        UpdateBackgroundColor(LblSpinner, percentage)
        ' Timer1 stops itself here, but Timer2 is left running, so state polling goes on after the
        ' animation ends.
        If ProgressBar1.Value = ProgressBar1.Maximum Then
            ' Timer1 comes back only through StartTimers or the error branch of
            ' CheckConnectionState.
            Timer1.Enabled = False
            ProgressBar1.Value = 0
            LblSpinner.Visible = False
            ProgressBar1.Visible = False
            BtnAttachment.Visible = True
            BtnAttchMsg.Visible = True
            LblBrowse.Visible = True
            BtnSaveWaPro.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Splits 0..1 into five equal segments between six colours and blends within the segment,
    ''' setting the label's text colour (ForeColor).
    ''' </summary>
    Private Sub UpdateBackgroundColor(targetLabel As Label, progressPercentage As Double)

        Dim colors As Color() = {Color.White, Color.Coral, Color.Magenta, Color.Green, Color.Yellow, Color.AliceBlue}
        Dim segmentCount As Integer = colors.Length
        ' Six colours give five gaps, so each segment spans 0.2 of the progress.
        Dim segmentStep As Double = 1.0 / (segmentCount - 1)


        ' Int truncates, so segmentPercentage below runs from 0 to 1 within the segment. Example:
        ' 0.76 / 0.2 = 3.8 gives 3, and (0.76 - 0.6) / 0.2 = 0.8, a shade from Green towards Yellow.
        Dim segmentIndex As Integer = Int(progressPercentage / segmentStep)

        ' At progress 1.0 the index is 5 and the fraction 0, the last colour itself.
        Dim segmentPercentage As Double = (progressPercentage - segmentIndex * segmentStep) / segmentStep


        Dim startColor As Color = colors(segmentIndex)
        ' Math.Min keeps the end index at 5 when the start is already the last colour, so
        ' colors(6) is never read.
        Dim endColor As Color = colors(Math.Min(segmentIndex + 1, segmentCount - 1))


        targetLabel.ForeColor = InterpolateColors(startColor, endColor, segmentPercentage)
    End Sub

    ''' <summary>
    ''' Blends each channel linearly and returns an opaque colour. The Double results are converted
    ''' to Integer by rounding to even: halfway from White (255,255,255) to Coral (255,127,80) gives
    ''' 255, 191 and 167.5, which becomes 168.
    ''' </summary>
    Private Function InterpolateColors(startColor As Color, endColor As Color, percentage As Double) As Color

        ' The clamp to 0..255 keeps Color.FromArgb from throwing should the blend run outside
        ' both colours.
        Dim red As Integer = Math.Max(Math.Min((1 - percentage) * startColor.R + percentage * endColor.R, 255), 0)
        Dim green As Integer = Math.Max(Math.Min((1 - percentage) * startColor.G + percentage * endColor.G, 255), 0)
        Dim blue As Integer = Math.Max(Math.Min((1 - percentage) * startColor.B + percentage * endColor.B, 255), 0)

        Return Color.FromArgb(red, green, blue)
    End Function


    ''' <summary>
    ''' Switches the form to the linked layout: the status picture if the file exists, the send,
    ''' attachment and disconnect controls shown, the QR and state buttons hidden, and state polling
    ''' stopped.
    ''' </summary>
    Private Sub UpdateUIConnectedState()
        PictureBox1.Refresh()

        Dim connectedImagePath As String = Path.Combine(Application.StartupPath, "WaProStatus.jpg")
        If File.Exists(connectedImagePath) Then
            ' The old image is disposed before replacement because Image.FromFile keeps the file
            ' locked and the bitmap in memory while the image lives.
            PictureBox1.BackgroundImage?.Dispose()
            PictureBox1.BackgroundImage = Image.FromFile(connectedImagePath)
            PictureBox1.BackgroundImageLayout = ImageLayout.Stretch
        End If

        BtnDisconnect.Visible = True
        BtnAttachment.Visible = True
        BtnAttchMsg.Visible = True
        LblBrowse.Visible = True
        BtnSaveWaPro.Visible = True
        TxtAttchPath.Visible = True
        LblBrowse.Visible = True
        BtnSendWaProMsg.Visible = True
        btnGetQRCode.Visible = False
        btnGetState.Visible = False
        TxtSelectedNumber.Visible = True
        ' Only polling stops here; CheckConnectionState hides the spinner and bar right after this
        ' returns.
        Timer2.Stop()
        LblStatusMsg.Text = "WaPro is connected to your Number now!"
        LblConnecteTo.Visible = True
        LblConnecteTo.Text = "with: " & ConnectedMob

    End Sub

    ''' <summary>
    ''' Switches to the not-linked layout and immediately requests a QR code by clicking the QR
    ''' button.
    ''' </summary>
    Private Sub UpdateUINotConnectedState()
        PictureBox1.Refresh()

        Dim notConnectedImagePath As String = Path.Combine(Application.StartupPath, "NotConnected.jpg")
        If File.Exists(notConnectedImagePath) Then
            PictureBox1.BackgroundImage?.Dispose()
            PictureBox1.BackgroundImage = Image.FromFile(notConnectedImagePath)
            PictureBox1.BackgroundImageLayout = ImageLayout.Stretch
        End If

        btnGetQRCode.Visible = True
        btnGetState.Visible = True
        BtnDisconnect.Visible = False
        BtnSendWaProMsg.Visible = False
        LblBrowse.Visible = False
        LblConnecteTo.Visible = False
        TxtSelectedNumber.Visible = False
        ' The async click handler runs only up to its first Await before PerformClick returns, so
        ' the text set next shows first and is replaced when the QR response arrives.
        btnGetQRCode.PerformClick()
        LblStatusMsg.Text = "WaPro is not connected to your WhatsApp Number currently! Please scan the QR Code and connect!"
    End Sub

    ''' <summary>
    ''' Only fills the two boxes; nothing is saved until BtnSaveWaPro_Click.
    ''' </summary>
    Private Sub LoadProfileSettings(message As String, attachment As String)
        RichTxtWaProMsg.Text = message
        TxtAttchPath.Text = attachment
    End Sub
    ''' <summary>
    ''' Trims, then checks only one rule per number: a number starting with "91" must have 6, 7, 8
    ''' or 9 as its third character, with no length check, while any other number must be 10 to 15
    ''' characters long. Example: "919876543210" passes, "915876543210" fails, and "12345" fails on
    ''' length.
    ''' </summary>
    Private Function ValidatePhoneNumber(phoneNumber As String) As Boolean
        phoneNumber = phoneNumber.Trim()
        Dim isValid As Boolean = True
        If phoneNumber.StartsWith("91") Then
            If Not "6789".Contains(phoneNumber.Substring(2, 1)) Then
                ShowInvalidNumberError("After '91', the number must start with a digit between 6 and 9.")
                isValid = False
            ElseIf phoneNumber.Substring(2, 1) = "0" Then
                ShowInvalidNumberError("Phone number should not have leading zeros after the country code '91'.")
                isValid = False
            End If
        ElseIf phoneNumber.Length < 10 OrElse phoneNumber.Length > 15 Then
            ShowInvalidNumberError("Phone number length must be between 10 and 15 digits for international numbers.")
            isValid = False
        End If
        Return isValid
    End Function
    ''' <summary>
    ''' Clears the number box after the user closes the error, so the bad input cannot be sent as
    ''' is.
    ''' </summary>
    Private Sub ShowInvalidNumberError(message As String)
        MessageBox.Show(message, "Invalid Phone Number", MessageBoxButtons.OK, MessageBoxIcon.Error)
        TxtSelectedNumber.Clear()
    End Sub
    ''' <summary>
    ''' Writes the message template to the Settings row whose ID is the profile index plus one; on a
    ''' database error it logs, shows the error and returns with nothing else saved and the form
    ''' still open.
    ''' </summary>
    Private Sub BtnSaveWaPro_Click(sender As Object, e As EventArgs) Handles BtnSaveWaPro.Click

        Using connection As New SqlConnection(GlobalVariables.ConnectionString)
            ' Example: MobileNoListIndex 0 updates the row with ID 1.
            RecordId = My.Settings.MobileNoListIndex + 1
            Try
                Dim updateQuery As String = "UPDATE Settings SET WAPPBody=@WAPPBody WHERE ID = @RecordId"

                connection.Open()

                Using command As SqlCommand = New SqlCommand(updateQuery, connection)
                    command.Parameters.AddWithValue("@RecordId", My.Settings.MobileNoListIndex + 1)
                    command.Parameters.AddWithValue("@WAPPBody", Me.RichTxtWaProMsg.Text)
                    command.ExecuteNonQuery()
                    command.Dispose()
                End Using
            Catch ex As Exception
                PubFunctions.LogError(ex)
                MessageBox.Show(ex.Message)
                Exit Sub
            Finally
                ' Also runs when the catch leaves with Exit Sub; the Using disposes the connection
                ' after that.
                connection.Close()
            End Try
        End Using
        ' Reached only when the UPDATE succeeded. The attachment path is kept in user settings,
        ' never in the Settings table.
        GlobalVariables.WAPPBody = Me.RichTxtWaProMsg.Text
        My.Settings.WaProAttachmentFileName = Me.TxtAttchPath.Text
        My.Settings.Save()
        MessageBox.Show("WhatsApp Settings Saved!")
        Me.Close()
    End Sub
    ''' <summary>
    ''' Any file type may be picked, starting in the program folder; cancelling leaves the current
    ''' path.
    ''' </summary>
    Private Sub BtnAttachment_Click(sender As Object, e As EventArgs) Handles BtnAttachment.Click
        Using fileDialog As New OpenFileDialog()
            fileDialog.Filter = "All Files (*.*)|*.*"
            fileDialog.InitialDirectory = System.Windows.Forms.Application.StartupPath
            If fileDialog.ShowDialog() = DialogResult.OK Then
                TxtAttchPath.Text = fileDialog.FileName
            End If
        End Using
    End Sub
    ''' <summary>
    ''' Loads the message text from a file, replacing what is in the box.
    ''' </summary>
    Private Sub BtnAttchMsg_Click(sender As Object, e As EventArgs) Handles BtnAttchMsg.Click
        Using fileDialog As New OpenFileDialog() With {
            .Filter = "Text Files (*.txt)|*.txt|All Files (*.*)|*.*",
            .Title = "Select a Text File"
        }
            fileDialog.InitialDirectory = System.Windows.Forms.Application.StartupPath
            If fileDialog.ShowDialog() = DialogResult.OK Then
                RichTxtWaProMsg.Text = File.ReadAllText(fileDialog.FileName)
            End If
        End Using
        ' The attachment path is cleared whether or not a file was chosen, so the next send goes
        ' to sendtext.
        TxtAttchPath.Text = ""
    End Sub

    ''' <summary>
    ''' Order matters: the profile index must be set before ResetUIAsync reads the template row, and
    ''' the timers start only after the first state check reports not connected.
    ''' </summary>
    Private Async Sub FrmWaPro_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        RecordId = CInt(My.Settings.MobileNoListIndex)
        Await ResetUIAsync()
        LblWaProServer.Text = "WaPro Server IP: " & My.Settings.WaProServerIP

        Try

            Dim isConnected As Boolean = Await CheckConnectionState()

            If Not isConnected Then
                StartTimers()
            End If
        Catch ex As Exception
            LblStatusMsg.Text = "Error on load: " & ex.Message
        End Try

    End Sub
    ''' <summary>
    ''' Reloads the Settings cache, then restores the saved attachment path and the profile's
    ''' template and sets the animation speed.
    ''' </summary>
    Private Async Function ResetUIAsync() As Task
        PubFunctions.cacheTableSQL = Await PubFunctions.CacheSettingsAsync()
        PictureBox1.Image = Nothing
        Me.TxtAttchPath.Text = My.Settings.WaProAttachmentFileName
        ' RecordId is the profile index FrmWaPro_Load took from MobileNoListIndex, so the template
        ' of the selected profile replaces any text in the box.
        Me.RichTxtWaProMsg.Text = PubFunctions.cacheTableSQL.Rows(RecordId).Item("WAPPBody").ToString
        Timer1.Interval = 10
        ' Only trims what is already in the number box; it does not fill it.
        Me.TxtSelectedNumber.Text = Me.TxtSelectedNumber.Text.Trim()
    End Function

    ''' <summary>
    ''' Polls the server while not linked; each not-linked reply also makes the not-connected UI
    ''' fetch a fresh QR code. Because the handler returns at its Await, a new tick can start while
    ''' an earlier check is still waiting.
    ''' </summary>
    Private Async Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Dim isConnected As Boolean = Await CheckConnectionState()

        If isConnected Then
            Timer2.Stop()
        End If

    End Sub

    ''' <summary>
    ''' Asks the server's state endpoint, switches the UI to linked or not linked, stores the result
    ''' as the string "True" or "False" in IsWaProConnected, and returns it.
    ''' </summary>
    Private Async Function CheckConnectionState() As Task(Of Boolean)

        ' A "Qrcode not available" message is left on screen rather than replaced by the wait
        ' text.
        If LblStatusMsg.Text <> "Qrcode not available" Then
            LblStatusMsg.Text = "Please wait while we check your connection state!"
        End If
        Try
            Dim requestUri As String = My.Settings.WaProServerIP & "state"
            Dim response = Await apiClient.GetAsync(requestUri)
            ' A non-success status throws here and is handled in the catch below.
            response.EnsureSuccessStatusCode()

            Dim responseData As String = Await response.Content.ReadAsStringAsync()
            Dim parsedResponse As TxnRespWithConnectionState = serializer.Deserialize(Of TxnRespWithConnectionState)(responseData)

            ' The echoed response shows only briefly; both UpdateUI methods set their own status
            ' text right after.
            LblStatusMsg.Text = serializer.Serialize(parsedResponse)

            If parsedResponse IsNot Nothing AndAlso parsedResponse.User IsNot Nothing AndAlso parsedResponse.User <> "" Then
                ConnectedMob = parsedResponse.User
            End If

            If parsedResponse IsNot Nothing AndAlso parsedResponse.Connected Then
                UpdateUIConnectedState()
                ProgressBar1.Visible = False
                LblSpinner.Visible = False
                My.Settings.IsWaProConnected = "True"
                My.Settings.Save()
                Return True
            Else
                ' Polling restarts before the not-linked layout, which in turn requests a new QR
                ' code.
                Timer2.Start()
                UpdateUINotConnectedState()
                My.Settings.IsWaProConnected = "False"
                My.Settings.Save()
                Return False
            End If

        Catch ex As Exception
            ' A send failure is matched by its exact message text; this branch starts no timer
            ' and, reaching End Function, returns VB's default False. Every other error, such as a
            ' bad status or unreadable JSON, restarts the Timer1 animation.
            If ex.Message = "An error occurred while sending the request." Then
                LblStatusMsg.Text = "Please check the WaPro Service Status once and Try Again!"
            Else
                LblStatusMsg.Text = "Error checking connection state: " & ex.Message
                Timer1.Start()
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' A 403 or 404 reply carries a JSON body whose Data.Message is shown, and a 404 also stops
    ''' polling; any other success reply is read as image bytes.
    ''' </summary>
    Private Async Sub BtnGetQRCode_Click(sender As Object, e As EventArgs) Handles btnGetQRCode.Click
        LblStatusMsg.Text = ""
        Try

            Dim requestUri As String = My.Settings.WaProServerIP & "qrcode"
            Dim response = Await apiClient.GetAsync(requestUri)

            If response.StatusCode = HttpStatusCode.Forbidden OrElse response.StatusCode = HttpStatusCode.NotFound Then
                Dim responseData As String = Await response.Content.ReadAsStringAsync()
                Dim parsedResponse As TxnRespWithQRCode = serializer.Deserialize(Of TxnRespWithQRCode)(responseData)
                LblStatusMsg.Text = parsedResponse.Data.Message
                If response.StatusCode = HttpStatusCode.NotFound Then
                    Timer2.Stop()
                End If
            Else
                response.EnsureSuccessStatusCode()

                PictureBox1.Refresh()
                Dim responseData = Await response.Content.ReadAsByteArrayAsync()
                ' GDI+ needs a bitmap's source stream to stay open, so the image is copied into a
                ' new Bitmap that the PictureBox can keep after the stream and the first bitmap
                ' are disposed.
                Using imageStream As New MemoryStream(responseData), streamBitmap As New Bitmap(imageStream, False)
                    Dim qrBitmap As New Bitmap(streamBitmap)
                    PictureBox1.Image = qrBitmap
                    LblStatusMsg.Text = "WaPro is not connected to any WhatsApp Number currently! Please scan the QR Code and connect!"
                    ' Ends state polling while a code is on screen.
                    Timer2.Stop()
                End Using
            End If
        Catch ex As Exception
            LblStatusMsg.Text = "Error getting QR Code: " & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Reruns the same check and UI switch as Load.
    ''' </summary>
    Private Async Sub BtnGetState_Click(sender As Object, e As EventArgs) Handles btnGetState.Click
        Await CheckConnectionState()
    End Sub

    ''' <summary>
    ''' Calls DELETE disconnect without checking the status, so an error body is also read as a
    ''' DisconnectResponse. It then marks the state as not linked, restarts polling and rechecks,
    ''' which on a not-linked reply fetches a new QR code.
    ''' </summary>
    Private Async Sub BtnDisconnect_Click(sender As Object, e As EventArgs) Handles BtnDisconnect.Click
        LblStatusMsg.Text = ""
        Try
            Dim response = Await apiClient.DeleteAsync(My.Settings.WaProServerIP & "disconnect")

            Dim responseData As String = Await response.Content.ReadAsStringAsync()
            Dim parsedResponse As DisconnectResponse = serializer.Deserialize(Of DisconnectResponse)(responseData)
            LblStatusMsg.Text = parsedResponse.Reason

            PictureBox1.Image = Nothing
            btnGetQRCode.Visible = True
            btnGetState.Visible = True
            My.Settings.IsWaProConnected = "False"
            My.Settings.Save()
            Timer2.Start()

            Await CheckConnectionState()
        Catch ex As Exception
            LblStatusMsg.Text = "Error disconnecting: " & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Restarts the local Windows service named WAPro-API, stopping it first only if it is running,
    ''' then restores the QR button and polling and rechecks the state. A failed stop or start skips
    ''' all of that and only shows the error.
    ''' </summary>
    Private Async Sub BtnRestartWaProService_Click(sender As System.Object, e As System.EventArgs) Handles btnRestartWaProService.Click
        Try
            PictureBox1.Image = Nothing
            Dim serviceName As String = "WAPro-API"
            Dim waProService As New ServiceController(serviceName)

            If waProService.Status = ServiceControllerStatus.Running Then
                waProService.Stop()
                ' Each wait runs off the UI thread and gives up after 30 seconds, landing in the
                ' catch. Stopping and starting a Windows service needs rights to control it, and a
                ' denial lands in the catch too.
                Await Task.Run(Sub() waProService.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(30)))
            End If

            waProService.Start()
            Await Task.Run(Sub() waProService.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(30)))

            MessageBox.Show("WAPro-API Service has been restarted successfully.")

            btnGetQRCode.Visible = True
            Timer2.Start()

            Await CheckConnectionState()

        Catch ex As Exception
            MessageBox.Show("Error restarting service: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the server's Success flag for a number that exists. On an error reply, a message
    ''' containing "on whatsapp" in any case is shown as not registered, using the box's text rather
    ''' than the stripped number. Any exception shows a box and returns False.
    ''' </summary>
    Private Async Function IsPhoneNumberRegistered(phoneNumber As String) As Task(Of Boolean)
        Try
            ' The number goes into the query unescaped; the caller strips a leading "+", which in
            ' a query string would read as a space.
            Dim requestUri As String = My.Settings.WaProServerIP & $"checkPhoneNumber?phoneNumber={phoneNumber}"
            Dim response = Await apiClient.GetAsync(requestUri)

            If response.IsSuccessStatusCode Then
                Dim responseData As String = Await response.Content.ReadAsStringAsync()
                Dim parsedResponse As CheckPhoneNumberResponse = serializer.Deserialize(Of CheckPhoneNumberResponse)(responseData)
                Return parsedResponse.Success
            Else
                Dim responseData As String = Await response.Content.ReadAsStringAsync()
                Dim parsedResponse As CheckPhoneNumberResponse = serializer.Deserialize(Of CheckPhoneNumberResponse)(responseData)
                If parsedResponse IsNot Nothing AndAlso parsedResponse.Data IsNot Nothing Then
                    If parsedResponse.Data.Message.IndexOf("on whatsapp", System.StringComparison.OrdinalIgnoreCase) >= 0 Then
                        LblStatusMsg.Text = "Mobile Number: " & TxtSelectedNumber.Text & " is not registered on WhatsApp!"
                    Else
                        LblStatusMsg.Text = "Unknown error occurred."
                    End If
                End If
                Return False
            End If

        Catch ex As Exception
            MessageBox.Show("Error checking phone number: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks the internet link and the daily counter, then the number's registration. It sends
    ''' media or text, and on success marks the selected grid row's QID as sent in LDetails, counts
    ''' the send and closes.
    ''' </summary>
    Private Async Sub BtnSendWaProMsg_Click(sender As Object, e As EventArgs) Handles BtnSendWaProMsg.Click
        ' A column matches on either its header or its bound property name; if none matches,
        ' columnIndex stays 0 and the first column's value is used as the QID.
        Dim QID As String = "QID"
        Dim columnIndex As Integer = 0
        If PubFunctions.CheckInternetConnection() = False Then
            MsgBox("Please check your Internet connection first and then click again!!", vbInformation)
            Exit Sub
        End If
        ' The counter resets when the stored day differs from today. Example: 40 sends yesterday
        ' become 0, and this send then makes 1.
        If My.Settings.WappSentDate <> Today Then
            My.Settings.WappSentToday = 0
            My.Settings.WappSentDate = Today
            My.Settings.Save()
        End If

        Dim gridView As DataGridView = My.Forms.FrmIMDataMGR.ADGV2
        Dim toBeUpdatedMobileNumber As String
        ' Get the text from the TextBox
        toBeUpdatedMobileNumber = Me.TxtSelectedNumber.Text

        ' Check if the number starts with "+" and remove it if present
        If toBeUpdatedMobileNumber.StartsWith("+") Then
            toBeUpdatedMobileNumber = toBeUpdatedMobileNumber.Substring(1)
        End If


        Try

            Dim isRegistered As Boolean = Await IsPhoneNumberRegistered(toBeUpdatedMobileNumber)

            If isRegistered Then
                Dim message As String = RichTxtWaProMsg.Text

                ' A non-empty attachment path chooses sendmedia. The whole file is read into
                ' memory and Base64 encoded, which grows it by a third (3 MB becomes 4 MB of
                ' text). The MIME type comes from the file extension, and the message becomes the
                ' caption.
                If Not String.IsNullOrEmpty(TxtAttchPath.Text) Then
                    Dim fileBytes As Byte() = System.IO.File.ReadAllBytes(TxtAttchPath.Text)
                    Dim base64DataString As String = Convert.ToBase64String(fileBytes)
                    Dim payload As New Dictionary(Of String, Object) From {
                        {"base64data", base64DataString},
                        {"mimeType", MimeMapping.GetMimeMapping(TxtAttchPath.Text)},
                        {"caption", message},
                        {"filename", System.IO.Path.GetFileName(TxtAttchPath.Text)}
                    }

                    Dim json As String = serializer.Serialize(payload)
                    Dim content As New StringContent(json, Encoding.UTF8, "application/json")

                    Dim requestUri As String = My.Settings.WaProServerIP & $"{toBeUpdatedMobileNumber}/sendmedia"
                    Dim response = Await apiClient.PostAsync(requestUri, content)

                    If response.IsSuccessStatusCode Then
                        Dim responseData As String = Await response.Content.ReadAsStringAsync()
                        Dim parsedResponse As SuccessResponse = serializer.Deserialize(Of SuccessResponse)(responseData)

                        If parsedResponse.Success Then
                            LblStatusMsg.Text = "Message with Media sent successfully!"
                            ' The pause keeps the success text visible before the form closes.
                            Await Task.Delay(2000)
                            For Each column As DataGridViewColumn In My.Forms.FrmIMDataMGR.ADGV2.Columns
                                If column.HeaderText = QID OrElse column.DataPropertyName = QID Then
                                    columnIndex = column.Index
                                    Exit For
                                End If
                            Next
                            ' The row comes from the first selected cell of the grid on
                            ' FrmIMDataMGR; with no cell selected this throws into the outer catch
                            ' after the message has already gone, leaving the row and counter
                            ' unchanged.
                            Dim cellValue As Object = My.Forms.FrmIMDataMGR.ADGV2.SelectedCells(0).DataGridView.Rows(My.Forms.FrmIMDataMGR.ADGV2.SelectedCells(0).RowIndex).Cells(columnIndex).Value
                            Dim UpdateQuery As String = "Update LDetails Set Remark2=@Remark2  Where QID=@QID"
                            Using connection As New SqlConnection(GlobalVariables.ConnectionString)
                                connection.Open()
                                ' Create a command with parameters
                                Using command As SqlCommand = New SqlCommand(UpdateQuery, connection)
                                    command.Parameters.AddWithValue("@Remark2", "WhatsApp Sent")
                                    command.Parameters.AddWithValue("@QID", Convert.ToString(cellValue))
                                    command.ExecuteNonQuery()
                                    command.Dispose()
                                End Using
                            End Using
                            ' The counter goes up only after the row update has run.
                            My.Settings.WappSentToday += 1
                            My.Settings.Save()
                            Me.Close()
                        Else
                            LblStatusMsg.Text = "Failed to send media."
                        End If
                    Else
                        ' An error reply is read as Data, and its Error and Message are shown
                        ' while the form stays open.
                        Dim responseData As String = Await response.Content.ReadAsStringAsync()
                        Dim parsedResponse As Data = serializer.Deserialize(Of Data)(responseData)
                        LblStatusMsg.Text = $"Error: {parsedResponse.Error}, Message: {String.Join(", ", parsedResponse.Message)}"
                    End If
                Else
                    ' The text branch mirrors the media branch, posting the message with link
                    ' previews on.
                    Dim requestUri As String = My.Settings.WaProServerIP & $"{toBeUpdatedMobileNumber}/sendtext"
                    Dim payload As New Dictionary(Of String, Object) From {
                        {"text", message},
                        {"sendLinkPreview", True}
                    }

                    Dim json As String = serializer.Serialize(payload)
                    Dim content As New StringContent(json, Encoding.UTF8, "application/json")

                    Dim response = Await apiClient.PostAsync(requestUri, content)

                    If response.IsSuccessStatusCode Then
                        Dim responseData As String = Await response.Content.ReadAsStringAsync()
                        Dim parsedResponse As SuccessResponse = serializer.Deserialize(Of SuccessResponse)(responseData)

                        ' As in the media branch, the row update, the counter and closing happen
                        ' only when the server reports Success.
                        If parsedResponse.Success Then
                            LblStatusMsg.Text = "Text Message sent successfully!"
                            Await Task.Delay(2000)
                            For Each column As DataGridViewColumn In My.Forms.FrmIMDataMGR.ADGV2.Columns
                                If column.HeaderText = QID OrElse column.DataPropertyName = QID Then
                                    columnIndex = column.Index
                                    Exit For
                                End If
                            Next
                            Dim cellValue As Object = My.Forms.FrmIMDataMGR.ADGV2.SelectedCells(0).DataGridView.Rows(My.Forms.FrmIMDataMGR.ADGV2.SelectedCells(0).RowIndex).Cells(columnIndex).Value
                            Dim UpdateQuery As String = "Update LDetails Set Remark2=@Remark2  Where QID=@QID"
                            Using connection As New SqlConnection(GlobalVariables.ConnectionString)
                                connection.Open()
                                ' Create a command with parameters
                                Using command As SqlCommand = New SqlCommand(UpdateQuery, connection)
                                    command.Parameters.AddWithValue("@Remark2", "WhatsApp Sent")
                                    command.Parameters.AddWithValue("@QID", Convert.ToString(cellValue))
                                    command.ExecuteNonQuery()
                                    command.Dispose()
                                End Using
                            End Using
                            My.Settings.WappSentToday += 1
                            My.Settings.Save()
                            Me.Close()

                        Else
                            LblStatusMsg.Text = "Failed to send message."
                        End If
                    Else
                        ' As in the media branch, the error reply is read as Data and the form
                        ' stays open.
                        Dim responseData As String = Await response.Content.ReadAsStringAsync()
                        Dim parsedResponse As Data = serializer.Deserialize(Of Data)(responseData)
                        LblStatusMsg.Text = $"Error: {parsedResponse.Error}, Message: {String.Join(", ", parsedResponse.Message)}"
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure, including reading the attachment file, ends here with the form left
            ' open for another try.
            MessageBox.Show("Error sending message: " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
