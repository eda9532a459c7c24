' Stand-in for FENROTOR_World, the maker's licensing library. It always refuses: every check answers
' Unlicensed, which is never a caller's licensed value, and no key, setting or date changes that.
Namespace FENROTOR_World
    Public Class LicenseOptions
        Public Property AppPath As String
        Public Property iCode As String
        Public Property ProductName As String
        Public Property ProductVersion As Version
        Public Property AcadAppCOM As Object
        Public Property SpecialKey As String
        Public Property TrialLimit As Integer
        Public Property TrialMode As License.TrialMode
        Public Property IsPurchasedTrial As Boolean
        Public Property NoServer_MaxAttempt As Integer
        Public Property NoServer_MinAttemptInternal As Integer
        Public Property NoServer_FrozenAfterAttempts As Integer
    End Class

    Public Class License
        Private Const Refused As String = "Unlicensed"

        Public Enum TrialMode
            ConsecutiveDaysPeriodDemo
            ByAppName
        End Enum

        Private Sub New()
        End Sub

        Public Shared Function NewLicense(options As LicenseOptions, productKey As String) As License
            Return New License()
        End Function

        Public Function CheckLicenseOrTrial(showDialog As Boolean, mode As Integer, silent As Boolean) As String
            Return Refused
        End Function

        Public Function Licensed(showDialog As Boolean, silent As Boolean, checkOnline As Boolean) As String
            Return Refused
        End Function

        Public Function EnterActivationKey(key As String, mode As Integer) As String
            Return Refused
        End Function
    End Class
End Namespace
