Namespace Passwordstate

    Public Class Password

        ''' <summary>
        ''' This is indexed by a letter's distance from 'a' or 'A', so the 26 words must stay in
        ''' alphabetical order: 'c' gives 2 and so 'charlie'.
        ''' </summary>
        Private Shared ReadOnly LetterNames() As String = "alpha bravo charlie delta echo foxtrot golf hotel india juliet kilo lima mike november oscar papa quebec romeo sierra tango uniform victor whiskey xray yankee zulu".Split(" "c)
        Private Shared ReadOnly DigitNames() As String = "zero one two three four five six seven eight nine".Split(" "c)
        Private Const Symbols As String = "!@#$%^&*+/=_-[](){}<>"
        ''' <summary>
        ''' This runs parallel to Symbols: the word at position i names Symbols(i). For example, '%'
        ''' is at 4 and gives 'percent', so both must keep the same order and count.
        ''' </summary>
        Private Shared ReadOnly SymbolNames() As String = ("exclamation at hash dollar percent caret ampersand asterisk plus slash equals underscore dash " &
            "left-bracket right-bracket left-parenthesis right-parenthesis left-brace right-brace less-than greater-than").Split(" "c)

        ''' <summary>
        ''' The password spelled out, one word per character.
        ''' </summary>
        Public Shared Function SpeltOutPassword(ByVal password As String) As String
            ' For example, 'aB3' becomes 'alpha BRAVO three', with an upper-case letter shown as
            ' an upper-cased word.
            Return String.Join(" ", password.Select(Function(c) SpellCharacter(c)))
        End Function

        Private Shared Function SpellCharacter(ByVal c As Char) As String
            If RandomPassword.LowerCase.Contains(c) Then Return LetterNames(AscW(c) - AscW("a"c))
            If RandomPassword.UpperCase.Contains(c) Then Return LetterNames(AscW(c) - AscW("A"c)).ToUpperInvariant()
            If RandomPassword.Digits.Contains(c) Then Return DigitNames(AscW(c) - AscW("0"c))
            If Symbols.Contains(c) Then Return SymbolNames(Symbols.IndexOf(c))
            ' Any character outside the four sets, such as a space or '?', comes back as itself.
            Return c
        End Function

    End Class

End Namespace
