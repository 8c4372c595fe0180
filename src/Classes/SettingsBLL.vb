Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' The installation's hospital settings.
    ''' </summary>
    Public Class HospitalSettingsDto
        ''' <summary>
        ''' Filled from hms_path; the dashboard page copies it into a hidden input for client
        ''' script.
        ''' </summary>
        Public Property HmsPath As String
    End Class
End Namespace

Namespace Cylaza.Mediware.CAS.Domain

    Public Class SettingsBLL

        ''' <summary>
        ''' The installation's hospital settings row.
        ''' </summary>
        Public Function GetHospitalSettings() As HospitalSettingsDto
            ' A new ClassDbFunctions opens its own connection for this single query.
            Dim dt As DataTable = New ClassDbFunctions().GetDataTable("SELECT hms_path FROM hospital_settings")
            ' Only the first row is read, so an empty table throws here, and so does a null
            ' hms_path in CStr.
            Return New HospitalSettingsDto With {.HmsPath = CStr(dt.Rows(0)("hms_path"))}
        End Function
    End Class
End Namespace
