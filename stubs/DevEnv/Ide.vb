' Stand-in for Visual Studio, the host of the add-in: the DTE object that it hands its add-ins. An
' English IDE by default, with a command bar "MenuBar" holding an Edit menu. It loads an add-in by its
' ProgId and does what a click on a menu item does. Members that the add-in does not call are empty.
Public Class Ide
    Implements DTE

    Public Sub New(ByVal document As Document, Optional ByVal localeID As Integer = 1033, Optional ByVal editCaption As String = "Edit")
        ActiveDocument = document
        Me.LocaleID = localeID
        Commands = New NamedCommands(Me)
        EditMenu = New CommandBarPopup With {.Caption = editCaption}
        Dim menuBar As New CommandBar With {.Name = "MenuBar"}
        menuBar.Controls.Add(EditMenu)
        CommandBars = New CommandBars From {menuBar}
    End Sub

    Public ReadOnly Property EditMenu As CommandBarPopup

    ''' <summary>Creates the add-in by its ProgId and connects it, as the IDE does after startup.</summary>
    Public Function LoadAddIn(ByVal progID As String) As LoadedAddIn
        Dim addIn As New LoadedAddIn(Me, progID)
        addIn.Object = CreateObject(progID)
        CType(addIn.Object, IDTExtensibility2).OnConnection(Me, ext_ConnectMode.ext_cm_AfterStartup, addIn, Nothing)
        addIn.Connected = True
        Return addIn
    End Function

    ''' <summary>What a click on a command's menu item does: asks the add-in, then runs it if enabled.</summary>
    Public Function Click(ByVal addIn As LoadedAddIn, ByVal commandName As String, ByRef handled As Boolean) As vsCommandStatus
        Dim target As IDTCommandTarget = CType(addIn.Object, IDTCommandTarget)
        Dim status As vsCommandStatus
        target.QueryStatus(commandName, vsCommandStatusTextWanted.vsCommandStatusTextWantedNone, status, Nothing)
        If (status And vsCommandStatus.vsCommandStatusEnabled) <> 0 Then
            target.Exec(commandName, vsCommandExecOption.vsCommandExecOptionDoDefault, Nothing, Nothing, handled)
        End If
        Return status
    End Function

    Public ReadOnly Property CommandBars As Object Implements DTE.CommandBars
    Public ReadOnly Property Commands As Commands Implements DTE.Commands
    Public ReadOnly Property LocaleID As Integer Implements DTE.LocaleID
    Public ReadOnly Property ActiveDocument As Document Implements DTE.ActiveDocument

    Public ReadOnly Property DTE As DTE Implements DTE.DTE
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property Application As DTE Implements DTE.Application
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' These stay Nothing, False or zero here, where Visual Studio fills them, for example Name,
    ''' Solution, Documents and StatusBar.
    ''' </summary>
    Public ReadOnly Property Name As String Implements DTE.Name
    Public ReadOnly Property FileName As String Implements DTE.FileName
    Public ReadOnly Property Version As String Implements DTE.Version
    Public ReadOnly Property Windows As Windows Implements DTE.Windows
    Public ReadOnly Property Events As Events Implements DTE.Events
    Public ReadOnly Property AddIns As AddIns Implements DTE.AddIns
    Public ReadOnly Property MainWindow As Window Implements DTE.MainWindow
    Public ReadOnly Property ActiveWindow As Window Implements DTE.ActiveWindow
    Public Property DisplayMode As vsDisplay Implements DTE.DisplayMode
    Public ReadOnly Property Solution As Solution Implements DTE.Solution
    Public ReadOnly Property SelectedItems As SelectedItems Implements DTE.SelectedItems
    Public ReadOnly Property CommandLineArguments As String Implements DTE.CommandLineArguments
    Public ReadOnly Property WindowConfigurations As WindowConfigurations Implements DTE.WindowConfigurations
    Public ReadOnly Property Documents As Documents Implements DTE.Documents
    Public ReadOnly Property Globals As EnvDTE.Globals Implements DTE.Globals
    Public ReadOnly Property StatusBar As StatusBar Implements DTE.StatusBar
    Public ReadOnly Property FullName As String Implements DTE.FullName
    Public Property UserControl As Boolean Implements DTE.UserControl
    Public ReadOnly Property ObjectExtenders As ObjectExtenders Implements DTE.ObjectExtenders
    Public ReadOnly Property Find As Find Implements DTE.Find
    Public ReadOnly Property Mode As vsIDEMode Implements DTE.Mode
    Public ReadOnly Property ItemOperations As ItemOperations Implements DTE.ItemOperations
    Public ReadOnly Property UndoContext As UndoContext Implements DTE.UndoContext
    Public ReadOnly Property Macros As Macros Implements DTE.Macros
    Public ReadOnly Property ActiveSolutionProjects As Object Implements DTE.ActiveSolutionProjects
    Public ReadOnly Property MacrosIDE As DTE Implements DTE.MacrosIDE
    Public ReadOnly Property RegistryRoot As String Implements DTE.RegistryRoot
    Public ReadOnly Property ContextAttributes As ContextAttributes Implements DTE.ContextAttributes
    Public ReadOnly Property SourceControl As SourceControl Implements DTE.SourceControl
    Public Property SuppressUI As Boolean Implements DTE.SuppressUI
    Public ReadOnly Property Debugger As EnvDTE.Debugger Implements DTE.Debugger
    Public ReadOnly Property Edition As String Implements DTE.Edition

    ''' <summary>
    ''' Gives Nothing here, where Visual Studio returns the Properties of the named options page.
    ''' </summary>
    Public ReadOnly Property Properties(ByVal Category As String, ByVal Page As String) As Properties Implements DTE.Properties
        Get
        End Get
    End Property

    Public ReadOnly Property IsOpenFile(ByVal ViewKind As String, ByVal FileName As String) As Boolean Implements DTE.IsOpenFile
        Get
        End Get
    End Property

    ''' <summary>
    ''' Does nothing here, where Visual Studio closes the IDE.
    ''' </summary>
    Public Sub Quit() Implements DTE.Quit
    End Sub

    Public Function GetObject(ByVal Name As String) As Object Implements DTE.GetObject
    End Function

    ''' <summary>
    ''' Gives Nothing here, where Visual Studio opens the file in a window.
    ''' </summary>
    Public Function OpenFile(ByVal ViewKind As String, ByVal FileName As String) As Window Implements DTE.OpenFile
    End Function

    ''' <summary>
    ''' Ignores the command here, where Visual Studio runs it.
    ''' </summary>
    Public Sub ExecuteCommand(ByVal CommandName As String, Optional ByVal CommandArgs As String = "") Implements DTE.ExecuteCommand
    End Sub

    Public Function LaunchWizard(ByVal VSZFile As String, ByRef ContextParams As Object()) As wizardResult Implements DTE.LaunchWizard
    End Function

    Public Function SatelliteDllPath(ByVal Path As String, ByVal Name As String) As String Implements DTE.SatelliteDllPath
    End Function
End Class
