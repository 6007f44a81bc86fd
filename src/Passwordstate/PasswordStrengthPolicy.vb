Namespace Passwordstate

    Public Class PasswordStrengthPolicy

        Public Shared Function QueryPasswordStrengthPolicy(ByVal ids() As String) As DataTable
            ' There is one placeholder per id, so {"1", "4"} gives IN (@p0, @p1), with the ids
            ' bound as strings in the same order. An empty array would give IN (), which T-SQL
            ' does not accept, so at least one id is needed.
            Dim names = ids.Select(Function(id, i) "@p" & i)
            Return Common.Query("SELECT [MinimumLowerCaseCharacters], [MinimumUpperCaseCharacters], [MinimumNumericCharacters], [MinimumSymbolCharacters], " &
                                "[PreferredPasswordLength], [RequiresUpperAndLowerCase], [CalculationWeightings] FROM [PasswordStrengthPolicy] " &
                                "WHERE [PasswordStrengthPolicyID] IN (" & String.Join(", ", names) & ")", ids)
        End Function

    End Class

End Namespace
