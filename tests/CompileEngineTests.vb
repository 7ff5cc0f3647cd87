''' <summary>
''' Checks CompileEngine by compiling a VB or C# snippet with the entry point "Main" and seeing
''' whether it ran through the AppDomain data slot "ran", which the snippet itself sets. A snippet
''' that compiles makes Run return Nothing. A failed compile comes back as CompilerError entries,
''' and an exception thrown by the snippet is read from the engine's Exception property. The tests
''' also pin down the source the engine builds: the Imports or using header, the Fred class that
''' wraps bare statements, and the line where the snippet lands. The SetUp step clears the slot
''' before each test, so a value left by an earlier test cannot make a later one pass.
''' </summary>
<TestFixture>
Public Class CompileEngineTests
    ' Runs a snippet as Connect and the snippet dialog do: a new engine with the entry point "Main".
    Private Function Run(ByVal code As String, ByVal language As CompileEngine.languagetype, Optional ByRef engine As CompileEngine = Nothing) As CodeDom.Compiler.CompilerError()
        ' The engine is handed back through the ByRef argument so a test can read its sourceCode
        ' and Exception after the run; a caller that omits it just discards the engine.
        engine = New CompileEngine(code, language, "Main")
        Return engine.Run()
    End Function

    <SetUp>
    Public Sub ClearMarks()
        AppDomain.CurrentDomain.SetData("ran", Nothing)
    End Sub

    Private ReadOnly Property Ran As Object
        Get
            ' The slot belongs to the test's own AppDomain, so finding it set proves the snippet
            ' ran inside this process.
            Return AppDomain.CurrentDomain.GetData("ran")
        End Get
    End Property

    <Test>
    Public Sub VbStatementsAreWrappedInFredAndRunOnceMore()
        Dim engine As CompileEngine = Nothing
        Assert.IsNull(Run("AppDomain.CurrentDomain.SetData(""ran"", ""vb"")", CompileEngine.languagetype.vb, engine))
        Assert.IsNull(engine.Exception)
        Assert.AreEqual("vb", Ran)
        StringAssert.StartsWith("Imports Microsoft.VisualBasic" & vbCrLf & "Imports System" & vbCrLf, engine.sourceCode)
        StringAssert.Contains("Public Class Fred", engine.sourceCode)
        ' The built source is kept to prove that a second Run on the same engine does not wrap the
        ' code again and does not skip the run: the text stays equal and the mark is set anew.
        Dim wrapped As String = engine.sourceCode
        ClearMarks()
        Assert.IsNull(engine.Run())
        Assert.AreEqual(wrapped, engine.sourceCode)
        Assert.AreEqual("vb", Ran)
    End Sub

    <Test>
    Public Sub CSharpStatementsAreWrappedInFredAndRun()
        Dim engine As CompileEngine = Nothing
        Assert.IsNull(Run("AppDomain.CurrentDomain.SetData(""ran"", ""cs"");", CompileEngine.languagetype.csharp, engine))
        Assert.IsNull(engine.Exception)
        Assert.AreEqual("cs", Ran)
        StringAssert.StartsWith("using System;" & vbCrLf, engine.sourceCode)
        StringAssert.Contains("public class Fred {", engine.sourceCode)
    End Sub

    <Test>
    Public Sub APublicClassWithoutMainGetsOneThatCreatesIt()
        Assert.IsNull(Run("Public Class Greeter" & vbCrLf & "Public Sub New()" & vbCrLf & "AppDomain.CurrentDomain.SetData(""ran"", ""Greeter"")" & vbCrLf & "End Sub" & vbCrLf & "End Class", CompileEngine.languagetype.vb))
        Assert.AreEqual("Greeter", Ran)
        ClearMarks()
        Assert.IsNull(Run("public class Greeter" & vbCrLf & "{ public Greeter() { AppDomain.CurrentDomain.SetData(""ran"", ""cs Greeter""); }" & vbCrLf & "}", CompileEngine.languagetype.csharp))
        Assert.AreEqual("cs Greeter", Ran)
        ' A name that does not end its line, an Imports of a namespace within System, and a namespace around the class.
        ClearMarks()
        Assert.IsNull(Run("Imports System.Text" & vbCrLf & "Public Class Greeter : Inherits Object" & vbCrLf & "Public Sub New()" & vbCrLf & "AppDomain.CurrentDomain.SetData(""ran"", New StringBuilder(""Inherits"").ToString())" & vbCrLf & "End Sub" & vbCrLf & "End Class", CompileEngine.languagetype.vb))
        Assert.AreEqual("Inherits", Ran)
        ClearMarks()
        Assert.IsNull(Run("namespace Greeting {" & vbCrLf & "public class Greeter : Object {" & vbCrLf & "public Greeter() { AppDomain.CurrentDomain.SetData(""ran"", ""namespace""); }" & vbCrLf & "}" & vbCrLf & "}", CompileEngine.languagetype.csharp))
        Assert.AreEqual("namespace", Ran)
    End Sub

    <Test>
    Public Sub AnOwnMainRunsAsWrittenAndItsArgsAreNothing()
        Dim engine As CompileEngine = Nothing
        Dim code As String = "Module Program" & vbCrLf & "Sub Main(args() As String)" & vbCrLf & "AppDomain.CurrentDomain.SetData(""ran"", args Is Nothing)" & vbCrLf & "End Sub" & vbCrLf & "End Module"
        Assert.IsNull(Run(code, CompileEngine.languagetype.vb, engine))
        Assert.AreEqual(True, Ran)
        ' A snippet with its own Main stays intact at the end of the built source, after the added
        ' header lines, and gets no Fred wrapper.
        StringAssert.EndsWith(vbCrLf & code, engine.sourceCode)
        StringAssert.DoesNotContain("Fred", engine.sourceCode)
    End Sub

    <Test>
    Public Sub CompileErrorsComeBackWithPlaceNumberAndText()
        Dim engine As CompileEngine = Nothing
        Dim errors = Run("Undeclared()", CompileEngine.languagetype.vb, engine)
        Assert.AreEqual(1, errors.Length)
        Assert.AreEqual("BC30451", errors(0).ErrorNumber)
        Assert.AreEqual(12, errors(0).Line)
        StringAssert.Contains("'Undeclared'", errors(0).ErrorText)
        Assert.IsNull(engine.Exception)

        errors = Run("Undeclared();", CompileEngine.languagetype.csharp)
        Assert.AreEqual(1, errors.Length)
        Assert.AreEqual("CS0103", errors(0).ErrorNumber)
        Assert.AreEqual(11, errors(0).Line)
        Assert.AreEqual(1, errors(0).Column)
        StringAssert.Contains("'Undeclared'", errors(0).ErrorText)
        ' Neither snippet compiled, so nothing ran and the slot is still empty.
        Assert.IsNull(Ran)
    End Sub

    <Test>
    Public Sub ASnippetsOwnExceptionIsKept()
        Dim engine As CompileEngine = Nothing
        Assert.IsNull(Run("Throw New InvalidOperationException(""boom"")", CompileEngine.languagetype.vb, engine))
        ' A throw from the snippet is not a compile error: Run still returns Nothing, and the
        ' engine keeps the thrown exception with its own type and message.
        Assert.IsInstanceOf(Of InvalidOperationException)(engine.Exception)
        Assert.AreEqual("boom", engine.Exception.Message)
    End Sub
End Class
