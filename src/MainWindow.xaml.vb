' Builds prime lists with BigInteger values using three methods: a plain Sieve of Eratosthenes, a
' segmented sieve that extends a known prime list over a range, and a Sieve of Atkin. Each sieve
' uses SqrtN as its bound. Lists are indexed through CInt, so every bound must fit in an Integer.
' On load, the window shows the primes up to 120000.
Imports System.Numerics

Public Class MainWindow

    Private Function SieveOfEratosthenes(ByVal N As BigInteger) As List(Of BigInteger)
        Dim PrimeList As List(Of BigInteger) = New List(Of BigInteger)
        ' Entry i stands for the number i+2, so N-1 entries cover 2 through N.
        Dim LIST As List(Of Boolean) = New List(Of Boolean)
        '1-N Find P(N)
        'Bigger O: O(N loglog N)
        'Create Primality LIST_N with (N-1) Entries: n= P-1 PRIME: N=n[p-1]+1
        For i As BigInteger = 0 To N - 2
            LIST.Add(True)
        Next
        '2-N Sieve all Multiples of First Entry (by 1 step) until SquareRoot N
        '   Mark all Multiples of Next#1 (Not marked)
        Dim Sqrt As BigInteger = SqrtN(N)
        Dim Num As BigInteger = 2

        ' Num is always p1+2, the number at index p1, so starting at p1+Num marks 2*Num, 3*Num and
        ' so on; for N=10, 2 marks 4,6,8,10 and 3 marks 6,9, leaving 2,3,5,7.
        For p1 As BigInteger = 0 To Sqrt - 1
            If LIST(CInt(p1)) = True Then
                For k As BigInteger = p1 + Num To LIST.Count - 1 Step Num
                    LIST(CInt(k)) = False
                Next
            End If
            Num = Num + 1
        Next
        '3- Return all Unmarked Values
        For i As BigInteger = 0 To LIST.Count - 1
            If LIST(CInt(i)) = True Then
                PrimeList.Add(i + 2)
            End If
        Next

        Return PrimeList
    End Function

    Private Function SieveOfEratosthenes(ByVal M As BigInteger, ByVal N As BigInteger, ByVal PiPrime As List(Of BigInteger)) As List(Of BigInteger) 'M: Left Bounds: N: Right Bounds
        ' New primes are appended to the caller's own PiPrime list object, which is also the one
        ' returned.
        Dim PrimeList As List(Of BigInteger) = PiPrime
        ' Raising M above the largest known prime stops known primes from marking themselves or
        ' being added twice.
        If M <= PiPrime(PiPrime.Count - 1) Then
            M = PiPrime(PiPrime.Count - 1) + 1
        End If
        Dim Table As List(Of BigInteger) = New List(Of BigInteger)
        '1-Makde Table as much as PrimeList,n in SieveOfEratosthenes(N)
        Dim LowInt As BigInteger
        For i As BigInteger = 0 To PiPrime.Count - 1
            ' Integer division rounds down, so one step up gives the first multiple at or above M;
            ' for M=10 and prime 3 this gives 9, then 12.
            LowInt = M / PiPrime(CInt(i)) * PiPrime(CInt(i))
            If LowInt < M Then
                LowInt += PiPrime(CInt(i))
            End If
            Table.Add(LowInt)

        Next
        '3-Sieve of Eratothenes-Again next Part
        Dim Data As List(Of Boolean) = New List(Of Boolean)
        For i As BigInteger = M To N
            Data.Add(True)
        Next
        Dim Sqrt As BigInteger = SqrtN(N)
        For j As BigInteger = 0 To PiPrime.Count - 1
            ' Stopping at the first prime past the root expects PiPrime in ascending order.
            If PiPrime(CInt(j)) > Sqrt Then
                Exit For
            End If
            'Sieve PiPrime(j) Multiples of the Unmarked Entry: Happen on Table(j) + k*PiPrime(j) where k>=2
            'Mark which Satisfy ( -M ) for k>=2 (Prime can't be k=2),
            For k As BigInteger = 0 To Data.Count - 1 Step PiPrime(CInt(j))
                ' Index kz stands for the value M+kz.
                Dim kz As BigInteger = Table(CInt(j)) - M + k
                If kz <= Data.Count - 1 Then
                    Data(CInt(kz)) = False
                Else
                    Exit For
                End If
            Next
        Next
        'All cases You don't need anymore: M >= N
        'Case: M <= SqrtN(N)
        If M <= Sqrt Then
            For A As BigInteger = M To Sqrt
                If Data(CInt(A - M)) = True Then
                    For k As BigInteger = A * 2 To N Step A
                        Data(CInt(k - M)) = False
                    Next
                End If
            Next
        End If
        'Find Primes (Unmarked)
        For i As BigInteger = 0 To Data.Count - 1
            If Data(CInt(i)) = True Then
                PrimeList.Add(M + i)
            End If
        Next
        Return PrimeList
    End Function

    ''' <summary>
    ''' Integer Newton iteration for the floor square root, starting at N/2+1 and stepping while the
    ''' estimate falls; N=10 goes 6, 3, 3 and returns 3.
    ''' </summary>
    Private Function SqrtN(ByVal N As BigInteger) As BigInteger
        If 0L = N Then
            Return 0
        Else
            Dim A As BigInteger = (N >> 1) + 1
            Dim B As BigInteger = (A + N / A) >> 1
            While B < A
                A = B
                B = (A + N / A) >> 1
            End While
            Return A
        End If
    End Function

    Private Function SieveOfAtkin(ByVal N As BigInteger) As List(Of BigInteger)
        Dim bPrimes As List(Of BigInteger) = New List(Of BigInteger)
        ' Index n flags the number n, so the array needs N+1 entries.
        Dim sieve() As Boolean = New Boolean(CInt(N)) {}

        Dim Root As BigInteger = SqrtN(N)
        For x As BigInteger = 1 To Root Step 1
            For y As BigInteger = 1 To Root Step 1
                Dim CylN As BigInteger = 4 * x * x + y * y
                ' A matching form toggles its value, so numbers with an odd count of solutions end
                ' marked; 5=4+1 has remainder 5 and is toggled once.
                If (CylN <= N) AndAlso ((CylN Mod 12 = 1) OrElse (CylN Mod 12 = 5)) Then
                    sieve(CInt(CylN)) = (sieve(CInt(CylN)) Xor True)
                End If
                CylN = 3 * x * x + y * y
                If (CylN <= N) AndAlso (CylN Mod 12 = 7) Then
                    sieve(CInt(CylN)) = (sieve(CInt(CylN)) Xor True)
                End If
                CylN = 3 * x * x - y * y
                If (x > y) AndAlso (CylN <= N) AndAlso (CylN Mod 12 = 11) Then
                    sieve(CInt(CylN)) = (sieve(CInt(CylN)) Xor True)
                End If
            Next
        Next

        ' Values still marked up to the root clear all multiples of their square.
        For Candidate As BigInteger = 5 To Root Step 1
            If sieve(CInt(Candidate)) Then
                Dim x As BigInteger = Candidate * Candidate
                Dim i As BigInteger = x

                While (i <= N)
                    sieve(CInt(i)) = False
                    i += x
                End While
            End If
        Next

        ' The forms mark only values from 5 up, so 2 and 3 are added directly and only odd values
        ' are read.
        bPrimes.Add(2)
        bPrimes.Add(3)

        For a As BigInteger = 5 To N Step 2
            If sieve(CInt(a)) Then
                bPrimes.Add(a)
            End If
        Next
        Return bPrimes


    End Function

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Dim str As String = ""
        ' Each prime is followed by ", ", so the text ends with a trailing separator.
        For Each num As Integer In SieveOfEratosthenes(120000)
            str += num.ToString() + ", "
        Next
        TextBox1.Text = str
    End Sub
End Class
