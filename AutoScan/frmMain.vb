' Lets an operator watch a Windows service and view or change the serial-port and reader settings
' it uses. On load the form fills the option lists, registers validators and sets up logging, then
' starts a service monitor. Its status events, once marshalled to the UI thread, enable editing,
' attach to the client's status and tag events, and fetch the current ScanConfig while the service
' is Running. The fetched config is held in _scanConfig and copied into the controls by
' UpdateTagConfigOptions. Saving runs the reverse copy after a password check and per-field
' checks, then sends the config back through the client, while scanned tags stream into a capped
' list, newest first.
Imports AutoScanLibrary

''' <summary>
''' Main form.
''' </summary>
''' <remarks></remarks>
Public Class frmMain

    ''' <summary>
    ''' Service name passed to the monitor; status events carrying any other name are ignored by
    ''' Monitor_StatusChanged.
    ''' </summary>
    Private Const SERVICENAME As String = "AutoScanSvc"

    'private fields
    Private _monitor As RenleTro.Utility.ServiceMonitor
    ''' <summary>
    ''' Client taken when the service reports Running and Nothing before that; the buttons are
    ''' enabled only after it has been set.
    ''' </summary>
    Private _proxy As AutoScanClient
    ''' <summary>
    ''' Last config read from the service. While it is Nothing, UpdateTagConfigOptions clears every
    ''' field, and the save handler writes into this same object before sending it.
    ''' </summary>
    Private _scanConfig As AutoScanLibrary.ScanConfig = Nothing
    ''' <summary>
    ''' Holds the rules for the three numeric text boxes; the save handler checks IsValid on each
    ''' before converting its text.
    ''' </summary>
    Private _formValidator As RenleTro.Windows.Forms.FormValidator

    ''' <summary>
    ''' Default constructor.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Load handler.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' Buttons stay disabled until the monitor reports the service Running, which is when the
        ' client and config are fetched.
        SetEditEnables(False)

        ' Each numeric box is registered with its bounds, for example 0.0 to 30.0 for RFID power;
        ' these are what IsValid enforces when saving.
        _formValidator = RenleTro.Windows.Forms.FormValidator.Create()
        _formValidator.AddRangeValidatedControl(Me.RfidPowerTextBox, 0.0, 30.0, 0.5, 1, True, False)
        _formValidator.AddRangeValidatedControl(Me.TagTimeoutTextBox, 1, 99, 2, True, False)
        _formValidator.AddRangeValidatedControl(Me.RxSensitivityTextBox, 0, 9, 1, True, False)

        Me.VersionStatusLabel.Text = "Version: " & My.Application.Info.Version.ToString()

        ' Settings are upgraded before DebugLogging is read below, so a value carried over from an
        ' earlier version decides the log level.
        UpgradeMySettings()
        RestoreWindowState()

        RenleTro.Logger.Init()
        If My.Settings.DebugLogging Then
            RenleTro.Logger.SetLevel(RenleTro.Logger.ToLevelMask(RenleTro.Logger.LogLevel.Debug))
        Else
            RenleTro.Logger.SetLevel(RenleTro.Logger.ToLevelMask(RenleTro.Logger.LogLevel.Info))
        End If
        RenleTro.Logger.Log(RenleTro.Logger.LogLevel.Info, "In CabineTRACK AutoScan {0}", If(My.Settings.DebugLogging, "Default User", "User Defined"))

        _monitor = RenleTro.Utility.ServiceMonitor.CreateAndStartMonitor(SERVICENAME)
        ' The handler is attached before Refresh so a status reported by that call is not missed.
        AddHandler _monitor.StatusChanged, AddressOf Monitor_StatusChanged
        _monitor.Refresh()

        ' Lists are filled before UpdateTagConfigOptions, which selects entries by text or index;
        ' with _scanConfig still Nothing at this point, that call clears every field.
        UpdateConfigOptions()
        UpdateTagConfigOptions()

        UpdateStatusItem(Me.ServiceStatusLabel, "Service", False)

        RefreshRG900List()
        RefreshConfigList()
        UpdateComStatus()

        Me.TagListBox.Items.Clear()

    End Sub

    Private Sub SetEditEnables(ByVal enabled As Boolean)
        GetConfigButton.Enabled = enabled
        SetConfigButton.Enabled = enabled
    End Sub

    ''' <summary>
    ''' For a threadpool event this runs twice: the first call posts itself to the UI thread with
    ''' the same arguments and returns, and the second does the work.
    ''' </summary>
    Private Sub Monitor_StatusChanged(ByVal serviceName As String, ByVal status As ServiceProcess.ServiceControllerStatus)

        'all status changes are being fired from a threadpool thread, thus they must be marshalled into the GUI thread
        '   before any winform calls are made.
        If Me.InvokeRequired = True Then
            'BeginInvoke is asynchronous
            Me.BeginInvoke(New RenleTro.Utility.ServiceMonitor.StatusChangedDelegate(AddressOf Monitor_StatusChanged), New Object() {serviceName, status})
        Else
            'handle the event
            If serviceName = SERVICENAME Then
                ' Every Running report re-reads the config from the service and reloads the
                ' fields, so edits not yet saved are replaced.
                If _monitor.State = ServiceProcess.ServiceControllerStatus.Running Then
                    UpdateStatusItem(Me.ServiceStatusLabel, "Service", True)
                    _proxy = AutoScanClient.instance
                    ' The instance is the same while the service runs: its handlers are added once.
                    RemoveHandler _proxy.StatusUpdate, AddressOf OnStatusChanged
                    RemoveHandler _proxy.TagScanned, AddressOf OnTagScanned
                    AddHandler _proxy.StatusUpdate, AddressOf OnStatusChanged
                    AddHandler _proxy.TagScanned, AddressOf OnTagScanned
                    _scanConfig = _proxy.GetScanConfig()

                    UpdateTagConfigOptions()
                    SetEditEnables(True)
                Else
                    UpdateStatusItem(Me.ServiceStatusLabel, "Service", False)
                    SetEditEnables(False)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clearing first means that with no client the fields are emptied instead of keeping stale
    ''' values.
    ''' </summary>
    Private Sub btnGetConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GetConfigButton.Click
        _scanConfig = Nothing
        If Not _proxy Is Nothing Then
            _scanConfig = _proxy.GetScanConfig()
        End If
        UpdateTagConfigOptions()
    End Sub

    ''' <summary>
    ''' Saves only after the password matches and each control passes, in order: port, baud, data
    ''' bits, parity, stop bits, handshake, then the three numeric boxes. The first failure shows a
    ''' message, moves focus to that control and sends nothing.
    ''' </summary>
    Private Sub btnSetConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetConfigButton.Click
        Using Password As frmEnterPassword = New frmEnterPassword()
            Dim result As DialogResult = Password.ShowDialog()
            If result = Windows.Forms.DialogResult.OK Then
                ' The entered text is hashed and compared as a string with the stored
                ' ConfigPasswordHash setting.
                Dim entered As String = AutoScan.Functions.Hash512(Password.Password)
                If entered = My.Settings.ConfigPasswordHash Then
                    If Me.PortNameComboBox.SelectedIndex = -1 Then
                        MessageBox.Show("Please select valid COM Port.")
                        Me.PortNameComboBox.Focus()
                    Else
                        If Me.BaudRateComboBox.SelectedIndex = -1 Then
                            MessageBox.Show("Please select Baud Rate")
                            Me.BaudRateComboBox.Focus()
                        Else
                            If Me.DataBitsComboBox.SelectedIndex = -1 Then
                                MessageBox.Show("Please select Data Bits")
                                Me.DataBitsComboBox.Focus()
                            Else
                                If Me.ParityComboBox.SelectedIndex = -1 Then
                                    MessageBox.Show("Please select Parity")
                                    Me.ParityComboBox.Focus()
                                Else
                                    If Me.StopBitsComboBox.SelectedIndex = -1 Then
                                        MessageBox.Show("Please select Stop Bits")
                                        Me.StopBitsComboBox.Focus()
                                    Else
                                        If Me.HandshakeComboBox.SelectedIndex = -1 Then
                                            MessageBox.Show("Please select Handshake")
                                            Me.HandshakeComboBox.Focus()
                                        Else
                                            If Not _formValidator.IsValid(Me.RfidPowerTextBox) Then
                                                MessageBox.Show("Please select a valid RFID Power value")
                                                Me.RfidPowerTextBox.Focus()
                                            Else
                                                If Not _formValidator.IsValid(Me.TagTimeoutTextBox) Then
                                                    MessageBox.Show("Please select a valid Tag Timeout value")
                                                    Me.TagTimeoutTextBox.Focus()
                                                Else
                                                    If Not _formValidator.IsValid(Me.RxSensitivityTextBox) Then
                                                        MessageBox.Show("Please select a valid Rx Sensitivity value")
                                                        Me.RxSensitivityTextBox.Focus()
                                                    Else

                                                        ' These boxes have already passed validation, so the
                                                        ' conversions get in-range text; for example "12.5"
                                                        ' becomes 12.5 and "3" becomes SByte 3.
                                                        _scanConfig.ReaderEquipmentCode = CDbl(Me.RfidPowerTextBox.Text)
                                                        _scanConfig.LowerThreshold = CSByte(Me.RxSensitivityTextBox.Text)
                                                        _scanConfig.ScanCount = CInt(Me.TagTimeoutTextBox.Text)

                                                        _scanConfig.ComPort = Me.PortNameComboBox.SelectedItem.ToString()
                                                        _scanConfig.BaudRate = CInt(Me.BaudRateComboBox.SelectedItem)
                                                        _scanConfig.DataBits = CInt(Me.DataBitsComboBox.SelectedItem)
                                                        ' Parity, stop bits and handshake are stored as list
                                                        ' positions, e.g. "Even" at index 2 is saved as 2;
                                                        ' UpdateTagConfigOptions reads them back the same
                                                        ' way.
                                                        _scanConfig.Parity = Me.ParityComboBox.SelectedIndex
                                                        _scanConfig.StopBits = Me.StopBitsComboBox.SelectedIndex
                                                        _scanConfig.FlowControl = Me.HandshakeComboBox.SelectedIndex

                                                        ' A False return only produces a message;
                                                        ' _scanConfig keeps the new values either way.
                                                        If Not _proxy.SendScanConfig(_scanConfig) Then
                                                            MessageBox.Show("Unable to store requested Config")
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    MessageBox.Show("Invalid password.", "Access Denied", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Rebuilds every option list. Baud and data-bit items are Integers, which
    ''' UpdateTagConfigOptions matches by their text, such as "9600".
    ''' </summary>
    Private Sub UpdateConfigOptions()
        RefreshComList()

        Me.BaudRateComboBox.Items.Clear()
        Me.BaudRateComboBox.Items.AddRange(New Object() {4800, 9600, 19200, 38400, 57600, 115200})

        Me.DataBitsComboBox.Items.Clear()
        Me.DataBitsComboBox.Items.AddRange(New Object() {7, 8})

        Me.StopBitsComboBox.Items.Clear()
        ' Items are matched by position on save and load, so inserting or reordering entries in
        ' these three lists changes the stored meaning. Each index is the System.IO.Ports value.
        Me.StopBitsComboBox.Items.AddRange(New Object() {0, 1, 2, 1.5})

        Me.ParityComboBox.Items.Clear()
        Me.ParityComboBox.Items.AddRange(New Object() {"None", "Odd", "Even", "Mark", "Space"})

        Me.HandshakeComboBox.Items.Clear()
        Me.HandshakeComboBox.Items.AddRange(New Object() {"None", "XOnXOff", "RequestToSend", "RequestToSendXOnXOff"})

    End Sub

    ''' <summary>
    ''' Port names are sorted by current culture before listing; the list reflects only the ports
    ''' present at call time.
    ''' </summary>
    Private Sub RefreshComList()
        Dim coms() As String

        coms = System.IO.Ports.SerialPort.GetPortNames()
        Me.PortNameComboBox.Items.Clear()

        System.Array.Sort(coms, System.StringComparer.CurrentCulture)
        For Each com As String In coms
            Me.PortNameComboBox.Items.Add(com)
        Next

    End Sub

    ''' <summary>
    ''' OnFormClosing handler.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        ' The monitor is released here; it is Nothing only if OnLoad never reached its creation.
        MyBase.OnFormClosing(e)
        If Not _monitor Is Nothing Then
            _monitor.Dispose()
        End If
    End Sub

    Private Sub OnStatusChanged(ByVal message As String)
    End Sub

    ''' <summary>
    ''' The newest tag goes on top. Trimming from the bottom while the count is over 500 and then
    ''' inserting keeps at most 501 entries: at 501 one is dropped to 500, and the insert makes 501
    ''' again.
    ''' </summary>
    Private Sub OnTagScanned(ByVal Tag As String)
        While Me.TagListBox.Items.Count > 500
            Me.TagListBox.Items.RemoveAt(Me.TagListBox.Items.Count - 1)
        End While
        Me.TagListBox.Items.Insert(0, Tag)
    End Sub

    Private Sub RefreshRG900List()
    End Sub

    Private Sub RefreshConfigList()
    End Sub

    ''' <summary>
    ''' Layout is suspended around the label changes and the form is repainted right after, so the
    ''' label updates as a unit.
    ''' </summary>
    Private Sub UpdateStatusItem(ByVal statusLabel As ToolStripStatusLabel, ByVal statusText As String, ByVal enabled As Boolean)
        Me.SuspendLayout()
        If enabled Then
            statusLabel.Text = statusText & ": Running"
            statusLabel.ForeColor = Color.Black
            statusLabel.BackColor = Color.LightGreen
            statusLabel.Image = Nothing
            statusLabel.Visible = True
        Else
            statusLabel.Text = statusText & ": Stopped"
            statusLabel.ForeColor = Color.White
            statusLabel.BackColor = Color.Red
            statusLabel.Visible = True
        End If
        Me.ResumeLayout()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' FindStringExact returns -1 for a value not in the list, e.g. a stored port that is no longer
    ''' present; that leaves the box unselected and blocks saving until one is chosen.
    ''' </summary>
    Private Sub UpdateTagConfigOptions()
        If Not _scanConfig Is Nothing Then
            Me.PortNameComboBox.SelectedIndex = Me.PortNameComboBox.FindStringExact(_scanConfig.ComPort)
            Me.BaudRateComboBox.SelectedIndex = Me.BaudRateComboBox.FindStringExact(_scanConfig.BaudRate.ToString())
            Me.DataBitsComboBox.SelectedIndex = Me.DataBitsComboBox.FindStringExact(_scanConfig.DataBits.ToString())
            ' These three are set straight from the stored numbers because the lists are in
            ' System.IO.Ports order.
            Me.ParityComboBox.SelectedIndex = _scanConfig.Parity
            Me.StopBitsComboBox.SelectedIndex = _scanConfig.StopBits
            Me.HandshakeComboBox.SelectedIndex = _scanConfig.FlowControl

            Me.RfidPowerTextBox.Text = _scanConfig.ReaderEquipmentCode.ToString()
            Me.RxSensitivityTextBox.Text = _scanConfig.LowerThreshold.ToString()
            Me.TagTimeoutTextBox.Text = _scanConfig.ScanCount.ToString()
        Else
            Me.PortNameComboBox.SelectedIndex = -1
            Me.BaudRateComboBox.SelectedIndex = -1
            Me.DataBitsComboBox.SelectedIndex = -1
            Me.ParityComboBox.SelectedIndex = -1
            Me.StopBitsComboBox.SelectedIndex = -1
            Me.HandshakeComboBox.SelectedIndex = -1
            Me.RfidPowerTextBox.Text = Nothing
            Me.RxSensitivityTextBox.Text = Nothing
            Me.TagTimeoutTextBox.Text = Nothing

        End If

    End Sub

    Private Sub UpdateComStatus()
        Dim connected As Boolean = False
        Dim statusText As String = "COM: " & If(connected, "Open", "Closed")
        Me.ComStatusLabel.Text = statusText
        Me.ComStatusLabel.ForeColor = If(connected, Color.Black, Color.White)
        Me.ComStatusLabel.BackColor = If(connected, Color.LightGreen, Color.Red)
    End Sub

    Protected Sub RestoreWindowState()
    End Sub

    ''' <summary>
    ''' Upgrade copies user settings from a previous application version; saving the flag as True
    ''' stops it from running again.
    ''' </summary>
    Protected Sub UpgradeMySettings()
        If Not My.Settings.SettingsUpgraded Then
            My.Settings.Upgrade()
            My.Settings.SettingsUpgraded = True
            My.Settings.Save()
        End If
    End Sub

End Class
