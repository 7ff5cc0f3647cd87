' Compiles a snippet or a class of VB or C# source in memory and runs a static entry method from
' the result. Run drives the path: it clears old errors, PrepareRealSourceCode wraps the text when
' a Main entry is asked for but absent and prepends missing imports, createassembly compiles it as
' a library and keeps any compiler errors, and CallEntry finds and invokes the entry method by
' reflection. Compile errors come back from Run, while an exception thrown during the call is kept
' in the Exception property instead. The source, language and entry point set in the constructor
' are shared state that each step reads, and preparation overwrites the stored source.
Imports Microsoft.CSharp
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.CodeDom.Compiler
Imports System.Xml
Imports System.Text

Public Class CompileEngine
    ''' <summary>
    ''' Compiler errors of the last failed compile, one per entry in the compiler's collection;
    ''' Nothing when the last compile succeeded.
    ''' </summary>
    Private m_errors() As CompilerError
    Dim m_SourceCode As String
    ''' <summary>
    ''' Last exception raised while finding or running the entry method, unwrapped from its
    ''' reflection wrapper; compiling never sets it.
    ''' </summary>
    Dim m_Exception As System.Exception = Nothing
    Dim m_EntryPoint As String
    ''' <summary>
    ''' Holds the language enum as text; later code compares this text against languagetype values
    ''' or converts it back to Integer.
    ''' </summary>
    Dim m_Language As String

    Public Enum languagetype
        vb = 0
        csharp = 1
    End Enum

    Public ReadOnly Property Exception() As System.Exception
        Get
            Return m_Exception
        End Get
    End Property

    Public Property sourceCode() As String
        Get
            Return m_SourceCode
        End Get
        Set(ByVal Value As String)
            m_SourceCode = Value
        End Set
    End Property

    Public Property EntryPoint() As String
        Get
            Return m_EntryPoint
        End Get
        Set(ByVal Value As String)
            m_EntryPoint = Value
        End Set
    End Property

    Public Property Language() As String
        Get
            Return m_Language
        End Get
        Set(ByVal Value As String)
            m_Language = Value
        End Set
    End Property

    ''' <summary>
    ''' The enum argument goes into the String property, so every later language test works on that
    ''' stored text.
    ''' </summary>
    Public Sub New(ByVal code As String, ByVal language As languagetype, ByVal entry As String)
        sourceCode = code
        Me.Language = language
        EntryPoint = entry
    End Sub

    ''' <summary>
    ''' Returns Nothing when the code compiled, else the compiler's errors. Because preparation
    ''' rewrites sourceCode, after Run that property holds the full text that was compiled.
    ''' </summary>
    Public Function Run() As CompilerError()
        Dim realsourcecode As String
        Dim myAssembly As [Assembly]

        ' Clearing first keeps the errors of an earlier run from being returned after a later
        ' successful compile.
        Me.ClearErrMsgs()

        realsourcecode = PrepareRealSourceCode()
        myAssembly = createassembly(realsourcecode)

        ' A failed compile gives no assembly, and so nothing to run.
        If Not myAssembly Is Nothing Then CallEntry(myAssembly, EntryPoint)
        Return m_errors
    End Function

    Private Sub ClearErrMsgs()
        m_errors = Nothing
    End Sub

    Private Function GetErrorMsg() As String
        Dim strErrMsg As New StringBuilder

        If m_errors Is Nothing = False Then
            Dim compilerError As CompilerError

            For Each compilerError In m_errors
                strErrMsg.AppendFormat("{0}({1}): {2} {3}{4}", _
                                   compilerError.Line, _
                                   compilerError.Column, _
                                   compilerError.ErrorNumber, _
                                   compilerError.ErrorText, _
                                   ControlChars.NewLine)
            Next
        End If
        Return strErrMsg.ToString()
    End Function

    Private Function createassembly(ByVal strRealSourceCode As String) As [Assembly]
        Dim results As CompilerResults
        Dim oProvider As CodeDomProvider
        Dim parameters As New CompilerParameters

        ' Only the two languagetype values select a provider.
        If Language = languagetype.csharp Then
            oProvider = New CSharpCodeProvider
        ElseIf Language = languagetype.vb Then
            oProvider = New VBCodeProvider
        End If

        Dim compiler As ICodeCompiler = oProvider.CreateCompiler
        ' The result is a DLL kept in memory, so no file is written and the entry method is
        ' reached by reflection rather than as a program entry point.
        parameters.CompilerOptions = "/target:library"
        parameters.GenerateExecutable = False
        parameters.GenerateInMemory = True
        parameters.IncludeDebugInformation = False
        parameters.ReferencedAssemblies.Add("mscorlib.dll")
        parameters.ReferencedAssemblies.Add("System.dll")
        parameters.ReferencedAssemblies.Add("System.Data.dll")
        parameters.ReferencedAssemblies.Add("System.Drawing.dll")
        parameters.ReferencedAssemblies.Add("System.Xml.dll")
        parameters.ReferencedAssemblies.Add("System.Windows.Forms.dll")
        ' VB code needs the VB runtime library, which C# code does not.
        If Language = languagetype.vb Then
            parameters.ReferencedAssemblies.Add("Microsoft.VisualBasic.dll")
        End If
        results = compiler.CompileAssemblyFromSource(parameters, strRealSourceCode)

        ' The Errors collection also holds warnings, so a warning alone makes this count as a
        ' failed compile.
        If results.Errors.Count = 0 Then
            Return results.CompiledAssembly
        Else
            ' Sized to the collection, so each error keeps its position.
            ReDim m_errors(results.Errors.Count - 1)
            Dim oError As CompilerError
            Dim i As Integer = 0

            For Each oError In results.Errors
                m_errors(i) = oError
                i += 1
            Next
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' When Main is the entry and the source has none, supplies one: if the source has a class, a
    ''' Main creating an instance of it is added inside; otherwise the whole source becomes the body
    ''' of a constructor of a new class Fred whose Main creates a Fred. Either way the code runs
    ''' when Main constructs the object. Missing imports are then prepended.
    ''' </summary>
    Public Function PrepareRealSourceCode() As String
        Dim strRealSourceCode As String = ""

        strRealSourceCode = sourceCode

        If Language = languagetype.vb Then
            ' Only a Main entry is generated; any other entry name must already exist in the
            ' source.
            If EntryPoint = "Main" AndAlso strRealSourceCode.IndexOf("Sub Main(") < 0 Then
                ' When "Public Class" is absent IndexOf gives -1, so posName is 12, which the test
                ' below treats as no class. For source starting with "Public Class Form1" and a
                ' line end, posName is 13.
                Dim posName As Integer = strRealSourceCode.IndexOf("Public Class") + "Public Class ".Length
                ' The class name ends at the first blank, colon or line end after it, so an
                ' Inherits on the same line is left out. Math.Min keeps the search start within
                ' the string.
                Dim posFin As Integer = strRealSourceCode.IndexOfAny((" :" & ControlChars.Tab & ControlChars.CrLf).ToCharArray(), _
                                Math.Min(strRealSourceCode.Length, posName))
                ' True only when "Public Class" was found, since even a hit at index 0 gives 13.
                If posName > "Public Class ".Length - 1 Then
                    ' In the example, posFin is 18 at the line end, so the name taken is "Form1".
                    Dim strFormClass As String = strRealSourceCode.Substring(posName, posFin - posName)
                    ' The last End Class is used, so Main lands in the final class of the source.
                    Dim posInsert As Integer = strRealSourceCode.LastIndexOf("End Class")
                    If posInsert > 0 Then
                        strRealSourceCode = strRealSourceCode.Substring(0, posInsert) & _
                            "Private Shared Sub Main()" & ControlChars.CrLf & _
                            "Dim frm As New " & strFormClass & _
                            "()" & ControlChars.CrLf & "End Sub" & ControlChars.CrLf & _
                            strRealSourceCode.Substring(posInsert)
                    End If
                Else
                    ' Source with no class is taken as plain statements, so it is placed in a
                    ' constructor that Main runs.
                    strRealSourceCode = "Public Class Fred" & ControlChars.CrLf & _
                        "  Public Sub New()" & ControlChars.CrLf & _
                        strRealSourceCode & ControlChars.CrLf & _
                        "  End Sub" & ControlChars.CrLf & _
                        "  Private Shared Sub Main()" & ControlChars.CrLf & _
                        "    Dim f As New Fred()" & ControlChars.CrLf & _
                        "  End Sub" & ControlChars.CrLf & _
                        "End Class"
                End If
            End If
        End If

        If Language = languagetype.csharp Then
            If EntryPoint = "Main" AndAlso strRealSourceCode.IndexOf("void Main(") < 0 Then
                ' The search is case-sensitive and matches only "public class"; as in the VB
                ' branch, a miss gives posName 12.
                Dim posName As Integer = strRealSourceCode.IndexOf("public class") + "public class ".Length
                ' The class name ends at the first blank, colon, brace or line end after it.
                Dim posFin As Integer = strRealSourceCode.IndexOfAny((" :{" & ControlChars.Tab & ControlChars.CrLf).ToCharArray(), _
                                Math.Min(strRealSourceCode.Length, posName))
                Dim posInsert As Integer
                If posName > "public class ".Length - 1 Then
                    Dim strFormClass As String = strRealSourceCode.Substring(posName, posFin - posName)
                    ' Main is inserted just after the class's opening "{", so it stays inside
                    ' the class when a namespace encloses it.
                    posInsert = strRealSourceCode.IndexOf("{", posName) + 1
                    ' IndexOf returning -1 makes posInsert 0, so a class with no "{" after its
                    ' name gets no Main.
                    If posInsert > 0 Then
                        ' The generated Main declares a local of the class type and constructs it,
                        ' e.g. "Form1 fred = new Form1();".
                        strRealSourceCode = _
                            strRealSourceCode.Substring(0, posInsert) & _
                            "static void Main() {" & ControlChars.CrLf & _
                            strFormClass & _
                            " fred = new " & strFormClass & _
                            "();" & ControlChars.CrLf & _
                            "}" & ControlChars.CrLf & _
                            strRealSourceCode.Substring(posInsert)
                    End If
                Else
                    strRealSourceCode = _
                        "public class Fred {" & ControlChars.CrLf & _
                        "  public Fred() {" & ControlChars.CrLf & _
                        strRealSourceCode & ControlChars.CrLf & _
                        "  }" & ControlChars.CrLf & _
                        "  static void Main() {" & ControlChars.CrLf & _
                        "    Fred f = new Fred();" & ControlChars.CrLf & _
                        "  }" & ControlChars.CrLf & _
                        "}"
                End If
            End If
        End If

        ' ImportStatements takes the enum, hence the conversion from the stored text. The imports
        ' go first because both languages require them ahead of other declarations.
        strRealSourceCode = ImportStatements(strRealSourceCode, CType(Language, Integer)) & _
                            strRealSourceCode

        ' Storing the result back means a second call finds Main and the imports already present
        ' and adds nothing more.
        m_SourceCode = strRealSourceCode
        Return (strRealSourceCode)
    End Function

    ''' <summary>
    ''' Returns only the statements whose text is missing from the source, each ending in CrLf, or
    ''' an empty string when all are present.
    ''' </summary>
    Private Function ImportStatements(ByVal strRealSourceCode As String, _
            ByVal Language As languagetype) As String
        Dim ImportsVB() As String = {"Imports Microsoft.VisualBasic", "Imports System", "Imports System.Windows.Forms", "Imports System.Drawing", "Imports System.Data", "Imports System.Threading", "Imports System.Xml", "Imports System.Collections", "Imports System.Diagnostics"}
        Dim ImportsCSharp() As String = {"using System;", "using System.Windows.Forms;", "using System.Drawing;", "using System.Data;", "using System.Threading;", "using System.Xml;", "using System.Collections;", "using System.Diagnostics;"}
        Dim [Imports]() As String
        If Language = languagetype.vb Then
            [Imports] = ImportsVB
        Else
            [Imports] = ImportsCSharp
        End If

        Dim strImportStatements As String = ""
        For Each strStatement As String In [Imports]
            ' A statement is added only when its exact text is not already in the source, other
            ' than as the start of a longer name: "Imports System.Text" does not hold "Imports System".
            If Not Regex.IsMatch(strRealSourceCode, Regex.Escape(strStatement) & "(?!\.)") Then
                strImportStatements += strStatement & ControlChars.CrLf
            End If
        Next
        Return strImportStatements
    End Function

    ''' <summary>
    ''' Searches the types of the assembly's first module for a static method named entrypoint,
    ''' public or not, and invokes the first one found.
    ''' </summary>
    Public Sub CallEntry(ByVal asmbly As [Assembly], ByVal entrypoint As String)
        Dim asmblyModules() As [Module]
        Dim type As Type
        Dim types() As Type
        Dim entrymethod As MethodInfo
        Dim params() As String

        Try
            ' False leaves resource modules out of the list.
            asmblyModules = asmbly.GetModules(False)
            types = asmblyModules(0).GetTypes()

            For Each type In types
                ' Instance methods are not considered, since there is no object to call them on.
                entrymethod = type.GetMethod(entrypoint, _
                    BindingFlags.Static Or _
                    BindingFlags.Public Or _
                    BindingFlags.NonPublic)
                If entrymethod Is Nothing = False Then
                    ' A one-parameter entry such as Main(args) is called only when that parameter
                    ' is an array, and it receives a single argument whose value is Nothing. Any
                    ' other parameter count is invoked with no arguments.
                    If entrymethod.GetParameters.Length = 1 Then
                        If entrymethod.GetParameters()(0).ParameterType.IsArray Then
                            ReDim params(0)
                            entrymethod.Invoke(Nothing, params)
                        End If
                    Else
                        entrymethod.Invoke(Nothing, Nothing)
                    End If
                    ' Stops after the first matching type, even if a later type has a method with
                    ' the same name.
                    Exit Sub
                End If
            Next
            ' Reached only when no type has the method, so no exception is recorded.
            m_Exception = Nothing
        Catch exc As System.Exception
            If exc.InnerException Is Nothing = False Then
                m_Exception = exc.InnerException
            Else
                m_Exception = exc
            End If
        End Try
    End Sub
End Class
