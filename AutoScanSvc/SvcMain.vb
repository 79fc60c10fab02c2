Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.ServiceProcess
Imports System.ServiceModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class SvcMain
    Inherits ServiceBase

#Region " Public Methods "
    Public Sub New()
        MyBase.New()
        ' This sets ServiceName, which the service's EventLog uses as its source, so it must run
        ' before logging is set up.
        Me.InitializeComponent()
        Me.EventLog.Log = "AutoScanLog"

        ' Creating the source needs administrative rights and throws without them.
        If Not System.Diagnostics.EventLog.SourceExists(Constants.SERVICE_NAME) Then
            System.Diagnostics.EventLog.CreateEventSource(Constants.SERVICE_NAME, "AutoScanLog")
        End If
    End Sub
#End Region


#Region " Public Sub Main "

    ' The main entry point for the process
    <System.Diagnostics.DebuggerNonUserCode()>
    <MTAThread()>
    Public Shared Shadows Sub Main()
        Dim ServicesToRun As ServiceBase()


        ' More than one NT Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object. For example,
        '
        '   ServicesToRun = New ServiceBase () {New Service1, New MySecondUserService}
        '
        ServicesToRun = New ServiceBase() {New SvcMain}

        ' Blocks until every service in the array has stopped.
        ServiceBase.Run(ServicesToRun)
    End Sub

#End Region


#Region "Private Methods"
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ServiceName = Constants.SERVICE_NAME
    End Sub

#End Region

#Region " Private Member Variables "

    'Required by the Component Designer
    Private components As IContainer

#End Region

#Region " Protected Methods "

    ' Clean up any resources being used.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (Me.components Is Nothing) Then
                    Me.components.Dispose()
                End If
            End If

        Finally
            ' Call the Dispose method of the parent.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Add code here to start your service. This method should set things
        ' in motion so your service can do its work.
        Me.EventLog.WriteEntry("OnStart", EventLogEntryType.Information)
        mAutoScanMgr = New AutoScanManager()
        Me.mAutoScanService = New AutoScanService(mAutoScanMgr)
        ' Passing an instance makes this a single-instance host, so AutoScanService must allow
        ' InstanceContextMode.Single. With no base addresses, every endpoint needs an absolute
        ' address.
        Me.mHost = New ServiceHost(Me.mAutoScanService, New Uri() {})
        Me.mHost.Open()
        ' The host is opened first, so a failed Open stops the start before any scanning begins.
        mAutoScanMgr.Start()
    End Sub

    Protected Overrides Sub OnStop()
        ' Add code here to perform any tear-down necessary to stop your service.
        Me.EventLog.WriteEntry("OnStop", EventLogEntryType.Information)
        mAutoScanMgr.Stop(20)
        Me.mHost.Close()
    End Sub

#End Region

#Region " Protected Member Variables "

    Protected mAutoScanMgr As AutoScanManager
    Protected mHost As ServiceHost
    Protected mAutoScanService As AutoScanService
#End Region

End Class
