' Hooks a Visual Studio add-in into the IDE so that the text selected in the active document can
' be compiled and run on demand. On connection it registers one named command and places its
' control on the Edit menu. QueryStatus reports that command as enabled, and Exec handles it. Exec
' reads the document's language and indent size into the instance fields. Go then hands the
' selection and language to a new thread, where RunTheProg compiles and runs them through
' CompileEngine and reports errors or exceptions through Controller.ShowMessage.
Imports System
Imports Extensibility
Imports EnvDTE
Imports System.Resources
Imports System.Reflection
Imports System.Globalization
Imports System.Threading
Imports System.Runtime.InteropServices
Imports CodeGenSample
Imports ImmediateCodeGenUI

   '<summary>The object for implementing an Add-in.</summary>
   '<seealso class='IDTExtensibility2' />
<GuidAttribute("C85BD15B-B720-47C3-BFFB-1B2586011B9F"), ProgId("ExecInline.Connect")> _
Public Class Connect : Implements IDTExtensibility2 : Implements IDTCommandTarget
   
   
       ''' <summary>
       ''' Set in OnConnection and used by every later call, so these stay Nothing until the IDE
       ''' connects the add-in.
       ''' </summary>
       Private _applicationObject As DTE
       Private _addInInstance As AddIn
       Private m_indentSize As Integer = 4
       ''' <summary>
       ''' Language for the next run; Exec overwrites it from the active document on each call, so
       ''' this VB default only matters before the first call.
       ''' </summary>
       Private m_language As CodeGenSample.CompileEngine.languagetype = CodeGenSample.CompileEngine.languagetype.vb


       Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements IDTExtensibility2.OnBeginShutdown
       End Sub

       Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements IDTExtensibility2.OnAddInsUpdate
       End Sub

       Public Sub OnStartupComplete(ByRef custom As System.Array) Implements IDTExtensibility2.OnStartupComplete
       End Sub
       
       Public Sub OnDisconnection(ByVal RemoveMode As ext_DisconnectMode, ByRef custom As System.Array) Implements IDTExtensibility2.OnDisconnection
       End Sub
       
       Public Sub OnConnection(ByVal application As Object, ByVal connectMode As ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements IDTExtensibility2.OnConnection
           _applicationObject = CType(application, DTE)
           _addInInstance = CType(addInInst, AddIn)

           ' Commands and the menu control are set up only for UI setup, startup and after-startup
           ' loads; other connect modes just keep the DTE and AddIn references.
           If connectMode = ext_ConnectMode.ext_cm_UISetup Or connectMode = ext_ConnectMode.ext_cm_AfterStartup Or connectMode = ext_ConnectMode.ext_cm_Startup Then
               Dim commands As EnvDTE.Commands = _applicationObject.Commands
               'Config Command Bars
               Dim oneCap As System.String
               Try
                   Dim resourceManager As ResourceManager = New ResourceManager("ExecInline.CommandBar", System.Reflection.Assembly.GetExecutingAssembly())
                   ' Menu captions are localised, so the Edit menu is found by a resource key
                   ' built from the IDE's two-letter language name, e.g. LocaleID 1033 gives "en"
                   ' and the key "enEdit"; any exception falls back to the English caption.
                   Dim cultureInfo As CultureInfo = New CultureInfo(_applicationObject.LocaleID)
                   oneCap = resourceManager.GetString(String.Concat(cultureInfo.TwoLetterISOLanguageName, "Edit"))
               Catch e As Exception
                   oneCap = "Edit"
               End Try
               Dim commandBars As Microsoft.Office.Core.CommandBars = _applicationObject.CommandBars
               Dim commandBar As Microsoft.Office.Core.CommandBar = commandBars.Item("MenuBar")
               Dim commandBarControl As Microsoft.Office.Core.CommandBarControl = commandBar.Controls.Item(oneCap)
               Dim cbp As Microsoft.Office.Core.CommandBarPopup = CType(commandBarControl, Microsoft.Office.Core.CommandBarPopup)

               ' An ArgumentException from AddNamedCommand is caught so connection carries on, and
               ' AddControl is then skipped.
               Try
                   ' for shortcuts in menu have to do this
                   Dim oneCommand As Command = commands.AddNamedCommand(_addInInstance, "ExecInline", "Execute Selected Code", "Exec the selected text immediately", True, 343, Nothing, vsCommandStatus.vsCommandStatusSupported + vsCommandStatus.vsCommandStatusEnabled)
                   ' Puts the command's control at position 12 of the Edit menu popup.
                   oneCommand.AddControl(cbp.CommandBar, 12)
               Catch inV As System.ArgumentException
                   
               End Try
               
           End If
       End Sub
       
       Public Sub Exec(ByVal cmdName As String, ByVal executeOption As vsCommandExecOption, ByRef varIn As Object, ByRef varOut As Object, ByRef handled As Boolean) Implements IDTCommandTarget.Exec
           handled = False
           If executeOption = vsCommandExecOption.vsCommandExecOptionDoDefault Then
               ' The full name is the add-in's ProgId followed by the name passed to
               ' AddNamedCommand.
               If cmdName = "ExecInline.Connect.ExecInline" Then
                   Try
                       ' Only a "Basic" document maps to VB; any other document language is
                       ' compiled as C#.
                       If _applicationObject.ActiveDocument.Language = "Basic" Then
                           m_language = CodeGenSample.CompileEngine.languagetype.vb
                       Else
                           m_language = CodeGenSample.CompileEngine.languagetype.csharp
                       End If

                       m_indentSize = _applicationObject.ActiveDocument.IndentSize

                       Go(_applicationObject.ActiveDocument.Selection.Text)
                   Catch ex As Exception
                       ' Any failure while reading the document or starting the run is reported
                       ' with the selected input and the full exception text.
                       Controller.ShowMessage("Sorry, Immediate Execution failed badly" & vbCrLf & "Input:" & vbCrLf & _applicationObject.ActiveDocument?.Selection.Text & vbCrLf & "Error:" & vbCrLf & ex.ToString(), "Big Trouble in Little China")
                   End Try

                   ' The command counts as handled even when it failed, because the failure has
                   ' already been shown.
                   handled = True
               End If
           End If
       End Sub
       
       
       Public Sub QueryStatus(ByVal cmdName As String, ByVal neededText As vsCommandStatusTextWanted, ByRef statusOption As vsCommandStatus, ByRef commandText As Object) Implements IDTCommandTarget.QueryStatus
           ' Status is set only when no text is requested; other requests leave statusOption as it
           ' was passed in.
           If neededText = vsCommandStatusTextWanted.vsCommandStatusTextWantedNone Then
               If cmdName = "ExecInline.Connect.ExecInline" Then
                   ' The two flags are distinct bits, so adding them gives the same value as
                   ' combining them with Or.
                   statusOption = vsCommandStatus.vsCommandStatusSupported + vsCommandStatus.vsCommandStatusEnabled
               Else
                   statusOption = vsCommandStatus.vsCommandStatusUnsupported
               End If
           End If
       End Sub

       Private Sub Go(ByVal code As String)
           Dim language As CodeGenSample.CompileEngine.languagetype = m_language

           ' The code compiles and runs on a new thread, so Exec returns at once and the IDE
           ' stays responsive while the selected code executes. The thread is handed this command's
           ' code and language, as the next command may change m_language meanwhile.
           Dim _Thread As New Threading.Thread(Sub() RunTheProg(code, language))
           _Thread.Start()
       End Sub

       Private Sub RunTheProg(ByVal code As String, ByVal language As CodeGenSample.CompileEngine.languagetype)
           ' An empty selection returns before any compile, so nothing is shown.
           If code = "" Then Return

           Dim entryPoint As String
           If entryPoint = "" Then
               entryPoint = "Main"
           End If

           ' The engine is built with Main as the entry point it starts the code from.
           Dim oneCompiler As New CompileEngine(code, language, entryPoint)

           ' Errors come back from Run, while a runtime exception is read afterwards from the
           ' engine's Exception property, so the check below relies on Run having finished.
           Dim compilerErrors() As Object = oneCompiler.Run

           ' A message appears only when the compile gave errors or the run raised an exception; a
           ' run with neither shows nothing.
           If compilerErrors IsNot Nothing Or oneCompiler.Exception IsNot Nothing Then
               Controller.ShowMessage(oneCompiler.sourceCode, compilerErrors, oneCompiler.Exception, language)
           End If
       End Sub
   End Class
