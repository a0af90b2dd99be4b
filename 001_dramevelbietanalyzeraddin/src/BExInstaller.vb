' Runs as a setup custom action that, on install, registers the add-in assembly for COM, puts a
' fixed set of dependency assemblies from the installer's own folder into the global assembly
' cache, and associates the .bex extension with the analyzer executable under HKEY_CLASSES_ROOT;
' on uninstall it undoes those steps. The Install and Uninstall overrides hand the work to
' parameterless overloads. Every step logs to a shared event log that only the constructor
' creates, so the shared helpers need an instance to have been built first. Registry helpers trace
' and swallow their errors, while a failed COM registration aborts the install.
Imports System
Imports System.Diagnostics
Imports System.ComponentModel
Imports System.Collections
Imports System.Configuration.Install
Imports System.EnterpriseServices.Internal
Imports Microsoft.Win32
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Reflection

''' <summary>
''' This class is used as a custom action during setup or deinstallation. Kind of a rubbish collector
''' </summary>
''' <remarks>
''' We need this class to:
''' -Register the THEBExConnect addin
''' -Register the connector assemblies to the GAC 
''' -Add Suffix options to Excel 
''' </remarks>
<RunInstaller(True)> Public Class BExInstaller
    Inherits Installer

    Private Const SUFFIX As String = "bex"

    ' Eigenes Schlüssel-Paar generieren und Wert bestimmen 
    Private Const BEX_AUTO_FILE As String = "bex_file"
    ''' <summary>
    ''' Stored as the default value of the ProgID key, which the shell shows as the file type
    ''' description.
    ''' </summary>
    Private Const BEX_DESCRIPTION As String = "SAP BEx Shortcut"
    ''' <summary>
    ''' Shared so the shared helpers can write to it; it is assigned only in the constructor and
    ''' stays Nothing until an instance exists.
    ''' </summary>
    Private Shared psLog As EventLog

    Public Sub New()
        MyBase.New()
        'This call is required by the [Designer].

        InitializeComponent()
        'Add initialization code after the call to InitializeComponent
        'Create the Event Log source.
        If Not EventLog.SourceExists("BExAnalyzer") Then
            ' Creating an event source needs administrative rights, and CreateEventSource throws
            ' if the source already exists, hence the check before it.
            EventLog.CreateEventSource("BExAnalyzer", "Application")
        End If

        'Set the event log object.
        psLog = New EventLog("Application")
        'Set the source of the object (How the application will show up in 
        'the event-viewer
        psLog.Source = "BExAnalyzer"

    End Sub
#Region " Component Designer generated code "

    'Required by the Component Designer 
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer 
    'It can be modified using the Component Designer. 
    'Do not modify it using the code editor. 
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

    ''' <summary>
    ''' Runs after the base installer; nothing is added to stateSaver, so uninstall recomputes every
    ''' key and path rather than reading saved state.
    ''' </summary>
    Public Overloads Overrides Sub Install(ByVal stateSaver As IDictionary)
        MyBase.Install(stateSaver)
        Me.Install()
    End Sub

    ''' <summary>
    ''' COM registration comes first because it throws InstallException on failure, which stops the
    ''' later GAC and registry steps from running.
    ''' </summary>
    Public Overloads Sub Install()

        'Register the com components
        RegisterComComponents()
        'install the thebexconnect assemblies to the GAC
        InstallAssembliesToGAC()


        ' den Pfad aus der Assembly herausfinden

        Dim sPath As String = System.Reflection.Assembly.GetExecutingAssembly().Location
        ' Derives the analyzer path from the installer's own path, e.g. "<dir>\BExInstaller.exe"
        ' becomes "<dir>\BExAnalyzer.exe"; if the installer file has another name, the path is
        ' left unchanged.
        Dim sPathExe As String = sPath.Replace("BExInstaller.exe", "BExAnalyzer.exe")

        ' die Datentypen mit Dateianwendungen koppeln
        RegistrySet(".bex", "", BEX_AUTO_FILE)
        ' Beschreibungstext anfügen
        RegistrySet(BEX_AUTO_FILE, "", BEX_DESCRIPTION)
        ' die Shell mit den Anwendungen koppeln
        RegistrySet(BEX_AUTO_FILE & "\shell\open\command", "", """" & sPathExe & """ %1")
        ' das Icon anfügen
        RegistrySet(BEX_AUTO_FILE & "\DefaultIcon", "", sPathExe & ",0")
    End Sub

    ''' <summary>
    ''' Returns an empty string when the key or value is missing and also when reading fails, so
    ''' callers cannot tell those cases apart.
    ''' </summary>
    Private Shared Function RegistryGet(ByVal iKeyName As String, ByVal iSubKeyName As String) As String
        Try
            ' get the subkey
            Dim RegKeyResult As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(iKeyName, False)
            ' if we got it 
            If RegKeyResult Is Nothing Then
                Return ""
            ElseIf RegKeyResult.GetValue(iSubKeyName) Is Nothing Then
                Return ""
            Else
                ' ...then return its value
                Return RegKeyResult.GetValue(iSubKeyName).ToString
            End If
        Catch securityError As System.Security.SecurityException
            Trace.WriteLine("BExConnect.RegistrySet: " & securityError.Message)
        Catch permError As UnauthorizedAccessException
            Trace.WriteLine("BExConnect.RegistrySet: " & permError.Message)
        Catch other As Exception
            Trace.WriteLine(other.ToString & vbCr & _
                other.Message & vbCr & _
                other.StackTrace)
        End Try
        ' an error occured
        Return ""
    End Function
    ''' <summary>
    ''' Writes iSubKeyValue under the value name iSubKeyName of the key iKeyName below
    ''' HKEY_CLASSES_ROOT, creating the key if needed; an empty value name sets the key's default
    ''' value, which is how the file association keys are filled in.
    ''' </summary>
    Private Shared Sub RegistrySet(ByVal iKeyName As String, ByVal iSubKeyName As String, _
                                    ByVal iSubKeyValue As String)
        Dim SubKeyName As String = iKeyName
        Try

            ' get the subkey
            Dim RegKeyResult As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(iKeyName, True)
            ' test if key exists
            If RegKeyResult Is Nothing Then
                ' CreateSubKey also creates missing parent keys, so "bex_file\shell\open\command"
                ' is built in one call; its handle is closed and the key reopened writable.
                Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(SubKeyName).Close()
                ' initialize variable
                RegKeyResult = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(SubKeyName, True)
            End If
            ' write value
            Try
                ' Any failure here is caught by the outer handlers and only traced, so one failed
                ' registry write does not stop the install.
                RegKeyResult.SetValue(iSubKeyName, iSubKeyValue)
            Finally
                ' Closes the handle even if SetValue throws.
                If RegKeyResult IsNot Nothing Then RegKeyResult.Close()
            End Try
        Catch securityError As System.Security.SecurityException
            Trace.WriteLine("BExConnect.RegistrySet: " & securityError.Message)
        Catch permError As UnauthorizedAccessException
            Trace.WriteLine("BExConnect.RegistrySet: " & permError.Message)
        Catch other As Exception
            Trace.WriteLine(other.ToString & vbCr & _
                other.Message & vbCr & _
                other.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' DeleteSubKey throws if the key still has subkeys or does not exist; both cases are only
    ''' traced, which is why Uninstall deletes the deepest keys first.
    ''' </summary>
    Private Shared Sub RegistryRemove(ByVal iKeyName As String)
        Try
            ' delete the key
            Microsoft.Win32.Registry.ClassesRoot.DeleteSubKey(iKeyName)
        Catch securityError As System.Security.SecurityException
            Trace.WriteLine("BExInstaller.RegistryRemove: " & securityError.Message)
        Catch permError As UnauthorizedAccessException
            Trace.WriteLine("BExInstaller.RegistryRemove: " & permError.Message)
        Catch other As Exception
            Trace.WriteLine(other.ToString & vbCr & _
                other.Message & vbCr & _
                other.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Registers the assembly containing the add-in connect type, so COM clients can create its
    ''' COM-visible classes.
    ''' </summary>
    Private Shared Sub RegisterComComponents()

        'Write the activation event into the event-log.
        psLog.WriteEntry("Trying to register BExADDIN.dll")
        ' Logs the private part, the fourth component of the installer's file version.
        Trace.WriteLine("Trying to register BExADDIN.dll (" + FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FilePrivatePart.ToString + ")")

        Dim sRegistrationServices As RegistrationServices = New RegistrationServices

        Try
            Dim aType As Type = GetType(dramevel.bi.et.analyzer.addin.BExConnect)
            ' SetCodeBase writes the assembly's file location into the registration, so COM can
            ' load it from the install folder without it being in the GAC.
            If sRegistrationServices.RegisterAssembly(Assembly.GetAssembly(aType), _
                        AssemblyRegistrationFlags.SetCodeBase) Then
                psLog.WriteEntry("Registration of BExADDIN succeeded.")
                Trace.WriteLine("Registration of BExADDIN succeeded.")
            Else

                psLog.WriteEntry("Registration of BExADDIN did not succeed.")
                Trace.WriteLine("Registration of BExADDIN did not succeed.")
            End If

        Catch ex As Exception

            psLog.WriteEntry("Registration of com components did not succeed", EventLogEntryType.Error, _
            1, _
            0S)
            Trace.WriteLine("Registration of BExADDIN did not succeed.")
            Trace.WriteLine("Exception:" + ex.Message + vbCr + ex.StackTrace)
            ' Wrapping the error in InstallException makes the installer framework treat the
            ' install as failed.
            Throw New InstallException("Registration of com components did not succeed", ex)
        End Try


    End Sub

    ''' <summary>
    ''' Publishes each dependency assembly from the folder of the running installer, in a fixed
    ''' order.
    ''' </summary>
    Private Shared Sub InstallAssembliesToGAC()

        Dim sGACPublish As Publish = New Publish

        psLog.WriteEntry("Trying to put SAP.Connector.dll to GAC")
        Trace.WriteLine("Trying to put SAP.Connector.dll to GAC")

        Try
            ' The assemblies must sit next to the installer; a missing file raises whatever
            ' Publish raises, and only a SecurityException is handled below.
            sGACPublish.GacInstall(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\SAP.Connector.dll")
            sGACPublish.GacInstall(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\SAP.Connector.Rfc.dll")
            'Publishes the Syncfusion.Grid.Windows from pre-existing assembly structure  
            sGACPublish.GacInstall(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\Syncfusion.Core.dll")
            sGACPublish.GacInstall(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\Syncfusion.Shared.Base.dll")
            sGACPublish.GacInstall(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\Syncfusion.Shared.Windows.dll")
            sGACPublish.GacInstall(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\Syncfusion.Grid.Windows.dll")
            sGACPublish.GacInstall(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\Syncfusion.Tools.Base.dll")
            sGACPublish.GacInstall(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\Syncfusion.Tools.Windows.dll")
            sGACPublish.GacInstall(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\Syncfusion.Grid.Base.dll")
            'Publishes the Syncfusion.Edit.Windows from pre-existing assembly structure  
            sGACPublish.GacInstall(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\Syncfusion.Edit.Windows.dll")
        Catch ex As System.Security.SecurityException

            psLog.WriteEntry("BExInstaller.InstallAssembliesToGAC Registration of GlobalAssemblies failed: " + ex.Message)
            Trace.WriteLine("BExInstaller.InstallAssembliesToGAC Registration of GlobalAssemblies failed: " + ex.Message)
            ' Leaving on a SecurityException skips the remaining assemblies and the success
            ' message; the install itself carries on.
            Exit Sub
        End Try

        psLog.WriteEntry("Successfully installed SAP.Connector.dll to GAC")
        Trace.WriteLine("Successfully installed SAP.Connector.dll to GAC")

    End Sub



    ''' <summary>
    ''' Uninstall any registrations done on the machine
    ''' </summary>
    Public Overloads Overrides Sub Uninstall(ByVal savedState As IDictionary)
        MyBase.Uninstall(savedState)
        ' The base uninstall runs before the registrations are removed.
        Me.Uninstall()
    End Sub

    ''' <summary>
    ''' Reverses Install in the opposite order: COM registration first, then the file association,
    ''' then the GAC entries.
    ''' </summary>
    Public Overloads Sub Uninstall()
        'Unregister Com components
        UnRegisterComComponents()
        Trace.WriteLine("Trying to Remove the sufrixes:")
        ' The extension key is removed first, so .bex files no longer point to the ProgID even if
        ' deleting the ProgID keys below fails.
        RegistryRemove(".bex")
        ' Deletions run from the deepest key up to bex_file, because DeleteSubKey refuses to
        ' delete a key that still has subkeys.
        RegistryRemove(BEX_AUTO_FILE & "\DefaultIcon")
        RegistryRemove(BEX_AUTO_FILE & "\shell\open\command")
        RegistryRemove(BEX_AUTO_FILE & "\shell\open")
        RegistryRemove(BEX_AUTO_FILE & "\shell")
        RegistryRemove(BEX_AUTO_FILE)
        Trace.WriteLine("Removed the sufrixes.")
        'remove the thebexconnect assemblies from the GAC
        RemoveAssembliesFromGAC()

    End Sub

    ''' <summary>
    ''' Unlike registration, every exception here is only traced, so uninstall goes on to clean the
    ''' registry and GAC.
    ''' </summary>
    Private Shared Sub UnRegisterComComponents()

        'Write the activation event into the event-log.
        psLog.WriteEntry("Trying to UnRegister BExADDIN.dll")
        Trace.WriteLine("Trying to UnRegister BExADDIN.dll")

        Dim sRegistrationServices As RegistrationServices = New RegistrationServices

        Try
            Dim aType As Type = GetType(dramevel.bi.et.analyzer.addin.BExConnect)
            ' Removes the COM registration entries written by RegisterAssembly for the same
            ' assembly.
            If sRegistrationServices.UnregisterAssembly(Assembly.GetAssembly(aType)) Then
                psLog.WriteEntry("UnRegistering of BExADDIN succeeded.")
                Trace.WriteLine("UnRegistering of BExADDIN succeeded.")
            Else
                psLog.WriteEntry("UnRegistering of BExADDIN did not succeed.")
                Trace.WriteLine("UnRegistering of BExADDIN did not succeed.")
            End If

        Catch ex As Exception
            Trace.WriteLine("UnRegistering of com components did not succeed")
            Trace.WriteLine("Exception: " + ex.ToString + vbCr + ex.StackTrace)
        End Try


    End Sub

    ''' <summary>
    ''' Removes the same assemblies that InstallAssembliesToGAC added, identified by their files in
    ''' the installer's folder, so the files must still be there when this runs.
    ''' </summary>
    Private Shared Sub RemoveAssembliesFromGAC()

        Dim sGACPublish As Publish = New Publish

        psLog.WriteEntry("Trying to put SAP.Connector.dll to GAC")

        ' A SecurityException stops the removal at the current assembly; any other exception
        ' propagates to Uninstall.
        Try
            sGACPublish.GacRemove(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\SAP.Connector.dll")
            sGACPublish.GacRemove(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\SAP.Connector.Rfc.dll")
            'Unpublishes the Syncfusion.Grid.Windows from pre-existing assembly structure  
            sGACPublish.GacRemove(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\Syncfusion.Core.dll")
            sGACPublish.GacRemove(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\Syncfusion.Shared.Base.dll")
            sGACPublish.GacRemove(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\Syncfusion.Shared.Windows.dll")
            sGACPublish.GacRemove(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\Syncfusion.Grid.Windows.dll")
            sGACPublish.GacRemove(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\Syncfusion.Tools.Base.dll")
            sGACPublish.GacRemove(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\Syncfusion.Tools.Windows.dll")
            sGACPublish.GacRemove(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\Syncfusion.Grid.Base.dll")
            'Unpublishes the Syncfusion.Edit.Windows from pre-existing assembly structure  
            sGACPublish.GacRemove(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\Syncfusion.Edit.Windows.dll")
        Catch ex As System.Security.SecurityException

            psLog.WriteEntry("BExInstaller.UnInstallAssembliesToGAC Removing of assemblies from GAC failed: " + ex.Message)
            ' Leaving here skips the success entry, so the event log shows only the failure.
            Exit Sub
        End Try

        psLog.WriteEntry("Successfully removed assemblies from GAC")

    End Sub


End Class
