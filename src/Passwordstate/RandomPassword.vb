Namespace Passwordstate

    Public Class RandomPassword

        Friend Const LowerCase As String = "abcdefghijklmnopqrstuvwxyz"
        Friend Const UpperCase As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        Friend Const Digits As String = "0123456789"
        Private Const AmbiguousChars As String = "Il1|O0o"

        ''' <summary>
        ''' One generator is shared by all requests, and RandomIndex locks on it around every
        ''' GetBytes call.
        ''' </summary>
        Private Shared ReadOnly Generator As RandomNumberGenerator = RandomNumberGenerator.Create()
        ''' <summary>
        ''' The word list is read on the first word-phrase request and kept for the life of the app
        ''' domain. Lines are trimmed and blank ones dropped.
        ''' </summary>
        Private Shared ReadOnly WordList As New Lazy(Of String())(
            Function() File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "App_Data", "words.txt")).Select(Function(w) w.Trim()).Where(Function(w) w <> "").ToArray())

        ''' <summary>
        ''' One password: Pattern alone when GeneratePattern is on, else the alphanumeric part and
        ''' the word phrase, each when its option is on.
        ''' </summary>
        Public Shared Function Generate(ByVal IncludeAlphaSpecial As Boolean, ByVal IncludeWordPhrases As Boolean,
                                        ByVal MinLength As Integer, ByVal MaxLength As Integer,
                                        ByVal LowerCaseChars As Boolean, ByVal UpperCaseChars As Boolean, ByVal NumberChars As Boolean,
                                        ByVal IncludeHigherAlphaRatio As Boolean, ByVal IncludeAmbiguousChars As Boolean,
                                        ByVal IncludeSpecialChars As Boolean, ByVal SpecialChars As String,
                                        ByVal IncludeBrackets As Boolean, ByVal BracketChars As String,
                                        ByVal NumberOfWords As Integer, ByVal MaxWordLength As Integer,
                                        ByVal PrefixAppend As String, ByVal SeparateWords As String,
                                        ByVal PasswordGeneratorID As Integer, ByVal ExcludeChars As String,
                                        ByVal GeneratePattern As Boolean, ByVal Pattern As String) As String
            ' Pattern mode ignores the length, ratio, ambiguity and exclusion settings. Each l, u,
            ' n, s or b draws one character from its set and anything else is copied, so 'lnn-'
            ' might give 'k47-', while 'qwerty' always gives 'qwerty'.
            If GeneratePattern Then
                Dim result As New Text.StringBuilder
                For Each c In Pattern
                    Select Case c
                        Case "l"c : result.Append(Pick(LowerCase))
                        Case "u"c : result.Append(Pick(UpperCase))
                        Case "n"c : result.Append(Pick(Digits))
                        Case "s"c : result.Append(Pick(SpecialChars))
                        Case "b"c : result.Append(Pick(BracketChars))
                        Case Else : result.Append(c)
                    End Select
                Next
                Return result.ToString()
            End If

            Dim alphanumeric As String = ""
            If IncludeAlphaSpecial Then
                Dim sets As New List(Of String)
                If LowerCaseChars Then sets.Add(LowerCase)
                If UpperCaseChars Then sets.Add(UpperCase)
                If NumberChars Then sets.Add(Digits)
                If IncludeSpecialChars Then sets.Add(SpecialChars)
                If IncludeBrackets Then sets.Add(BracketChars)
                ' usable strips ambiguous characters (unless they are allowed) and excluded ones
                ' from a set. A Nothing ExcludeChars excludes nothing.
                Dim usable = Function(s As String) New String(s.Where(Function(c) (IncludeAmbiguousChars OrElse Not AmbiguousChars.Contains(c)) AndAlso Not If(ExcludeChars, "").Contains(c)).ToArray())
                ' A set that the filter leaves empty is dropped, so it gets no guaranteed
                ' character and adds nothing to the pool.
                sets = sets.Select(usable).Where(Function(s) s <> "").ToList()
                Dim letters = usable(If(LowerCaseChars, LowerCase, "") & If(UpperCaseChars, UpperCase, ""))
                ' The length is uniform over MinLength to MaxLength: with 5 and 7, RandomIndex(3)
                ' gives 0 to 2, and so 5, 6 or 7.
                Dim length = MinLength + RandomIndex(MaxLength - MinLength + 1)
                Dim chars As New List(Of Char)
                ' One character comes from each remaining set first, so every set shows up. If
                ' length is smaller than the number of sets, the later sets are left out.
                For Each s In sets
                    If chars.Count < length Then chars.Add(Pick(s))
                Next
                While chars.Count < length
                    ' With the higher alpha ratio, letters are added while they make up less than
                    ' half the length. For length 6 with 2 letters, 2*2 < 6, so a letter is added.
                    ' Otherwise the pool is all sets joined, so larger sets are drawn more often.
                    If IncludeHigherAlphaRatio AndAlso letters <> "" AndAlso chars.Where(AddressOf Char.IsLetter).Count() * 2 < length Then
                        chars.Add(Pick(letters))
                    Else
                        chars.Add(Pick(String.Concat(sets)))
                    End If
                End While
                ' A Fisher-Yates shuffle moves the guaranteed characters from the first loop out
                ' of their set order at the front.
                For i = chars.Count - 1 To 1 Step -1
                    Dim j = RandomIndex(i + 1)
                    Dim swap = chars(i) : chars(i) = chars(j) : chars(j) = swap
                Next
                alphanumeric = New String(chars.ToArray())
            End If

            If Not IncludeWordPhrases Then Return alphanumeric
            Dim candidates = WordList.Value.Where(Function(w) w.Length <= MaxWordLength).ToArray()
            ' D joins with a dash, S with a space, and any other value with nothing.
            Dim separator = If(SeparateWords = "D", "-", If(SeparateWords = "S", " ", ""))
            Dim phrase = String.Join(separator, Enumerable.Range(0, NumberOfWords).Select(Function(n) candidates(RandomIndex(candidates.Length))))
            If alphanumeric = "" Then Return phrase
            ' The separator also joins the phrase and the characters. With the defaults (P, D),
            ' one word and five characters give something like 'cat-x7#Ab'.
            Return If(PrefixAppend = "P", phrase & separator & alphanumeric, alphanumeric & separator & phrase)
        End Function

        Private Shared Function Pick(ByVal chars As String) As Char
            Return chars(RandomIndex(chars.Length))
        End Function

        ''' <summary>
        ''' An unbiased index below count from the cryptographic generator.
        ''' </summary>
        Private Shared Function RandomIndex(ByVal count As Integer) As Integer
            Dim bytes(3) As Byte
            Dim value As UInteger
            Do
                SyncLock Generator
                    Generator.GetBytes(bytes)
                End SyncLock
                value = BitConverter.ToUInt32(bytes, 0)
            Loop While value >= UInteger.MaxValue - UInteger.MaxValue Mod CUInt(count)
            Return CInt(value Mod CUInt(count))
        End Function

    End Class

End Namespace
