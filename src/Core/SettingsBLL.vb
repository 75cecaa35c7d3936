Namespace Cylaza.Mediware.CAS.Core

    Public Class SettingsBLL

        Public Function GetMandatoryFieldsForModule(ByVal moduleName As String) As DataTable
            ' The quoted aliases keep the upper-case names MDC_SCREEN and MDC_FIELD that callers
            ' read, one row per mandatory field.
            Return Query("SELECT mdc_screen AS ""MDC_SCREEN"", mdc_field AS ""MDC_FIELD"" FROM mandatory_field WHERE module = @p0", moduleName)
        End Function

    End Class

End Namespace
