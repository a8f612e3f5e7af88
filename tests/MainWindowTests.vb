' WPF does not load off Windows, so these tests compile MainWindow.xaml.vb without its one
' WPF handler (the method with a Handles clause) and call the window's own Private functions.
Public Class MainWindowTests

    ''' <summary>
    ''' Compiled once when the class is first used and shared by every test, so a failed build makes
    ''' all of them fail together.
    ''' </summary>
    Private Shared ReadOnly Window As Object = CompileMainWindow()

    Private Shared Function CompileMainWindow() As Object
        Dim Root As SyntaxNode = VisualBasicSyntaxTree.ParseText(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "MainWindow.xaml.vb"))).GetRoot()
        ' Single throws unless exactly one method has a Handles clause.
        Dim Handler As MethodBlockSyntax = Root.DescendantNodes().OfType(Of MethodBlockSyntax)().Single(Function(ByVal Method As MethodBlockSyntax) Method.SubOrFunctionStatement.HandlesClause IsNot Nothing)
        ' RemoveNode returns a plain SyntaxNode, so it is cast back to build a Visual Basic tree.
        Dim Tree As SyntaxTree = VisualBasicSyntaxTree.Create(CType(Root.RemoveNode(Handler, SyntaxRemoveOptions.KeepNoTrivia), VisualBasicSyntaxNode))
        ' Referencing every assembly the host runtime lists lets the window compile against the
        ' same framework the tests run on.
        Dim References As IEnumerable(Of MetadataReference) = CStr(AppContext.GetData("TRUSTED_PLATFORM_ASSEMBLIES")).Split(Path.PathSeparator).Select(Function(ByVal FilePath As String) CType(MetadataReference.CreateFromFile(FilePath), MetadataReference))
        Dim Options As VisualBasicCompilationOptions = New VisualBasicCompilationOptions(OutputKind.DynamicallyLinkedLibrary, globalImports:=GlobalImport.Parse("System", "System.Collections.Generic"))
        Using Stream As MemoryStream = New MemoryStream()
            Dim Result As EmitResult = VisualBasicCompilation.Create("MainWindow", {Tree}, References, Options).Emit(Stream)
            Assert.True(Result.Success, String.Join(Environment.NewLine, Result.Diagnostics))
            ' The type is looked up by its bare name because the compilation sets no root
            ' namespace. CreateInstance needs a public parameterless constructor.
            Return Activator.CreateInstance(Assembly.Load(Stream.ToArray()).GetType("MainWindow"))
        End Using
    End Function

    Private Shared Function SieveOfEratosthenes(ByVal N As BigInteger) As List(Of BigInteger)
        ' The parameter types pick one of the two Private overloads that share this name.
        Dim Sieve As MethodInfo = Window.GetType().GetMethod("SieveOfEratosthenes", BindingFlags.NonPublic Or BindingFlags.Instance, {GetType(BigInteger)})
        Return CType(Sieve.Invoke(Window, New Object() {N}), List(Of BigInteger))
    End Function

    Private Shared Function SieveOfEratosthenes(ByVal M As BigInteger, ByVal N As BigInteger, ByVal PiPrime As List(Of BigInteger)) As List(Of BigInteger)
        Dim Sieve As MethodInfo = Window.GetType().GetMethod("SieveOfEratosthenes", BindingFlags.NonPublic Or BindingFlags.Instance, {GetType(BigInteger), GetType(BigInteger), GetType(List(Of BigInteger))})
        Return CType(Sieve.Invoke(Window, New Object() {M, N, PiPrime}), List(Of BigInteger))
    End Function

    <Fact>
    Public Sub WindowGetsThePrimesFrom2To120000()
        Dim Primes As List(Of BigInteger) = SieveOfEratosthenes(120000)
        ' The count, the first primes and the last prime together check both ends of the range and
        ' everything between them.
        Assert.Equal(11301, Primes.Count)
        Assert.Equal("2, 3, 5, 7, 11, 13", String.Join(", ", Primes.Take(6)))
        Assert.Equal(New BigInteger(119993), Primes.Last())
    End Sub

    ' SqrtN bounds the crossing out; each N here is a prime's square or the smallest case.
    <Theory>
    <InlineData(2, "2")>
    <InlineData(4, "2, 3")>
    <InlineData(9, "2, 3, 5, 7")>
    <InlineData(25, "2, 3, 5, 7, 11, 13, 17, 19, 23")>
    <InlineData(49, "2, 3, 5, 7, 11, 13, 17, 19, 23, 29, 31, 37, 41, 43, 47")>
    Public Sub SquaresOfPrimesAreCrossedOut(ByVal N As Integer, ByVal Expected As String)
        ' For N = 25, the list must stop at 23, so 25 itself has been crossed out by 5.
        Assert.Equal(Expected, String.Join(", ", SieveOfEratosthenes(N)))
    End Sub

    ' Known primes that stop below the root of N leave the segment to cross out with its own primes.
    <Theory>
    <InlineData(2, 10)>
    <InlineData(3, 100)>
    Public Sub SegmentAfterKnownPrimesBelowTheRootMatchesTheWholeSieve(ByVal LargestKnown As Integer, ByVal N As Integer)
        ' For LargestKnown = 3 and N = 100, the known primes are 2 and 3, but the root of 100 is
        ' 10. The segment must cross out with 5 and 7 itself.
        Assert.Equal(SieveOfEratosthenes(N), SieveOfEratosthenes(2, N, SieveOfEratosthenes(LargestKnown)))
    End Sub
End Class
