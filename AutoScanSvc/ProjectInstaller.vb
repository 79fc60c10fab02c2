Imports System.Configuration.Install
Imports System.ServiceProcess


''' <summary>
''' RunInstaller(True) lets InstallUtil find this class and register the service with the settings
''' below.
''' </summary>
<System.ComponentModel.RunInstaller(True)> _
Public Class ProjectInstaller
    Inherits System.Configuration.Install.Installer

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Installer overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            ' The Finally block makes sure the base installer is disposed even if disposing the
            ' components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    Friend WithEvents ProcessInstallerComponent As System.ServiceProcess.ServiceProcessInstaller
    Friend WithEvents ServiceInstallerComponent As System.ServiceProcess.ServiceInstaller
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ProcessInstallerComponent = New System.ServiceProcess.ServiceProcessInstaller()
        Me.ServiceInstallerComponent = New System.ServiceProcess.ServiceInstaller()
        '
        'ProcessInstallerComponent
        '
        Me.ProcessInstallerComponent.Account = System.ServiceProcess.ServiceAccount.LocalSystem
        Me.ProcessInstallerComponent.Password = Nothing
        Me.ProcessInstallerComponent.Username = Nothing
        '
        'ServiceInstallerComponent
        '
        Me.ServiceInstallerComponent.Description = "Automatic RFID tag scanning service"
        Me.ServiceInstallerComponent.DisplayName = "F22 Stand Auto Scan Service"
        Me.ServiceInstallerComponent.ServiceName = "AutoScanSvc"
        Me.ServiceInstallerComponent.StartType = System.ServiceProcess.ServiceStartMode.Automatic
        '
        'ProjectInstaller
        '
        Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.ProcessInstallerComponent, Me.ServiceInstallerComponent})

    End Sub

End Class
