Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' This holds the patient business logic.
    ''' </summary>
    Public Class PatientBLL

        ''' <summary>
        ''' This turns what is typed into the hospital's patient number: trimmed and upper-cased, and
        ''' an entry of digits alone gets the prefix and zero-padded width of Web.config's appSettings.
        ''' </summary>
        Public Function PatientNumberConvert(ByVal PatientNo As String) As String
            PatientNo = PatientNo.Trim.ToUpper
            If Text.RegularExpressions.Regex.IsMatch(PatientNo, "^[0-9]+$") Then
                PatientNo = ConfigurationManager.AppSettings("PatientNoPrefix") &
                            PatientNo.PadLeft(CInt(ConfigurationManager.AppSettings("PatientNoLength")), "0"c)
            End If
            Return PatientNo
        End Function
    End Class
End Namespace
