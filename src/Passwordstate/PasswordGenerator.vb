Namespace Passwordstate

    Public Class PasswordGenerator

        ''' <summary>
        ''' Stores the settings as a new row of [PasswordGeneratorPolicies], whose columns take them in this order.
        ''' </summary>
        Public Shared Sub AddPasswordGeneratorOptions(ByVal GeneratorName As String, ByVal GeneratorDescription As String,
                                                      ByVal IncludeAlphaSpecial As Boolean, ByVal IncludeWordPhrases As Boolean,
                                                      ByVal MinLength As Integer, ByVal MaxLength As Integer,
                                                      ByVal LowerCaseChars As Boolean, ByVal UpperCaseChars As Boolean, ByVal NumberChars As Boolean,
                                                      ByVal IncludeHigherAlphaRatio As Boolean, ByVal IncludeAmbiguousChars As Boolean,
                                                      ByVal IncludeSpecialChars As Boolean, ByVal IncludeBrackets As Boolean,
                                                      ByVal SpecialChars As String, ByVal BracketChars As String,
                                                      ByVal NumberOfWords As Integer, ByVal MaxWordLength As Integer,
                                                      ByVal PrefixAppend As String, ByVal SeparateWords As String,
                                                      ByVal ExcludeChars As String, ByVal GeneratePattern As Boolean, ByVal Pattern As String)
            ' The INSERT names no columns, so @p0 to @p21 fill the table's columns by position, in
            ' the order the arguments are passed here. The 22 in Range must equal the argument
            ' count, and adding or reordering a column or an argument shifts every later value.
            ' The order differs from RandomPassword.Generate, where SpecialChars comes before
            ' IncludeBrackets, so callers must map by name. Booleans go through AddWithValue as
            ' bit values, which the tests read back as True or False.
            Common.Query("INSERT INTO [PasswordGeneratorPolicies] VALUES (" & String.Join(", ", Enumerable.Range(0, 22).Select(Function(i) "@p" & i)) & ")",
                         GeneratorName, GeneratorDescription, IncludeAlphaSpecial, IncludeWordPhrases, MinLength, MaxLength,
                         LowerCaseChars, UpperCaseChars, NumberChars, IncludeHigherAlphaRatio, IncludeAmbiguousChars,
                         IncludeSpecialChars, IncludeBrackets, SpecialChars, BracketChars, NumberOfWords, MaxWordLength,
                         PrefixAppend, SeparateWords, ExcludeChars, GeneratePattern, Pattern)
        End Sub

    End Class

End Namespace
