' Partial Windows Forms class that holds the state shared across the migration form: running
' counters, mode flags, path and setting strings, and the in-memory DataTables the work runs on.
' Two BackgroundWorkers are declared WithEvents so that Handles clauses can bind to their events.
' Settings are read from and written to INI files through the ANSI kernel32 profile functions. The
' constructor builds the designer controls before anything else touches the form, and Dispose
' releases the designer container before the base form.
Imports System.Runtime.InteropServices
Imports System.Data.Odbc
Imports Microsoft.Win32

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ken2kerio
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is disposed even if releasing the container
        ' throws.
        Try
            ' The container is disposed only on an explicit Dispose call, not during finalization,
            ' and it stays Nothing when the designer added no components.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Both workers are created as field initializers, so they already exist when the constructor
    ''' runs InitializeComponent.
    ''' </summary>
    Private WithEvents bgwScan As New System.ComponentModel.BackgroundWorker
    Private WithEvents bgwMigrate As New System.ComponentModel.BackgroundWorker

#Region "Variables"

    Public GesamtUser As Integer
    Public GesamtUserDel As Integer
    Public GesamtObj As Integer

    Public Tester As Boolean = False
    Public CfgInStore As Boolean = False
    Public ReadManual As Boolean = False
    Public KenShowKey As String

#Region "Strings"
    Private INIFile As String
    Private KenPrg As String
    Private KenMail As String
    Private KenKey As String
#End Region

#Region "Strings"
    Private DvRoot As String
    Private KerioPrg As String
    Private KerioMail As String
    Private KerioDomain As String
    Private Scanwahl As String
#End Region

#Region "Booleans"
    Private GlobalPublic As Boolean = False
    Private Debug As Boolean = False
    Private EchtMigr As Boolean = False
#End Region

    Private LicActivate As New License            'Load License Activation Class
#End Region

#Region "DATABASE OBJECTS"

#Region "Dataset Objects"

    Private dsUser As New System.Data.DataSet

#End Region

#Region "Datatable Objects"
    ''' <summary>
    ''' Each string becomes the table's TableName, which must be unique within any one DataSet the
    ''' table is added to.
    ''' </summary>
    Private dtUser As New System.Data.DataTable("User")
    Private dtDomain As New System.Data.DataTable("Domain")
    Private dtGrab As New System.Data.DataTable("Grab")
    Private dtSMTPRelay As New System.Data.DataTable("SMTPRelay")
    Private dsTemp As New System.Data.DataSet
    Private dtMailAdr As New System.Data.DataTable("MailAdr")
    Private dtProvider As New System.Data.DataTable("Provider")
    Private dtAccounts As New System.Data.DataTable("Accounts")
    Private dtUserlist As New System.Data.DataTable("Userlist")
    Private dtScanjob As New System.Data.DataTable("Scanjob")
    Private dtArchive As New System.Data.DataTable("Archive")
    Private dtFolder As New System.Data.DataTable("dvFolder")
    'Self-Migration
    Private dtMigrate As New System.Data.DataTable("Migrate")
    'Kerio Objects to change users
    Private dtKerioUser As New System.Data.DataTable("KerioUser")
    Private dtMailStore As New System.Data.DataTable("MailStore")
#End Region

#End Region

#Region "INI-Handling"
    'INI-Funktionen
    Private Declare Ansi Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Declared Ansi, so .NET strings are marshalled to the A variant of the function; the Win32
    ''' call returns zero when the write fails.
    ''' </summary>
    Private Declare Ansi Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
#End Region

    ''' <summary>
    ''' InitializeComponent has to run first, because it creates the controls the rest of the form
    ''' refers to.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
